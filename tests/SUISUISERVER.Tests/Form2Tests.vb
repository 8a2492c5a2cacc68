''' <summary>
''' Runs the CSV import dialog through Harness.Import, which writes the input as in.csv, fills the
''' dialog and presses its buttons. The tests then check the files under Files and the message boxes
''' the harness answered. Each row goes to a file named by the split column's value, followed by a
''' space and the name column's value when one is chosen. Rows are copied as raw text, and the
''' dialog keeps its last choices. Refused settings, short rows, existing files and names leaving
''' the folder are covered too.
''' </summary>
Public Class Form2Tests

    <Fact>
    Public Sub ImportSplitsRowsIntoFilesAndKeepsChoices()
        Using h As New Harness()
            ' With the header skipped, rows 1 and 3 share K1 and Alpha, so both land in K1
            ' Alpha.csv.
            h.Import("id,key,name" & vbCrLf & "1,K1,Alpha" & vbCrLf & "2,K2,Beta" & vbCrLf & "3,K1,Alpha" & vbCrLf, "2", "3", pbooSkipFirstRow:=True)
            ' A successful import shows exactly msg544 then msg547.
            Assert.Equal({My.Resources.msg544, My.Resources.msg547}, h.Messages)
            Assert.Equal({"K1 Alpha.csv", "K2 Beta.csv"}, h.FilesFolder())
            Assert.Equal({"1,K1,Alpha", "3,K1,Alpha"}, File.ReadAllLines(h.Folder & "Files/K1 Alpha.csv"))
            Assert.Equal({"2,K2,Beta"}, File.ReadAllLines(h.Folder & "Files/K2 Beta.csv"))
            ' A copy of each file also stays under Work/Import.
            Assert.True(File.Exists(h.Folder & "Work/Import/K2 Beta.csv"))

            Dim larrShown As String() = Nothing
            ' Reopening the dialog shows the settings of the last import.
            h.OnImportDialog = Sub(f)
                                   larrShown = {f.txtFile.Text, f.cmbDivCol.Text, f.cmbFileNameCol.Text, f.chkRow1.Checked.ToString(), f.rbUTF.Checked.ToString(), f.chkExistDQ.Checked.ToString()}
                                   f.btnReturn.PerformClick()
                               End Sub
            h.Form.btnImport.PerformClick()
            Assert.Equal({h.Folder & "in.csv", "2", "3", "True", "True", "False"}, larrShown)
        End Using
    End Sub

    <Fact>
    Public Sub FirstRowIsKeptUnlessSkippedAndNameColumnIsOptional()
        Using h As New Harness()
            h.Import("id,key" & vbCrLf & "1,K1" & vbCrLf & "2,K1" & vbCrLf, "2")
            ' Without the skip, the header row id,key is imported too and makes key.csv. With no
            ' name column, the file is named by the key alone.
            Assert.Equal({"K1.csv", "key.csv"}, h.FilesFolder())
            Assert.Equal({"1,K1", "2,K1"}, File.ReadAllLines(h.Folder & "Files/K1.csv"))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedOrShortRowImportCopiesNothing()
        Using h As New Harness()
            ' This first open presses import while in.csv is not yet written and no split column
            ' is set.
            h.OnImportDialog = Sub(f)
                                   f.txtFile.Text = h.Folder & "in.csv"
                                   f.btnImport.PerformClick()
                                   f.btnReturn.PerformClick()
                               End Sub
            h.Form.btnImport.PerformClick()
            ' An empty split column leaves the column box with nothing chosen.
            h.Import("1,K1" & vbCrLf, "")
            h.Import("1,K1" & vbCrLf & "2" & vbCrLf, "2")
            h.Import("1,K1,A" & vbCrLf & "2,K2" & vbCrLf, "2", "3")
            ' Each failed import adds its own message, the last two after msg544. No file reaches
            ' Files, so one short row stops the whole import, not just that row.
            Assert.Equal({My.Resources.msg542, My.Resources.msg543, My.Resources.msg544, My.Resources.msg545, My.Resources.msg544, My.Resources.msg546}, h.Messages)
            Assert.Empty(h.FilesFolder())
        End Using
    End Sub

    <Fact>
    Public Sub ExistingFileIsLeftAloneAndNameLeavingImportIsSkipped()
        Using h As New Harness()
            Directory.CreateDirectory(h.Folder & "Files")
            File.WriteAllText(h.Folder & "Files/K1.csv", "old")
            ' From Work/Import, ../K2 would resolve to Work/K2.csv; the row is skipped without a
            ' message of its own while the other rows still go through.
            h.Import("1,K1" & vbCrLf & "2,../K2" & vbCrLf & "3,K3" & vbCrLf, "2")
            Assert.Equal({My.Resources.msg544, My.Resources.msg547}, h.Messages)
            Assert.Equal({"K1.csv", "K3.csv"}, h.FilesFolder())
            ' An existing K1.csv keeps its content instead of being overwritten.
            Assert.Equal("old", File.ReadAllText(h.Folder & "Files/K1.csv"))
            Assert.False(File.Exists(h.Folder & "Work/K2.csv"))
        End Using
    End Sub

    <Fact>
    Public Sub ShiftJisFileWithQuotedFieldsKeepsRawRows()
        Using h As New Harness()
            Dim lobjShiftJis = Text.Encoding.GetEncoding("Shift_JIS")
            ' With quoting on, the comma inside "東京,本社" stays in the field, so the file name is
            ' that field without quotes.
            h.Import("""1"",""東京,本社""" & vbCrLf, "2", pbooShiftJis:=True, pbooQuoted:=True)
            Assert.Equal({"東京,本社.csv"}, h.FilesFolder())
            ' The row is written back as its original Shift_JIS bytes, quotes included, ending in
            ' the platform's line break.
            Assert.Equal(lobjShiftJis.GetBytes("""1"",""東京,本社""" & Environment.NewLine), File.ReadAllBytes(h.Folder & "Files/東京,本社.csv"))

            ' A quoted line break keeps the two lines in one row; they and a blank line keep the next rows in step.
            h.Import("1,K1,""a" & vbCrLf & "b""" & vbCrLf & vbCrLf & "2,K2,c" & vbCrLf, "2", pbooQuoted:=True)
            Assert.Equal({"1,K1,""a", "b""", "2,K2,c"}, File.ReadAllLines(h.Folder & "Files/K1.csv").Concat(File.ReadAllLines(h.Folder & "Files/K2.csv")))
        End Using
    End Sub

End Class
