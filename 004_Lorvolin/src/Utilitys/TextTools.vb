' String helpers that share no state. GetValidateFileName replaces characters that are forbidden
' in file names with look-alikes or underscores, chosen by application mode, and then removes new
' lines and anything Path.GetInvalidFileNameChars still reports. IsNumberText is a loose
' character-class check. NumberIncrement increments the last run of half-width or full-width
' digits in a string, keeping the width of each digit.
Namespace Utilitys

    ''' <summary>
    ''' 文字列操作に関する定型関数パッケージ
    ''' </summary>
    ''' <remarks></remarks>
    Public Module TextTools

        ''' <summary>
        ''' ファイル名に使用できない文字を変換します
        ''' </summary>
        ''' <param name="text">変換する文字列</param>
        ''' <returns>変換された文字列</returns>
        ''' <remarks></remarks>
        Public Function GetValidateFileName(text As String, applicationMode As Root.ApplicationModeKeys) As String
            ' A mode not listed here skips replacement, so the forbidden characters are simply
            ' deleted by the loop below; "a:b" then becomes "ab".
            Select Case applicationMode
                Case Root.ApplicationModeKeys.国内

                    ' In this mode each forbidden character becomes a full-width look-alike, and
                    ' tab becomes a space, so no visible character is lost.
                    text = text.Replace("\"c, "￥"c)
                    text = text.Replace(vbTab, " "c)
                    text = text.Replace("/"c, "／"c)
                    text = text.Replace(":"c, "："c)
                    text = text.Replace("*"c, "＊"c)
                    text = text.Replace("?"c, "？"c)
                    text = text.Replace(""""c, "″"c)
                    text = text.Replace("<"c, "＜"c)
                    text = text.Replace(">"c, "＞"c)
                    text = text.Replace("|"c, "｜"c)

                Case Root.ApplicationModeKeys.海外版

                    ' In this mode every forbidden character becomes an underscore, so "a:b"
                    ' becomes "a_b".
                    text = text.Replace("\"c, "_"c)
                    text = text.Replace(vbTab, " "c)
                    text = text.Replace("/"c, "_"c)
                    text = text.Replace(":"c, "_"c)
                    text = text.Replace("*"c, "_"c)
                    text = text.Replace("?"c, "_"c)
                    text = text.Replace(""""c, "_"c)
                    text = text.Replace("<"c, "_"c)
                    text = text.Replace(">"c, "_"c)
                    text = text.Replace("|"c, "_"c)

            End Select

            ' The full new-line sequence is removed before the per-character pass, which would
            ' otherwise strip its characters one by one.
            text = text.Replace(System.Environment.NewLine, "")

            ' A final pass deletes any character that is still invalid, whatever the mode did.
            For Each invalidChar As Char In System.IO.Path.GetInvalidFileNameChars()
                text = text.Replace(invalidChar.ToString, "")
            Next

            Return text
        End Function

        ''' <summary>
        ''' テキストが数値を表しているかを返します。
        ''' </summary>
        ''' <param name="text">調べるテキスト</param>
        ''' <returns>結果</returns>
        Public Function IsNumberText(ByVal text As String) As Boolean
            ' ret becomes False only on a disallowed character, and hasNumber demands at least one
            ' digit. "1,000.5" gives True, "+-." gives False, "1e5" gives False, and empty text
            ' gives False. Sign position is not checked, so "1-2" gives True.
            Dim ret As Boolean = True
            Dim hasNumber As Boolean = False
            Dim chkText As String = text.Trim

            For i As Integer = 0 To chkText.Length - 1
                Dim chr As Char = chkText.Chars(i)
                If ("0"c <= chr AndAlso chr <= "9"c) Then
                    hasNumber = True
                Else
                    Select Case chr
                        Case "+"c, "-"c, "."c, ","c
                        Case Else
                            ret = False
                            Exit For
                    End Select
                End If
            Next
            ' Text made only of signs, points or commas, or empty text, is rejected here.
            If ret AndAlso Not hasNumber Then
                ret = False
            End If
            Return ret
        End Function

        ''' <summary>
        ''' インクリメントされた文字列を返します。
        ''' </summary>
        ''' <param name="text">処理対象の文字列</param>
        ''' <returns>処理結果の文字列</returns>
        ''' <remarks></remarks>
        Public Function NumberIncrement(ByVal text As String) As String
            ' Scans from the end for the last run of digits. endPos is the first digit met from
            ' the right, and startPos moves left until a non-digit follows the run; for "ab12c",
            ' endPos=3 and startPos=2.
            Dim retStr As String = ""
            Dim startPos As Integer = -1
            Dim endPos As Integer = -1
            If text.Length <> 0 Then
                For i As Integer = text.Length - 1 To 0 Step -1
                    Dim chr As String = text.Substring(i, 1)
                    If ((String.CompareOrdinal(chr, "0") >= 0) AndAlso (String.CompareOrdinal(chr, "9") <= 0)) _
                        OrElse ((String.CompareOrdinal(chr, "０") >= 0) AndAlso (String.CompareOrdinal(chr, "９") <= 0)) Then
                        startPos = i
                        If endPos < 0 Then
                            endPos = i
                        End If
                    Else
                        If 0 <= startPos Then
                            Exit For
                        End If
                    End If
                Next
            End If

            ' When there are no digits, including empty text, "2" is appended: "file" becomes
            ' "file2".
            If startPos < 0 Then
                retStr = text & "2"
            Else
                Dim numStr As String = text.Substring(startPos, endPos - startPos + 1)
                Dim i As Integer
                ' Carries from the rightmost digit. 9 becomes 0 and ９ becomes ０, each keeping its
                ' width. Any other digit is raised by one code point, which stays in range because
                ' nines are handled first, and the loop then stops.
                For i = numStr.Length - 1 To 0 Step -1
                    Dim digit As String = numStr.Substring(i, 1)
                    If String.CompareOrdinal(digit, "9") = 0 Then
                        numStr = numStr.Remove(i, 1)
                        numStr = numStr.Insert(i, "0")
                    ElseIf String.CompareOrdinal(digit, "９") = 0 Then
                        numStr = numStr.Remove(i, 1)
                        numStr = numStr.Insert(i, "０")
                    Else
                        Dim c() As Char = numStr.ToCharArray(i, 1)
                        c(0) = ChrW(AscW(c(0)) + 1)
                        numStr = numStr.Remove(i, 1)
                        numStr = numStr.Insert(i, c(0).ToString)
                        Exit For
                    End If
                Next
                ' i falls below 0 only when every digit carried. A "1" or "１" is prepended,
                ' matching the width of the now-leading zero: "a99" becomes "a100" and "x９"
                ' becomes "x１０".
                If i < 0 Then
                    Dim chr As String = numStr.Substring(0, 1)
                    If String.CompareOrdinal(chr, "0") >= 0 AndAlso String.CompareOrdinal(chr, "9") <= 0 Then
                        numStr = "1" & numStr
                    Else
                        numStr = "１" & numStr
                    End If
                End If

                ' Splices the new digits back between prefix and suffix: "ab12c" becomes "ab13c".
                retStr = text.Substring(0, startPos) & numStr & text.Substring(endPos + 1)

            End If

            Return retStr
        End Function

    End Module

End Namespace
