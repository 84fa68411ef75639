Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>The page's jobs, through the running site as a user drives them.</summary>
Public Class PageTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' The zip panel's prompt; it is checked both on first open and after returning to the zip tab,
    ''' because the zip panel is the one the page starts on.
    ''' </summary>
    Private Const ZipPrompt As String = "输入你要压缩的文件夹然后点击上面的[ 压 缩 ]按钮"
    ''' <summary>
    ''' IClassFixture gives every test in this class the same running site and WorkDir, so each test
    ''' works in a case folder with its own name.
    ''' </summary>
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub OpeningThePageShowsTheZipPanelWithItsPrompt()
        Dim page = site.Open()
        Assert.Contains(ZipPrompt, page)
        Assert.Contains("id=""panelZip""", page)
        Assert.DoesNotContain("id=""panelUnzip""", page)
    End Sub

    <Fact>
    Public Sub EachTabShowsItsPanel()
        ' A tab switch is a postback with __EVENTTARGET set to the tab button's id; the hidden
        ' fields from the previous page travel with it.
        Dim page = site.Post(site.Open(), "__EVENTTARGET", "btnPanelUnzip")
        Assert.Contains("输入你要解压的压缩文件路径然后按上面的[ 解 压 ]按钮", page)
        Assert.Contains("id=""panelUnzip""", page)
        Assert.DoesNotContain("id=""panelZip""", page)
        ' The active tab is recognised by its inline background colour; the pattern allows other
        ' attributes between the id and the style.
        Assert.Matches("id=""btnPanelUnzip""[^>]*background-color:Blue", page)
        page = site.Post(page, "__EVENTTARGET", "btnPanelAbout")
        Assert.Contains(">AspxZip</span>", page)
        Assert.Contains("<a id=""hlSite"" href=""http://blog.example/zipauthor"">blog.example/zipauthor</a>", page)
        Assert.Contains("<a id=""hldotNez"" href=""http://blog.example/zipauthor"">blog.example/zipauthor</a>", page)
        Assert.DoesNotContain("id=""panelUnzip""", page)
        ' Posting from the about page back to the zip tab checks that the round trip ends on the
        ' starting panel.
        page = site.Post(page, "__EVENTTARGET", "btnPanelZip")
        Assert.Contains(ZipPrompt, page)
    End Sub

    <Fact>
    Public Sub ExtractingRestoresFilesInTheirFolders()
        Dim dir = NewCase("extract")
        ' MakeZip takes path/content pairs, so this archive holds two text files, one of them in a
        ' subfolder.
        MakeZip(Path.Combine(dir, "in.zip"), "a.txt", "hello", "sub/b.txt", "world")
        Dim page = Extract("_tests/extract/in.zip", "_tests/extract/out")
        Assert.Contains("解压操作完成", page)
        ' The expected text copies the page's exact spacing, with two spaces before the unit.
        Assert.Contains("文件数量：2  个", page)
        Assert.Equal("hello", File.ReadAllText(Path.Combine(dir, "out", "a.txt")))
        Assert.Equal("world", File.ReadAllText(Path.Combine(dir, "out", "sub", "b.txt")))
    End Sub

    <Fact>
    Public Sub ExtractRefusesAMissingArchiveAnExistingFolderAndEntriesOutsideIt()
        Dim dir = NewCase("unzipmistakes")
        ' The first entry's "../" would resolve outside the extract folder; only "ok.txt" may be
        ' written.
        MakeZip(Path.Combine(dir, "in.zip"), "../x.txt", "outside", "ok.txt", "inside")
        Assert.Contains("错误：指定的压缩文件不存在", Extract("_tests/unzipmistakes/none.zip", "_tests/unzipmistakes/out"))
        ' A missing archive must not leave an empty output folder behind.
        Assert.False(Directory.Exists(Path.Combine(dir, "out")))
        Directory.CreateDirectory(Path.Combine(dir, "there"))
        Assert.Contains("警告！该文件夹已经存在", Extract("_tests/unzipmistakes/in.zip", "_tests/unzipmistakes/there"))
        ' Without overwrite, the existing folder is left untouched.
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(dir, "there")))
        Assert.Contains("解压操作完成", Extract("_tests/unzipmistakes/in.zip", "_tests/unzipmistakes/there", overwrite:=True))
        Assert.Equal("inside", File.ReadAllText(Path.Combine(dir, "there", "ok.txt")))
        ' From "there", "../x.txt" would land directly in dir, so finding in.zip as dir's only
        ' file proves that entry was not written.
        Assert.Equal({Path.Combine(dir, "in.zip")}, Directory.GetFiles(dir))
    End Sub

    <Fact>
    Public Sub CompressingPacksTheFolderAndReportsItsCounts()
        Dim dir = NewFolder("zip")
        ' The page is given paths under "_tests", the folder Site creates as WorkDir inside the
        ' site's src folder.
        Dim page = Compress("_tests/zip/src", "_tests/zip/out.zip")
        Dim zipPath = Path.Combine(dir, "out.zip")
        ' NewFolder makes two files and one subfolder; src itself is not counted.
        Assert.Contains("文件数：2 个<br>文件夹数：1 个", page)
        ' The expected size is the archive length over 1024, rounded by CInt (halves to even). For
        ' example, 20,300 bytes gives 19.82 and then 20 KB. The 20,000 incompressible bytes keep
        ' the result above 0, which the next line checks.
        Assert.Contains($"生成压缩文件大小：{CInt(New FileInfo(zipPath).Length / 1024)} KB", page)
        Assert.DoesNotContain("生成压缩文件大小：0 KB", page)
        Using archive = ZipFile.OpenRead(zipPath)
            ' Entry names keep the folder name as a prefix and use forward slashes. Sorting
            ' removes any dependence on entry order, and the list has no entry for the sub folder
            ' itself.
            Assert.Equal({"src/a.txt", "src/sub/b.bin"}, archive.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n))
        End Using
        ' Extracting with the framework's own reader checks that the archive is a standard zip and
        ' that the bytes survive the round trip.
        ZipFile.ExtractToDirectory(zipPath, Path.Combine(dir, "check"))
        AssertSameFiles(Path.Combine(dir, "src"), Path.Combine(dir, "check", "src"))
    End Sub

    <Fact>
    Public Sub CompressingWithNoArchivePathWritesItBesideTheFolder()
        Dim dir = NewFolder("beside")
        ' With an empty archive path, the page names the archive after the folder and puts it
        ' beside it.
        Assert.Contains("压缩操作成功完成", Compress("_tests/beside/src", ""))
        Assert.True(File.Exists(Path.Combine(dir, "src.zip")))
    End Sub

    <Fact>
    Public Sub APasswordedArchiveExtractsOnlyWithItsPassword()
        Dim dir = NewFolder("password")
        ' Compress puts the same password into both the password and confirmation fields.
        Assert.Contains("压缩操作成功完成", Compress("_tests/password/src", "_tests/password/pw.zip", "secret"))
        Assert.Contains("解压操作完成", Extract("_tests/password/pw.zip", "_tests/password/right", "secret"))
        AssertSameFiles(Path.Combine(dir, "src"), Path.Combine(dir, "right", "src"))
        ' A wrong password must produce the error report rather than the completion message.
        Assert.Contains("解压过程中有错误发生", Extract("_tests/password/pw.zip", "_tests/password/wrong", "other"))
    End Sub

    <Fact>
    Public Sub CompressRefusesAMissingFolderAndAnExistingArchiveUnlessOverwriting()
        Dim dir = NewFolder("zipmistakes")
        Assert.Contains("错误：制定的文件夹不存在", Compress("_tests/zipmistakes/none", ""))
        Dim zipPath = Path.Combine(dir, "old.zip")
        File.WriteAllText(zipPath, "old")
        Assert.Contains("错误：指定的文件已经存在", Compress("_tests/zipmistakes/src", "_tests/zipmistakes/old.zip"))
        ' Being refused, the compress leaves the existing file's content as it was.
        Assert.Equal("old", File.ReadAllText(zipPath))
        Assert.Contains("压缩操作成功完成", Compress("_tests/zipmistakes/src", "_tests/zipmistakes/old.zip", overwrite:=True))
        Using archive = ZipFile.OpenRead(zipPath)
            ' With overwrite, the old text file is replaced by a real archive of the two source
            ' files.
            Assert.Equal(2, archive.Entries.Count)
        End Using
    End Sub

    Private Function Compress(folder As String, zippedAs As String, Optional password As String = "", Optional overwrite As Boolean = False) As String
        ' Names and values alternate, as Site.Post expects. The button's caption is posted under
        ' its name because Web Forms raises a button's click only when that button's name is in
        ' the form.
        Dim fields As New List(Of String) From {"txtSrcDir", folder, "txtZippedAs", zippedAs, "txtPassword", password, "txtCfmPassword", password, "lstCmprLevel", "6", "btnZipFiles", "压 缩"}
        ' A checked box posts "on"; leaving the pair out means unchecked.
        If overwrite Then fields.AddRange({"chkZipOverwrite", "on"})
        Return site.Post(site.Open(), fields.ToArray())
    End Function

    Private Function Extract(archive As String, folder As String, Optional password As String = "", Optional overwrite As Boolean = False) As String
        Dim fields As New List(Of String) From {"txtArchivePath", archive, "txtExtractDir", folder, "txtExtractPassword", password, "btnUnzip", "解 压"}
        If overwrite Then fields.AddRange({"chkUnzipOverwrite", "on"})
        ' The unzip controls appear only once that tab is shown, since the opened page has no
        ' panelUnzip. The form is therefore posted from the page returned by the tab switch,
        ' carrying its hidden fields.
        Return site.Post(site.Post(site.Open(), "__EVENTTARGET", "btnPanelUnzip"), fields.ToArray())
    End Function

    Private Function NewCase(name As String) As String
        ' Returns the full path; CreateDirectory also succeeds when the folder already exists.
        Return Directory.CreateDirectory(Path.Combine(site.WorkDir, name)).FullName
    End Function

    ''' <summary>A case folder holding src/ with a text file and, in src/sub/, 20,000 bytes that do not compress.</summary>
    Private Function NewFolder(name As String) As String
        Dim dir = NewCase(name)
        Directory.CreateDirectory(Path.Combine(dir, "src", "sub"))
        File.WriteAllText(Path.Combine(dir, "src", "a.txt"), "hello")
        Dim data(19999) As Byte
        ' A fixed seed makes the bytes the same on every run, so size results repeat.
        Call New Random(1).NextBytes(data)
        File.WriteAllBytes(Path.Combine(dir, "src", "sub", "b.bin"), data)
        Return dir
    End Function

    Private Shared Sub MakeZip(zipPath As String, ParamArray entries() As String)
        Using archive = ZipFile.Open(zipPath, ZipArchiveMode.Create)
            For i = 0 To entries.Length - 1 Step 2
                ' CreateEntry keeps the given name as is, which is how MakeZip can store an entry
                ' such as "../x.txt".
                Using writer As New StreamWriter(archive.CreateEntry(entries(i)).Open())
                    writer.Write(entries(i + 1))
                End Using
            Next
        End Using
    End Sub

    Private Shared Sub AssertSameFiles(expected As String, actual As String)
        ' Only the two files NewFolder writes are compared; any extra files under actual go
        ' unchecked.
        For Each name In {"a.txt", Path.Combine("sub", "b.bin")}
            Assert.Equal(File.ReadAllBytes(Path.Combine(expected, name)), File.ReadAllBytes(Path.Combine(actual, name)))
        Next
    End Sub
End Class
