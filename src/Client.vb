''' <summary>
''' Runs one request at a time against a TCP server on a background thread and reports progress,
''' errors and the final response through ClientEvent. StartRequest checks the folder, creates the
''' socket, copies its arguments into fields and starts ExecRequest. A non-Nothing mSock marks a
''' request in progress until ExecRequest's Finally closes and clears it. ExecRequest connects,
''' sends one framed request, then loops over server frames that may ask it to save a file into the
''' folder, upload a file from it, or deliver the response that ends the exchange. AbortRequest sets
''' a lock-guarded flag that every send and receive loop checks.
''' </summary>
Public Class Client

    ''' <summary>
    ''' Encoding named by resource msg505. It measures and encodes outgoing frames and decodes
    ''' received ones, so every length in a header counts bytes in this encoding, not characters.
    ''' </summary>
    Private mEncoding As Text.Encoding = Text.Encoding.GetEncoding(My.Resources.msg505)
    ''' <summary>
    ''' Non-Nothing while a request is running; StartRequest refuses another request until
    ''' ExecRequest's Finally sets it back to Nothing.
    ''' </summary>
    Private mSock As Net.Sockets.Socket
    Private mThread As Threading.Thread
    ''' <summary>
    ''' Abort flag shared by the caller's thread and the worker thread; it is read and written only
    ''' through GetAbort and SetAbort, which lock mLockValue.
    ''' </summary>
    Private mAbort As Boolean
    Private mLockValue As New Object
    Private mServerIp As String
    ''' <summary>
    ''' Copies of the StartRequest arguments for the worker thread; mFolder always ends with a
    ''' directory separator so file names can be appended to it directly.
    ''' </summary>
    Private mServerPort As Integer
    Private mClientKey As String
    Private mRequest As String
    Private mFolder As String

    ''' <summary>
    ''' An empty pstrCulture keeps the current cultures. Any other value switches resource lookup
    ''' and the application culture and UI culture, which decides which localized msg texts the
    ''' events carry. An unknown culture name throws from GetCultureInfo, and Nothing throws on
    ''' Equals.
    ''' </summary>
    Public Sub New(pstrCulture As String)

        If Not pstrCulture.Equals("") Then

            'カルチャを設定する
            My.Resources.Culture = System.Globalization.CultureInfo.GetCultureInfo(pstrCulture)
            My.Application.ChangeCulture(pstrCulture)
            My.Application.ChangeUICulture(pstrCulture)
        End If

    End Sub

    ''' <summary>
    ''' Returns True as soon as the worker thread has started; how the exchange ends is reported
    ''' only through ClientEvent. On False, pstrErrorMessage holds the reason. pstrFolder must
    ''' exist, because received files are written there and requested files are read from there.
    ''' </summary>
    Public Function StartRequest(pstrServerIp As String, pintServerPort As Integer, pstrClientKey As String, ByRef pstrRequest As String, pstrFolder As String, ByRef pstrErrorMessage As String) As Boolean

        If Not mSock Is Nothing Then

            'すでに処理中の場合

            pstrErrorMessage = My.Resources.msg501

            Return False
        End If

        If IO.Directory.Exists(pstrFolder) = False Then

            '指定されたフォルダが存在しない場合

            pstrErrorMessage = My.Resources.msg502

            Return False
        End If

        '中止フラグをオフる
        SetAbort(False)

        Try

            'ソケットを作成する
            mSock = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream _
                                                , Net.Sockets.ProtocolType.Tcp)
        Catch ex As Exception

            mSock = Nothing

            pstrErrorMessage = My.Resources.msg503 & vbCrLf & ex.Message

            Return False
        End Try

        Try

            mServerIp = pstrServerIp
            mServerPort = pintServerPort
            mClientKey = pstrClientKey
            mRequest = pstrRequest
            ' The trailing separator lets GetFolderFile join names by concatenation and compare
            ' path prefixes.
            mFolder = GetAddYenString(pstrFolder)

            'スレッドを開始する
            mThread = New Threading.Thread(AddressOf ExecRequest)
            ' As a background thread, an unfinished exchange does not keep the process alive when
            ' the application exits.
            mThread.IsBackground = True
            mThread.Start()
        Catch ex As Exception

            'スレッドを終了する
            If Not mThread Is Nothing Then
                Try
                    mThread.Abort()
                Catch

                End Try

                mThread = Nothing
            End If

            'ソケットを閉じる
            Try
                ' The worker never reached its Finally, so the socket is closed and mSock cleared
                ' here to let a later StartRequest proceed.
                mSock.Close()
            Catch

            End Try

            mSock = Nothing

            pstrErrorMessage = My.Resources.msg504 & vbCrLf & ex.Message

            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Only sets the flag. The worker notices it at its next loop check, about every 100 to 200 ms
    ''' while waiting on the socket, or after Connect returns. It then raises an mError event with
    ''' msg507 and cleans up.
    ''' </summary>
    Public Sub AbortRequest()

        '中止フラグをオンる
        SetAbort(True)

    End Sub

    ''' <summary>
    ''' Resolves pstrName against mFolder to a full path and throws msg517 unless that path still
    ''' starts with the folder's full path plus separator, ignoring case. For example, folder
    ''' C:\data\ with name sub\a.txt gives C:\data\sub\a.txt, while ..\a.txt gives C:\a.txt and
    ''' throws.
    ''' </summary>
    Private Function GetFolderFile(pstrName As String) As String

        Dim lstrBase As String = GetAddYenString(IO.Path.GetFullPath(mFolder))
        Dim lstrFile As String = IO.Path.GetFullPath(mFolder & pstrName)

        'フォルダ配下のファイルであることを確認する
        If Not lstrFile.StartsWith(lstrBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New Exception(My.Resources.msg517)
        End If

        Return lstrFile

    End Function

    Private Function GetAbort() As Boolean

        SyncLock mLockValue

            '中止フラグを取得する
            Return mAbort
        End SyncLock

    End Function

    Private Sub SetAbort(ByVal pbooValue As Boolean)

        SyncLock mLockValue

            '中止フラグを設定する
            mAbort = pbooValue
        End SyncLock

    End Sub

    ''' <summary>
    ''' Reads exactly pintLen bytes and decodes them with mEncoding into pstrBuff. Each pass waits
    ''' up to 100 ms for readable data (Poll takes microseconds), sleeps another 100 ms if none
    ''' arrived, then checks the abort flag. A Read returning 0 means the peer closed the
    ''' connection. In both failure cases it raises mError and returns False with pstrBuff
    ''' unchanged.
    ''' </summary>
    Private Function RecvData(pobjSock As Net.Sockets.Socket, pobjStream As Net.Sockets.NetworkStream, ByRef pstrBuff As String, pintLen As Integer) As Boolean

        Dim lintRecv As Integer
        Dim lintAdd As Integer
        Dim lbytRecv(pintLen) As Byte

        lintRecv = 0

        Do While pintLen <> lintRecv

            If pobjSock.Poll(1000 * 100, Net.Sockets.SelectMode.SelectRead) = True Then

                lintAdd = pobjStream.Read(lbytRecv, lintRecv, pintLen - lintRecv)
                If lintAdd = 0 Then
                    RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg506)
                    Return False
                End If
                lintRecv += lintAdd
            Else
                Threading.Thread.Sleep(100)
            End If

            If GetAbort() = True Then
                RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg507)
                Return False
            End If
        Loop

        pstrBuff = mEncoding.GetString(lbytRecv, 0, pintLen)

        Return True

    End Function

    ''' <summary>
    ''' Streams exactly pintLen bytes from the socket into pstrFile, which is created or
    ''' overwritten. Progress events show received/total. On abort or a closed connection it returns
    ''' False, and the bytes written so far remain in the file.
    ''' </summary>
    Private Function RecvFile(pobjSock As Net.Sockets.Socket, pobjStream As Net.Sockets.NetworkStream, pstrFile As String, pintLen As Integer) As Boolean

        Dim lintRecv As Integer
        Dim lintAdd As Integer
        Dim lbytRecv(10240) As Byte
        Dim lDateTime As Date

        Using lobjWriter As New IO.FileStream(pstrFile, IO.FileMode.Create, IO.FileAccess.Write)

            lintRecv = 0

            RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg508 & vbCrLf & lintRecv & "/" & pintLen)

            lDateTime = Now

            Do While pintLen <> lintRecv

                If pobjSock.Poll(1000 * 100, Net.Sockets.SelectMode.SelectRead) = True Then

                    ' Progress is reported only when DateDiff counts more than one second since
                    ' the last report, which limits events on fast transfers; the start and the
                    ' end are always reported.
                    If DateDiff(DateInterval.Second, lDateTime, Now) > 1 Then
                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg508 & vbCrLf & lintRecv & "/" & pintLen)
                        lDateTime = Now
                    End If

                    ' Never asks for more than remains, so bytes of the server's next header stay
                    ' in the stream for RecvData.
                    If pintLen - lintRecv > 10240 Then
                        lintAdd = pobjStream.Read(lbytRecv, 0, 10240)

                    Else
                        lintAdd = pobjStream.Read(lbytRecv, 0, pintLen - lintRecv)
                    End If


                    If lintAdd = 0 Then
                        RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg506)
                        Return False
                    End If
                    lobjWriter.Write(lbytRecv, 0, lintAdd)
                    lintRecv += lintAdd
                Else
                    Threading.Thread.Sleep(100)
                End If

                If GetAbort() = True Then
                    RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg507)
                    Return False
                End If
            Loop
        End Using

        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg508 & vbCrLf & lintRecv & "/" & pintLen)

        Return True

    End Function

    ''' <summary>
    ''' Encodes pstrBuff with mEncoding and writes all of it in one Write once Poll reports the
    ''' socket writable. Until then it sleeps 100 ms between polls and checks the abort flag, so
    ''' lintAdd goes from 0 straight to the total.
    ''' </summary>
    Private Function SendData(pobjSock As Net.Sockets.Socket, pobjStream As Net.Sockets.NetworkStream, pstrBuff As String) As Boolean

        Dim lintSend As Integer
        Dim lintAdd As Integer
        Dim lbytSend() As Byte

        lbytSend = mEncoding.GetBytes(pstrBuff)

        lintSend = lbytSend.Length

        lintAdd = 0

        Do While lintSend <> lintAdd

            If pobjSock.Poll(1000 * 100, Net.Sockets.SelectMode.SelectWrite) = True Then

                pobjStream.Write(lbytSend, lintAdd, lintSend)

                lintAdd = lintSend
            Else
                Threading.Thread.Sleep(100)
            End If

            If GetAbort() = True Then
                RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg507)
                Return False
            End If
        Loop

        Return True

    End Function

    ''' <summary>
    ''' Copies pintLen bytes from pstrFile to the stream in chunks of at most 10240 bytes, with
    ''' progress events like RecvFile. pintLen is the size announced in the header sent just before,
    ''' so the server expects exactly that many bytes.
    ''' </summary>
    Private Function SendFile(pobjSock As Net.Sockets.Socket, pobjStream As Net.Sockets.NetworkStream, pstrFile As String, pintLen As Integer) As Boolean

        Dim lintSend As Integer
        Dim lintAdd As Integer
        Dim lbytSend(10240) As Byte
        Dim lDateTime As Date

        Using lobjReader As New IO.FileStream(pstrFile, IO.FileMode.Open, IO.FileAccess.Read)

            lintSend = 0

            RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg509 & vbCrLf & lintSend & "/" & pintLen)

            lDateTime = Now

            Do While pintLen <> lintSend

                If pobjSock.Poll(1000 * 100, Net.Sockets.SelectMode.SelectWrite) = True Then

                    If DateDiff(DateInterval.Second, lDateTime, Now) > 1 Then
                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg509 & vbCrLf & lintSend & "/" & pintLen)
                        lDateTime = Now
                    End If


                    If pintLen - lintSend > 10240 Then
                        lintAdd = lobjReader.Read(lbytSend, 0, 10240)
                    Else
                        lintAdd = lobjReader.Read(lbytSend, 0, pintLen - lintSend)
                    End If

                    pobjStream.Write(lbytSend, 0, lintAdd)

                    lintSend += lintAdd
                Else
                    Threading.Thread.Sleep(100)
                End If

                If GetAbort() = True Then
                    RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg507)
                    Return False
                End If
            Loop
        End Using

        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg509 & vbCrLf & lintSend & "/" & pintLen)

        Return True

    End Function

    ''' <summary>
    ''' Worker thread body. It connects, sends the request frame, then handles server frames until a
    ''' response, an error or an abort ends the exchange. Every exit, including each Exit Sub and
    ''' any exception, reaches the Finally that closes the stream and socket and clears mSock.
    ''' </summary>
    Private Sub ExecRequest()

        Dim lobjAddress As Net.IPAddress
        Dim lobjIpEndPoint As Net.IPEndPoint
        Dim lintLen As Integer
        Dim lstrBuff As String
        Dim lstrCode As String
        Dim lstrFile As String
        Dim lobjFileInfo As IO.FileInfo
        Dim lstrSendBuff As String
        Dim lstrFiller As String = ""
        Dim lobjNetStream As Net.Sockets.NetworkStream = Nothing

        ' Twelve underscores that lead the request body, ahead of the client key.
        lstrFiller = lstrFiller.PadRight(12, "_")

        Try

            Try

                'サーバーのIPアドレスをIPアドレス形式に変換する
                lobjAddress = Net.IPAddress.Parse(mServerIp)

                'エンドポイントを設定する
                lobjIpEndPoint = New Net.IPEndPoint(lobjAddress, mServerPort)

                RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg510)

                'サーバーに接続する
                mSock.Connect(lobjIpEndPoint)

                If GetAbort() = True Then
                    RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg507)
                    Exit Sub
                End If

                lobjNetStream = New Net.Sockets.NetworkStream(mSock)

                RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg511)

            Catch ex As Exception

                RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg512 & vbCrLf & ex.Message)

                'スレッドを終了する
                Exit Sub
            End Try

            Try

                'サーバーに送信するデータを作る
                lstrBuff = lstrFiller & mClientKey.PadRight(20, " ") & mRequest

                lintLen = mEncoding.GetByteCount(lstrBuff)

                ' The 1056 limit counts encoded bytes of filler, key and request together.
                If lintLen > 1056 Then
                    Throw New Exception(My.Resources.msg513)
                End If

                'データ長に符号を付ける
                lstrSendBuff = Format(lintLen, My.Resources.msg529)
                lstrSendBuff = lstrSendBuff & Right$(GetCD(lstrSendBuff), 1)

                'コマンドコードをセットする
                lstrSendBuff = lstrSendBuff & "00002" & lstrBuff

                RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg514)

                'サーバーに送信する
                If SendData(mSock, lobjNetStream, lstrSendBuff) = False Then
                    Exit Sub
                End If

            Catch ex As Exception

                RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg515 & vbCrLf & ex.Message)

                Exit Sub
            End Try

            Do

                Try

                    'サーバーからのデータを受信する
                    If RecvData(mSock, lobjNetStream, lstrSendBuff, 16) = False Then
                        Exit Sub
                    End If

                    '長さを符号の整合性をチェック
                    If GetCD(lstrSendBuff.Substring(0, 10)) <> CType(lstrSendBuff.Substring(10, 1), Integer) Then
                        RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg517)
                        Exit Sub
                    End If

                    ' lintLen is the size of the data after the header; each code below consumes
                    ' it differently.
                    lintLen = CType(lstrSendBuff.Substring(0, 10), Integer)

                Catch ex As Exception

                    RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg516 & vbCrLf & ex.Message)

                    Exit Sub

                End Try

                lstrCode = lstrSendBuff.Substring(11, 5)

                ' Code 00009 carries the final response. Its lintLen bytes are passed as
                ' pstrResponse of an mResponse event, and the exchange ends there.
                If lstrCode = "00009" Then

                    'レスポンスの場合

                    Try
                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg518)

                        'データ部を受信する
                        If RecvData(mSock, lobjNetStream, lstrSendBuff, lintLen) = False Then
                            Exit Sub
                        End If

                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg519)

                        'レスポンス内容を通知する
                        RaiseEvent ClientEvent(EVENT_STATUS.mResponse, lstrSendBuff, "")

                        Exit Sub

                    Catch ex As Exception

                        RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg516 & vbCrLf & ex.Message)

                        Exit Sub
                    End Try

                ElseIf lstrCode = "00003" Then

                    'ファイルの受信要求の場合

                    Try
                        ' Code 00003 sends a file: a 260-byte name, a 520-byte data part, then the
                        ' file bytes, all counted in lintLen. So the file size is lintLen - 780;
                        ' for example, lintLen 10780 gives 10000 bytes.
                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg520)

                        '保存ファイル名を受信する
                        If RecvData(mSock, lobjNetStream, lstrSendBuff, 260) = False Then
                            Exit Sub
                        End If

                        ' TrimEnd strips the space padding of the fixed 260-byte field before
                        ' GetFolderFile checks that the name stays inside the folder.
                        lstrFile = GetFolderFile(lstrSendBuff.TrimEnd())

                        'データ部を受信する
                        If RecvData(mSock, lobjNetStream, lstrSendBuff, 520) = False Then
                            Exit Sub
                        End If

                        'データを受信する
                        If RecvFile(mSock, lobjNetStream, lstrFile, lintLen - 780) = False Then

                            Exit Sub
                        End If

                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg521)

                    Catch ex As Exception

                        RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg516 & vbCrLf & ex.Message)

                        Exit Sub
                    End Try

                    Try
                        'レスポンス部を作る
                        lstrSendBuff = My.Resources.msg529 & "000001"

                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg522)

                        'レスポンスを送信する
                        If SendData(mSock, lobjNetStream, lstrSendBuff) = False Then
                            Exit Sub
                        End If
                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg523)

                    Catch ex As Exception

                        RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg515 & vbCrLf & ex.Message)

                        Exit Sub
                    End Try

                ElseIf lstrCode = "00004" Then

                    'ファイルの送信要求の場合

                    Try
                        ' Code 00004 requests a file. The data part of lintLen bytes is the file
                        ' name, which must resolve inside the folder.
                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg524)

                        'データ部を受信する
                        If RecvData(mSock, lobjNetStream, lstrSendBuff, lintLen) = False Then
                            Exit Sub
                        End If

                        lstrFile = GetFolderFile(lstrSendBuff.TrimEnd())

                    Catch ex As Exception

                        RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg516 & vbCrLf & ex.Message)

                        Exit Sub
                    End Try

                    Try

                        ' FileInfo.Length throws for a missing file, and that is reported with
                        ' msg515.
                        lobjFileInfo = New System.IO.FileInfo(lstrFile)

                        ' Files over 16777216 bytes are refused, which also keeps the CInt
                        ' conversion for SendFile within Integer range.
                        If lobjFileInfo.Length > 16777216 Then
                            Throw New Exception(My.Resources.msg525)
                        End If

                        'データ長に符号を付ける
                        lstrSendBuff = Format(lobjFileInfo.Length, My.Resources.msg529)
                        lstrSendBuff = lstrSendBuff & Right$(GetCD(lstrSendBuff), 1)

                        'ステータスコードを付加する
                        lstrSendBuff = lstrSendBuff & "00001"

                        'ヘッダを送信する
                        If SendData(mSock, lobjNetStream, lstrSendBuff) = False Then
                            Exit Sub
                        End If

                        'ファイルを送信する
                        If SendFile(mSock, lobjNetStream, lstrFile, CInt(lobjFileInfo.Length)) = False Then
                            Exit Sub
                        End If

                        RaiseEvent ClientEvent(EVENT_STATUS.mInformation, "", My.Resources.msg526)

                    Catch ex As Exception

                        RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg515 & vbCrLf & ex.Message)

                        Exit Sub
                    Finally
                        lobjFileInfo = Nothing
                    End Try

                Else
                    ' Any other code is treated as a protocol error and ends the exchange.
                    RaiseEvent ClientEvent(EVENT_STATUS.mError, "", My.Resources.msg517)
                    Exit Sub
                End If

            Loop

        Catch

        Finally

            ' The stream and socket are released whether the exchange succeeded, failed or was
            ' aborted; clearing mSock is what lets StartRequest accept the next request.
            If Not lobjNetStream Is Nothing Then
                Try
                    lobjNetStream.Close()
                Catch

                End Try

                Try
                    lobjNetStream.Dispose()
                Catch

                End Try

                lobjNetStream = Nothing
            End If

            Try
                '　ソケットを閉じる
                mSock.Close()
            Catch

            End Try

            mSock = Nothing

            lobjIpEndPoint = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Raised from the worker thread, so handlers run on that thread, not on the thread that called
    ''' StartRequest.
    ''' </summary>
    Public Event ClientEvent As ClientEventDelegate

    Public Delegate Sub ClientEventDelegate(ByVal pintStatus As EVENT_STATUS, pstrResponse As String, pstrMessage As String)

    ''' <summary>
    ''' mInformation carries progress text in pstrMessage, mResponse carries the server's reply in
    ''' pstrResponse, and mError carries the reason in pstrMessage. Each mResponse or mError is
    ''' followed by the end of the exchange.
    ''' </summary>
    Enum EVENT_STATUS
        mInformation
        mResponse
        mError

    End Enum

End Class
