' Splits one CSV file into several CSV files, one for each distinct value of a chosen column, then
' copies them into the program's file folder. Load restores the options last saved in My.Settings,
' and the import handler saves them again before parsing, so the form reopens with the previous
' choices. The import reads the source with two TextFieldParsers at once: one gives the fields
' that decide the file name, the other gives the raw text, so each row is written out unchanged.
' Rows first collect in a scratch Import folder under the work folder and are copied onward only
' after every row has been handled.
Imports System.IO.Directory
Imports System.IO.File
Imports System.IO.Path
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Interaction
Imports System.Text
Imports System.IO

Public Class Form2
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblFolder.Text = My.Resources.msg533  '"CSVファイル："
        lblDivCol.Text = My.Resources.msg532  '"分割条件となる列番号："
        lblFileNameCol.Text = My.Resources.msg534  '"ファイル名に付加する列番号："
        lblEncoding.Text = My.Resources.msg535  '"文字エンコーディング："
        chkRow1.Text = My.Resources.msg536  '"1行目を無視する"
        chkExistDQ.Text = My.Resources.msg537  '"ダブルクォーテーション囲み有り"
        btnReturn.Text = My.Resources.msg538  '"戻る"
        btnImport.Text = My.Resources.msg539  '"取込実行"
        lblGuide1.Text = My.Resources.msg540
        lblGuide2.Text = My.Resources.msg541
        Me.Text = My.Resources.msg548  '"一括取り込み"

        ' The leading blank entry lets the file-name column stay empty; the import then parses it
        ' to -1 and adds nothing to the name.
        cmbFileNameCol.Items.Add("")
        For i As Integer = 1 To 50
            cmbDivCol.Items.Add(i)
            cmbFileNameCol.Items.Add(i)
        Next

        txtFile.Text = My.Settings.ImportFilePath
        cmbDivCol.Text = My.Settings.ImportDivCol
        cmbFileNameCol.Text = My.Settings.ImportFileNameCol
        chkRow1.Checked = My.Settings.Import1Row
        ' Any stored value other than "UTF-8" selects Shift-JIS, which matches the two values the
        ' import handler saves.
        If My.Settings.ImportEncoding.Equals("UTF-8") Then
            rbUTF.Checked = True
        Else
            rbSJIS.Checked = True
        End If
        chkExistDQ.Checked = My.Settings.ImportExistDQ
    End Sub


    Private Sub btnReturn_Click(sender As Object, e As EventArgs) Handles btnReturn.Click
        Me.Close()
    End Sub

    Private Sub btnFile_Click(sender As Object, e As EventArgs) Handles btnFile.Click
        ofdWork.InitialDirectory = txtFile.Text
        ofdWork.FileName = GetFileName(txtFile.Text)
        If ofdWork.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtFile.Text = ofdWork.FileName
        End If
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Dim strImportFolder As String
        Dim strWork() As String
        Dim intDivCol As Integer
        Dim intFileNameCol As Integer
        Dim strWork2 As String
        Dim intCount As Integer
        Dim strFileName As String

        If Not File.Exists(txtFile.Text) Then
            MsgBox(My.Resources.msg542, MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' Requiring a selection means cmbDivCol.Text holds one of 1 to 50, so the later TryParse
        ' for the split column succeeds.
        If cmbDivCol.SelectedIndex = -1 Then
            MsgBox(My.Resources.msg543, MsgBoxStyle.Critical)
            Exit Sub
        End If

        If MsgBox(My.Resources.msg544, MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
            Exit Sub
        End If

        ' DoEvents lets the wait cursor show before the long parse, and Finally restores the
        ' cursor on both success and failure.
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        strImportFolder = Common.GetAddYenString(PublicFunction.mdlstrWorkFolder & "Import")
        If Not Directory.Exists(strImportFolder) Then
            CreateDirectory(strImportFolder)
        End If

        Try
            ' Settings are saved before parsing, so they persist even if the import then fails.
            My.Settings.ImportFilePath = txtFile.Text
            My.Settings.ImportDivCol = cmbDivCol.Text
            My.Settings.ImportFileNameCol = cmbFileNameCol.Text
            My.Settings.Import1Row = chkRow1.Checked
            My.Settings.ImportEncoding = IIf(rbUTF.Checked, "UTF-8", "Shift-JIS")
            My.Settings.ImportExistDQ = chkExistDQ.Checked
            My.Settings.Save()

            If Not Integer.TryParse(My.Settings.ImportDivCol, intDivCol) Then
                intDivCol = -1
            End If
            If Not Integer.TryParse(My.Settings.ImportFileNameCol, intFileNameCol) Then
                intFileNameCol = -1
            End If

            ' Earlier output is cleared first because rows are appended; leftover files would
            ' otherwise gain extra rows and be copied again.
            For Each strFileName In EnumerateFiles(strImportFolder, "*.csv")
                File.Delete(strFileName)
            Next
            Using t As New TextFieldParser(txtFile.Text, Encoding.GetEncoding(My.Settings.ImportEncoding))
                t.TextFieldType = FieldType.Delimited
                t.SetDelimiters(",")
                t.HasFieldsEnclosedInQuotes = My.Settings.ImportExistDQ

                ' This second parser on the same file supplies each record's raw text, quotes
                ' included, so the written line matches the source.
                Using tx As New TextFieldParser(txtFile.Text, Encoding.GetEncoding(My.Settings.ImportEncoding))
                    tx.TextFieldType = FieldType.Delimited
                    tx.SetDelimiters(",")
                    tx.HasFieldsEnclosedInQuotes = My.Settings.ImportExistDQ

                    intCount = 1
                    Do Until t.EndOfData
                        strWork = t.ReadFields
                        ' Once t has passed its last record its LineNumber is -1, so tx keeps
                        ' reading until it too reaches the end of the file.
                        strWork2 = tx.ReadLine
                        ' A quoted field may hold line breaks, and t skips blank lines: tx reads on to
                        ' the line where t stopped, leaving out blank lines before the row.
                        Do While tx.LineNumber <> t.LineNumber
                            strWork2 = IIf(strWork2 = "", "", strWork2 & Environment.NewLine) & tx.ReadLine
                        Loop

                        ' intCount counts parsed records, not physical lines, so with the option
                        ' set only the first record is skipped, even if it spans several lines.
                        If Not (My.Settings.Import1Row And intCount = 1) Then
                            ' A short row raises an exception that the Catch below shows; files
                            ' already written stay in the scratch folder, and nothing is copied.
                            If strWork.Length < intDivCol Then
                                Throw New Exception(My.Resources.msg545)
                            End If
                            If intFileNameCol <> -1 AndAlso strWork.Length < intFileNameCol Then
                                Throw New Exception(My.Resources.msg546)
                            End If
                            ' Example: fields "A","x","7" with split column 1 and name column 3
                            ' give "A 7.csv"; without a name column the result is "A.csv".
                            strFileName = strWork(intDivCol - 1)
                            If intFileNameCol <> -1 Then
                                strFileName = strFileName & " " & strWork(intFileNameCol - 1)
                            End If
                            strFileName = strFileName & ".csv"
                            ' Rows whose name would leave the scratch folder are dropped, and so
                            ' are rows whose name already exists in the file folder, so existing
                            ' files are never added to.
                            If IsInFolder(strImportFolder, strFileName) AndAlso Not File.Exists(PublicFunction.mdlstrFileFolder & strFileName) Then
                                ' Append mode lets every row with the same key collect in one
                                ' file, written in the source encoding.
                                Using writer As New StreamWriter(strImportFolder & strFileName, True, Encoding.GetEncoding(My.Settings.ImportEncoding))
                                    writer.WriteLine(strWork2)
                                    writer.Close()
                                End Using
                            End If
                        End If
                        intCount = intCount + 1
                    Loop
                    tx.Close()
                End Using
                t.Close()
            End Using

            ' The file folder only gets names that were absent there when their rows were checked,
            ' because the scratch folder was emptied at the start.
            For Each strFileName In EnumerateFiles(strImportFolder, "*.csv")
                Call File.Copy(strFileName, PublicFunction.mdlstrFileFolder & GetFileName(strFileName))
            Next

            MsgBox(My.Resources.msg547, MsgBoxStyle.Information)
            Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the name, combined with the folder, resolves directly inside that
    ''' folder. The folder's trailing separators are trimmed and the comparison ignores case. For
    ''' example, "..\x.csv" or "a\b.csv" resolve to another directory and give False.
    ''' </summary>
    Private Shared Function IsInFolder(strFolder As String, strName As String) As Boolean
        Dim strBase As String = Path.GetFullPath(strFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim strTarget As String = Path.GetFullPath(Path.Combine(strFolder, strName))
        Return String.Equals(Path.GetDirectoryName(strTarget), strBase, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
