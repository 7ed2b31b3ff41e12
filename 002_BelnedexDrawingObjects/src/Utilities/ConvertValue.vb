Imports System.Text
Imports System.Drawing

Namespace Utilities

    ''' <summary>
    ''' Shared helpers that turn text into numbers, dates and colors, and bytes into hex or joined
    ''' text. The single-value parsers fall back to a default instead of throwing when the text is
    ''' Nothing, blank or not parseable.
    ''' </summary>
    Friend Class ConvertValue

        Public Sub New()
        End Sub

        ''' <summary>
        ''' バイト値を数値に変換します.
        ''' </summary>
        Public Shared Function ToByte(ByVal s As String) As Byte
            ' The starting value is also the failure result. Blank or whitespace-only text skips
            ' parsing, and TryParse writes 0 itself when the text is not a valid Byte, such as
            ' "256" or "abc".
            Dim value As Byte = 0
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                Byte.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' ハーフ値を数値に変換します.
        ''' </summary>
        Public Shared Function ToShort(ByVal s As String) As Short
            Dim value As Short = 0
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                Short.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 整数値を数値に変換します.
        ''' </summary>
        Public Shared Function ToInt(ByVal s As String) As Integer
            Dim value As Integer = 0
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                Integer.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' UInt値を数値に変換します.
        ''' </summary>
        Public Shared Function ToUInt(ByVal s As String) As UInteger
            ' Negative text such as "-1" is out of range for UInteger, so TryParse fails and 0 is
            ' returned.
            Dim value As UInteger = 0
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                UInteger.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 10進数値を数値に変換します.
        ''' </summary>
        Public Shared Function ToDecimal(ByVal s As String) As Decimal
            Dim value As Decimal = 0
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                ' Decimal.TryParse reads the text with the current culture, so the decimal and
                ' group separators it accepts follow that culture.
                Decimal.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 単精度浮動小数点値を数値に変換します.
        ''' </summary>
        Public Shared Function ToSingle(ByVal s As String) As Single
            Dim value As Single = 0
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                Single.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 倍精度浮動小数点値を数値に変換します.
        ''' </summary>
        Public Shared Function ToDouble(ByVal s As String) As Double
            Dim value As Double = 0
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                Double.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 論理値を答で返します.
        ''' </summary>
        Public Shared Function ToBool(ByVal s As String) As Boolean
            Dim value As Boolean = False
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                ' Boolean.TryParse accepts only "True" or "False", in any letter case, so "1" or
                ' "yes" return False.
                Boolean.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 日付に変換します.
        ''' </summary>
        Public Shared Function ToDate(ByVal s As String) As DateTime
            ' DateTime.MinValue is the result for blank text and for text TryParse rejects, so
            ' callers can compare against it to detect failure.
            Dim value As DateTime = DateTime.MinValue
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                DateTime.TryParse(s, value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 配列に設定されている内容を16進数文字列に変換します.
        ''' </summary>
        Public Shared Function ToHexText(ByVal values() As Byte) As String
            ' Each byte becomes exactly two uppercase hex digits, so {10, 255} gives "0AFF". The
            ' builder capacity is preset to that final length, and values must not be Nothing.
            Dim sb As New StringBuilder(values.Length * 2)
            For i As Integer = 0 To values.Length - 1
                sb.Append(values(i).ToString("X02"))
            Next i
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Reverses ToHexText by reading two characters per byte in base 16, so "0AFF" gives {10,
        ''' 255}. Text shorter than two characters yields an empty array.
        ''' </summary>
        Public Shared Function ToBytes(ByVal hexText As String) As Byte()
            Dim bytes() As Byte = New Byte() {}
            If 2 <= hexText.Length Then
                ReDim bytes(hexText.Length \ 2 - 1)
                Dim j As Integer = 0
                For i As Integer = 0 To hexText.Length - 1 Step 2
                    bytes(j) = System.Convert.ToByte(hexText.Substring(i, 2), 16)
                    j += 1
                Next i
            End If
            Return bytes
        End Function

        ''' <summary>
        ''' カラー値に変換します.
        ''' </summary>
        Public Shared Function ToColor(ByVal s As String) As Color
            ' Non-blank text is read as a signed 32-bit ARGB value. "-16777216" (0xFF000000) gives
            ' opaque black, "255" gives fully transparent blue, and unparseable text becomes 0,
            ' which is transparent black rather than Color.Empty.
            Dim value As Color = Color.Empty
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                value = ToColor(ToInt(s))
            End If
            Return value
        End Function

        Public Shared Function ToColor(ByVal colorInt As Integer) As Color
            ' FromArgb takes alpha from the top byte of the integer, so values without it set come
            ' out transparent.
            Return Color.FromArgb(colorInt)
        End Function

        ''' <summary>
        ''' Reads a color whose red channel sits in the lowest byte and blue in the third, and
        ''' returns an opaque color. Negative or blank input returns Color.Empty.
        ''' </summary>
        Public Shared Function VB6ToColor(ByVal s As String) As Color
            Dim value As Color = Color.Empty
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                Dim vb6ColorValue As Integer = ToInt(s)
                If (0 <= vb6ColorValue) Then
                    ' For 255 the text is "0000FF". The pair names below follow print order, so
                    ' "r" holds the blue byte and "b" holds the red byte. FromArgb(b, g, r) passes
                    ' them back in red, green, blue order, giving pure red.
                    Dim rgbText As String = vb6ColorValue.ToString("X06")
                    If (rgbText = "FFFFFF") Then
                        rgbText = "000000"
                    End If
                    Dim r As Integer = System.Convert.ToInt32(rgbText.Substring(0, 2), 16)
                    Dim g As Integer = System.Convert.ToInt32(rgbText.Substring(2, 2), 16)
                    Dim b As Integer = System.Convert.ToInt32(rgbText.Substring(4, 2), 16)
                    value = Color.FromArgb(b, g, r)
                End If
            End If
            Return value
        End Function

        ''' <summary>
        ''' 書式に合わせた文字列に変換します.
        ''' </summary>
        Public Shared Function Format(ByVal s As String, ByVal formatStr As String) As String
            Dim value As String = ""
            If (s IsNot Nothing) AndAlso (s.Trim.Length <> 0) Then
                ' Formatting goes through Decimal, so numeric format strings apply. Format("3.5",
                ' "0.00") gives "3.50", and non-blank text that does not parse is formatted as 0,
                ' giving "0.00".
                value = ToDecimal(s).ToString(formatStr)
            End If
            Return value
        End Function

        ''' <summary>
        ''' 指定した区切り文字で連結された文字列に変換します.
        ''' </summary>
        Public Shared Function ToString(ByVal values As Array, ByVal separator As String) As String
            Dim text As String = ""
            For i As Integer = 0 To (values.Length - 1)
                ' Every element is prefixed with the separator, and the leading one is cut off
                ' afterwards. {1, 2, 3} with ", " builds ", 1, 2, 3" and returns "1, 2, 3"; an
                ' empty array returns "".
                text &= (separator & values.GetValue(i).ToString)
            Next i
            If (text.Length <> 0) Then
                text = text.Substring(separator.Length)
            End If
            Return text
        End Function

        Public Shared Function ToIntArray(ByVal text As String, ByVal separator As String) As Integer()
            Dim values() As Integer = New Integer() {}
            ' Empty pieces are dropped before parsing, and unparseable pieces become 0. So
            ' "1,,x,3" split on "," gives {1, 0, 3}, and text with no non-empty piece gives an
            ' empty array.
            Dim ss() As String = text.Split(New String() {separator}, StringSplitOptions.RemoveEmptyEntries)
            If (ss.Length <> 0) Then
                ReDim values(ss.Length - 1)
                Dim i As Integer = 0
                For Each s As String In ss
                    values(i) = ToInt(s)
                    i += 1
                Next s
            End If
            Return values
        End Function

        ''' <summary>
        ''' カラーをHSL値に変換します.
        ''' </summary>
        Public Shared Function ToHSL(color As Color) As Integer
            ' Packs hue, saturation and lightness, each scaled to 0-255, into one integer laid out
            ' as 0x00LLSSHH; alpha is ignored. Pure red (255, 0, 0) gives l 127, s 255 and h 0,
            ' that is 127 * 65536 + 255 * 256 = 8388352.
            Dim r As Integer = color.R
            Dim g As Integer = color.G
            Dim b As Integer = color.B
            Dim h As Integer = 0 '色相(HUE)
            Dim s As Integer = 0 '彩度(SATURATION)
            Dim l As Integer = 0 '(LUMINOSITY)

            Dim max As Integer = 0
            Dim min As Integer = 0
            Dim diff As Integer = 0
            Dim hue As Double = 0
            max = System.Math.Max(r, g)
            max = System.Math.Max(max, b)
            min = System.Math.Min(r, g)
            min = System.Math.Min(min, b)

            ' Integer division truncates, so white (255, 255, 255) gives lightness 255 and black
            ' gives 0.
            l = (max + min) \ 2

            diff = (max - min)
            ' Grays have max equal to min, so hue and saturation stay 0 and only lightness is
            ' packed.
            If (diff <> 0) Then

                '彩度計算
                If (max + min) <= 255 Then
                    s = (diff * 255) \ (max + min)
                Else
                    s = (diff * 255) \ (510 - (max + min))
                End If
                '色相計算
                If (r = max) Then
                    hue = (g - b) / diff
                ElseIf (g = max) Then
                    hue = 2 + (b - r) / diff
                ElseIf (b = max) Then
                    hue = 4 + (r - g) / diff
                End If
                ' Sectors become degrees, and negatives wrap into 0-360. The next step scales
                ' degrees to 0-255: green (0, 255, 0) gives sector 2, then 120 degrees, then
                ' floor(85.33) = 85.
                hue = hue * 60
                If (hue < 0) Then
                    hue += 360
                End If
                h = CInt(System.Math.Floor((hue * 256) / 360))

            End If
            ' Masking keeps each component within one byte, so the packed fields cannot spill into
            ' their neighbors.
            h = &HFF And h
            s = &HFF And s
            l = &HFF And l

            Dim hsl As Integer = (l * &H10000) + (s * &H100) + (h)

            Return hsl
        End Function

    End Class

End Namespace
