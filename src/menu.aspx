<%@ Page Language="C#" AutoEventWireup="false" Codebehind="menu.aspx.vb" Inherits="AspxZip.AspxZip" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>AspxZip</title>
</head>
<body>
    <form id="frmMain" runat="server">
        <p>
            <asp:LinkButton ID="btnPanelZip" runat="server" CausesValidation="False" BorderStyle="Solid" BackColor="Blue" ForeColor="White" BorderColor="Red">压缩</asp:LinkButton>
            <asp:LinkButton ID="btnPanelUnzip" runat="server" CausesValidation="False" BorderStyle="Solid" BackColor="White" ForeColor="Blue" BorderColor="Black">解压</asp:LinkButton>
            <asp:LinkButton ID="btnPanelAbout" runat="server" CausesValidation="False" BorderStyle="Solid" BackColor="White" ForeColor="Blue" BorderColor="Black">关于</asp:LinkButton>
        </p>
        <asp:Panel ID="panelZip" runat="server">
            <p>文件夹：<asp:TextBox ID="txtSrcDir" runat="server" />
                <asp:RequiredFieldValidator ID="rfvPath" runat="server" ControlToValidate="txtSrcDir" ErrorMessage="请输入要压缩的文件夹" /></p>
            <p>压缩为：<asp:TextBox ID="txtZippedAs" runat="server" /></p>
            <p>密码：<asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
                <asp:CompareValidator ID="cmpCrmValidator" runat="server" ControlToValidate="txtPassword" ControlToCompare="txtCfmPassword" ErrorMessage="两次输入的密码不一致" /></p>
            <p>确认密码：<asp:TextBox ID="txtCfmPassword" runat="server" TextMode="Password" />
                <asp:CompareValidator ID="cmpValidator" runat="server" ControlToValidate="txtCfmPassword" ControlToCompare="txtPassword" ErrorMessage="两次输入的密码不一致" /></p>
            <p><asp:Label ID="lblCmprsLvl" runat="server" Text="压缩级别：" />
                <asp:DropDownList ID="lstCmprLevel" runat="server">
                    <asp:ListItem Value="0">0</asp:ListItem>
                    <asp:ListItem Value="1">1</asp:ListItem>
                    <asp:ListItem Value="2">2</asp:ListItem>
                    <asp:ListItem Value="3">3</asp:ListItem>
                    <asp:ListItem Value="4">4</asp:ListItem>
                    <asp:ListItem Value="5">5</asp:ListItem>
                    <asp:ListItem Value="6" Selected="True">6</asp:ListItem>
                    <asp:ListItem Value="7">7</asp:ListItem>
                    <asp:ListItem Value="8">8</asp:ListItem>
                    <asp:ListItem Value="9">9</asp:ListItem>
                </asp:DropDownList>
                <asp:CheckBox ID="chkZipOverwrite" runat="server" Text="覆盖" /></p>
            <p><asp:Button ID="btnZipFiles" runat="server" Text="压 缩" OnClick="BtnZipFiles_Click" /></p>
            <p><asp:Label ID="lblCompressStatus" runat="server" /></p>
        </asp:Panel>
        <asp:Panel ID="panelUnzip" runat="server" Visible="False">
            <p>压缩文件：<asp:TextBox ID="txtArchivePath" runat="server" />
                <asp:RequiredFieldValidator ID="rfArchivePath" runat="server" ControlToValidate="txtArchivePath" ErrorMessage="请输入压缩文件路径" /></p>
            <p>解压到：<asp:TextBox ID="txtExtractDir" runat="server" />
                <asp:RequiredFieldValidator ID="rfExtractDir" runat="server" ControlToValidate="txtExtractDir" ErrorMessage="请输入解压文件夹" /></p>
            <p>密码：<asp:TextBox ID="txtExtractPassword" runat="server" TextMode="Password" />
                <asp:CheckBox ID="chkUnzipOverwrite" runat="server" Text="覆盖" /></p>
            <p><asp:Button ID="btnUnzip" runat="server" Text="解 压" /></p>
            <p><asp:Label ID="lblDecompressStatus" runat="server" /></p>
        </asp:Panel>
        <asp:Panel ID="panelAbout" runat="server" Visible="False">
            <p><asp:Label ID="lblAppName" runat="server" Text="AspxZip" /></p>
            <p><asp:HyperLink ID="hlSite" runat="server" /></p>
            <p><asp:HyperLink ID="hldotNez" runat="server" /></p>
        </asp:Panel>
    </form>
</body>
</html>
