'-- SiteFixture --
' 在 src/ 的副本上用 start.sh 启动网站 (新的数据库, 自己的端口), 测试结束时停止
'-- --
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly Site As String
    Public ReadOnly BaseUrl As String
    Private ReadOnly Server As Process

    Public Sub New()
        ' Walks up from the test binaries until a folder holds start.sh. TrimEnd makes
        ' GetDirectoryName drop the last folder rather than only the trailing slash.
        Dim root As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        ' A GUID-named temporary copy keeps separate runs from sharing files or a database.
        Site = Path.Combine(Path.GetTempPath(), "guestbook-" & Guid.NewGuid.ToString("N"))
        CopySite(Path.Combine(root, "src"), Site)

        ' Port 0 lets the system choose a free port. The listener is stopped so that the server
        ' can bind that port itself.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseUrl = "http://127.0.0.1:" & port & "/"

        ' start.sh receives the site path as its argument and the port through the PORT
        ' environment variable.
        Dim info As New ProcessStartInfo("bash", {Path.Combine(root, "start.sh"), Site})
        info.Environment("PORT") = port.ToString
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Server = Process.Start(info)
        ' Output handlers run on other threads, hence the concurrent queue; the collected lines
        ' are used only in the failure message.
        Dim output As New Concurrent.ConcurrentQueue(Of String)
        AddHandler Server.OutputDataReceived, Sub(s, e) output.Enqueue(e.Data)
        AddHandler Server.ErrorDataReceived, Sub(s, e) output.Enqueue(e.Data)
        Server.BeginOutputReadLine()
        Server.BeginErrorReadLine()

        ' Polls Default.aspx every 500 ms until it succeeds. If the script exits or five minutes
        ' pass, Dispose stops it and deletes the copy before the collected output is thrown.
        ' Connection failures arrive as AggregateException from Result and are ignored.
        Dim client As New HttpClient
        Dim deadline As Date = Now.AddMinutes(5)
        Do
            If Server.HasExited OrElse Now > deadline Then
                Dispose()
                Throw New Exception("start.sh did not serve the site:" & vbLf & String.Join(vbLf, output))
            End If
            Try
                If client.GetAsync(BaseUrl & "Default.aspx").Result.IsSuccessStatusCode Then Exit Do
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    Private Shared Sub CopySite(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each file As String In Directory.GetFiles(source)
            ' Any file whose name starts with GuestBook.db, including SQLite's -wal and -shm side
            ' files, is left out so the site starts with a new database.
            If Not Path.GetFileName(file).StartsWith("GuestBook.db") Then IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each folder As String In Directory.GetDirectories(source)
            ' bin and obj folders are skipped at every depth of the recursion.
            If Path.GetFileName(folder) <> "bin" AndAlso Path.GetFileName(folder) <> "obj" Then CopySite(folder, Path.Combine(target, Path.GetFileName(folder)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends a plain kill signal to the script first. If it has not exited after 20 seconds,
        ' Kill(True) ends its whole process tree, and then the copied site is deleted.
        If Not Server.HasExited Then
            Process.Start("kill", Server.Id.ToString).WaitForExit()
            If Not Server.WaitForExit(20000) Then Server.Kill(True)
        End If
        Directory.Delete(Site, True)
    End Sub

End Class

'-- Browser --
' 保存 Cookie 的客户端, 像浏览器一样访问网站
'-- --
Public Class Browser

    Private ReadOnly Client As HttpClient

    Public Sub New(ByVal baseUrl As String)
        ' The cookie container keeps the ASP.NET session between requests, and BaseAddress lets
        ' callers pass relative URLs.
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(baseUrl)}
    End Sub

    Public Function GetText(ByVal url As String) As String
        ' Blocks on Result, and a non-success status throws instead of returning the error page.
        Dim answer As HttpResponseMessage = Client.GetAsync(url).Result
        answer.EnsureSuccessStatusCode()
        Return answer.Content.ReadAsStringAsync().Result
    End Function

    ' fields: 名称, 值, 名称, 值 ...
    Public Function Post(ByVal url As String, ByVal ParamArray fields() As String) As String
        Dim form As New List(Of KeyValuePair(Of String, String))
        ' Fields are taken as name-value pairs, so callers pass an even number of strings.
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Dim answer As HttpResponseMessage = Client.PostAsync(url, New FormUrlEncodedContent(form)).Result
        answer.EnsureSuccessStatusCode()
        Return answer.Content.ReadAsStringAsync().Result
    End Function

    Public Function Login(Optional ByVal name As String = "demoadmin", Optional ByVal password As String = "123456") As String
        ' The defaults are the built-in administrator account. The response body is returned so
        ' tests can compare it with the success or failure text.
        Return Post("DataSql.aspx?action=Login", "UserName", name, "Password", password)
    End Function

    '-- Sign --
    ' 签写一条留言, 主题唯一, 返回主题
    '-- --
    Public Function Sign(Optional ByVal guest As String = "测试者", Optional ByVal content As String = "内容 ") As String
        ' Ten hex characters of a GUID give a title unique enough for tests sharing the site. The
        ' title is also appended to the content, so the content cell ends with it.
        Dim title As String = "主题" & Guid.NewGuid.ToString("N").Substring(0, 10)
        Post("DataSql.aspx?action=New", "Guest", guest, "Title", title, "Email", "a@b.cn", "HomePage", "www.a.com", "Face", "3", "Content", content & title)
        Return title
    End Function

End Class
