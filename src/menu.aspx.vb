Imports System
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.GZip
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Drawing

''' <summary>
''' Compresses a server folder into a zip archive, or extracts a zip archive into a server folder,
''' using SharpZipLib, and reports file counts, sizes, elapsed time and throughput in status labels.
''' Three tab buttons switch which of three panels is visible and restyle themselves to mark the
''' active one. The compress handler resolves paths and opens a ZipOutputStream held in a field,
''' then calls ZipFiles, which recurses through subfolders writing entries into that stream and
''' adding to counter fields. The extract handler calls extractAllFromZipFile, which streams each
''' entry to disk only after IsInsideFolder confirms its target resolves under the destination
''' folder. Counters are instance fields, so they start at zero on each request because ASP.NET
''' builds a new page object per request, and Page_Load stamps the start time that both handlers
''' measure from.
''' </summary>
Public Class AspxZip
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Dim strPath As String
    Dim strZipFilePath As String
    Dim strStatusText As String
    Dim nLength As Integer
    ''' <summary>
    ''' Length of the source folder's parent path plus one separator, so Substring from here keeps
    ''' the source folder's own name in entry names: source C:\web\docs has parent C:\web (6 chars),
    ''' offset 7, and C:\web\docs\a.txt becomes docs\a.txt.
    ''' </summary>
    Dim nOffset As Integer
    Dim nFolderCount As Integer
    Dim nFileCount As Integer
    ''' <summary>
    ''' Holds a byte total while files are processed; the handlers overwrite it with kilobytes just
    ''' before building the status text.
    ''' </summary>
    Dim nTotalSize As Integer
    Dim nArchiveSize As Integer
    Dim dtEndTime As Date
    Dim dtStartTime As Date
    Dim objZipEntry As ZipEntry
    ''' <summary>
    ''' One CRC object reused for every entry; ZipFiles resets it before each file.
    ''' </summary>
    Dim objCrc32 As Crc32 = New Crc32()
    ''' <summary>
    ''' Opened and closed by BtnZipFiles_Click but written by ZipFiles, so ZipFiles must only run
    ''' while this stream is open.
    ''' </summary>
    Dim strmZipOutputStream As ZipOutputStream
    Dim strmFile As FileStream

    ''' <summary>
    ''' Runs before the click handlers on every request, postbacks included, so the elapsed times
    ''' they report start here.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtEndTime = New Date
        dtStartTime = DateTime.Now
        ' The prompt and links are set only on the first request; on postbacks the labels keep
        ' their view-state values.
        If Not Me.Page.IsPostBack Then

            strStatusText = "<strong>输入你要压缩的文件夹然后点击上面的[ 压 缩 ]按钮</strong>"
            lblCompressStatus.Text = strStatusText

            hlSite.NavigateUrl = "http://blog.example/zipauthor"
            hlSite.Text = "blog.example/zipauthor"
            hldotNez.Text = "blog.example/zipauthor"
            hldotNez.NavigateUrl = "http://blog.example/zipauthor"
        End If
    End Sub

    ''' <summary>
    ''' Each tab handler shows one panel and hides the other two; the active button gets blue
    ''' background, white text and red border, the others white, blue and black, so a style change
    ''' must be made in all three handlers.
    ''' </summary>
    Public Sub btnPanelZip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPanelZip.Click
        panelZip.Visible = True
        panelUnzip.Visible = False
        panelAbout.Visible = False

        strStatusText = "<strong>输入你要压缩的文件夹然后点击上面的[ 压 缩 ]按钮</strong>"
        lblCompressStatus.Text = strStatusText

        btnPanelZip.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelZip.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Red)
        btnPanelZip.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)

        btnPanelUnzip.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)
        btnPanelUnzip.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelUnzip.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Black)

        btnPanelAbout.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)
        btnPanelAbout.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelAbout.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Black)
    End Sub

    Public Sub btnPanelUnzip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPanelUnzip.Click
        panelZip.Visible = False
        panelUnzip.Visible = True
        panelAbout.Visible = False

        strStatusText = "<strong>输入你要解压的压缩文件路径然后按上面的[ 解 压 ]按钮</strong>"
        lblDecompressStatus.Text = strStatusText

        btnPanelZip.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)
        btnPanelZip.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelZip.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Black)

        btnPanelUnzip.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelUnzip.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Red)
        btnPanelUnzip.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)

        btnPanelAbout.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)
        btnPanelAbout.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelAbout.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Black)
    End Sub

    Public Sub btnPanelAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPanelAbout.Click
        panelZip.Visible = False
        panelUnzip.Visible = False
        panelAbout.Visible = True

        btnPanelZip.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)
        btnPanelZip.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelZip.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Black)

        btnPanelUnzip.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)
        btnPanelUnzip.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelUnzip.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Black)

        btnPanelAbout.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Blue)
        btnPanelAbout.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.White)
        btnPanelAbout.BorderColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Red)
    End Sub

    ''' <summary>
    ''' Server.MapPath turns the virtual folder typed by the user into a physical path; the
    ''' compression level comes from the selected list item's Value.
    ''' </summary>
    Public Sub BtnZipFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strSrcDir As String = Server.MapPath(txtSrcDir.Text)
        Dim strPassword As String = txtPassword.Text
        Dim nCompressionLevel As Integer = Convert.ToInt32(lstCmprLevel.SelectedItem.Value)

        strZipFilePath = txtZippedAs.Text


        ' A missing source aborts; an empty archive name places the archive beside the source
        ' folder with .zip appended (C:\web\docs gives C:\web\docs.zip); otherwise the typed name
        ' is mapped as a virtual path.
        If Not Directory.Exists(strSrcDir) Then
            lblCompressStatus.Text = "错误：制定的文件夹不存在"
            Exit Sub
        ElseIf Not strZipFilePath.Length >= 1 Then
            strZipFilePath = New DirectoryInfo(strSrcDir & ".zip").ToString
        Else
            strZipFilePath = Server.MapPath(strZipFilePath)
        End If

        ' An existing archive is refused unless the overwrite box is checked, in which case
        ' File.Create below truncates it.
        If File.Exists(strZipFilePath) And (Not chkZipOverwrite.Checked) Then
            lblCompressStatus.Text = "错误：指定的文件已经存在"
            Exit Sub
        End If

        nOffset = Directory.GetParent(strSrcDir).ToString.Length + 1

        Try
            strmZipOutputStream = New ZipOutputStream(File.Create(strZipFilePath))
            strmZipOutputStream.SetLevel(nCompressionLevel)
            ' The password is applied only when non-empty, so a blank field produces an
            ' unencrypted archive.
            If Not ((strPassword Is Nothing) OrElse (strPassword.Length = 0)) Then
                strmZipOutputStream.Password = strPassword
            End If

            ZipFiles(strSrcDir)
            strmZipOutputStream.Close()

            nArchiveSize = New FileInfo(strZipFilePath).Length

            ' VB's / is floating division and assigning to Integer rounds to nearest even, so 1536
            ' bytes becomes 2 KB and 2560 bytes also becomes 2 KB.
            nTotalSize = nTotalSize / 1024
            nArchiveSize = nArchiveSize / 1024

            dtEndTime = DateTime.Now
            Dim nTimeTook As Integer = CInt((dtEndTime - dtStartTime).TotalMilliseconds)
            Dim nZipRate As Integer = 0
            ' KB per millisecond times 1000 gives KB/s, guarded against a zero interval; 500 KB in
            ' 250 ms gives 2 × 1000 = 2000.
            If nTimeTook > 0 Then nZipRate = (nTotalSize / (nTimeTook)) * 1000

            strStatusText = "压缩操作成功完成。压缩数据统计：<hr width=""80%"">文件数：" & nFileCount.ToString & " 个<br>文件夹数：" & nFolderCount.ToString & " 个<br>总文件大小：" & nTotalSize.ToString & " KB <br>生成压缩文件大小：" & nArchiveSize.ToString & " KB <br>总执行时间：" & nTimeTook.ToString & " 毫秒<br>压缩速度：" & nZipRate.ToString & " KB/s"
        Catch excError As Exception
            ' On failure the label shows the exception message and source instead of the
            ' statistics.
            strStatusText = "压缩过程中有错误发生，请参考以下错误信息：<br><hr width=""80%"" />" & excError.Message & "<br>" & excError.Source
        Finally
            ' Runs on both success and failure so the archive file handle is released before the
            ' label is updated.
            If Not strmZipOutputStream Is Nothing Then
                strmZipOutputStream.Finish()
                strmZipOutputStream.Close()
            End If
            lblCompressStatus.Text = strStatusText
        End Try
    End Sub

    ''' <summary>
    ''' Maps the destination, archive path and password from the form, then extracts and reports
    ''' statistics the same way as compression.
    ''' </summary>
    Public Sub btnUnzip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnzip.Click
        Dim strDestDir As String
        Dim strPassword As String

        strDestDir = Server.MapPath(txtExtractDir.Text)
        strPassword = txtExtractPassword.Text
        strZipFilePath = Server.MapPath(txtArchivePath.Text)

        If Not File.Exists(strZipFilePath) Then lblDecompressStatus.Text = "错误：指定的压缩文件不存在" : Exit Sub

        nArchiveSize = New FileInfo(strZipFilePath).Length

        If Not File.Exists(strZipFilePath) Then lblDecompressStatus.Text = "错误：指定的压缩文件不存在" : Exit Sub
        ' Extraction proceeds when the destination does not exist yet, or when overwrite is
        ' checked; the helper is then called with overwrite and folder creation enabled, so
        ' existing files are replaced.
        If (Not Directory.Exists(strDestDir)) OrElse chkUnzipOverwrite.Checked Then
            Try
                extractAllFromZipFile(strZipFilePath, strDestDir, strPassword, True, True)

                nTotalSize = nTotalSize / 1024
                nArchiveSize = nArchiveSize / 1024

                dtEndTime = DateTime.Now
                Dim nTimeTook As Integer = CInt((dtEndTime - dtStartTime).TotalMilliseconds)
                Dim nZipRate As Integer = 0
                If nTimeTook > 0 Then nZipRate = (nTotalSize / (nTimeTook)) * 1000

                strStatusText = "解压操作完成。解压统计：<hr width=""80%"" />压缩文件：" & strZipFilePath & "<br>解压路径：" & strDestDir & "<br>文件数量：" & nFileCount.ToString & "  个<br>压缩文件大小：" & nArchiveSize.ToString & " KB <br>解压后文件总大小：" & nTotalSize.ToString & " KB <br>总执行时间：" & nTimeTook.ToString & " 毫秒<br>解压速度：" & nZipRate.ToString & " KB/s"
            Catch excError As Exception
                strStatusText = "解压过程中有错误发生。请参考下面的错误信息。<br><hr width=""80%"" />" & excError.Message & "<br>" & excError.Source
            End Try
            lblDecompressStatus.Text = strStatusText
        Else
            lblDecompressStatus.Text = "警告！该文件夹已经存在"
        End If
    End Sub

    ''' <summary>
    ''' Streams every entry of the archive to disk under extractLocation, recreating entry folders,
    ''' and adds to nFileCount and nTotalSize; any exception is passed to the caller after the input
    ''' stream is closed.
    ''' </summary>
    Private Sub extractAllFromZipFile(ByVal zipFileName As String, ByVal extractLocation As String, ByVal strExtractPassword As String, ByVal overWrite As Boolean, ByVal createFolders As Boolean)
        Dim strTargetDirectory As String
        Dim zis As ZipInputStream
        Dim zen As ZipEntry

        zis = Nothing
        strTargetDirectory = extractLocation
        If strTargetDirectory Is Nothing OrElse strTargetDirectory.Length = 0 Then

            ' An empty location falls back to the process's current directory.
            strTargetDirectory = Directory.GetCurrentDirectory()
        End If
        ' The trailing separator lets entry paths be appended by plain concatenation and makes the
        ' prefix test in IsInsideFolder match only this folder, not a sibling such as C:\out2 for
        ' C:\out.
        If Not strTargetDirectory.EndsWith("\") Then
            strTargetDirectory += "\"
        End If

        Try
            ' Resolved once so every entry is compared against the same absolute base.
            Dim strBaseFull As String = Path.GetFullPath(strTargetDirectory)
            zis = New ZipInputStream(File.OpenRead(zipFileName))
            If Not ((strExtractPassword Is Nothing) OrElse (strExtractPassword.Length = 0)) Then
                zis.Password = strExtractPassword
            End If

            ' Entries are read sequentially; after GetNextEntry, Read returns that entry's
            ' decompressed bytes until it returns 0.
            zen = zis.GetNextEntry
            Do Until zen Is Nothing
                ' Entries the library cannot decompress are skipped but still counted below.
                If zis.CanDecompressEntry Then

                    Dim strDirName As String
                    Dim strEntryName As String
                    Dim strFileName As String

                    strDirName = ""
                    strEntryName = zen.Name
                    ' An entry at the archive root has an empty directory part, so strDirName
                    ' becomes just a separator.
                    If createFolders And Not (strEntryName Is Nothing OrElse strEntryName.Length = 0) Then strDirName = Path.GetDirectoryName(strEntryName) + "\"
                    strFileName = Path.GetFileName(strEntryName)

                    ' Both the folder and the file path are resolved with GetFullPath and must
                    ' start with the base; an entry named ..\x.txt under base C:\out\ resolves to
                    ' C:\x.txt and is skipped without error.
                    If IsInsideFolder(strBaseFull, strTargetDirectory & strDirName) AndAlso IsInsideFolder(strBaseFull, strTargetDirectory & strDirName & strFileName) Then
                        Directory.CreateDirectory(strTargetDirectory & strDirName)
                        ' Folder entries have an empty file name, so they only create the
                        ' directory; a file is written when it is absent, or when it exists and
                        ' overWrite is set.
                        If Not (strFileName Is Nothing OrElse strFileName.Length = 0) AndAlso ((File.Exists(strTargetDirectory & strDirName & strFileName) And overWrite) Or (Not File.Exists(strTargetDirectory & strDirName & strFileName))) Then
                            Dim strmStreamWriter As FileStream = File.Create(strTargetDirectory & strDirName & strFileName)
                            Dim nSize As Integer = 2048
                            Dim data As Byte() = New Byte(2048) {}

                            Try
                                While True
                                    nSize = zis.Read(data, 0, data.Length)
                                    If nSize > 0 Then
                                        strmStreamWriter.Write(data, 0, nSize)
                                        ' Counts decompressed bytes actually written, which
                                        ' becomes the extracted total in the report.
                                        nTotalSize += nSize
                                    Else
                                        Exit While
                                    End If
                                End While
                            Finally
                                ' Closes each output file even if reading the entry throws, before
                                ' the exception leaves the loop.
                                strmStreamWriter.Close()
                            End Try
                        End If
                    End If
                End If

                zen = zis.GetNextEntry
                ' Incremented once per entry read, including skipped and folder entries.
                nFileCount += 1
            Loop
        Catch excError As Exception
            Throw excError
        Finally
            If Not zis Is Nothing Then zis.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Case-insensitive ordinal prefix test on the fully resolved candidate path, matching how
    ''' Windows treats path case.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal strBaseFull As String, ByVal strCandidate As String) As Boolean
        Return Path.GetFullPath(strCandidate).StartsWith(strBaseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Writes one file into a new archive as a single entry with a fixed name, copying it in
    ''' blocks; the buffer holds nBlockSize + 1 bytes because a VB array bound is the last index,
    ''' and a missing source returns without creating anything.
    ''' </summary>
    Private Shared Sub ZipFile(ByVal strFileToZip As String, ByVal strZippedFile As String, ByVal nCompressionLevel As Integer, ByVal nBlockSize As Integer)
        If Not (File.Exists(strFileToZip)) Then
            Exit Sub
        End If

        Dim strmStreamWriter As FileStream = New FileStream(strFileToZip, FileMode.Open, FileAccess.ReadWrite)
        Dim strmZipOutputStream As ZipOutputStream = New ZipOutputStream(File.Create(strZippedFile))
        Dim objZipEntry As ZipEntry = New ZipEntry("ZippedFile")
        strmZipOutputStream.PutNextEntry(objZipEntry)
        strmZipOutputStream.SetLevel(nCompressionLevel)
        Dim abyBuffer(nBlockSize) As Byte
        Dim nSize As Integer = strmStreamWriter.Read(abyBuffer, 0, abyBuffer.Length)
        strmZipOutputStream.Write(abyBuffer, 0, nSize)

        Try
            ' The first block is read before the loop, so the loop runs until the running byte
            ' count reaches the file length.
            While nSize < strmStreamWriter.Length
                Dim nSizeRead As Integer = strmStreamWriter.Read(abyBuffer, 0, abyBuffer.Length)
                strmZipOutputStream.Write(abyBuffer, 0, nSizeRead)
                nSize += nSizeRead
            End While
        Catch excError As Exception
            Throw excError
        End Try

        strmZipOutputStream.Finish()
        strmZipOutputStream.Close()
        strmStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Adds every file in strFolder to the open archive stream, then recurses into each subfolder,
    ''' adding to the file, folder and size counters as it goes.
    ''' </summary>
    Private Sub ZipFiles(ByVal strFolder As String)
        Dim strFile As String
        Dim abyBuffer As Byte()
        Dim arrFilenames As String() = Directory.GetFiles(strFolder)

        For Each strFile In arrFilenames
            ' Skips the archive itself when it is being written inside the source folder, compared
            ' case-insensitively.
            If strFile.ToLower <> strZipFilePath.ToLower Then
                nFileCount += 1
                nLength = strFile.Length - nOffset
                strPath = strFile.Substring(nOffset, nLength)
                Try
                    If File.Exists(strFile) Then
                        strmFile = File.OpenRead(strFile)
                        nTotalSize += strmFile.Length
                        ' The whole file is loaded into memory; an upper bound of Length - 1 gives
                        ' exactly Length bytes, and an empty file gives a zero-length array.
                        ReDim abyBuffer(strmFile.Length - 1)
                        strmFile.Read(abyBuffer, 0, abyBuffer.Length)
                        objZipEntry = New ZipEntry(strPath)
                        ' Entries are stamped with the time of compression, not the file's own
                        ' modified time.
                        objZipEntry.DateTime = DateTime.Now
                        objZipEntry.Size = strmFile.Length
                        strmFile.Close()
                        ' Size and CRC are set on the entry from the full buffer before
                        ' PutNextEntry, so the header carries them ahead of the data.
                        objCrc32.Reset()
                        objCrc32.Update(abyBuffer)
                        objZipEntry.Crc = objCrc32.Value
                        strmZipOutputStream.PutNextEntry(objZipEntry)
                        strmZipOutputStream.Write(abyBuffer, 0, abyBuffer.Length)
                    End If
                Catch excError As Exception
                    Throw excError
                End Try
            End If
        Next

        Dim strFolderName As String
        ' Each subfolder is counted and then processed recursively, so recursion depth follows
        ' folder nesting.
        For Each strFolderName In Directory.GetDirectories(strFolder)
            nFolderCount += 1
            ZipFiles(strFolderName)
        Next
    End Sub

End Class
