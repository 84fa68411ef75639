Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>Starts the site with start.sh on a port of its own and drives menu.aspx over HTTP as a browser does.
''' The tests' input lives in src/_tests/, removed at the end.</summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' The port is passed to start.sh and used to build url, so both must agree.
    ''' </summary>
    Private Const Port As Integer = 8190
    Private ReadOnly url As String = $"http://127.0.0.1:{Port}/menu.aspx"
    ''' <summary>
    ''' Each request may wait up to two minutes, since a single post can compress or extract files.
    ''' </summary>
    Private ReadOnly client As New HttpClient With {.Timeout = TimeSpan.FromMinutes(2)}
    Private ReadOnly server As Process
    Public ReadOnly WorkDir As String

    Public Sub New()
        Dim root = AppContext.BaseDirectory
        ' Walks up from the test binaries' folder to the first one holding start.sh. TrimEnd drops
        ' the trailing slash so GetDirectoryName returns the parent rather than the same folder.
        Do Until File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        WorkDir = Path.Combine(root, "src", "_tests")
        ' Leftovers from an earlier run are removed so every run starts with an empty WorkDir.
        If Directory.Exists(WorkDir) Then Directory.Delete(WorkDir, True)
        Directory.CreateDirectory(WorkDir)
        server = Process.Start("bash", {Path.Combine(root, "start.sh"), Port.ToString()})
        ' Polls up to 360 times with 500 ms pauses, about three minutes, and returns on the first
        ' successful response.
        For i = 1 To 360
            Try
                ' Blocking on .Result wraps connection failures in AggregateException, which is
                ' ignored while the server is still starting.
                If client.GetAsync(url).Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            If server.HasExited Then Exit For
            Threading.Thread.Sleep(500)
        Next
        ' A constructor that throws never yields an object to dispose, so the process and folder
        ' are cleaned up here.
        Dispose()
        Throw New InvalidOperationException("the site did not start")
    End Sub

    Public Function Open() As String
        Return Read(client.GetAsync(url).Result)
    End Function

    ''' <summary>Posts the page back with its hidden fields and the given name/value pairs.</summary>
    Public Function Post(page As String, ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        ' Gathers every hidden input whose attributes come in exactly this order. Values are
        ' HTML-decoded because the page encodes them, while the form must send them raw.
        For Each m As Match In Regex.Matches(page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For i = 0 To fields.Length - 1 Step 2
            ' Given fields override hidden ones of the same name; they must come in name/value
            ' pairs.
            form(fields(i)) = fields(i + 1)
        Next
        Return Read(client.PostAsync(url, New FormUrlEncodedContent(form)).Result)
    End Function

    Private Shared Function Read(response As HttpResponseMessage) As String
        response.EnsureSuccessStatusCode()
        ' The body is always decoded as UTF-8, whatever charset the response declares.
        Return Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The bash process gets kill's default signal, then up to 20 seconds to exit before the
        ' work folder is deleted.
        If Not server.HasExited Then Process.Start("kill", server.Id.ToString()).WaitForExit()
        server.WaitForExit(20000)
        Directory.Delete(WorkDir, True)
    End Sub
End Class
