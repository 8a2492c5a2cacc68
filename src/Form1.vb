Imports System.IO

''' <summary>
''' A Windows Forms front end that checks the chosen system folder, IP address and port, and then
''' starts or stops the Server in mdlElvitroServer. While the server runs, the form shows the
''' address and port as a QR code. Starting goes from btnSwitch_Click to mdlSwitch, which fills the
''' shared folder variables (root, Log, Files, Work), creates any that are missing and calls
''' StartServer. Server events arrive in mdlElvitroServer_ServerEvent, which reads the command code
''' and step tag, reads or writes files under the Files folder, and sends a file or a response back
''' through the same handle. Every log line and UI change goes through Invoke to mdlAddLog or
''' mdlSwitch. Settings are loaded in Form1_Load and saved in Form1_Closed.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Created in Form1_Load and set to Nothing in Form1_Closed. Because it is declared WithEvents,
    ''' mdlElvitroServer_ServerEvent receives its ServerEvent.
    ''' </summary>
    Public WithEvents mdlElvitroServer As Server = Nothing
    Public mdlobjForLock As New Object

#Region "デリゲート定義"

    ''' <summary>
    ''' Has the same signature as mdlAddLog so that the server event handler can marshal a log entry
    ''' to the form's thread with Invoke.
    ''' </summary>
    Private Delegate Sub mdlAddLogDelegate(ByVal pstrHtNo As String, ByVal pstrHtIpAddress As String, ByVal pstrValue As String)
    ''' <summary>
    ''' Has the same signature as mdlSwitch so that a server stop or error event can reset the form
    ''' to its stopped state through Invoke.
    ''' </summary>
    Private Delegate Sub mdlSwitchDelegate(ByVal pbooSwitch As Boolean)

#End Region

    ''' <summary>
    ''' 切替ボタン押下処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnSwitch_Click(sender As Object, e As EventArgs) Handles btnSwitch.Click

        ' フォルダの存在チェック
        If System.IO.Directory.Exists(Me.txtFolder.Text) = False Then
            ' All three input checks show this same settings message, and each one returns before
            ' the server state is touched.
            MsgBox(My.Resources.Disp014_Setting, MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' IPアドレス選択チェック
        If Me.cmbIpAddress.SelectedIndex = -1 Then
            MsgBox(My.Resources.Disp014_Setting, MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' ポート番号数値チェック
        If IsNumeric(Me.txtPortNumber.Text) = False Then
            ' This check only confirms that the text is numeric. mdlSwitch converts it with CInt,
            ' so "8080.6" becomes 8081, and a value too large for Integer raises an exception
            ' there.
            MsgBox(My.Resources.Disp014_Setting, MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' The button caption holds the running state. If it still shows the start text, True is
        ' passed and the server starts. Otherwise False is passed and the server stops. mdlSwitch
        ' changes the caption only after a start succeeds or a stop has been attempted.
        Call mdlSwitch(Me.btnSwitch.Text = My.Resources.Disp004_btnStart)

    End Sub

    ''' <summary>
    ''' QRコードを消去する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mdlClearQR()

        ' Removes the QR image when the server stops, so a stale address is not left on screen.
        Me.picQR.Image = Nothing

    End Sub

    ''' <summary>
    ''' QRコードを描く
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mdlDrawQR()

        With Me
            Dim lobjWriter As New ZXing.BarcodeWriter

            Dim lstrQRString As String = ""

            lstrQRString = "SUISUI_SETTING_QR" & vbTab & Me.cmbIpAddress.Text & vbTab & Me.txtPortNumber.Text

            lobjWriter.Format = ZXing.BarcodeFormat.QR_CODE
            ' The image is 80 by 80 pixels with a one-module margin. The text is encoded as UTF-8
            ' with error correction level M.
            lobjWriter.Options.Height = 80
            lobjWriter.Options.Width = 80
            lobjWriter.Options.Margin = 1
            lobjWriter.Options.Hints(ZXing.EncodeHintType.CHARACTER_SET) = "UTF-8"
            lobjWriter.Options.Hints(ZXing.EncodeHintType.ERROR_CORRECTION) = ZXing.QrCode.Internal.ErrorCorrectionLevel.M
            .picQR.Image = lobjWriter.Write(lstrQRString)
        End With
    End Sub

#Region "フォームイベント"

    ''' <summary>
    ''' Upgrades and restores the settings, sets the label captions, creates the Server, and fills
    ''' the IP list from the server's address list.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' アップデートが必要とされている場合
        If My.Settings.UpdateRequired = True Then

            ' アップデートの実行
            My.Settings.Upgrade()
            ' Clearing the flag and saving straight away means the Upgrade call runs only on a
            ' start where the flag is still True.
            My.Settings.UpdateRequired = False
            My.Settings.Save()

        End If

        ' フォームタイトルを設定する
        Me.Text = "SUISUI Server Ver" & My.Application.Info.Version.ToString

        ' 項目名の設定
        Me.lblFolder.Text = My.Resources.Disp001_SystemFolder
        Me.lblIpAddress.Text = My.Resources.Disp002_IpAddress
        Me.lblPortNumber.Text = My.Resources.Disp003_PortNumber

        ' ボタンの設定
        Me.btnSwitch.Text = My.Resources.Disp004_btnStart

        ' ライセンス表記の設定
        Me.txtLicense.Text = My.Resources.Disp014_License
        ' The import button is enabled here and is disabled by mdlSwitch while the server runs.
        Me.btnImport.Text = My.Resources.msg548

        ' サーバーモジュール起動
        Me.mdlElvitroServer = New Server("")

        ' IPアドレスの選択リストの作成
        Dim larrIpAddress As ArrayList = Me.mdlElvitroServer.GetIpAddressList()
        ' The same counter is used for both loops below: first to copy the addresses, then to find
        ' the saved one.
        Dim lintIndex As Integer = 0

        Me.cmbIpAddress.Items.Clear()
        ' Entries are copied in the order that GetIpAddressList returns them.
        For lintIndex = 0 To larrIpAddress.Count - 1
            Me.cmbIpAddress.Items.Add(larrIpAddress(lintIndex))
        Next lintIndex

        If Me.cmbIpAddress.Items.Count <> 0 Then
            ' The default is the last entry, and the loop below overrides it when the saved
            ' address is present. With entries A, B, C and a saved B, index 1 is selected; with a
            ' saved D, index 2 stays selected. An empty list leaves nothing selected, and
            ' btnSwitch_Click will then refuse to start.
            Me.cmbIpAddress.SelectedIndex = Me.cmbIpAddress.Items.Count - 1
        End If

        For lintIndex = 0 To Me.cmbIpAddress.Items.Count - 1
            ' The first match wins, so duplicate addresses in the list resolve to the earliest
            ' one.
            If Me.cmbIpAddress.Items(lintIndex) = My.Settings.IpAddress Then
                Me.cmbIpAddress.SelectedIndex = lintIndex
                Exit For
            End If
        Next lintIndex

        ' The port and folder are restored as plain text, without validation; btnSwitch_Click
        ' checks them before a start.
        Me.txtPortNumber.Text = My.Settings.PortNumber
        Me.txtFolder.Text = My.Settings.SystemFolder

    End Sub

    Private Sub Form1_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed

        ' The current values are saved whether or not they were ever used to start the server.
        ' With an empty IP list, SelectedItem is Nothing.
        My.Settings.IpAddress = Me.cmbIpAddress.SelectedItem
        My.Settings.PortNumber = Me.txtPortNumber.Text
        My.Settings.SystemFolder = Me.txtFolder.Text
        My.Settings.Save()

        ' Any error from StopServer is swallowed so that closing is never blocked. The settings
        ' were already saved above.
        Try
            If mdlElvitroServer IsNot Nothing Then
                mdlElvitroServer.StopServer()
            End If

        Catch ex As Exception

        End Try

        mdlElvitroServer = Nothing

    End Sub

    Private Sub btnFolder_Click(sender As Object, e As EventArgs) Handles btnFolder.Click

        If Me.fbdWork.ShowDialog() = DialogResult.OK Then
            ' The chosen path is passed through GetAddYenString before being shown. This is the
            ' same helper that mdlSwitch applies before appending subfolder names.
            Me.txtFolder.Text = GetAddYenString(Me.fbdWork.SelectedPath)
        End If

    End Sub

#End Region

#Region "モジュール"

    ''' <summary>
    ''' Appends one line to the named file as UTF-8, creating the file if needed, and returns True.
    ''' On any error it puts the message at the top of the history list and returns False. mdlAddLog
    ''' treats False as a signal to move to the next file name.
    ''' </summary>
    Private Function mdlOutputLog(ByVal pstrFile As String, ByVal pstrMessage As String)

        Try
            Using lobjWriter As New StreamWriter(pstrFile, True, System.Text.Encoding.GetEncoding("UTF-8"))
                lobjWriter.WriteLine(pstrMessage)
            End Using
            Return True
        Catch ex As Exception
            Me.lstHistory.Items.Insert(0, My.Resources.Disp006_OutputLogError + vbCrLf + ex.Message)
            ' Lets the list repaint at once, because mdlAddLog may call this method many times in
            ' a row while it searches for a writable file name.
            Application.DoEvents()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds a timestamped line to the top of the history list and appends it to the current day's
    ''' file in the Log folder. It touches controls, so the server event handler reaches it only
    ''' through Invoke.
    ''' </summary>
    Private Sub mdlAddLog(ByVal pstrHtNo As String, ByVal pstrHtIpAddress As String, ByVal pstrValue As String)

        Try

            Dim lstrHtNoLog As String = IIf(pstrHtNo.TrimEnd = "", "", " " & pstrHtNo.TrimEnd & "(" & pstrHtIpAddress.TrimEnd & ")")
            Dim lstrLog As String = "[" & Format(Now, "yyyy/MM/dd HH:mm:ss") & lstrHtNoLog & "]" & pstrValue

            ' The newest entry is placed at index 0, so the list reads newest first.
            Me.lstHistory.Items.Insert(0, lstrLog)

            ' The file name is the date stem yyyyMMdd, optionally followed by "_nnnn". Its first
            ' eight characters are always the date, which the day-change check below relies on.
            If mdlstrLogFile = "" Then
                ' ログファイル名が設定されていない場合は作成する
                mdlstrLogFile = Format(Now, "yyyyMMdd")
            Else
                ' When the date part no longer matches today, the name is reset to the bare date,
                ' which also drops any counter suffix.
                If mdlstrLogFile.Substring(0, 8).Equals(Format(Now, "yyyyMMdd")) = False Then
                    ' 日付が進んでいる場合は新しいファイル名を作成する
                    mdlstrLogFile = Format(Now, "yyyyMMdd")
                End If
            End If

            ' Each failed write moves to the next name and tries again. If "yyyyMMdd" fails, the
            ' next name is "yyyyMMdd_0001". If that fails, characters 9 to 12 ("0001") are read, 1
            ' is added, and the next name is "yyyyMMdd_0002". The later names stay in use for the
            ' rest of the day.
            Do While mdlOutputLog(mdlstrLogFolder & mdlstrLogFile & ".txt", lstrLog) = False
                If mdlstrLogFile.Length = 8 Then
                    ' ログファイル名に連番がない場合は作成する
                    mdlstrLogFile = mdlstrLogFile + "_" + "0001"
                Else
                    ' ログファイル名に連番がある場合はカウントアップする
                    Dim lIntNum As Integer = CType(mdlstrLogFile.Substring(9, 4), Integer) + 1
                    ' After "_9999" fails, the counter reaches 10000. The exception stops the loop
                    ' and is caught below.
                    If lIntNum >= 10000 Then
                        ' カウンターが上限に達した場合
                        Throw New Exception(My.Resources.Disp007_LogFileCounterLimit)
                    End If
                    ' The name is rebuilt from the date stem and the counter padded to four
                    ' digits, so the Substring(9, 4) read above always finds four digits.
                    mdlstrLogFile = mdlstrLogFile.Substring(0, 8) & "_" & Format(lIntNum, "0000")
                End If
            Loop

            ' The line has already been written at this point. Exit Sub skips the error handler.
            Exit Sub

        Catch ex As Exception
            ' Write errors are already shown in the list, so this modal box appears only for
            ' errors such as the counter limit. The line stays in the list but is not in any file.
            MsgBox(My.Resources.Disp006_OutputLogError + vbCrLf + ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Checks that a file name sent by the client resolves to a path inside pstrFolder. With folder
    ''' "C:\Sys\Files\", the name "a.txt" passes. "..\x.txt" resolves to "C:\Sys\x.txt" and is
    ''' rejected. An empty name resolves to the folder itself, whose length is not greater than the
    ''' base, so it is also rejected.
    ''' </summary>
    Private Function mdlGetFilePath(ByVal pstrFolder As String, ByVal pstrName As String) As String

        Dim lstrBase As String = Path.GetFullPath(pstrFolder)
        ' Adds a trailing separator so that the prefix test cannot accept a sibling folder:
        ' "C:\Sys\Files2\a" does not start with "C:\Sys\Files\".
        If Not lstrBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            lstrBase = lstrBase & Path.DirectorySeparatorChar
        End If
        Dim lstrPath As String = Path.GetFullPath(pstrFolder & pstrName)

        ' 指定フォルダ配下のファイルであることを確認する
        If lstrPath.Length <= lstrBase.Length OrElse Not lstrPath.StartsWith(lstrBase, System.StringComparison.OrdinalIgnoreCase) Then
            ' The message is the rejected name. The handler's catch blocks send ex.Message back to
            ' the client in a "9" response.
            Throw New ArgumentException(pstrName)
        End If

        ' Returns the plain concatenation rather than the normalised full path. Only the check
        ' above uses the normalised form.
        Return pstrFolder & pstrName

    End Function

    ''' <summary>
    ''' True starts the server and locks the settings controls. False stops the server and unlocks
    ''' them. Called from btnSwitch_Click and, through Invoke, from server stop and error events.
    ''' </summary>
    Private Sub mdlSwitch(ByVal pbooSwith As Boolean)

        Try

            If pbooSwith = True Then

                '-----------------------------------------
                ' サーバ起動する場合の処理
                '-----------------------------------------

                ' パス変数の取得
                Try

                    ' Sets the shared root, Log, Files and Work folder variables and creates the
                    ' subfolders if they are missing. btnImport_Click repeats the same steps
                    ' before opening Form2.
                    mdlstrFolder = GetAddYenString(Me.txtFolder.Text)

                    ' フォルダの存在チェック
                    If System.IO.Directory.Exists(mdlstrFolder) = True Then

                        ' フォルダの設定
                        mdlstrLogFolder = GetAddYenString(mdlstrFolder & "Log")

                        If System.IO.Directory.Exists(mdlstrLogFolder) = False Then
                            System.IO.Directory.CreateDirectory(mdlstrLogFolder)
                        End If

                        mdlstrFileFolder = GetAddYenString(mdlstrFolder & "Files")

                        If System.IO.Directory.Exists(mdlstrFileFolder) = False Then
                            System.IO.Directory.CreateDirectory(mdlstrFileFolder)
                        End If

                        mdlstrWorkFolder = GetAddYenString(mdlstrFolder & "Work")

                        If System.IO.Directory.Exists(mdlstrWorkFolder) = False Then
                            System.IO.Directory.CreateDirectory(mdlstrWorkFolder)
                        End If

                    End If

                    ' サーバーの起動
                    Dim lstrErrorMessage As String = ""
                    ' lstrErrorMessage is passed to StartServer and shown when it returns False.
                    ' In that case the controls stay enabled and the caption still shows the start
                    ' text, so the next click tries to start again.
                    If Not mdlElvitroServer.StartServer("", Me.cmbIpAddress.SelectedItem, CInt(Me.txtPortNumber.Text), lstrErrorMessage) Then
                        MsgBox(lstrErrorMessage, MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If

                    ' ユーザー操作を無効にする
                    Me.cmbIpAddress.Enabled = False
                    Me.txtPortNumber.Enabled = False
                    Me.txtFolder.Enabled = False
                    Me.btnFolder.Enabled = False
                    ' Once the caption is the stop text, the next click of btnSwitch passes False.
                    Me.btnSwitch.Text = My.Resources.Disp005_btnStop
                    Me.btnSwitch.BackColor = Color.LightGreen

                    ' Import is blocked while the server runs.
                    Me.btnImport.Enabled = False

                    ' The QR code is drawn only after a successful start, so it shows the address
                    ' and port actually in use.
                    Call Me.mdlDrawQR()

                Catch ex As Exception
                    ' Errors such as a CInt overflow or a failed folder creation are shown here.
                    ' The controls are then left as they were before the click.
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try

            Else

                '-----------------------------------------
                ' サーバを停止する場合
                '-----------------------------------------

                Try

                    ' StopServer is called even when this method was invoked because the server
                    ' reported that it had stopped.
                    mdlElvitroServer.StopServer()

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                Finally

                    ' Runs in Finally, so the form returns to its stopped state even if StopServer
                    ' throws.
                    Me.cmbIpAddress.Enabled = True
                    Me.txtPortNumber.Enabled = True
                    Me.txtFolder.Enabled = True
                    Me.btnFolder.Enabled = True
                    Me.btnSwitch.Text = My.Resources.Disp004_btnStart
                    Me.btnSwitch.BackColor = Color.WhiteSmoke

                    Me.btnImport.Enabled = True

                    Call Me.mdlClearQR()

                End Try

            End If

        Catch ex As Exception

            ' Catches anything raised outside the two inner Try blocks.
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        End Try

    End Sub

#End Region

#Region "イベント処理"

    ''' <summary>
    ''' Handles every Server event. pobjHandle is passed back unchanged to Response, SendFile and
    ''' ReceiveFile. The request is split on tabs: field 0 is the command code, and pstrTag selects
    ''' the step. Several steps finish with a SendFile or ReceiveFile call whose last argument is
    ''' the tag that the next step of the same command handles below.
    ''' </summary>
    Private Sub mdlElvitroServer_ServerEvent(pobjHandle As Object, pintStatus As Server.EVENT_STATUS, pstrClientIp As String, pstrClientKey As String, pstrRequest As String, pstrTag As String, pstrMessage As String) Handles mdlElvitroServer.ServerEvent

        Dim larrSplit() As String = Nothing
        Dim lstrResponse As String = ""
        Dim lintTotal As Integer = 0
        Dim lstrMessage As String = ""

        Dim lstrFilePath As String
        Dim lstrFilePathFrom As String
        Dim lstrFilePathTo As String

        ' Each client gets a work folder named after its trimmed key. It is created on every
        ' event, including server-only events, before the Try block, so an error here is not
        ' caught by this handler.
        Dim lstrWorkFolder As String = mdlstrWorkFolder & pstrClientKey.TrimEnd
        lstrWorkFolder = GetAddYenString(lstrWorkFolder)

        If Not Directory.Exists(lstrWorkFolder) Then
            Directory.CreateDirectory(lstrWorkFolder)
        End If

        Try

            ' Split always returns at least one element, even for an empty request, so reading
            ' field 0 is safe. When a higher field is missing and is read inside an inner Try, the
            ' client receives a "9" response.
            larrSplit = Split(pstrRequest, vbTab)

            Select Case pintStatus
                ' Invoke blocks until mdlAddLog has finished on the form's thread.
                Case Server.EVENT_STATUS.mServer_Information
                    ' サーバーからのイベント（情報）があった場合
                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), "", pstrClientIp, pstrMessage)
                    Exit Select

                Case Server.EVENT_STATUS.mServer_Stop
                    ' サーバーが停止した場合
                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), "", pstrClientIp, pstrMessage)
                    ' The event is logged and then mdlSwitch(False) resets the controls, clears
                    ' the QR code and calls StopServer.
                    Invoke(New mdlSwitchDelegate(AddressOf Me.mdlSwitch), False)
                    Exit Select

                Case Server.EVENT_STATUS.mServer_Error
                    ' サーバーに例外があった場合
                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), "", pstrClientIp, pstrMessage)
                    Invoke(New mdlSwitchDelegate(AddressOf Me.mdlSwitch), False)
                    Exit Select

                ' The three client statuses share one dispatch. Which step runs depends only on
                ' the command code and pstrTag, not on the status.
                Case Server.EVENT_STATUS.mClient_Request,
                     Server.EVENT_STATUS.mClient_SendFileOK,
                     Server.EVENT_STATUS.mClient_ReceiveFileOK

                    ' クライアントからのコマンドが到着した場合

                    Select Case larrSplit(0)

                        ' Step "" builds a list file in the client's work folder and sends it with
                        ' tag "1". Step "1" answers with success.
                        Case "301"

                            Select Case pstrTag
                                Case ""
                                    ' クライアントからの第３種電子処方箋クリア要求の場合
                                    lstrFilePath = lstrWorkFolder + "F3_ListFile.txt"
                                    '   コマンド受信通知
                                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp008_Request & ":" & Replace(pstrRequest, vbTab, "|"))
                                    '   リストファイル作成
                                    Try
                                        ' If the call returns False, lintTotal and lstrMessage as
                                        ' they stand after it form the response "code TAB total
                                        ' TAB message".
                                        If pubF3_CreateListFile(larrSplit, mdlstrFileFolder, lstrFilePath, lintTotal, lstrMessage) = True Then

                                            '   リストファイル転送
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp009_Send & ":" & larrSplit(0) & "|" & lstrFilePath)
                                            ' The remote name is only the file name of the list,
                                            ' without the work folder path.
                                            mdlElvitroServer.SendFile(pobjHandle, lstrFilePath, System.IO.Path.GetFileName(lstrFilePath), "", "1")
                                        Else
                                            '   失敗応答
                                            lstrResponse = larrSplit(0) & vbTab & lintTotal.ToString() & vbTab & lstrMessage
                                            '   応答通知
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                            '   応答送信
                                            mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                        End If
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        ' A "9" in the second field marks an exception, and the
                                        ' exception text is sent in the third field.
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try

                                Case "1"
                                    ' クライアントからのクリア確認の場合
                                    Try
                                        '   成功応答
                                        lstrResponse = larrSplit(0) & vbTab & "0" & vbTab & ""
                                        '   応答通知
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                        '   応答送信
                                        mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try
                            End Select
                            Exit Select

                        ' Step "" sends the file named in field 1 with tag "1". Step "1" runs
                        ' pubF3_CreateEmptyFile and rebuilds the list, then sends it with tag "2".
                        ' Step "2" answers with success.
                        Case "302"

                            Select Case pstrTag
                                Case ""
                                    ' クライアントからのファイル情報要求の場合
                                    '   コマンド受信通知
                                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp008_Request & ":" & Replace(pstrRequest, vbTab, "|"))
                                    '   ファイル転送
                                    Try
                                        ' The client-supplied name is checked against the Files
                                        ' folder before the file is sent.
                                        lstrFilePath = mdlGetFilePath(mdlstrFileFolder, larrSplit(1))
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp009_Send & ":" & larrSplit(0) & "|" & lstrFilePath)
                                        ' The remote name is field 1 exactly as the client sent
                                        ' it.
                                        mdlElvitroServer.SendFile(pobjHandle, lstrFilePath, larrSplit(1), "", "1")
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try
                                Case "1"

                                    ' クライアントからの受信完了の場合

                                    lstrFilePath = lstrWorkFolder + "F3_ListFile.txt"
                                    '   リストファイルの更新
                                    Try
                                        ' Field 2 is checked here. mdlGetFilePath throws for a
                                        ' name outside the Files folder, so neither create call
                                        ' below runs for such a name.
                                        lstrFilePathFrom = mdlGetFilePath(mdlstrFileFolder, larrSplit(2))
                                        ' AndAlso means the list is built only if
                                        ' pubF3_CreateEmptyFile returned True. Both calls take the
                                        ' same lintTotal and lstrMessage, so a failure response
                                        ' carries the values of whichever call ran last.
                                        If pubF3_CreateEmptyFile(larrSplit, mdlstrFileFolder, lstrFilePathFrom, lintTotal, lstrMessage) = True AndAlso pubF3_CreateListFile(larrSplit, mdlstrFileFolder, lstrFilePath, lintTotal, lstrMessage) = True Then

                                            '   リストファイル転送
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp009_Send & ":" & larrSplit(0) & "|" & lstrFilePath)
                                            ' Tag "2" routes the client's next message to the
                                            ' completion step below.
                                            mdlElvitroServer.SendFile(pobjHandle, lstrFilePath, System.IO.Path.GetFileName(lstrFilePath), "", "2")
                                        Else
                                            '   失敗応答
                                            lstrResponse = larrSplit(0) & vbTab & lintTotal.ToString() & vbTab & lstrMessage
                                            '   応答通知
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                            '   応答送信
                                            mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                        End If
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try
                                Case "2"
                                    ' クライアントから完了の場合
                                    Try
                                        '   成功応答
                                        lstrResponse = larrSplit(0) & vbTab & "0" & vbTab & ""
                                        '   応答通知
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                        '   応答送信
                                        mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try
                            End Select
                            Exit Select

                        ' Step "" receives the remote file named in field 2 into the Files path
                        ' named in field 3, with tag "1". Step "1" deletes the file named in field
                        ' 1 and sends a rebuilt list with tag "2". Step "2" answers with success.
                        Case "303"

                            Select Case pstrTag
                                Case ""
                                    ' クライアントからのファイル送信要求の場合
                                    lstrFilePathFrom = larrSplit(2)
                                    '   コマンド受信通知
                                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp008_Request & ":" & Replace(pstrRequest, vbTab, "|"))
                                    '   ファイル受信
                                    Try
                                        ' Only the local destination is checked. The remote source
                                        ' from field 2 is passed through as it was sent.
                                        lstrFilePathTo = mdlGetFilePath(mdlstrFileFolder, larrSplit(3))
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp012_Receive & ":" & larrSplit(0) & "|" & lstrFilePathTo)
                                        ' The arguments are the local destination, then the remote
                                        ' source, then tag "1".
                                        mdlElvitroServer.ReceiveFile(pobjHandle, lstrFilePathTo, lstrFilePathFrom, "1")
                                    Catch ex As Exception
                                        '   失敗応答
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try
                                Case "1"
                                    ' クライアントからの削除を実行カウント通知の場合
                                    lstrFilePath = lstrWorkFolder + "F3_ListFile.txt"
                                    Try
                                        lstrFilePathTo = mdlGetFilePath(mdlstrFileFolder, larrSplit(1))
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp010_Delete & ":" & larrSplit(0) & "|" & lstrFilePathTo)
                                        ' File.Delete does not throw when the file is already
                                        ' missing, so the list is still rebuilt in that case.
                                        System.IO.File.Delete(lstrFilePathTo)

                                        ' リストファイル作成
                                        If pubF3_CreateListFile(larrSplit, mdlstrFileFolder, lstrFilePath, lintTotal, lstrMessage) = True Then
                                            '   リストファイル転送
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp009_Send & ":" & larrSplit(0) & "|" & lstrFilePath)
                                            mdlElvitroServer.SendFile(pobjHandle, lstrFilePath, System.IO.Path.GetFileName(lstrFilePath), "", "2")
                                        Else
                                            '   失敗応答
                                            lstrResponse = larrSplit(0) & vbTab & lintTotal.ToString() & vbTab & lstrMessage
                                            '   応答通知
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                            '   応答送信
                                            mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                        End If
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try

                                Case "2"
                                    ' クライアントから完了の場合
                                    Try
                                        '   成功応答
                                        lstrResponse = larrSplit(0) & vbTab & "0" & vbTab & ""
                                        '   応答通知
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                        '   応答送信
                                        mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try
                            End Select
                            Exit Select

                        ' Step "" deletes the file named in field 1 and sends a rebuilt list with
                        ' tag "1". Step "1" answers with success. The flow has one step fewer than
                        ' command 303.
                        Case "304"

                            Select Case pstrTag
                                Case ""

                                    ' クライアントからのファイル削除要求の場合
                                    lstrFilePath = lstrWorkFolder + "F3_ListFile.txt"
                                    '   コマンド受信通知
                                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp008_Request & ":" & Replace(pstrRequest, vbTab, "|"))
                                    Try
                                        lstrFilePathTo = mdlGetFilePath(mdlstrFileFolder, larrSplit(1))
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp010_Delete & ":" & larrSplit(0) & "|" & lstrFilePathTo)
                                        System.IO.File.Delete(lstrFilePathTo)

                                        ' リストファイル作成
                                        If pubF3_CreateListFile(larrSplit, mdlstrFileFolder, lstrFilePath, lintTotal, lstrMessage) = True Then
                                            '   リストファイル転送
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp009_Send & ":" & larrSplit(0) & "|" & lstrFilePath)
                                            ' Unlike command 303, tag "1" is used here, because
                                            ' step "1" of this command is its completion step.
                                            mdlElvitroServer.SendFile(pobjHandle, lstrFilePath, System.IO.Path.GetFileName(lstrFilePath), "", "1")
                                        Else
                                            '   失敗応答
                                            lstrResponse = larrSplit(0) & vbTab & lintTotal.ToString() & vbTab & lstrMessage
                                            '   応答通知
                                            Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                            '   応答送信
                                            mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                        End If
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try

                                Case "1"
                                    ' クライアントから完了の場合
                                    Try
                                        '   成功応答
                                        lstrResponse = larrSplit(0) & vbTab & "0" & vbTab & ""
                                        '   応答通知
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, My.Resources.Disp011_Response & ":" & Replace(lstrResponse, vbTab, "|"))
                                        '   応答送信
                                        mdlElvitroServer.Response(pobjHandle, lstrResponse, "")
                                    Catch ex As Exception
                                        Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, ex.Message)
                                        mdlElvitroServer.Response(pobjHandle, larrSplit(0) & vbTab & "9" & vbTab & ex.Message, "")
                                    End Try
                            End Select
                            Exit Select

                    End Select

                    ' A command code that matches none of the cases gets no response and no log
                    ' entry.
                    Exit Select

                Case Server.EVENT_STATUS.mClient_Error
                    ' 例外を受信した場合
                    Invoke(New mdlAddLogDelegate(AddressOf Me.mdlAddLog), pstrClientKey, pstrClientIp, pstrMessage)
                    Exit Select

            End Select

        Catch ex As Exception

            ' Any error outside the inner Try blocks, such as a missing field read before one of
            ' them, is shown on the server screen. No response is sent to the client.
            MsgBox(My.Resources.Disp013_CommunicationError & vbCrLf & ex.Message, MsgBoxStyle.Critical)

        End Try

    End Sub

    Private Sub lstHistory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstHistory.SelectedIndexChanged

        ' Shows the selected entry in full, which lets error entries containing a line break be
        ' read.
        Me.txtHistory.Text = Me.lstHistory.SelectedItem

    End Sub

    ''' <summary>
    ''' Sets up the same folder variables and subfolders as a server start, then opens Form2 as a
    ''' modal dialog. mdlSwitch disables this button while the server runs.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click

        Try

            mdlstrFolder = GetAddYenString(Me.txtFolder.Text)

            ' フォルダの存在チェック
            If System.IO.Directory.Exists(mdlstrFolder) = True Then

                ' フォルダの設定
                mdlstrLogFolder = GetAddYenString(mdlstrFolder & "Log")

                If System.IO.Directory.Exists(mdlstrLogFolder) = False Then
                    System.IO.Directory.CreateDirectory(mdlstrLogFolder)
                End If

                mdlstrFileFolder = GetAddYenString(mdlstrFolder & "Files")

                If System.IO.Directory.Exists(mdlstrFileFolder) = False Then
                    System.IO.Directory.CreateDirectory(mdlstrFileFolder)
                End If

                mdlstrWorkFolder = GetAddYenString(mdlstrFolder & "Work")

                If System.IO.Directory.Exists(mdlstrWorkFolder) = False Then
                    System.IO.Directory.CreateDirectory(mdlstrWorkFolder)
                End If

            Else
                ' Unlike mdlSwitch, this method stops when the folder is missing, so Form2 never
                ' opens without the folder variables set.
                MsgBox(My.Resources.Disp014_Setting, MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' ShowDialog blocks until Form2 closes, and the form is disposed straight after.
            Dim Form2 As New Form2()
            Form2.ShowDialog()
            Form2.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

End Class
