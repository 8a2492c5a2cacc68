Imports System.IO


''' <summary>
''' Runs a TCP server whose work all happens on background threads and reports back through
''' ServerEvent. The host answers a request by passing the handle from a mClient_Request event to
''' Response, SendFile or ReceiveFile.
''' </summary>
Public Class Server
    ''' <summary>
    ''' Holds the state of one connection, shared between the accept thread and the later reply
    ''' thread. Setting mSock to Nothing is the signal the listener uses to drop the entry from its
    ''' list.
    ''' </summary>
    Private Class UnionRequesterClient
        Public mSock As System.Net.Sockets.Socket
        Public mClientIp As String
        Public mClientKey As String
        Public mRequest As String
        Public mTag As String

        ''' <summary>
        ''' The public reply methods fill these fields before starting a worker thread, and that
        ''' thread reads them.
        ''' </summary>
        Public mResponse As String

        Public mLocalFilePath As String
        Public mRemoteFileName As String
        Public mFields As String

        Public Sub New(pSock As System.Net.Sockets.Socket)
            mSock = pSock
        End Sub
    End Class
    ''' <summary>
    ''' Carries the bind address and port from StartServer to the listening thread, because
    ''' Thread.Start passes a single object.
    ''' </summary>
    Private Class STARTSERVER_PARAMETER
        Public mServerIp As String
        Public mServerPort As Integer
    End Class
    Public Enum EVENT_STATUS As Integer
        mServer_Information         'Server Information
        mServer_Error               'Server Error
        mServer_Stop                'Server Stop
        mClient_Request             'Client Request
        mClient_SendFileOK          'Client Send File OK
        mClient_ReceiveFileOK       'Client Receive File OK
        mClient_ResponseOK          'Client Response OK
        mClient_Error               'Client Error
    End Enum
    ''' <summary>
    ''' One callback serves every outcome. pobjHandle is the client object only on mClient_Request
    ''' and the success events; it is Nothing on errors and server messages, so a failed client
    ''' cannot be answered.
    ''' </summary>
    Public Delegate Sub ServerEventDelegate(ByVal pobjHandle As Object, ByVal pintStatus As EVENT_STATUS, ByVal pstrClientIp As String, ByVal pstrClientKey As String, ByVal pstrRequest As String, ByVal pstrTag As String, ByVal pstrMessage As String)
    Public Event ServerEvent As ServerEventDelegate
    ''' <summary>
    ''' The same encoding turns outgoing strings into bytes and decodes received bytes, so header
    ''' lengths are byte counts in this encoding.
    ''' </summary>
    Private mEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(My.Resources.msg026)
    ''' <summary>
    ''' Guards mStart and mAbort, which the host thread and every worker thread read and write.
    ''' </summary>
    Private mLockValue As New Object
    ''' <summary>
    ''' Stays True from StartServer until the listening thread finishes its cleanup. It blocks a
    ''' second start and gates the three reply methods.
    ''' </summary>
    Private mStart As Boolean = False
    ''' <summary>
    ''' Set by StopServer. The accept loop and every send and receive loop poll it and throw msg023
    ''' once it is True.
    ''' </summary>
    Private mAbort As Boolean = False
    Private mLicense As Boolean = False

    ''' <summary>
    ''' When a non-blank name is given, applies the culture to the resources and the application, so
    ''' the msg texts come in that language; a blank name leaves the current culture as it is.
    ''' </summary>
    Public Sub New(ByVal pstrCulture As String)
        If Not pstrCulture.Equals("") Then
            My.Resources.Culture = System.Globalization.CultureInfo.GetCultureInfo(pstrCulture)
            My.Application.ChangeCulture(pstrCulture)
            My.Application.ChangeUICulture(pstrCulture)
        End If
    End Sub
    Public Function GetIpAddressList() As System.Collections.ArrayList
        Return Common.GetIpAddresses()
    End Function

    ''' <summary>
    ''' Returns True as soon as the listening thread starts, before the socket is bound. Parse or
    ''' bind failures arrive later as mServer_Error, and the listener then clears mStart. Returns
    ''' False with a message if the server is already started or the thread cannot start.
    ''' </summary>
    Public Function StartServer(ByVal pstrLicenseCode As String, ByVal pstrServerIp As String, ByVal pintServerPort As Integer, ByRef pstrErrorMessage As String) As Boolean
        Dim objParam As STARTSERVER_PARAMETER


        '***** Parameter
        objParam = New STARTSERVER_PARAMETER
        objParam.mServerIp = pstrServerIp
        objParam.mServerPort = pintServerPort

        Try
            '***** Check Start
            If GetStart() = True Then
                pstrErrorMessage = My.Resources.msg001
                Return False
            End If

            '***** Set Status
            SetAbort(False)
            ' Abort must be cleared before the thread starts, or a flag left over from an earlier
            ' StopServer would end the new accept loop on its first pass.
            SetStart(True)

            '***** Start Thread
            Dim objThread As Threading.Thread = New Threading.Thread(AddressOf StartListening)
            ' A background thread does not keep the process alive on exit.
            objThread.IsBackground = True
            objThread.Start(objParam)

            Return True

        Catch ex As Exception
            pstrErrorMessage = My.Resources.msg002 + vbCrLf + ex.Message
            ' Clearing the started flag lets a later StartServer try again.
            SetStart(False)
            Return False
        Finally
            '***** dispose
            objParam = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only raises the abort flag. The accept loop notices it within about one second of polling,
    ''' and any transfer in progress throws on its next loop pass.
    ''' </summary>
    Public Sub StopServer()
        SetAbort(True)
    End Sub
    ''' <summary>
    ''' Sends pstrResponse on its own thread. The handle must be the object from a mClient_Request
    ''' event, because it is cast to the private client type.
    ''' </summary>
    Public Sub Response(pobjHandle As Object, ByVal pstrResponse As String, ByVal pstrTag As String)
        Dim objClient As UnionRequesterClient

        '***** Get Parameter
        objClient = pobjHandle


        Try
            objClient.mResponse = pstrResponse
            objClient.mTag = pstrTag

            '***** Check Start
            If GetStart() = False Then
                ' This failure, like any other here, is reported as mClient_Error instead of being
                ' thrown to the caller.
                Throw New Exception(My.Resources.msg003)
            End If

            '***** Response
            Dim objThread As Threading.Thread = New Threading.Thread(AddressOf StartResponse)
            objThread.IsBackground = True
            objThread.Start(objClient)

        Catch ex As Exception
            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mClient_Error, objClient.mClientIp, objClient.mClientKey, objClient.mResponse, objClient.mTag, My.Resources.msg004 & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Starts pushing a local file to the client on its own thread. The remote file name is
    ''' upper-cased only when a fields string is given.
    ''' </summary>
    Public Sub SendFile(pobjHandle As Object, ByVal pstrLocalFilePath As String, ByVal pstrRemoteFileName As String, ByVal pstrFields As String, ByVal pstrTag As String)
        Dim objClient As UnionRequesterClient

        '***** Get Parameter
        objClient = pobjHandle

        Try
            objClient.mLocalFilePath = pstrLocalFilePath
            If pstrFields <> "" Then
                objClient.mRemoteFileName = pstrRemoteFileName.ToUpper
            Else
                objClient.mRemoteFileName = pstrRemoteFileName
            End If
            objClient.mFields = pstrFields

            objClient.mTag = pstrTag

            '***** Check Start
            If GetStart() = False Then
                Throw New Exception(My.Resources.msg003)
            End If

            '***** File
            Dim objThread As Threading.Thread = New Threading.Thread(AddressOf StartSendFile)
            objThread.IsBackground = True
            objThread.Start(objClient)

        Catch ex As Exception
            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mClient_Error, objClient.mClientIp, objClient.mClientKey, objClient.mResponse, objClient.mTag, My.Resources.msg005 & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Starts asking the client for pstrRemoteFileName on its own thread; the bytes that arrive are
    ''' written to pstrLocalFilePath.
    ''' </summary>
    Public Sub ReceiveFile(pobjHandle As Object, ByVal pstrLocalFilePath As String, ByVal pstrRemoteFileName As String, ByVal pstrTag As String)
        Dim objClient As UnionRequesterClient

        '***** Get Parameter
        objClient = pobjHandle

        Try
            objClient.mLocalFilePath = pstrLocalFilePath
            objClient.mRemoteFileName = pstrRemoteFileName

            objClient.mTag = pstrTag

            '***** Check Start
            If GetStart() = False Then
                Throw New Exception(My.Resources.msg003)
            End If

            '***** File
            Dim objThread As Threading.Thread = New Threading.Thread(AddressOf StartRecvFile)
            objThread.IsBackground = True
            objThread.Start(objClient)

        Catch ex As Exception
            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mClient_Error, objClient.mClientIp, objClient.mClientKey, objClient.mResponse, objClient.mTag, My.Resources.msg006 & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' This accessor and the three below it wrap each flag read or write in the same lock.
    ''' </summary>
    Private Function GetAbort() As Boolean
        SyncLock (mLockValue)
            GetAbort = mAbort
        End SyncLock
    End Function
    Private Sub SetAbort(ByVal pbooValue As Boolean)
        SyncLock (mLockValue)
            mAbort = pbooValue
        End SyncLock
    End Sub
    Private Function GetStart() As Boolean
        SyncLock (mLockValue)
            GetStart = mStart
        End SyncLock
    End Function
    Private Sub SetStart(ByVal pbooValue As Boolean)
        SyncLock (mLockValue)
            mStart = pbooValue
        End SyncLock
    End Sub

    ''' <summary>
    ''' Binds and listens, then accepts connections until abort. Each connection gets its own
    ''' StartAccept thread and goes into a list, so every open socket can be closed on shutdown.
    ''' </summary>
    Private Sub StartListening(ByVal pobjParam As STARTSERVER_PARAMETER)
        Dim objServerSock As System.Net.Sockets.Socket = Nothing
        Dim objClientSock As System.Net.Sockets.Socket = Nothing
        Dim objIpAddress As System.Net.IPAddress = Nothing
        Dim objEndPoint As System.Net.IPEndPoint = Nothing
        Dim objListClient As System.Collections.ArrayList = New System.Collections.ArrayList
        Dim objClient As UnionRequesterClient
        Dim intIndex As Integer

        Try
            '***** CreateSocket
            Try
                ' The socket is IPv4 only, so mServerIp must be an IPv4 address for the bind to
                ' work.
                objServerSock = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            Catch ex As Exception
                Throw New Exception(My.Resources.msg007 + vbCrLf + ex.Message)
            End Try

            '***** Parse ip
            Try
                objIpAddress = System.Net.IPAddress.Parse(pobjParam.mServerIp)
            Catch ex As Exception
                Throw New Exception(My.Resources.msg008 + vbCrLf + ex.Message)
            End Try

            '***** Bind
            Try
                '***** Bind
                objEndPoint = New System.Net.IPEndPoint(objIpAddress, pobjParam.mServerPort)
                objServerSock.Bind(objEndPoint)
                ' Allows a backlog of up to 100 pending connections.
                objServerSock.Listen(100)

                '***** Success Event
                RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mServer_Information, "", "", "", "", My.Resources.msg009)

            Catch ex As Exception
                Throw New Exception(My.Resources.msg010 + vbCrLf + ex.Message)
            End Try

            '***** AcceptLoop
            Try
                While (True)
                    '***** Accept
                    If objServerSock.Poll(1000000, Net.Sockets.SelectMode.SelectRead) = True Then
                        objClientSock = objServerSock.Accept()
                        objClient = New UnionRequesterClient(objClientSock)

                        ' Sets a 10,000 ms timeout. RecvData and RecvFile also use this value as
                        ' their per-read poll wait.
                        objClient.mSock.ReceiveTimeout = 10000
                        objListClient.Add(objClient)

                        Dim objThread As Threading.Thread = New Threading.Thread(AddressOf StartAccept)
                        objThread.IsBackground = True
                        objThread.Start(objClient)
                    End If

                    '***** Check Abort
                    If GetAbort() = True Then
                        ' Abort is checked after the accept, so a connection accepted in the same
                        ' pass still gets its thread before the Finally closes its socket.
                        Exit While
                    End If

                    '***** Check Client
                    For intIndex = objListClient.Count - 1 To 0 Step -1
                        objClient = CType(objListClient.Item(intIndex), UnionRequesterClient)

                        If objClient.mSock Is Nothing Then
                            '***** Delete
                            objListClient.Remove(objClient)
                            objClient = Nothing
                            Continue For
                        End If
                    Next intIndex
                End While

            Catch ex As Exception
                Throw New Exception(My.Resources.msg011 + vbCrLf + ex.Message)
            End Try

        Catch ex As Exception
            ' After this Exit Sub the Finally cleanup still runs, but mServer_Stop is never
            ' raised, so a failed server reports only mServer_Error.
            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mServer_Error, "", "", "", "", ex.Message)
            Exit Sub
        Finally
            '***** Release Client
            For intIndex = 0 To objListClient.Count - 1
                objClient = CType(objListClient.Item(intIndex), UnionRequesterClient)

                If Not objClient.mSock Is Nothing Then
                    Try
                        objClient.mSock.Close()
                    Catch ex As Exception
                        '***** Nothing
                    End Try
                    objClient.mSock = Nothing
                End If

                objClient = Nothing
            Next intIndex
            objListClient.Clear()
            objListClient = Nothing

            '***** Release ServerSock
            Try
                ' If socket creation failed, objServerSock is Nothing here, and the empty Catch
                ' absorbs that error as well.
                objServerSock.Close()
            Catch ex As Exception
                '***** Nothing
            End Try
            objServerSock = Nothing

            '***** Release EndPoint
            objEndPoint = Nothing

            '***** Status
            SetStart(False)
        End Try

        ' Reached only when the loop exits because of an abort.
        RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mServer_Stop, "", "", "", "", My.Resources.msg012)
    End Sub
    ''' <summary>
    ''' Reads one request frame from a new connection and raises mClient_Request. The socket stays
    ''' open afterwards so a later reply can use it.
    ''' </summary>
    Private Sub StartAccept(ByVal pobjClient As UnionRequesterClient)
        Dim objStream As System.Net.Sockets.NetworkStream = Nothing
        Dim strData As String = ""
        Dim intBodyLength As Integer
        Dim strClientIp As String = ""

        Try
            '***** Get ClientIp
            strClientIp = pobjClient.mSock.RemoteEndPoint.ToString
            ' For an IPv4 socket, RemoteEndPoint text has the form address:port. InStr is 1-based,
            ' so subtracting 1 gives the length of the part before the colon.
            strClientIp = strClientIp.Substring(0, InStr(strClientIp, ":") - 1)

            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mServer_Information, strClientIp, "", "", "", My.Resources.msg013)

            '***** Accept Stream
            objStream = New System.Net.Sockets.NetworkStream(pobjClient.mSock)

            '***** RecvHeader
            Try
                '***** Request Header
                RecvData(pobjClient.mSock, objStream, strData, 16)

                ' The header is 16 characters: a 10-digit body length, a 1-digit check that must
                ' equal Common.GetCD of those 10 digits, and a 5-digit command code.
                If Common.GetCD(strData.Substring(0, 10)) <> CInt(strData.Substring(10, 1)) Then
                    Throw New Exception(My.Resources.msg014)
                End If

                ' The 10 length digits are converted implicitly from string to Integer.
                intBodyLength = strData.Substring(0, 10)
            Catch ex As Exception
                Throw New Exception(My.Resources.msg015 + vbCrLf + ex.Message)
            End Try

            '***** Check Header
            Select Case CInt(strData.Substring(11, 5))
                ' Only mConnect is accepted; any other command closes the connection.
                Case COMMAND_STATUS.mConnect
                    '마스터테이블 데이터 요청 (Client->Server)
                    '3.1 STX(1byte)전문길이(10byte)CD(1byte)구분자(1byte)요청기관(20byte)요청업무(20byte)조회구분(1byte)법인번호(13byte)
                    Try
                        ' The body replaces the header text in strData.
                        RecvData(pobjClient.mSock, objStream, strData, intBodyLength)
                    Catch ex As Exception
                        Throw New Exception(My.Resources.msg015 + vbCrLf + ex.Message)
                    End Try
                    ' The body must be at least 32 characters long, because the key and the
                    ' request are cut at fixed offsets below.
                    If strData.Length < 32 Then
                        Throw New Exception(My.Resources.msg015)
                    End If


                Case Else
                    Throw New Exception(My.Resources.msg015)
            End Select

        Catch ex As Exception
            '***** Close Client
            Try
                pobjClient.mSock.Close()
            Catch
            End Try
            ' Nothing tells the listener to drop this entry on its next pass.
            pobjClient.mSock = Nothing

            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mClient_Error, strClientIp, "", "", "", ex.Message)
            Exit Sub
        Finally
            If Not objStream Is Nothing Then

                '***** Stream Close
                objStream.Close()
                objStream.Dispose()
                objStream = Nothing
            End If
        End Try

        '***** Request
        pobjClient.mClientIp = strClientIp
        ' Characters 0 to 11 are not used here; characters 12 to 31 form the client key, and the
        ' rest is the request. For a 40-character body, the key is 20 characters and the request
        ' is the last 8.
        pobjClient.mClientKey = strData.Substring(12, 20)
        pobjClient.mRequest = strData.Substring(32)

        ' Passes the client object as the handle the host needs for Response, SendFile or
        ' ReceiveFile.
        RaiseEvent ServerEvent(pobjClient, EVENT_STATUS.mClient_Request, pobjClient.mClientIp, pobjClient.mClientKey, pobjClient.mRequest, "", "")

    End Sub
    ''' <summary>
    ''' Sends one framed reply, then always closes the socket, on success or failure, which ends the
    ''' connection.
    ''' </summary>
    Private Sub StartResponse(ByVal pobjClient As UnionRequesterClient)
        Dim objStream As System.Net.Sockets.NetworkStream = Nothing
        Dim strData As String = ""

        Try
            '***** Accept Stream
            objStream = New System.Net.Sockets.NetworkStream(pobjClient.mSock)

            Try
                '마스터테이블 데이터 응답 (Server->Client)
                '3.3 STX(1byte)전문길이(10byte)CD(1byte)구분자(1byte)업무구분(5byte)업무데이터[BANKDATA(Var)]
                Dim intBuffLen As Integer

                '***** ByteLen
                intBuffLen = mEncoding.GetByteCount(pobjClient.mResponse)
                ' The limit applies to encoded bytes, not characters, so in a multi-byte encoding
                ' fewer than 1,024 characters can exceed it.
                If intBuffLen > 1024 Then
                    Throw New Exception(My.Resources.msg016)
                End If

                ' Builds the header the same way received ones are checked: the formatted length,
                ' then the last character of Common.GetCD over that text, then command 9 formatted
                ' with msg025, followed by the reply body.
                strData = Format(intBuffLen, My.Resources.msg024)
                strData = strData + Right(Common.GetCD(strData), 1)
                strData = strData + Format(9, My.Resources.msg025) + pobjClient.mResponse

                SendData(pobjClient.mSock, objStream, strData)
            Catch ex As Exception
                Throw New Exception(My.Resources.msg017 + vbCrLf + ex.Message)
            End Try

        Catch ex As Exception
            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mClient_Error, pobjClient.mClientIp, pobjClient.mClientKey, pobjClient.mRequest, pobjClient.mTag, ex.Message)
            Exit Sub
        Finally
            '***** Close Stream
            If Not objStream Is Nothing Then

                '***** Stream Close
                objStream.Close()
                objStream.Dispose()
                objStream = Nothing
            End If

            '***** Close Client
            Try
                ' Setting the socket to Nothing makes the listener remove the entry.
                pobjClient.mSock.Close()
            Catch
            End Try
            pobjClient.mSock = Nothing
        End Try

        ' Raised only after a successful send, because the Catch exits before reaching this line.
        RaiseEvent ServerEvent(pobjClient, EVENT_STATUS.mClient_ResponseOK, pobjClient.mClientIp, pobjClient.mClientKey, pobjClient.mRequest, pobjClient.mTag, "")
    End Sub

    ''' <summary>
    ''' Sends a command-3 header, a 260-byte name field, a 520-byte fields field and the file bytes.
    ''' It then waits for a 16-byte reply with mSuccess and zero length. On success the socket is
    ''' left open.
    ''' </summary>
    Private Sub StartSendFile(ByVal pobjClient As UnionRequesterClient)
        Dim objStream As System.Net.Sockets.NetworkStream = Nothing
        Dim objFileInfo As FileInfo
        Dim strData As String = ""
        Dim intBodyLength As Integer

        Try
            '***** Accept Stream
            objStream = New System.Net.Sockets.NetworkStream(pobjClient.mSock)

            '***** 48.12 KBND 입력 명령전송(Server->Client)
            '48.12.1 STX(1byte)전문길이(10byte)CD(1byte)구분자(1byte)업무구분(5byte)파일명(260byte)이행옵션(520byte)
            '파일데이터(최대 16M Byte) ETX(1byte)
            Try
                objFileInfo = New FileInfo(pobjClient.mLocalFilePath)
                ' The limit of 16,777,216 bytes is 16 × 1024 × 1024. Staying under it also keeps
                ' the CInt of the length below from overflowing.
                If objFileInfo.Length > 16777216 Then
                    Throw New Exception(My.Resources.msg018)
                End If

                ' The body length counts the two fixed fields plus the file; for example, a
                ' 1,000-byte file gives 1,780.
                strData = Format(objFileInfo.Length + 260 + 520, My.Resources.msg024)
                strData = strData + Right(Common.GetCD(strData), 1)
                strData = strData + Format(3, My.Resources.msg025)
                SendData(pobjClient.mSock, objStream, strData)

                ' The fixed widths 260 and 520 must match the amounts added to the declared length
                ' above.
                SendData(pobjClient.mSock, objStream, Common.GetShiftJisLenString(pobjClient.mRemoteFileName, 260))
                SendData(pobjClient.mSock, objStream, Common.GetShiftJisLenString(pobjClient.mFields, 520))

                SendFile(pobjClient.mSock, objStream, pobjClient.mLocalFilePath, CInt(objFileInfo.Length))
            Catch ex As Exception
                Throw New Exception(My.Resources.msg019 + vbCrLf + ex.Message)
            Finally
                objFileInfo = Nothing
            End Try

            '***** KBND 결과파일수신 (Client->Server)
            '48.13.2 STX(1byte)전문길이(10byte)CD(1byte)구분자(1byte)업무구분(5byte)ETX(1byte)
            Try
                '***** Request Header
                RecvData(pobjClient.mSock, objStream, strData, 16)

                ' The header is validated the same way as in StartAccept.
                If Common.GetCD(strData.Substring(0, 10)) <> CInt(strData.Substring(10, 1)) Then
                    Throw New Exception(My.Resources.msg020)
                End If

                intBodyLength = strData.Substring(0, 10)

                '***** Check Header
                Select Case CInt(strData.Substring(11, 5))
                    Case COMMAND_STATUS.mSuccess
                        ' The acknowledgement must carry no body; a nonzero length is treated as
                        ' failure.
                        If intBodyLength <> 0 Then
                            Throw New Exception(My.Resources.msg020)
                        End If

                    Case Else
                        Throw New Exception(My.Resources.msg020)
                End Select

            Catch ex As Exception
                Throw New Exception(My.Resources.msg019 + vbCrLf + ex.Message)
            End Try

        Catch ex As Exception
            '***** Close Client
            Try
                pobjClient.mSock.Close()
            Catch
            End Try
            pobjClient.mSock = Nothing

            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mClient_Error, pobjClient.mClientIp, pobjClient.mClientKey, pobjClient.mRequest, pobjClient.mTag, ex.Message)
            Exit Sub
        Finally
            '***** Close Stream
            If Not objStream Is Nothing Then
                '***** Stream Close
                objStream.Close()
                objStream.Dispose()
                objStream = Nothing
            End If
        End Try

        ' On success the socket stays open and stays in the listener's list until a worker failure
        ' or a server stop closes it.
        RaiseEvent ServerEvent(pobjClient, EVENT_STATUS.mClient_SendFileOK, pobjClient.mClientIp, pobjClient.mClientKey, pobjClient.mRequest, pobjClient.mTag, "")
    End Sub

    ''' <summary>
    ''' Requests a file with a command-4 header and a 260-byte name field. It then expects an
    ''' mSuccess header whose length is the number of file bytes to store.
    ''' </summary>
    Private Sub StartRecvFile(ByVal pobjClient As UnionRequesterClient)
        Dim objStream As System.Net.Sockets.NetworkStream = Nothing
        Dim strData As String = ""
        Dim intBodyLength As Integer

        Try
            '***** Accept Stream
            objStream = New System.Net.Sockets.NetworkStream(pobjClient.mSock)

            '***** 48.13 KBND 출력 명령요청 (Server->Client)
            '48.13.1 STX(1byte)전문길이(10byte)CD(1byte)구분자(1byte)업무구분(5byte)파일명(260byte)ETX(1byte)
            Try
                ' The declared length of 260 matches the single name field sent next.
                strData = Format(260, My.Resources.msg024)
                strData = strData + Right(Common.GetCD(strData), 1)
                strData = strData + Format(4, My.Resources.msg025)
                SendData(pobjClient.mSock, objStream, strData)

                SendData(pobjClient.mSock, objStream, Common.GetShiftJisLenString(pobjClient.mRemoteFileName, 260))
            Catch ex As Exception
                Throw New Exception(My.Resources.msg021 + vbCrLf + ex.Message)
            End Try

            '***** KBND 출력파일 수신 (Client->Server)
            '1.4 STX(1byte)전문길이(10byte)CD(1byte)구분자(1byte)업무구분(5byte)BANKDATA(Var)ETX(1byte)
            Try
                '***** Request Header
                RecvData(pobjClient.mSock, objStream, strData, 16)

                If Common.GetCD(strData.Substring(0, 10)) <> CInt(strData.Substring(10, 1)) Then
                    Throw New Exception(My.Resources.msg020)
                End If

                intBodyLength = strData.Substring(0, 10)

                '***** Check Header
                Select Case CInt(strData.Substring(11, 5))
                    Case COMMAND_STATUS.mSuccess
                        ' The declared body length is passed as the exact byte count that RecvFile
                        ' must read.
                        RecvFile(pobjClient.mSock, objStream, pobjClient.mLocalFilePath, intBodyLength)

                    Case Else
                        Throw New Exception(My.Resources.msg020)
                End Select

            Catch ex As Exception
                Throw New Exception(My.Resources.msg021 + vbCrLf + ex.Message)
            End Try

        Catch ex As Exception
            '***** Close Client
            Try
                pobjClient.mSock.Close()
            Catch
            End Try
            pobjClient.mSock = Nothing

            RaiseEvent ServerEvent(Nothing, EVENT_STATUS.mClient_Error, pobjClient.mClientIp, pobjClient.mClientKey, pobjClient.mRequest, pobjClient.mTag, ex.Message)
            Exit Sub
        Finally
            '***** Close Stream
            If Not objStream Is Nothing Then
                '***** Stream Close
                objStream.Close()
                objStream.Dispose()
                objStream = Nothing
            End If

        End Try

        RaiseEvent ServerEvent(pobjClient, EVENT_STATUS.mClient_ReceiveFileOK, pobjClient.mClientIp, pobjClient.mClientKey, pobjClient.mRequest, pobjClient.mTag, "")

    End Sub
    ''' <summary>
    ''' Reads exactly pintLen bytes into memory in chunks of at most 102,400 and decodes them into
    ''' pstrBuff. A closed peer, a poll timeout or an abort throws.
    ''' </summary>
    Private Sub RecvData(ByVal pobjSock As System.Net.Sockets.Socket, ByVal pobjStream As System.Net.Sockets.NetworkStream, ByRef pstrBuff As String, ByVal pintLen As Integer)
        Dim intRecvLen As Integer
        Dim intLen As Integer
        ' VB array bounds are inclusive, so this array holds 102,401 bytes; the reads use only the
        ' first 102,400.
        Dim bytData(100 * 1024) As Byte

        Using objMemory As New MemoryStream()
            '***** Recv
            intRecvLen = 0
            While (pintLen <> intRecvLen)
                ' Poll takes microseconds and ReceiveTimeout is in milliseconds, hence the
                ' multiplication by 1000. With the 10,000 ms set at accept, each wait lasts up to
                ' 10 seconds.
                If pobjSock.Poll(pobjSock.ReceiveTimeout * 1000, Net.Sockets.SelectMode.SelectRead) = True Then
                    ' Never asks for more than remains, so bytes of the next frame are not
                    ' consumed. For example, a pintLen of 250,000 reads at most 102,400, then
                    ' 102,400, then 45,200.
                    If pintLen - intRecvLen > 100 * 1024 Then
                        intLen = pobjStream.Read(bytData, 0, 100 * 1024)
                    Else
                        intLen = pobjStream.Read(bytData, 0, pintLen - intRecvLen)
                    End If
                    ' A Read that returns 0 means the peer closed the connection.
                    If intLen = 0 Then
                        '***** Close
                        Throw New Exception(My.Resources.msg022)
                    End If
                    ' When the loop ends, the bytes written here total exactly pintLen. Decoding
                    ' the first pintLen bytes of GetBuffer therefore covers all the data and none
                    ' of the buffer's spare capacity.
                    objMemory.Write(bytData, 0, intLen)
                    intRecvLen = intRecvLen + intLen
                Else
                    '***** Timeout
                    Throw New Exception(My.Resources.msg022)
                End If

                '***** Check Event
                If GetAbort() = True Then
                    Throw New Exception(My.Resources.msg023)
                End If
            End While

            '***** Result
            pstrBuff = mEncoding.GetString(objMemory.GetBuffer(), 0, pintLen)
        End Using
    End Sub

    ''' <summary>
    ''' Uses the same chunked loop as RecvData but writes straight to a file created or overwritten
    ''' at pstrFile. On error, the file keeps whatever was written before the throw.
    ''' </summary>
    Private Sub RecvFile(ByVal pobjSock As System.Net.Sockets.Socket, ByVal pobjStream As System.Net.Sockets.NetworkStream, ByVal pstrFile As String, ByVal pintLen As Integer)
        Dim intRecvLen As Integer
        Dim intLen As Integer
        Dim bytData(100 * 1024) As Byte
        Dim objFileStream As FileStream

        objFileStream = New FileStream(pstrFile, FileMode.Create, FileAccess.Write)
        Try

            '***** Recv
            intRecvLen = 0
            ' A pintLen of zero skips the loop and leaves an empty file.
            While (pintLen <> intRecvLen)
                If pobjSock.Poll(pobjSock.ReceiveTimeout * 1000, Net.Sockets.SelectMode.SelectRead) = True Then
                    If pintLen - intRecvLen > 100 * 1024 Then
                        intLen = pobjStream.Read(bytData, 0, 100 * 1024)
                    Else
                        intLen = pobjStream.Read(bytData, 0, pintLen - intRecvLen)
                    End If

                    If intLen = 0 Then
                        '***** Close
                        Throw New Exception(My.Resources.msg022)
                    End If

                    '***** Write File  
                    objFileStream.Write(bytData, 0, intLen)

                    intRecvLen = intRecvLen + intLen
                Else
                    '***** Timeout
                    Throw New Exception(My.Resources.msg022)
                End If

                '***** Check Event
                If GetAbort() = True Then
                    Throw New Exception(My.Resources.msg023)
                End If
            End While
        Finally
            If Not objFileStream Is Nothing Then
                objFileStream.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Encodes the string and writes it. It polls for 0.1 seconds, sleeping 100 ms between polls,
    ''' until the socket is writable, and checks abort on each pass.
    ''' </summary>
    Private Sub SendData(ByVal pobjSock As System.Net.Sockets.Socket, ByVal pobjStream As System.Net.Sockets.NetworkStream, ByVal pstrBuff As String)
        Dim intLen As Integer
        Dim bytData As Byte()
        Dim intSend As Integer

        '***** Set Sendata
        bytData = mEncoding.GetBytes(pstrBuff)

        '***** Send
        intLen = bytData.Length
        intSend = 0
        While (intLen <> intSend)
            If pobjSock.Poll(100000, Net.Sockets.SelectMode.SelectWrite) = True Then
                ' The whole buffer goes out in one Write call, after which the loop ends.
                pobjStream.Write(bytData, intSend, intLen)
                intSend = intLen
            Else
                Threading.Thread.Sleep(100)
            End If

            '***** Check Event
            If GetAbort() = True Then
                Throw New Exception(My.Resources.msg023)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Streams pintLen bytes of the file in chunks of up to 102,400, waiting for the socket to be
    ''' writable the same way SendData does.
    ''' </summary>
    Private Sub SendFile(ByVal pobjSock As System.Net.Sockets.Socket, ByVal pobjStream As System.Net.Sockets.NetworkStream, ByVal pstrFile As String, ByVal pintLen As Integer)
        Dim intLenWrite As Integer
        Dim intSend As Integer
        Dim bytData(100 * 1024) As Byte
        Dim objFileStream As FileStream

        '***** Open File
        objFileStream = New FileStream(pstrFile, FileMode.Open, FileAccess.Read)
        Try

            '***** Send
            intSend = 0
            While (pintLen <> intSend)
                If pobjSock.Poll(100000, Net.Sockets.SelectMode.SelectWrite) = True Then
                    '***** Read File
                    If pintLen - intSend > 100 * 1024 Then
                        intLenWrite = objFileStream.Read(bytData, 0, 100 * 1024)
                    Else
                        intLenWrite = objFileStream.Read(bytData, 0, pintLen - intSend)
                    End If

                    pobjStream.Write(bytData, 0, intLenWrite)
                    ' Progress counts the bytes actually read from the file, so the loop ends when
                    ' that count reaches pintLen.
                    intSend = intSend + intLenWrite
                Else
                    Threading.Thread.Sleep(100)
                End If

                '***** Check Event
                If GetAbort() = True Then
                    Throw New Exception(My.Resources.msg023)
                End If
            End While
        Finally
            If Not objFileStream Is Nothing Then
                objFileStream.Dispose()
            End If
        End Try
    End Sub

End Class
