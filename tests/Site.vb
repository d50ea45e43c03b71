''' <summary>
''' A copy of the built site in a folder of its own, with its own web.config and database, served
''' by the README's start script on a free loopback port until disposed.
''' </summary>
Public Class Site
    Implements IDisposable

    Public Shared ReadOnly RepoRoot As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Client As HttpClient
    Private ReadOnly server As Process

    ''' <summary>
    ''' settings replace, add or (with Nothing) remove web.config appSettings; insert, when given, fills
    ''' the database before the start; registryPath, when given, is Mono's registry for the site's
    ''' process (MONO_REGISTRY_PATH).
    ''' </summary>
    Public Sub New(settings As Dictionary(Of String, String), Optional insert As String = Nothing, Optional registryPath As String = Nothing)
        CopyFolder(Path.Combine(RepoRoot, "src"), Folder)
        Dim config = XDocument.Load(WebConfig)
        Dim appSettings = config.Root.Element("appSettings")
        For Each setting In settings
            appSettings.Elements("add").Where(Function(a) a.@key = setting.Key).Remove()
            If setting.Value IsNot Nothing Then appSettings.Add(New XElement("add", New XAttribute("key", setting.Key), New XAttribute("value", setting.Value)))
        Next
        config.Save(WebConfig)
        If insert IsNot Nothing Then
            Run("sqlite3", "-cmd", ".read " & Path.Combine(Folder, "App_Data", "SystemSettings.sql"), Path.Combine(Folder, "App_Data", "Setup.db"), insert)
        End If

        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim start As New ProcessStartInfo(Path.Combine(RepoRoot, "start"))
        start.ArgumentList.Add(port.ToString())
        start.ArgumentList.Add(Folder)
        start.RedirectStandardOutput = True
        If registryPath IsNot Nothing Then start.Environment("MONO_REGISTRY_PATH") = registryPath
        server = Process.Start(start)

        Client = New HttpClient(New HttpClientHandler() With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})
        Client.BaseAddress = New Uri("http://127.0.0.1:" & port)
        Dim deadline = DateTime.Now.AddSeconds(60)
        Do
            Threading.Thread.Sleep(500)
            Try
                If Client.GetAsync("/").Result.StatusCode = HttpStatusCode.OK Then Exit Do
            Catch ex As AggregateException
            End Try
        Loop Until DateTime.Now > deadline
    End Sub

    Public ReadOnly Property WebConfig As String
        Get
            Return Path.Combine(Folder, "web.config")
        End Get
    End Property

    Public Function [Get](url As String) As HttpResponseMessage
        Return Client.GetAsync(url).Result
    End Function

    ''' <summary>
    ''' Posts the form of a page back: its hidden fields, with the given fields on top.
    ''' </summary>
    Public Function PostBack(url As String, page As String, ParamArray fields() As String) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String)
        For Each field As Match In Regex.Matches(page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]+"" value=""([^""]*)""")
            form(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
        Next
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Client.PostAsync(url, New FormUrlEncodedContent(form)).Result
    End Function

    Public Shared Sub Run(command As String, ParamArray arguments() As String)
        Dim info As New ProcessStartInfo(command)
        For Each argument In arguments
            info.ArgumentList.Add(argument)
        Next
        Process.Start(info).WaitForExit()
    End Sub

    Private Shared Sub CopyFolder(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each file In Directory.GetFiles(source)
            If Not file.EndsWith(".db") Then IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each subfolder In Directory.GetDirectories(source)
            If Path.GetFileName(subfolder) <> "obj" Then CopyFolder(subfolder, Path.Combine(target, Path.GetFileName(subfolder)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("kill", server.Id.ToString())
        server.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
