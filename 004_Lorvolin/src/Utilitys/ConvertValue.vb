' Converts text to numbers and Booleans without throwing: null, blank or unparsable input gives
' the type's zero value (0 or False). Parsing uses the standard .NET TryParse overloads, which
' follow the current culture. The module also joins array elements into separated text, splits
' separated text into integers, and rounds decimals away from zero at a given number of decimal
' places.
Namespace Utilitys
    ''' <summary>
    ''' 値を各型に変換する関数群
    ''' </summary>
    ''' <remarks></remarks>
    Public Module ConvertValue
        ''' <summary>
        ''' 整数値へ変換(失敗した場合、ゼロを返す)
        ''' </summary>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToInt(ByVal s As String) As Integer
            ' Exit Function returns the function's default of 0. Whitespace around digits is
            ' allowed, so " 12 " gives 12. Values beyond the Integer range, such as "3000000000",
            ' make TryParse fail and give 0.
            Dim result As Integer = 0
            If s Is Nothing Then
                Exit Function
            End If
            If s.Trim.Length = 0 Then
                Exit Function
            End If
            Integer.TryParse(s, result)
            Return result
        End Function

        ''' <summary>
        ''' 符号なし整数値へ変換(失敗した場合、ゼロを返す)
        ''' </summary>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToUInt(ByVal s As String) As UInteger
            Dim result As UInteger = 0
            If s Is Nothing Then
                Exit Function
            End If
            If s.Trim.Length = 0 Then
                Exit Function
            End If
            ' A negative number such as "-1" does not parse as unsigned and gives 0.
            UInteger.TryParse(s, result)
            Return result
        End Function

        ''' <summary>
        ''' 10進数値へ変換(失敗した場合、ゼロを返す)
        ''' </summary>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToDecimal(ByVal s As String) As Decimal
            Dim result As Decimal = 0
            If s Is Nothing Then
                Exit Function
            End If
            If s.Trim.Length = 0 Then
                Exit Function
            End If
            ' Decimal.TryParse accepts group separators under the current culture, so "1,234.5"
            ' reads as 1234.5 where "," groups digits and "." marks the decimal point.
            Decimal.TryParse(s, result)
            Return result
        End Function

        ''' <summary>
        ''' 倍精度小数値へ変換(失敗した場合、ゼロを返す)
        ''' </summary>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToDouble(ByVal s As String) As Double
            Dim result As Double = 0
            If s Is Nothing Then
                Exit Function
            End If
            If s.Trim.Length = 0 Then
                Exit Function
            End If
            Double.TryParse(s, result)
            Return result
        End Function

        ''' <summary>
        ''' 論理値へ変換(失敗した場合、Falseを返す)
        ''' </summary>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToBool(ByVal s As String) As Boolean
            Dim result As Boolean = False
            If s Is Nothing Then
                Exit Function
            End If
            If s.Trim.Length = 0 Then
                Exit Function
            End If
            ' Only "True" or "False" parse, in any letter case. Text such as "1" or "yes" gives
            ' False.
            Boolean.TryParse(s, result)
            Return result
        End Function

        ''' <summary>
        ''' 指定された文字列形式で文字列に変換する
        ''' </summary>
        ''' <param name="s"></param>
        ''' <param name="formatStr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Format(ByVal s As String, ByVal formatStr As String) As String
            Dim result As String = ""
            If s Is Nothing Then
                Return result
            End If
            If s.Trim.Length = 0 Then
                Return result
            End If

            ' Text that is not blank but does not parse is formatted as 0: Format("abc", "0.00")
            ' gives "0.00".
            Return ToDecimal(s).ToString(formatStr)
        End Function

        ''' <summary>
        ''' 要素を文字列に変換し、セパレータで区切りながら連結した文字列を返す(例 "A,B,C")
        ''' </summary>
        ''' <param name="values"></param>
        ''' <param name="separator"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToString(ByVal values As Array, ByVal separator As String) As String
            Dim result As String = ""
            For vI As Integer = 0 To values.Length - 1
                ' A separator goes before every element and the first one is stripped afterwards.
                ' For example {1, 2, 3} with "," builds ",1,2,3" and returns "1,2,3". An empty
                ' array returns "".
                result &= separator & values.GetValue(vI).ToString
            Next
            If result.Length Then
                result = result.Substring(separator.Length)
            End If
            Return result
        End Function

        ''' <summary>
        ''' 文字列のセパレータで区切られた要素を調査し、整数型の配列で返す(例 1, 2, 3) 
        ''' </summary>
        ''' <param name="text"></param>
        ''' <param name="separator"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToIntArray(ByVal text As String, ByVal separator As String) As Integer()
            Dim results As Integer() = New Integer() {}
            ' Empty pieces are dropped but unparsable ones become 0: "1,,x,3" gives {1, 0, 3}.
            ' Empty text gives an empty array.
            Dim texts As String() = text.Split(New String() {separator}, StringSplitOptions.RemoveEmptyEntries)
            If texts.Length Then
                ReDim results(texts.Length - 1)
                Dim i As Integer = 0
                For Each t As String In texts
                    results(i) = ToInt(t)
                    i += 1
                Next
            End If
            Return results
        End Function

        ''' <summary>
        ''' 少数点以下切り上げ
        ''' </summary>
        ''' <param name="dValue">丸め対象の数値</param>
        ''' <param name="iDigits">有効桁数</param>
        ''' <returns>丸めた数値</returns>
        ''' <remarks></remarks>
        Public Function ToRoundUp(ByVal dValue As Decimal, ByVal iDigits As Integer) As Decimal
            ' Rounds away from zero at iDigits decimal places. For example 1.231 with 2 digits:
            ' 123.1 rounds up to 124, giving 1.24. For -1.231, Floor gives -124, so the result is
            ' -1.24. Zero takes the Floor branch and stays 0. A negative iDigits rounds to tens,
            ' hundreds and so on: 123 with -1 gives 130. A product that exceeds the Decimal range
            ' throws OverflowException.
            Dim dCoef As Decimal = CDec(Math.Pow(10, iDigits))

            If dValue > 0 Then
                Return Math.Ceiling(dValue * dCoef) / dCoef
            Else
                Return Math.Floor(dValue * dCoef) / dCoef
            End If
        End Function
    End Module

End Namespace
