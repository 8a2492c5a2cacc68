Imports System.Net

Module Common

    '処理結果
    Friend Enum COMMAND_STATUS
        ''' <summary>
        ''' Values 1 to 4 and 9 are the same numbers as the five-digit codes that Client.ExecRequest
        ''' sends and compares as strings: 00001, 00002, 00003, 00004 and 00009.
        ''' </summary>
        mSuccess = 1
        mConnect
        mSendFile
        mRecvFile

        mResponse = 9
    End Enum

    ''' <summary>
    ''' 指定された値が指定されたバイト数になるよう、末尾を切取り、スペース埋めする
    ''' </summary>
    ''' <param name="pstrBuff"></param>
    ''' <param name="pintLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetShiftJisLenString(pstrBuff As String, pintLen As Integer) As String

        Dim lstrBuff As String
        Dim lbytBuff() As Byte
        Dim lobjShiftJis As Text.Encoding

        lstrBuff = pstrBuff
        ' Encoding named by resource msg026. Characters are dropped from the end one at a time
        ' until the encoded form fits in pintLen bytes; then pintLen spaces are appended and the
        ' first pintLen bytes are decoded. For example, "ABC" with 5 gives "ABC" followed by two
        ' spaces.
        lobjShiftJis = Text.Encoding.GetEncoding(My.Resources.msg026)

        Do While lobjShiftJis.GetBytes(lstrBuff).Length > pintLen
            '指定サイズより大きい場合、1文字切取る
            lstrBuff = lstrBuff.Substring(0, lstrBuff.Length - 1)
        Loop

        lstrBuff = lstrBuff & Space(pintLen)

        lbytBuff = lobjShiftJis.GetBytes(lstrBuff)

        Return (lobjShiftJis.GetString(lbytBuff, 0, pintLen))

    End Function

    ''' <summary>
    ''' チェックデジットを取得する
    ''' </summary>
    ''' <param name="pstrBuff"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetCD(pstrBuff As String) As Integer

        Dim lintCd As Integer
        Dim lintSum As Integer
        Dim lintIdx As Integer


        ' Every character must be a digit or CType throws. The result is the digit sum mod 10,
        ' always 0 to 9, so it fits one character; for example, "123" gives 6.
        lintSum = 0

        '各数値をたす(modは10にて計算をおこなう）
        For lintIdx = 0 To pstrBuff.Length - 1

            lintSum += CType(pstrBuff.Substring(lintIdx, 1), Integer)
        Next

        '　数字の合計を10で割り、余りの数
        lintCd = lintSum Mod 10

        Return lintCd

    End Function

    ''' <summary>
    ''' ディレクトリ区切り文字（Windowsではバックスラッシュ）を後付けする
    ''' </summary>
    ''' <param name="pstrValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetAddYenString(pstrValue As String) As String

        ' Only the last character is checked, so a path that already ends in a separator is
        ' returned unchanged.
        If Right$(pstrValue, 1) <> IO.Path.DirectorySeparatorChar Then
            Return pstrValue & IO.Path.DirectorySeparatorChar
        End If

        Return pstrValue

    End Function

    ''' <summary>
    ''' IPアドレスを取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetIpAddresses() As ArrayList

        Dim lstr As New ArrayList

        Try
            ' Collects each IPv4 address of this host as text, skipping 127.0.0.1. A DNS failure
            ' propagates to the caller because there is no Catch.
            For Each li As IPAddress In Dns.GetHostEntry(Dns.GetHostName()).AddressList
                If li.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork AndAlso li.ToString <> "127.0.0.1" Then
                    lstr.Add(li.ToString)
                End If
            Next
            Return lstr
        Finally
            ' Clearing the local variable does not affect the list that has already been returned.
            lstr = Nothing
        End Try

    End Function

End Module
