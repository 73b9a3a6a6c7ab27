''' <summary>
''' Runs basGlobals' temp folder and HTTP helpers against the real temp folder and against
''' TestServer. TestServer takes a port that was free a moment before, by binding a TcpListener to
''' port 0 and releasing it. It then serves that URL from a background loop that answers every
''' request with the same status and body and records the last body, the Authorization header and a
''' count. A count of one after both calls shows that the PUT never reached the server, while the
''' lowercase get still got the 500 answer's body back as its response. The folder test deletes the
''' Veldebex folder first, so that CreateNotificationsInTempFolders has to create it.
''' </summary>
Public Class basGlobalsTests

    ''' <summary>
    ''' An HTTP server on 127.0.0.1 that answers every request with one status and body, and keeps
    ''' what the last request sent.
    ''' </summary>
    Private Class TestServer
        Implements IDisposable

        Private listener As New Net.HttpListener
        Public Url As Uri
        Public Requests As Integer
        Public Body As String
        Public Authorization As String

        Public Sub New(intStatus As Integer, strAnswer As String)
            Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            probe.Start()
            Url = New Uri("http://127.0.0.1:" & DirectCast(probe.LocalEndpoint, Net.IPEndPoint).Port & "/")
            probe.Stop()
            listener.Prefixes.Add(Url.ToString())
            listener.Start()
            Threading.Tasks.Task.Run(
                Sub()
                    Do
                        Dim context As Net.HttpListenerContext = listener.GetContext()
                        Body = New IO.StreamReader(context.Request.InputStream).ReadToEnd()
                        Authorization = context.Request.Headers("Authorization")
                        Requests += 1
                        context.Response.StatusCode = intStatus
                        Dim answer As Byte() = Text.Encoding.UTF8.GetBytes(strAnswer)
                        context.Response.OutputStream.Write(answer, 0, answer.Length)
                        context.Response.Close()
                    Loop
                End Sub)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Close()
        End Sub
    End Class

    Private Function Read(response As Object) As String
        Return New IO.StreamReader(CType(response, IO.Stream)).ReadToEnd()
    End Function

    <Fact>
    Public Sub TempFolderAndNotificationsFolder()
        Dim strTemp As String = IO.Path.GetTempPath()
        If IO.Directory.Exists(strTemp & "Veldebex") Then IO.Directory.Delete(strTemp & "Veldebex", True)

        Assert.Equal(strTemp, GetTempFolder())
        Dim strFolder As String = CreateNotificationsInTempFolders()
        Assert.Equal(strTemp & "Veldebex\EmailCaddie\Notifications", strFolder)
        Assert.True(IO.Directory.Exists(strTemp & "Veldebex/EmailCaddie/Notifications"))
        Assert.True(FolderExists(strFolder))
    End Sub

    <Fact>
    Public Sub PostSendsBodyAndCredentialsAndHandsBackAnswer()
        SetProfile("bob@example.com", "secret")
        Using server As New TestServer(200, "answer")
            Dim response As Object = Nothing

            Assert.True(SendRequestAndRetrieveResponse(server.Url, "POST", Text.Encoding.UTF8.GetBytes("{""a"":""1""}"), response))
            Assert.Equal("answer", Read(response))
            Assert.Equal("{""a"":""1""}", server.Body)
            Assert.Equal("Basic " & Convert.ToBase64String(Text.Encoding.Default.GetBytes("bob@example.com:secret")), server.Authorization)
        End Using
    End Sub

    <Fact>
    Public Sub OtherMethodSendsNothingAndErrorStatusHandsBackBody()
        Using server As New TestServer(500, "broken")
            Dim response As Object = Nothing

            Assert.False(SendRequestAndRetrieveResponse(server.Url, "PUT", Text.Encoding.UTF8.GetBytes("x"), response))
            Assert.Null(response)
            Assert.True(SendRequestAndRetrieveResponse(server.Url, "get", Nothing, response))
            Assert.Equal("broken", Read(response))
            Assert.Equal(1, server.Requests)
        End Using
    End Sub

End Class
