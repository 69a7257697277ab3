''' <summary>
''' A copy of src/ with its own appSettings, served by start.sh on free ports until disposed.
''' </summary>
Public Class Site
    Implements IDisposable

    Private ReadOnly root As String = Directory.CreateTempSubdirectory("site").FullName
    Private ReadOnly server As Process
    Public ReadOnly Address As Uri

    Public Sub New(ByVal pageTitle As String, ByVal customLogoFileName As String)
        Dim repo As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
        Dim src As String = Path.Combine(repo, "src")
        For Each file As String In Directory.GetFiles(src, "*", SearchOption.AllDirectories)
            Dim copy As String = Path.Combine(root, Path.GetRelativePath(src, file))
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            IO.File.Copy(file, copy)
        Next
        ' A Nothing setting is left out of web.config.
        Dim settings As XElement = <appSettings/>
        If pageTitle IsNot Nothing Then settings.Add(<add key="PageTitle" value=<%= pageTitle %>/>)
        If customLogoFileName IsNot Nothing Then settings.Add(<add key="CustomLogoFileName" value=<%= customLogoFileName %>/>)
        Dim config As XElement = <configuration><%= settings %></configuration>
        config.Save(Path.Combine(root, "web.config"))

        Dim port As Integer = FreePort()
        Dim start As New ProcessStartInfo(Path.Combine(repo, "start.sh"))
        start.Environment("SITE_ROOT") = root
        start.Environment("PORT") = port.ToString()
        start.Environment("FASTCGI_PORT") = FreePort().ToString()
        server = Process.Start(start)
        Address = New Uri($"http://127.0.0.1:{port}/help/browserextensionmanual/Default.aspx")

        ' Mono loads the application on its first request, which takes a few seconds.
        Dim deadline As Date = Date.Now.AddSeconds(60)
        Using client As New HttpClient()
            Do
                Try
                    If client.GetAsync(Address).Result.StatusCode = HttpStatusCode.OK Then Return
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(500)
            Loop While Date.Now < deadline
        End Using
        Dispose()
        Throw New TimeoutException("The site did not answer at " & Address.ToString())
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", server.Id.ToString()).WaitForExit()
        server.WaitForExit()
        Directory.Delete(root, True)
    End Sub

End Class

''' <summary>
''' The two sites that the tests share: one with a title to encode and no CustomLogoFileName
''' setting, and one with a custom logo.
''' </summary>
Public Class Sites
    Implements IDisposable

    Public ReadOnly DefaultLogo As New Site("User & Admin Manual", Nothing)
    Public ReadOnly CustomLogo As New Site("Manual", "custom.png")

    Public Sub Dispose() Implements IDisposable.Dispose
        DefaultLogo.Dispose()
        CustomLogo.Dispose()
    End Sub

End Class
