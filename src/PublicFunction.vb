''' <summary>
''' Module that holds shared folder and log path fields and two routines that each write a UTF-8
''' text file to pstrFile1. Both report failure through the ByRef code and message instead of
''' throwing. One routine lists every .csv in a folder together with the five-character suffixes of
''' its completed, forced and working companion files. The other writes a file holding a single
''' empty line. Each returns True on success, and on any exception returns False with code 9.
''' </summary>
Module PublicFunction
#Region "宣言"
  Public mdlstrFolder As String
  Public mdlstrFileFolder As String
  Public mdlstrLogFolder As String
  Public mdlstrLogFile As String
  Public mdlstrWorkFolder As String
#End Region

#Region "F3_CREATE_EMPTY.exe"
  Public Function pubF3_CreateListFile(ByVal paryValues() As String, ByVal pstrFilesFolder As String, ByVal pstrFile1 As String, ByRef pintError As Integer, ByRef pstrError As String) As Boolean
    pintError = 0
    pstrError = ""

    Dim blnFunction As Boolean = False
    Try

      '-- pstrFilesFolderに存在するxxx.csv順に記録する。
      '-- xxx.completed_00001, xxx.forced_00001, xxx.working_00001の末尾５桁を記録する
      Dim aryFiles As String() = System.IO.Directory.GetFiles(pstrFilesFolder, "*.csv")
      ' All paths share one folder, so sorting full paths orders the lines by file name.
      Array.Sort(aryFiles)
      Dim aryFiles1 As String()
      Dim strFile As String
      Dim i_File As Integer
      Dim i_File2 As Integer
      Dim strSuffix As String
      For i_File = 0 To aryFiles.Length - 1
        strFile = System.IO.Path.GetFileNameWithoutExtension(aryFiles(i_File))
        ' The entry is rebuilt as a bare file name, so the output holds no directory paths.
        aryFiles(i_File) = strFile & ".csv"

        aryFiles1 = System.IO.Directory.GetFiles(pstrFilesFolder, strFile & ".completed_?????")
        strSuffix = ""
        For i_File2 = 0 To aryFiles1.Length - 1
          If strSuffix <> "" Then strSuffix &= ","
          ' Takes the last five characters of each match; for a.completed_00001 and
          ' a.completed_00002 the field becomes 00001,00002 in GetFiles' order, which is not
          ' sorted here.
          strSuffix &= aryFiles1(i_File2).Substring(aryFiles1(i_File2).Length - 5)
        Next
        aryFiles(i_File) &= vbTab & strSuffix

        aryFiles1 = System.IO.Directory.GetFiles(pstrFilesFolder, strFile & ".forced_?????")
        strSuffix = ""
        For i_File2 = 0 To aryFiles1.Length - 1
          If strSuffix <> "" Then strSuffix &= ","
          strSuffix &= aryFiles1(i_File2).Substring(aryFiles1(i_File2).Length - 5)
        Next
        aryFiles(i_File) &= vbTab & strSuffix

        aryFiles1 = System.IO.Directory.GetFiles(pstrFilesFolder, strFile & ".working_?????")
        strSuffix = ""
        For i_File2 = 0 To aryFiles1.Length - 1
          If strSuffix <> "" Then strSuffix &= ","
          strSuffix &= aryFiles1(i_File2).Substring(aryFiles1(i_File2).Length - 5)
        Next
        ' With no matches the fields stay empty, so a.csv alone yields a.csv followed by three
        ' tabs.
        aryFiles(i_File) &= vbTab & strSuffix
      Next

      ' False means overwrite, so any earlier list is replaced.
      Using objResultWriter As New System.IO.StreamWriter(pstrFile1, False, System.Text.Encoding.GetEncoding("UTF-8"))
        For i_File = 0 To aryFiles.Length - 1
          objResultWriter.WriteLine(aryFiles(i_File))
        Next
      End Using

      '-- 終了
      blnFunction = True
    Catch ex As Exception
      ' Code 9 covers every failure, with the exception message as the only detail.
      pintError = 9
      pstrError = ex.Message
    End Try


    pubF3_CreateListFile = blnFunction
  End Function

#End Region

#Region "F8_COUNTER.exe"
  Public Function pubF3_CreateEmptyFile(ByVal paryValues() As String, ByVal pstrFilesFolder As String, ByVal pstrFile1 As String, ByRef pintError As Integer, ByRef pstrError As String) As Boolean
    pintError = 0
    pstrError = ""

    Dim blnFunction As Boolean = False
    Try


      ' The file ends up holding just one line terminator, replacing any existing content.
      Using objResultWriter As New System.IO.StreamWriter(pstrFile1, False, System.Text.Encoding.GetEncoding("UTF-8"))
        objResultWriter.WriteLine("")
      End Using

      '-- 終了
      blnFunction = True
    Catch ex As Exception
      pintError = 9
      pstrError = ex.Message
    End Try


    pubF3_CreateEmptyFile = blnFunction
  End Function
#End Region
End Module
