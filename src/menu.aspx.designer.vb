Partial Public Class AspxZip

    '''<summary>
    '''btnPanelAbout 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnPanelAbout As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnPanelUnzip 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnPanelUnzip As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnPanelZip 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnPanelZip As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnUnzip 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnUnzip As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnZipFiles 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btnZipFiles As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''chkUnzipOverwrite 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkUnzipOverwrite As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkZipOverwrite 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents chkZipOverwrite As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cmpCrmValidator 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmpCrmValidator As Global.System.Web.UI.WebControls.CompareValidator

    '''<summary>
    '''cmpValidator 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmpValidator As Global.System.Web.UI.WebControls.CompareValidator

    '''<summary>
    '''hldotNez 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hldotNez As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlSite 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents hlSite As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lblAppName 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblAppName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCmprsLvl 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblCmprsLvl As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCompressStatus 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblCompressStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDecompressStatus 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lblDecompressStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstCmprLevel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lstCmprLevel As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''panelAbout 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents panelAbout As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''panelUnzip 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents panelUnzip As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''panelZip 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents panelZip As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''rfArchivePath 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents rfArchivePath As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''rfExtractDir 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents rfExtractDir As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''rfvPath 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents rfvPath As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''txtArchivePath 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtArchivePath As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCfmPassword 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtCfmPassword As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtExtractDir 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtExtractDir As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtExtractPassword 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtExtractPassword As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPassword 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtPassword As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSrcDir 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtSrcDir As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtZippedAs 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents txtZippedAs As Global.System.Web.UI.WebControls.TextBox
End Class
