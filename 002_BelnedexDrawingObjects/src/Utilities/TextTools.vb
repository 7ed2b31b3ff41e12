Namespace Utilities

    ''' <summary>
    ''' Shared string helpers for counting matches, cleaning file names, testing numeric text and
    ''' building the next numbered name.
    ''' </summary>
    Friend Class TextTools

        ''' <summary>
        ''' Counts non-overlapping matches from left to right, so "aaaa" with "aa" gives 2, not 3.
        ''' An empty find gives 0 instead of looping without end.
        ''' </summary>
        Public Shared Function GetSubstringCount(ByVal text As String, ByVal find As String) As Integer
            Dim cnt As Integer = 0
            Dim i As Integer = 0
            While (i < text.Length) AndAlso (find.Length <> 0)
                Dim k As Integer = text.IndexOf(find, i)
                If (0 <= k) Then
                    cnt += 1
                    i = (k + find.Length)
                Else
                    Exit While
                End If
            End While
            Return cnt
        End Function

        Public Shared Function GetValidateFileName(ByVal text As String) As String
            ' Reserved characters are swapped for full-width look-alikes first, such as backslash
            ' for the full-width yen sign, so the name keeps its shape. Only then does the loop
            ' delete whatever the platform still reports as invalid, such as other control
            ' characters. Reversing the two steps would delete these characters instead of
            ' substituting them.
            text = text.Replace("\"c, "￥"c)
            text = text.Replace(ControlChars.Tab, " "c)
            text = text.Replace("/"c, "／"c)
            text = text.Replace(":"c, "："c)
            text = text.Replace("*"c, "＊"c)
            text = text.Replace("?"c, "？"c)
            text = text.Replace(""""c, "″"c)
            text = text.Replace("<"c, "＜"c)
            text = text.Replace(">"c, "＞"c)
            text = text.Replace("|"c, "｜"c)
            text = text.Replace(Environment.NewLine, "")
            For Each ic As Char In System.IO.Path.GetInvalidFileNameChars
                text = text.Replace(ic.ToString, "")
            Next
            Return text
        End Function

        Public Shared Function ReplaceControlChars(ByVal text As String, ByVal newStr As String) As String
            Dim txt As String = Nothing
            If (text IsNot Nothing) Then
                txt = ""
                For Each c As Char In text
                    ' Each code from U+0000 to U+001F, including tab, CR and LF, is replaced on
                    ' its own. So "a" CR LF "b" with " " gives "a  b", and Nothing in gives
                    ' Nothing out.
                    If (ControlChars.NullChar <= c) AndAlso (c <= ChrW(31)) Then
                        txt &= newStr
                    Else
                        txt &= c
                    End If
                Next c
            End If
            Return txt
        End Function

        ''' <summary>
        ''' Checks only the set of characters, not where they sit. After trimming, digits plus "+",
        ''' "-", "." and "," may appear in any order, so "1-2," is True. "" and "+-" are False
        ''' because at least one digit is required.
        ''' </summary>
        Public Shared Function IsNumberText(ByVal text As String) As Boolean
            Dim isNum As Boolean = True
            Dim hasNum As Boolean = False
            Dim txt As String = text.Trim
            For Each c As Char In txt
                If ("0"c <= c) AndAlso (c <= "9"c) Then
                    hasNum = True
                Else
                    Select Case c
                        Case "+"c, "-"c, "."c, ","c
                        Case Else
                            isNum = False
                            Exit For
                    End Select
                End If
            Next c
            If (isNum = True) AndAlso (hasNum = False) Then
                isNum = False
            End If
            Return isNum
        End Function

        ''' <summary>
        ''' Increments the last run of digits, half-width or full-width, keeping its width and any
        ''' zero padding: "File9" gives "File10", "A19B" gives "A20B" and "x099" gives "x100". Text
        ''' with no digit, including "", gets "2" appended, so "Copy" gives "Copy2".
        ''' </summary>
        Public Shared Function NumberIncrement(ByVal text As String) As String
            Dim ans As String = ""
            Dim start As Integer = -1
            Dim last As Integer = -1
            If (text.Length <> 0) Then
                ' Scanning from the end, last is set at the first digit met. start keeps moving
                ' left until a non-digit ends the run.
                For index As Integer = (text.Length - 1) To 0 Step -1
                    Dim ch As String = text.Substring(index, 1)
                    If ((String.CompareOrdinal("0", ch) <= 0) AndAlso (String.CompareOrdinal(ch, "9") <= 0)) _
                     OrElse ((String.CompareOrdinal("０", ch) <= 0) AndAlso (String.CompareOrdinal(ch, "９") <= 0)) Then
                        start = index
                        If (last < 0) Then
                            last = index
                        End If
                    ElseIf (0 <= start) Then
                        Exit For
                    End If
                Next index
            End If
            If (start < 0) Then
                ans = (text & "2")
            Else
                Dim num As String = text.Substring(start, (last - start + 1))
                Dim j As Integer = (num.Length - 1)
                ' Carry loop: a 9 or ９ rolls over to 0 or ０ and the carry moves left. Any other
                ' digit is raised by one character code, which works because both digit ranges are
                ' contiguous.
                While (0 <= j)
                    Dim s As String = num.Substring(j, 1)
                    If (String.CompareOrdinal(s, "9") = 0) Then
                        num = num.Remove(j, 1)
                        num = num.Insert(j, "0")
                    ElseIf (String.CompareOrdinal(s, "９") = 0) Then
                        num = num.Remove(j, 1)
                        num = num.Insert(j, "０")
                    Else
                        Dim chars() As Char = num.ToCharArray(j, 1)
                        chars(0) = ChrW(AscW(chars(0)) + 1)
                        num = num.Remove(j, 1)
                        num = num.Insert(j, chars(0).ToString)
                        Exit While
                    End If
                    j -= 1
                End While
                ' j below 0 means every digit rolled over, so a leading 1 is added in the width of
                ' the first digit. "99" gives "100", and "９" gives "１０".
                If (j < 0) Then
                    Dim ch As String = num.Substring(0, 1)
                    If ((String.CompareOrdinal("0", ch) <= 0) AndAlso (String.CompareOrdinal(ch, "9") <= 0)) Then
                        num = "1" & num
                    Else
                        num = "１" & num
                    End If
                End If
                ans = (text.Substring(0, start) & num & text.Substring(last + 1))
            End If
            Return ans
        End Function

        ''' <summary>
        ''' Turns a zero-based index into spreadsheet-style column letters: 0 gives "A", 25 gives
        ''' "Z" and 26 gives "AA". Any negative index gives "".
        ''' </summary>
        Public Shared Function GetAlphabetNumber(ByVal index As Integer) As String
            Dim s As String = ""
            Dim r As Integer = 26
            index += 1
            While (0 < index)
                ' Subtracting 1 before each step makes the letters stand for 1-26, with no zero
                ' digit. Tracing 26: index becomes 27, (27 - 1) Mod 26 = 0 gives "A", index
                ' becomes 1, and a second "A" gives "AA".
                s = Chr(Asc("A") + (index - 1) Mod r) & s
                index = ((index - 1) \ r)
            End While
            Return s
        End Function

    End Class

End Namespace
