' The windows share one display, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Form1 shown on a temporary system folder with 127.0.0.1 chosen and a free port, a user who
''' answers the modal dialogs from a timer, and a Client whose requests are waited for.
''' </summary>
Friend Class Harness
    Implements IDisposable

    Public ReadOnly Folder As String = NewFolder()
    Public ReadOnly ClientFolder As String = Folder & "Client" & Path.DirectorySeparatorChar
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Form As New Form1()
    ' The texts of the message boxes that the user answered, in order.
    Public ReadOnly Messages As New List(Of String)
    ' What the user does once the import dialog opens.
    Public OnImportDialog As Action(Of Form2)
    Private WithEvents mUser As New Timer With {.Interval = 50}
    ' Whether the server started and then ended, heard after Form1's own handler.
    Private mServerStarted As Boolean
    Private mServerEnded As Boolean

    Public Sub New()
        Directory.CreateDirectory(ClientFolder)
        ' A new run of the program starts without a log file name.
        mdlstrLogFile = ""
        Form.Show()
        ' Added after Form1's handler, so it hears each event once Form1 has handled it.
        AddHandler Form.mdlElvitroServer.ServerEvent,
            Sub(pobjHandle, pintStatus, pstrIp, pstrKey, pstrRequest, pstrTag, pstrMessage)
                If pintStatus = Server.EVENT_STATUS.mServer_Information AndAlso pstrMessage = My.Resources.msg009 Then mServerStarted = True
                If pintStatus = Server.EVENT_STATUS.mServer_Stop OrElse pintStatus = Server.EVENT_STATUS.mServer_Error Then mServerEnded = True
            End Sub
        Form.cmbIpAddress.Items.Add("127.0.0.1")
        Form.cmbIpAddress.SelectedItem = "127.0.0.1"
        Form.txtFolder.Text = Folder
        Form.txtPortNumber.Text = Port.ToString()
        mUser.Start()
    End Sub

    ''' <summary>Makes an empty temporary folder and returns its path, ending in a separator.</summary>
    Public Shared Function NewFolder() As String
        NewFolder = Path.Combine(Path.GetTempPath(), "suisui" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(NewFolder)
    End Function

    Public Shared Function FreePort() As Integer
        Dim lobjListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        lobjListener.Start()
        FreePort = CType(lobjListener.LocalEndpoint, Net.IPEndPoint).Port
        lobjListener.Stop()
    End Function

    Public Shared Sub WaitFor(pobjCondition As Func(Of Boolean))
        Dim ldtmLimit As Date = Now.AddSeconds(20)
        Do Until pobjCondition()
            If Now > ldtmLimit Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Presses the first button (OK or Yes) of each message box, and acts once in the import dialog.
    ' Mono's message box keeps its text in the field msgbox_text.
    Private Sub mUser_Tick(sender As Object, e As EventArgs) Handles mUser.Tick
        For Each lobjForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            Dim lobjText = lobjForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If lobjText IsNot Nothing AndAlso lobjForm.DialogResult = DialogResult.None Then
                Messages.Add(CStr(lobjText.GetValue(lobjForm)))
                lobjForm.Controls.OfType(Of Button).First().PerformClick()
            ElseIf TypeOf lobjForm Is Form2 AndAlso lobjForm.Visible AndAlso OnImportDialog IsNot Nothing Then
                Dim lobjAction = OnImportDialog
                OnImportDialog = Nothing
                lobjForm.BeginInvoke(Sub() lobjAction(lobjForm))
            End If
        Next
    End Sub

    Public Function Logged(pstrText As String) As Boolean
        Return Form.lstHistory.Items.Cast(Of String).Any(Function(r) r.Contains(pstrText))
    End Function

    Public Sub Start()
        Form.btnSwitch.PerformClick()
        WaitFor(Function() Logged(My.Resources.msg009))
    End Sub

    Public Function Request(pstrRequest As String) As String
        Return Send(Port, ClientFolder, pstrRequest)
    End Function

    ''' <summary>Sends one request with Client and returns the response, or "error:" and the client's message.</summary>
    Public Shared Function Send(pintPort As Integer, pstrFolder As String, pstrRequest As String) As String
        Dim lobjClient As New Client("")
        Dim lstrResult As String = Nothing
        Dim lstrError As String = ""
        AddHandler lobjClient.ClientEvent,
            Sub(pintStatus, pstrResponse, pstrMessage)
                If pintStatus = Client.EVENT_STATUS.mResponse Then lstrResult = pstrResponse
                If pintStatus = Client.EVENT_STATUS.mError Then lstrResult = "error:" & pstrMessage
            End Sub
        Assert.True(lobjClient.StartRequest("127.0.0.1", pintPort, "HT01", pstrRequest, pstrFolder, lstrError), lstrError)
        WaitFor(Function() lstrResult IsNot Nothing)
        Return lstrResult
    End Function

    ''' <summary>Runs an import from Form1's import button as the user would, then closes the dialog.</summary>
    Public Sub Import(pstrCsv As String, pstrDivCol As String, Optional pstrNameCol As String = "", Optional pbooSkipFirstRow As Boolean = False, Optional pbooShiftJis As Boolean = False, Optional pbooQuoted As Boolean = False)
        Dim lstrFile As String = Folder & "in.csv"
        File.WriteAllText(lstrFile, pstrCsv, If(pbooShiftJis, Text.Encoding.GetEncoding("Shift_JIS"), New Text.UTF8Encoding(False)))
        OnImportDialog =
            Sub(f)
                f.txtFile.Text = lstrFile
                If pstrDivCol = "" Then f.cmbDivCol.SelectedIndex = -1 Else f.cmbDivCol.Text = pstrDivCol
                f.cmbFileNameCol.Text = pstrNameCol
                f.chkRow1.Checked = pbooSkipFirstRow
                f.rbSJIS.Checked = pbooShiftJis
                f.rbUTF.Checked = Not pbooShiftJis
                f.chkExistDQ.Checked = pbooQuoted
                f.btnImport.PerformClick()
                If f.Visible Then f.btnReturn.PerformClick()
            End Sub
        Form.btnImport.PerformClick()
    End Sub

    Public Function FilesFolder() As String()
        Return Directory.GetFiles(Folder & "Files").Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The user stops the server, and the window closes once Form1 has handled the stop.
        If Not Form.IsDisposed AndAlso Form.btnSwitch.Text = My.Resources.Disp005_btnStop Then Form.btnSwitch.PerformClick()
        If mServerStarted Then WaitFor(Function() mServerEnded)
        mUser.Stop()
        Form.Close()
        Directory.Delete(Folder, True)
    End Sub

End Class
