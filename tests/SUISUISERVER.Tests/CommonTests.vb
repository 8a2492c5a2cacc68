''' <summary>
''' Checks the shared helpers without a window or server. It covers the check digit, byte-length
''' padding of Shift_JIS text, the trailing separator, and the list file that names each CSV of a
''' folder together with the numbers of its marker files. The list-file tests work in a fresh
''' temporary folder and delete it in Finally, so a failed assertion leaves nothing behind.
''' </summary>
Public Class CommonTests

    Private Shared ReadOnly Tab As String = vbTab

    <Fact>
    Public Sub CheckDigitIsDigitSumModulo10()
        ' 1+2+...+9+0 = 45, and 45 mod 10 = 5; for 0000000099 the sum is 18, giving 8.
        Assert.Equal(5, GetCD("1234567890"))
        Assert.Equal(8, GetCD("0000000099"))
    End Sub

    <Fact>
    Public Sub ShiftJisLenStringCutsAndPadsByBytes()
        Assert.Equal("ab  ", GetShiftJisLenString("ab", 4))
        Assert.Equal("abc", GetShiftJisLenString("abcdef", 3))
        ' あい is four bytes: the third character is cut whole, and one space pads to five.
        Assert.Equal("あい ", GetShiftJisLenString("あいう", 5))
    End Sub

    <Fact>
    Public Sub AddYenStringAddsOneSeparator()
        Dim lstrSeparator As String = Path.DirectorySeparatorChar
        Assert.Equal("a" & lstrSeparator, GetAddYenString("a"))
        Assert.Equal("a" & lstrSeparator, GetAddYenString("a" & lstrSeparator))
    End Sub

    <Fact>
    Public Sub ListFileHasARowPerCsvWithMarkerSuffixes()
        Dim lstrFolder As String = Harness.NewFolder()
        Dim lstrList As String = lstrFolder & "list" & Path.DirectorySeparatorChar & "F3_ListFile.txt"
        Dim lintError As Integer
        Dim lstrError As String = Nothing
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(lstrList))
            Assert.True(pubF3_CreateListFile(Nothing, lstrFolder, lstrList, lintError, lstrError))
            ' With no CSV in the folder the call still succeeds and writes an empty list file.
            Assert.Empty(File.ReadAllLines(lstrList))

            For Each lstrName In {"b.csv", "a.csv", "a.completed_00001", "a.forced_00002", "a.working_00003", "b.txt"}
                File.WriteAllText(lstrFolder & lstrName, "")
            Next
            Assert.True(pubF3_CreateListFile(Nothing, lstrFolder, lstrList, lintError, lstrError))
            ' Rows come in name order although b.csv was written first. The three columns after
            ' the name hold the completed, forced and working numbers, in that order, and are
            ' empty when the marker is absent. b.txt gets no row.
            Assert.Equal({"a.csv" & Tab & "00001" & Tab & "00002" & Tab & "00003", "b.csv" & Tab & Tab & Tab}, File.ReadAllLines(lstrList))
            Assert.Equal(0, lintError)

            ' Makes a marker file from its full path.
            Assert.True(pubF3_CreateEmptyFile(Nothing, lstrFolder, lstrFolder & "b.forced_00004", lintError, lstrError))
            Assert.True(File.Exists(lstrFolder & "b.forced_00004"))
        Finally
            Directory.Delete(lstrFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ListFileThatCannotBeWrittenGivesCode9()
        Dim lstrFolder As String = Harness.NewFolder()
        Dim lintError As Integer
        Dim lstrError As String = Nothing
        Try
            ' The list file's path is a folder.
            Assert.False(pubF3_CreateListFile(Nothing, lstrFolder, lstrFolder, lintError, lstrError))
            ' A failed write returns False with code 9 and a message instead of throwing.
            Assert.Equal(9, lintError)
            Assert.NotEmpty(lstrError)
        Finally
            Directory.Delete(lstrFolder, True)
        End Try
    End Sub

End Class
