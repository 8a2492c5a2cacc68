''' <summary>
''' Works the Server and Client classes directly over loopback, without Form1. StartServer records
''' each server event as its status and message and hands it to a per-test handler. That handler
''' steers the exchange by calling SendFile, ReceiveFile or Response on the same connection handle.
''' Tests cover a full send, receive and response round, raw headers with a bad check digit or short
''' body, and an oversized response. They also cover a file name leaving the client's folder and the
''' client's refusals, host-name failure and abort.
''' </summary>
Public Class ServerClientTests

    Private Shared ReadOnly Tab As String = vbTab

    ''' <summary>A started Server on 127.0.0.1 whose events are kept and handed to pobjHandler.</summary>
    Private Shared Function StartServer(pintPort As Integer, pobjEvents As Concurrent.ConcurrentQueue(Of String), pobjHandler As Action(Of Server, Object, Server.EVENT_STATUS, String)) As Server
        ' Returns only after msg009 is seen, so a test can send requests at once.
        Dim lobjServer As New Server("")
        AddHandler lobjServer.ServerEvent,
            Sub(pobjHandle, pintStatus, pstrIp, pstrKey, pstrRequest, pstrTag, pstrMessage)
                ' Each event is kept as its status name, a colon and the message, e.g.
                ' mServer_Stop: followed by msg012 as checked below.
                pobjEvents.Enqueue(pintStatus.ToString() & ":" & pstrMessage)
                pobjHandler(lobjServer, pobjHandle, pintStatus, pstrRequest)
            End Sub
        Dim lstrError As String = ""
        Assert.True(lobjServer.StartServer("", "127.0.0.1", pintPort, lstrError), lstrError)
        Harness.WaitFor(Function() pobjEvents.Any(Function(e) e.Contains(My.Resources.msg009)))
        Return lobjServer
    End Function

    <Fact>
    Public Sub ServerAndClientExchangeFilesThenResponse()
        Dim lstrFolder As String = Harness.NewFolder()
        Dim lstrClient As String = Harness.NewFolder()
        Dim lintPort As Integer = Harness.FreePort()
        Dim lobjEvents As New Concurrent.ConcurrentQueue(Of String)
        File.WriteAllText(lstrFolder & "out.txt", "to client")
        File.WriteAllText(lstrClient & "up.txt", "to server")
        Dim lobjServer = StartServer(lintPort, lobjEvents,
            Sub(s, pobjHandle, pintStatus, pstrRequest)
                ' Each step starts the next. The request sends out.txt as got.txt, a finished send
                ' asks the client for up.txt into in.txt, and a finished receive answers with the
                ' request code and 0.
                Select Case pintStatus
                    Case Server.EVENT_STATUS.mClient_Request
                        s.SendFile(pobjHandle, lstrFolder & "out.txt", "got.txt", "", "1")
                    Case Server.EVENT_STATUS.mClient_SendFileOK
                        s.ReceiveFile(pobjHandle, lstrFolder & "in.txt", "up.txt", "2")
                    Case Server.EVENT_STATUS.mClient_ReceiveFileOK
                        s.Response(pobjHandle, pstrRequest & Tab & "0" & Tab, "")
                End Select
            End Sub)
        Try
            Dim lstrError As String = ""
            ' A second start of a running server is refused with msg001.
            Assert.False(lobjServer.StartServer("", "127.0.0.1", lintPort, lstrError))
            Assert.Equal(My.Resources.msg001, lstrError)

            ' The handler answers any request code the same way, so 999 needs no meaning.
            Assert.Equal("999" & Tab & "0" & Tab, Harness.Send(lintPort, lstrClient, "999"))
            Assert.Equal("to client", File.ReadAllText(lstrClient & "got.txt"))
            Assert.Equal("to server", File.ReadAllText(lstrFolder & "in.txt"))
        Finally
            lobjServer.StopServer()
        End Try
        ' The test waits for the stop event before deleting the folders.
        Harness.WaitFor(Function() lobjEvents.Contains("mServer_Stop:" & My.Resources.msg012))
        Directory.Delete(lstrFolder, True)
        Directory.Delete(lstrClient, True)
    End Sub

    <Fact>
    Public Sub ServerRefusesWrongCheckDigitAndLongResponse()
        Dim lstrClient As String = Harness.NewFolder()
        Dim lintPort As Integer = Harness.FreePort()
        Dim lobjEvents As New Concurrent.ConcurrentQueue(Of String)
        Dim lobjServer = StartServer(lintPort, lobjEvents,
            Sub(s, pobjHandle, pintStatus, pstrRequest)
                ' A 1025-character response is rejected: the client gets msg506 and the server
                ' raises msg016.
                If pintStatus = Server.EVENT_STATUS.mClient_Request Then s.Response(pobjHandle, New String("a"c, 1025), "")
            End Sub)
        Try
            ' The check digit of 0000000004 is 4, not 5.
            Using lobjRaw As New Net.Sockets.TcpClient("127.0.0.1", lintPort)
                ' Ten digits, then the check digit of those ten, then five more digits and a
                ' four-byte body.
                Dim lbytHeader = Text.Encoding.ASCII.GetBytes("0000000004" & "5" & "00002" & "abcd")
                lobjRaw.GetStream().Write(lbytHeader, 0, lbytHeader.Length)
                ' The bad digit ends in mClient_Error carrying msg014, with no request raised.
                Harness.WaitFor(Function() lobjEvents.Any(Function(e) e.StartsWith("mClient_Error") AndAlso e.Contains(My.Resources.msg014)))
            End Using
            ' A right header whose body is too short to hold the client key.
            Using lobjRaw As New Net.Sockets.TcpClient("127.0.0.1", lintPort)
                Dim lbytHeader = Text.Encoding.ASCII.GetBytes("0000000004" & "4" & "00002" & "abcd")
                lobjRaw.GetStream().Write(lbytHeader, 0, lbytHeader.Length)
                ' Here the error message is exactly msg015.
                Harness.WaitFor(Function() lobjEvents.Any(Function(e) e = "mClient_Error:" & My.Resources.msg015))
            End Using

            Assert.Equal("error:" & My.Resources.msg506, Harness.Send(lintPort, lstrClient, "301"))
            Assert.Contains(lobjEvents, Function(e) e.StartsWith("mClient_Error") AndAlso e.Contains(My.Resources.msg016))
            ' Only the 301 request reached mClient_Request; neither raw connection got that far.
            Assert.Single(lobjEvents, Function(e) e.StartsWith("mClient_Request"))
        Finally
            lobjServer.StopServer()
            Directory.Delete(lstrClient, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClientRefusesFileNameLeavingItsFolder()
        Dim lstrFolder As String = Harness.NewFolder()
        Dim lstrClient As String = lstrFolder & "client" & Path.DirectorySeparatorChar
        Directory.CreateDirectory(lstrClient)
        File.WriteAllText(lstrFolder & "out.txt", "x")
        Dim lintPort As Integer = Harness.FreePort()
        Dim lobjServer = StartServer(lintPort, New Concurrent.ConcurrentQueue(Of String),
            Sub(s, pobjHandle, pintStatus, pstrRequest)
                ' The name given to the client climbs out of its folder, beside which out.txt
                ' lives.
                If pintStatus = Server.EVENT_STATUS.mClient_Request Then s.SendFile(pobjHandle, lstrFolder & "out.txt", "../evil.txt", "", "1")
            End Sub)
        Try
            ' The client refuses with msg516 and msg517 on two lines and writes nothing outside
            ' its folder.
            Assert.Equal("error:" & My.Resources.msg516 & vbCrLf & My.Resources.msg517, Harness.Send(lintPort, lstrClient, "301"))
            Assert.False(File.Exists(lstrFolder & "evil.txt"))
        Finally
            lobjServer.StopServer()
            Directory.Delete(lstrFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClientRefusesMissingFolderAndSecondRequestAndAborts()
        Dim lobjClient As New Client("")
        Dim lstrError As String = ""
        ' The folder does not exist, so the request is refused at once with msg502.
        Assert.False(lobjClient.StartRequest("127.0.0.1", 1, "HT01", "301", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), lstrError))
        Assert.Equal(My.Resources.msg502, lstrError)

        ' A listener that never answers keeps the request busy.
        Dim lobjSilent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        lobjSilent.Start()
        Dim lintPort As Integer = CType(lobjSilent.LocalEndpoint, Net.IPEndPoint).Port
        Dim lstrFolder As String = Harness.NewFolder()
        Dim lstrEvent As String = Nothing
        AddHandler lobjClient.ClientEvent, Sub(pintStatus, pstrResponse, pstrMessage)
                                               If pintStatus = Client.EVENT_STATUS.mError Then lstrEvent = pstrMessage
                                           End Sub
        Try
            ' A host name is no address: the request ends in an error, and the client is free again.
            Assert.True(lobjClient.StartRequest("localhost", lintPort, "HT01", "301", lstrFolder, lstrError))
            Harness.WaitFor(Function() lstrEvent IsNot Nothing)
            ' The message starts with msg512 and a line break, with more text after it.
            Assert.StartsWith(My.Resources.msg512 & vbCrLf, lstrEvent)
            lstrEvent = Nothing
            ' The client may take a moment to free itself after the error, so the start is retried
            ' until it is accepted; the silent listener then keeps it busy.
            Harness.WaitFor(Function() lobjClient.StartRequest("127.0.0.1", lintPort, "HT01", "301", lstrFolder, lstrError))
            ' A second request while one is open is refused with msg501.
            Assert.False(lobjClient.StartRequest("127.0.0.1", lintPort, "HT01", "301", lstrFolder, lstrError))
            Assert.Equal(My.Resources.msg501, lstrError)
            ' Aborting ends the open request with an mError event carrying msg507.
            lobjClient.AbortRequest()
            Harness.WaitFor(Function() lstrEvent IsNot Nothing)
            Assert.Equal(My.Resources.msg507, lstrEvent)
        Finally
            lobjSilent.Stop()
            Directory.Delete(lstrFolder, True)
        End Try
    End Sub

End Class
