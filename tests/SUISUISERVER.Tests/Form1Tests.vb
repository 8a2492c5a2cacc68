Public Class Form1Tests

    Private Shared ReadOnly Tab As String = vbTab

    <Fact>
    Public Sub StartShowsResourceTextsAndIpList()
        Using h As New Harness()
            Assert.StartsWith("SUISUI Server Ver", h.Form.Text)
            Assert.Equal("フォルダ:", h.Form.lblFolder.Text)
            Assert.Equal(My.Resources.Disp002_IpAddress, h.Form.lblIpAddress.Text)
            Assert.Equal(My.Resources.Disp003_PortNumber, h.Form.lblPortNumber.Text)
            Assert.Equal(My.Resources.Disp004_btnStart, h.Form.btnSwitch.Text)
            Assert.Equal(My.Resources.msg548, h.Form.btnImport.Text)
            Assert.Contains("ZXing.Net", h.Form.txtLicense.Text)
            Assert.NotNull(h.Form.Icon)
            Dim larrList As ArrayList = New Server("").GetIpAddressList()
            ' The server's own address list never holds the loopback address.
            Assert.DoesNotContain("127.0.0.1", larrList.Cast(Of String))
            ' The harness put 127.0.0.1 after the list that Form1 filled.
            Assert.Equal(larrList.Cast(Of String).Concat({"127.0.0.1"}), h.Form.cmbIpAddress.Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub FolderButtonPutsPickedFolderIntoFolderBox()
        Using h As New Harness()
            Dim lstrPicked As String = h.Folder & "picked"
            Directory.CreateDirectory(lstrPicked)
            Dim lbooOk As Boolean = True
            ' The user picks a folder in the picker's window, then presses OK or Cancel.
            Using lobjUser As New Timer With {.Interval = 50}
                AddHandler lobjUser.Tick,
                    Sub()
                        ' PerformClick on btnFolder does not return until the picker closes. The
                        ' timer, ticking inside the dialog's message loop, finds the picker as the
                        ' visible form other than Form1 that has a Cancel button, sets the path
                        ' and closes it.
                        For Each lobjPicker In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot h.Form AndAlso f.Visible AndAlso f.CancelButton IsNot Nothing).ToList()
                            h.Form.fbdWork.SelectedPath = lstrPicked
                            If lbooOk Then lobjPicker.AcceptButton.PerformClick() Else lobjPicker.CancelButton.PerformClick()
                        Next
                    End Sub
                lobjUser.Start()
                h.Form.btnFolder.PerformClick()
                ' The picked path comes back with a separator appended.
                Assert.Equal(lstrPicked & Path.DirectorySeparatorChar, h.Form.txtFolder.Text)

                lstrPicked = h.Folder & "other"
                lbooOk = False
                h.Form.btnFolder.PerformClick()
                ' Cancel leaves the earlier folder in the box even though the picker's path was
                ' set to "other".
                Assert.Equal(h.Folder & "picked" & Path.DirectorySeparatorChar, h.Form.txtFolder.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StartListeningDrawsQrThenStopClearsIt()
        Using h As New Harness()
            h.Start()
            ' Starting creates the Log, Files and Work subfolders of the chosen folder.
            For Each lstrName In {"Log", "Files", "Work"}
                Assert.True(Directory.Exists(h.Folder & lstrName))
            Next
            ' While listening, no setting and not the import button can be changed.
            Assert.False(h.Form.cmbIpAddress.Enabled Or h.Form.txtPortNumber.Enabled Or h.Form.txtFolder.Enabled Or h.Form.btnFolder.Enabled Or h.Form.btnImport.Enabled)
            Assert.Equal(My.Resources.Disp005_btnStop, h.Form.btnSwitch.Text)
            Assert.Equal(Color.LightGreen, h.Form.btnSwitch.BackColor)
            Dim lobjQR = New ZXing.BarcodeReader().Decode(CType(h.Form.picQR.Image, Bitmap))
            Assert.Equal("SUISUI_SETTING_QR" & Tab & "127.0.0.1" & Tab & h.Port, lobjQR.Text)

            h.Form.btnSwitch.PerformClick()
            ' The stop only counts as done once msg012 shows in the history, so the controls are
            ' checked after it.
            Harness.WaitFor(Function() h.Logged(My.Resources.msg012))
            Assert.Null(h.Form.picQR.Image)
            Assert.True(h.Form.cmbIpAddress.Enabled And h.Form.txtPortNumber.Enabled And h.Form.txtFolder.Enabled And h.Form.btnFolder.Enabled And h.Form.btnImport.Enabled)
            Assert.Equal(My.Resources.Disp004_btnStart, h.Form.btnSwitch.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClientRequests301To304()
        Using h As New Harness()
            h.Start()
            Dim lstrFiles As String = h.Folder & "Files" & Path.DirectorySeparatorChar
            File.WriteAllText(lstrFiles & "a.csv", "1,2")
            File.WriteAllText(lstrFiles & "a.completed_00001", "")
            ' Client downloads land in the Harness's Client folder, so the list file is read from
            ' there.
            Dim lstrList As String = h.ClientFolder & "F3_ListFile.txt"

            ' 301 answers with its code and 0 and sends the list file to the client. It also
            ' leaves a copy under Work, in a folder named by the client key HT01.
            Assert.Equal("301" & Tab & "0" & Tab, h.Request("301"))
            Assert.Equal({"a.csv" & Tab & "00001" & Tab & Tab}, File.ReadAllLines(lstrList))
            Assert.True(File.Exists(h.Folder & "Work/HT01/F3_ListFile.txt"))

            ' 302 names a CSV and a marker: the CSV is sent to the client and the marker is
            ' created beside it, so the list's working column now reads 00002.
            Assert.Equal("302" & Tab & "0" & Tab, h.Request("302" & Tab & "a.csv" & Tab & "a.working_00002"))
            Assert.Equal("1,2", File.ReadAllText(h.ClientFolder & "a.csv"))
            Assert.True(File.Exists(lstrFiles & "a.working_00002"))
            Assert.Equal({"a.csv" & Tab & "00001" & Tab & Tab & "00002"}, File.ReadAllLines(lstrList))

            File.WriteAllText(h.ClientFolder & "up.csv", "3,4")
            ' 303 names the marker to remove, the client file to upload and the name to store it
            ' under. b.csv then appears with empty marker columns, and a.csv loses its working
            ' number.
            Assert.Equal("303" & Tab & "0" & Tab, h.Request("303" & Tab & "a.working_00002" & Tab & "up.csv" & Tab & "b.csv"))
            Assert.Equal("3,4", File.ReadAllText(lstrFiles & "b.csv"))
            Assert.False(File.Exists(lstrFiles & "a.working_00002"))
            Assert.Equal({"a.csv" & Tab & "00001" & Tab & Tab, "b.csv" & Tab & Tab & Tab}, File.ReadAllLines(lstrList))

            ' 304 deletes the named CSV and drops its row from the list.
            Assert.Equal("304" & Tab & "0" & Tab, h.Request("304" & Tab & "b.csv"))
            Assert.False(File.Exists(lstrFiles & "b.csv"))
            Assert.Equal({"a.csv" & Tab & "00001" & Tab & Tab}, File.ReadAllLines(lstrList))
        End Using
    End Sub

    <Fact>
    Public Sub NameLeavingFilesIsAnsweredWithCode9()
        Using h As New Harness()
            h.Start()
            File.WriteAllText(h.Folder & "x.csv", "keep")
            File.WriteAllText(h.ClientFolder & "up.csv", "up")
            ' Each name that climbs out of Files with ../ is answered with code 9. x.csv, placed
            ' one level up, is neither changed nor sent to the client.
            Assert.StartsWith("302" & Tab & "9" & Tab, h.Request("302" & Tab & "../x.csv" & Tab & "m"))
            Assert.StartsWith("303" & Tab & "9" & Tab, h.Request("303" & Tab & "m" & Tab & "up.csv" & Tab & "../x.csv"))
            Assert.StartsWith("304" & Tab & "9" & Tab, h.Request("304" & Tab & "../x.csv"))
            Assert.Equal("keep", File.ReadAllText(h.Folder & "x.csv"))
            Assert.False(File.Exists(h.ClientFolder & "x.csv"))
        End Using
    End Sub

    <Fact>
    Public Sub HistoryListsEventsNewestFirstAndWritesDayLog()
        Using h As New Harness()
            h.Start()
            h.Request("301")
            Dim larrRows = h.Form.lstHistory.Items.Cast(Of String).ToList()
            ' Row 0 is the newest event, the response to 301, tagged with the client key and its
            ' address.
            Assert.Contains(My.Resources.Disp011_Response, larrRows(0))
            Assert.Contains(" HT01(127.0.0.1)]", larrRows(0))
            Assert.Contains(larrRows, Function(r) r.Contains(My.Resources.Disp008_Request & ":301"))
            Dim lstrLog As String = h.Folder & "Log/" & Format(Now, "yyyyMMdd") & ".txt"
            ' The day log holds the same rows oldest first, so the reversed list must match it
            ' line for line.
            larrRows.Reverse()
            Assert.Equal(larrRows, File.ReadAllLines(lstrLog))

            ' Selecting a row shows its text in txtHistory.
            h.Form.lstHistory.SelectedIndex = 1
            Assert.Equal(h.Form.lstHistory.Items(1), h.Form.txtHistory.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LogGoesToNumberedFileWhenDayFileCannotBeWritten()
        Using h As New Harness()
            Dim lstrDay As String = h.Folder & "Log/" & Format(Now, "yyyyMMdd")
            ' A folder with the day file's name makes that file unwritable.
            Directory.CreateDirectory(lstrDay & ".txt")
            h.Start()
            ' The failure is reported in the history, and the start message goes to the day name
            ' with the suffix _0001 instead.
            Assert.True(h.Logged(My.Resources.Disp006_OutputLogError))
            Assert.Contains(My.Resources.msg009, File.ReadAllText(lstrDay & "_0001.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub StartRefusesMissingFolderNoIpAndNonNumericPort()
        Using h As New Harness()
            h.Form.txtFolder.Text = h.Folder & "missing"
            ' Each of the three presses meets one wrong setting (missing folder, no address, port
            ' not a number), and each is refused with the same Disp014 message.
            h.Form.btnSwitch.PerformClick()
            h.Form.txtFolder.Text = h.Folder
            h.Form.cmbIpAddress.SelectedIndex = -1
            h.Form.btnSwitch.PerformClick()
            h.Form.cmbIpAddress.SelectedItem = "127.0.0.1"
            h.Form.txtPortNumber.Text = "port"
            h.Form.btnSwitch.PerformClick()
            Assert.Equal({My.Resources.Disp014_Setting, My.Resources.Disp014_Setting, My.Resources.Disp014_Setting}, h.Messages)
            Assert.Equal(My.Resources.Disp004_btnStart, h.Form.btnSwitch.Text)
            ' No Files folder exists, so none of the refused starts made the subfolders.
            Assert.False(Directory.Exists(h.Folder & "Files"))
        End Using
    End Sub

    <Fact>
    Public Sub PortInUseEndsInServerErrorAndStoppedState()
        Using h As New Harness()
            Dim lobjOther As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, h.Port)
            lobjOther.Start()
            Try
                ' Harness.Start is not used because it waits for msg009, which never comes here.
                ' The test waits instead for msg010 and for the button to return to its start
                ' text.
                h.Form.btnSwitch.PerformClick()
                Harness.WaitFor(Function() h.Logged(My.Resources.msg010) AndAlso h.Form.btnSwitch.Text = My.Resources.Disp004_btnStart)
                ' After the server error the form is back in its stopped state.
                Assert.True(h.Form.txtPortNumber.Enabled And h.Form.btnImport.Enabled)
                Assert.Null(h.Form.picQR.Image)
            Finally
                lobjOther.Stop()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ImportButtonRefusesMissingFolderElseOpensDialog()
        Using h As New Harness()
            h.Form.txtFolder.Text = h.Folder & "missing"
            h.Form.btnImport.PerformClick()
            Assert.Equal({My.Resources.Disp014_Setting}, h.Messages)

            Dim lbooOpened As Boolean = False
            ' The dialog is modal, so the harness timer runs this once the dialog appears.
            ' Pressing Return closes it and lets PerformClick return.
            h.OnImportDialog = Sub(f)
                                   lbooOpened = True
                                   f.btnReturn.PerformClick()
                               End Sub
            h.Form.txtFolder.Text = h.Folder
            h.Form.btnImport.PerformClick()
            Assert.True(lbooOpened)
            ' Opening the dialog creates the same three subfolders as starting the server.
            For Each lstrName In {"Log", "Files", "Work"}
                Assert.True(Directory.Exists(h.Folder & lstrName))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSavesSettingsAndStopsServer()
        Dim lstrFolder As String
        Dim lintPort As Integer
        Using h As New Harness()
            lstrFolder = h.Folder
            lintPort = h.Port
            h.Start()
            ' Closing the window while listening stops the server; the port becomes bindable again
            ' only after that.
            h.Form.Close()
            ' The port is free again once the server has stopped.
            Harness.WaitFor(Function()
                                Try
                                    Dim lobjListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, lintPort)
                                    lobjListener.Start()
                                    lobjListener.Stop()
                                    Return True
                                Catch
                                    Return False
                                End Try
                            End Function)
        End Using
        ' Reload reads the settings back from storage, so the values checked below come from what
        ' was saved.
        My.Settings.Reload()
        Assert.Equal("127.0.0.1", My.Settings.IpAddress)
        ' A new Form1 fills its boxes from the saved settings once shown.
        Using lobjForm As New Form1()
            lobjForm.Show()
            Assert.Equal(lintPort.ToString(), lobjForm.txtPortNumber.Text)
            Assert.Equal(lstrFolder, lobjForm.txtFolder.Text)
            lobjForm.Close()
        End Using
    End Sub

End Class
