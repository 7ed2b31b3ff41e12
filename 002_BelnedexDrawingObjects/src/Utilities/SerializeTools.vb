Imports System.Text
Imports System.Drawing
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices

Namespace Utilities

    ''' <summary>
    ''' Pairs of binary writers and readers. Each ToBytes overload writes a fixed layout, and the
    ''' matching reader takes the array plus a ByRef cursor, reads that layout at the cursor and
    ''' moves the cursor past it. Values must therefore be read back in the same order and with the
    ''' same types they were written in. BitConverter uses the machine's byte order.
    ''' </summary>
    Friend Class SerializeTools

        Public Sub New()
        End Sub

        ''' <summary>
        ''' オブジェクトをシリアライズする.
        ''' </summary>
        Public Shared Function Serialize(ByVal obj As Object) As Byte()
            ' BinaryFormatter requires the type of obj to be serializable. ToArray returns only
            ' the bytes actually written, not the stream's spare capacity.
            Dim bytes() As Byte = New Byte() {}
            Using ms As New System.IO.MemoryStream
                Dim bf As New BinaryFormatter
                bf.Serialize(ms, obj)
                bytes = ms.ToArray
                ms.Close()
            End Using
            Return bytes
        End Function

        ''' <summary>
        ''' シリアライズされたオブジェクトを逆シリアライズする.
        ''' </summary>
        Public Shared Function Deserialize(ByVal bytes() As Byte) As Object
            ' Deserializes the whole array; bytes must not be Nothing.
            Return Deserialize(bytes, 0, bytes.Length)
        End Function

        Public Shared Function Deserialize(ByVal bytes() As Byte, ByVal startIndex As Integer, ByVal count As Integer) As Object
            Dim obj As Object = Nothing
            ' The stream covers only count bytes from startIndex, so the formatter cannot read
            ' into neighboring fields of a larger buffer.
            Using ms As New System.IO.MemoryStream(bytes, startIndex, count)
                Dim bf As New BinaryFormatter
                ' Any deserialization failure is swallowed, so the caller gets Nothing instead of
                ' an exception.
                Try
                    obj = bf.Deserialize(ms)
                Catch ex As Exception
                End Try
                ms.Close()
            End Using
            Return obj
        End Function

        Public Shared Function ToBytes(ByVal value As Boolean) As Byte()
            ' Convert.ToByte maps True to 1 and False to 0, giving a one-byte field.
            Return New Byte() {Convert.ToByte(value)}
        End Function

        Public Shared Function ToBytes(ByVal value As Byte) As Byte()
            Return New Byte() {value}
        End Function

        Public Shared Function ToBytes(ByVal value As DateTime) As Byte()
            ' ToBinary packs both ticks and DateTimeKind into 8 bytes, so ToDate restores the kind
            ' as well as the time.
            Return (New List(Of Byte)(BitConverter.GetBytes(value.ToBinary))).ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As Short) As Byte()
            Return (New List(Of Byte)(BitConverter.GetBytes(value))).ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As Integer) As Byte()
            Return (New List(Of Byte)(BitConverter.GetBytes(value))).ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As Single) As Byte()
            Return (New List(Of Byte)(BitConverter.GetBytes(value))).ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As Double) As Byte()
            Return (New List(Of Byte)(BitConverter.GetBytes(value))).ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As Decimal) As Byte()
            ' Layout is a one-byte length followed by the UTF-8 text of the value in the current
            ' culture. For example, 12.5 is written as 4 followed by the bytes of "12.5".
            Dim bytes As New List(Of Byte)
            Dim text As String = value.ToString
            Dim textBytes() As Byte = Encoding.UTF8.GetBytes(text)
            bytes.Add(CByte(textBytes.Length))
            bytes.AddRange(textBytes)
            Return bytes.ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As Color) As Byte()
            ' One flag byte is written: 0 when SdoTools.IsColorEmpty reports the color empty,
            ' otherwise 1 followed by the 4-byte ARGB value. The field is therefore 1 or 5 bytes
            ' long.
            Dim bytes As New List(Of Byte)
            If (Belnedex.DrawingObjects.SdoTools.IsColorEmpty(value) = True) Then
                bytes.Add(0)
            Else
                bytes.Add(1)
                bytes.AddRange(BitConverter.GetBytes(value.ToArgb))
            End If
            Return bytes.ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As String) As Byte()
            ' The 4-byte length prefix is -1 for Nothing and 0 for "", so the reader can tell them
            ' apart. It counts UTF-8 bytes rather than characters, so "é" gets a prefix of 2.
            Dim bytes As New List(Of Byte)
            If (value Is Nothing) Then
                bytes.AddRange(BitConverter.GetBytes(-1))
            ElseIf (value.Length = 0) Then
                bytes.AddRange(BitConverter.GetBytes(0))
            Else
                Dim stringBytes() As Byte = Encoding.UTF8.GetBytes(value)
                bytes.AddRange(BitConverter.GetBytes(stringBytes.Length))
                bytes.AddRange(stringBytes)
            End If
            Return bytes.ToArray
        End Function

        Public Shared Function ToBytes(ByVal value As Object) As Byte()
            ' Uses the same -1 prefix for Nothing as strings do. The overload is chosen at compile
            ' time from the static type, so an Integer held in an Object variable lands here and
            ' is serialized with BinaryFormatter instead of being written as 4 bytes.
            Dim bytes As New List(Of Byte)
            If (value Is Nothing) Then
                bytes.AddRange(BitConverter.GetBytes(-1))
            Else
                Dim objectBytes() As Byte = Serialize(value)
                bytes.AddRange(BitConverter.GetBytes(objectBytes.Length))
                bytes.AddRange(objectBytes)
            End If
            Return bytes.ToArray
        End Function

        ''' <summary>
        ''' Any nonzero byte reads as True. When bytes is Nothing, this reader and every other one
        ''' return the default and leave the cursor where it was.
        ''' </summary>
        Public Shared Function ToBoolean(ByVal bytes() As Byte, ByRef startIndex As Integer) As Boolean
            Dim value As Boolean = False
            If (bytes IsNot Nothing) Then
                value = Convert.ToBoolean(bytes(startIndex))
                startIndex += 1
            End If
            Return value
        End Function

        Public Shared Function ToByte(ByVal bytes() As Byte, ByRef startIndex As Integer) As Byte
            Dim value As Byte = 0
            If (bytes IsNot Nothing) Then
                value = bytes(startIndex)
                startIndex += 1
            End If
            Return value
        End Function

        Public Shared Function ToDate(ByVal bytes() As Byte, ByRef startIndex As Integer) As DateTime
            Dim value As DateTime = DateTime.MinValue
            If (bytes IsNot Nothing) Then
                value = DateTime.FromBinary(BitConverter.ToInt64(bytes, startIndex))
                ' Advances by 8 bytes, matching the Int64 that ToBytes(DateTime) writes.
                startIndex += Marshal.SizeOf(GetType(Long))
            End If
            Return value
        End Function

        Public Shared Function ToShort(ByVal bytes() As Byte, ByRef startIndex As Integer) As Short
            Dim value As Short = 0
            If (bytes IsNot Nothing) Then
                value = BitConverter.ToInt16(bytes, startIndex)
                startIndex += Marshal.SizeOf(GetType(Short))
            End If
            Return value
        End Function

        Public Shared Function ToInteger(ByVal bytes() As Byte, ByRef startIndex As Integer) As Integer
            Dim value As Integer = 0
            If (bytes IsNot Nothing) Then
                value = BitConverter.ToInt32(bytes, startIndex)
                startIndex += Marshal.SizeOf(GetType(Integer))
            End If
            Return value
        End Function

        Public Shared Function ToSingle(ByVal bytes() As Byte, ByRef startIndex As Integer) As Single
            Dim value As Single = 0
            If (bytes IsNot Nothing) Then
                value = BitConverter.ToSingle(bytes, startIndex)
                startIndex += Marshal.SizeOf(GetType(Single))
            End If
            Return value
        End Function

        Public Shared Function ToDouble(ByVal bytes() As Byte, ByRef startIndex As Integer) As Double
            Dim value As Double = 0
            If (bytes IsNot Nothing) Then
                value = BitConverter.ToDouble(bytes, startIndex)
                startIndex += Marshal.SizeOf(GetType(Double))
            End If
            Return value
        End Function

        Public Shared Function ToDecimal(ByVal bytes() As Byte, ByRef startIndex As Integer) As Decimal
            Dim value As Decimal = 0
            If (bytes IsNot Nothing) Then
                ' Reads the length byte first, then exactly len bytes of text. If TryParse rejects
                ' the text the result is 0, but the cursor still skips len, so later fields stay
                ' aligned.
                Dim len As Byte = bytes(startIndex)
                startIndex += 1
                Dim text As String = Encoding.UTF8.GetString(bytes, startIndex, len)
                Decimal.TryParse(text, value)
                startIndex += len
            End If
            Return value
        End Function

        Public Shared Function ToString(ByVal bytes() As Byte, ByRef startIndex As Integer) As String
            Dim value As String = Nothing
            If (bytes IsNot Nothing) Then
                ' ToInteger has already moved the cursor past the prefix. For -1 and 0 no further
                ' bytes are consumed, matching what the writer emits.
                Dim len As Integer = ToInteger(bytes, startIndex)
                If (len < 0) Then
                    value = Nothing
                ElseIf (len = 0) Then
                    value = ""
                Else
                    value = Encoding.UTF8.GetString(bytes, startIndex, len)
                    startIndex += len
                End If
            End If
            Return value
        End Function

        Public Shared Function ToColor(ByVal bytes() As Byte, ByRef startIndex As Integer) As Color
            Dim value As Color = Color.Empty
            If (bytes IsNot Nothing) Then
                ' A nonzero flag means 4 ARGB bytes follow. A zero flag consumes only that one
                ' byte and returns Color.Empty.
                Dim isEmpty As Byte = bytes(startIndex)
                startIndex += 1
                If (isEmpty <> 0) Then
                    value = Color.FromArgb(ToInteger(bytes, startIndex))
                End If
            End If
            Return value
        End Function

        Public Shared Function ToObject(ByVal bytes() As Byte, ByRef startIndex As Integer) As Object
            Dim value As Object = Nothing
            If (bytes IsNot Nothing) Then
                ' The cursor advances by len even when Deserialize returns Nothing after a
                ' failure, so the reads that follow stay aligned.
                Dim len As Integer = ToInteger(bytes, startIndex)
                If (len < 0) Then
                    value = Nothing
                Else
                    value = Deserialize(bytes, startIndex, len)
                    startIndex += len
                End If
            End If
            Return value
        End Function

    End Class

End Namespace
