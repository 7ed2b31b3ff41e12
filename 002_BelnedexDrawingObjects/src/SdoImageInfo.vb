' Wraps an Image together with the encoded bytes it was made from, so the original file data can
' be written back unchanged. PNG is produced only when no bytes are held. The shared factory
' methods decode bytes into an image, and Serialize/Deserialize store the bytes behind a four-byte
' length prefix. Width and height are captured at construction, so they stay readable after
' Dispose clears the references.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Text
Imports System.Drawing
Imports Belnedex.DrawingObjects.Utilities
Imports System.IO
Imports System.Drawing.Imaging

<Serializable()> _
Public Class SdoImageInfo
    Implements IDisposable

#Region "フィールド定義"

    Public Image As Image = Nothing

    Public FileBytes As Byte() = Nothing

    ''' <summary>
    ''' Set from Image at construction or copied by Import. Assigning the public Image field later
    ''' does not update it.
    ''' </summary>
    Private _width As Integer = 0

    Private _height As Integer = 0

    Private _isDisposed as Boolean = False

#End Region

#Region "コンストラクタ"

    Public Sub New(ByVal image As Image)
        Me.New(image, Nothing)
    End Sub

    Public Sub New(ByVal image As Image, ByVal fileBytes As Byte())
        Me.Image = image
        Me.FileBytes = fileBytes
        _width = If(Me.Image IsNot Nothing, Me.Image.Width, 0)
        _height = If(Me.Image IsNot Nothing, Me.Image.Height, 0)
    End Sub


    ''' <summary>
    ''' Drops the references without disposing the Image, which Import may have shared with other
    ''' instances.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If _isDisposed = False Then
            If disposing Then
            End If

            Me.Image = Nothing
            Me.FileBytes = Nothing
        End If

        _isDisposed = True
    End Sub


#End Region

#Region "Publicプロパティ定義"

    Public ReadOnly Property Width() As Integer
        Get
            Return _width
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            Return _height
        End Get
    End Property

    Public ReadOnly Property Size() As Size
        Get
            Dim sz As New Size(Me.Width, Me.Height)
            Return sz
        End Get
    End Property

#End Region

#Region "Publicメソッド定義"

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns the held file bytes unchanged. When none are held it encodes Image as PNG, which
    ''' gives Nothing if there is no image or saving fails.
    ''' </summary>
    Public Function ToImageBytes() As Byte()
        Dim result As Byte() = Me.FileBytes

        If result Is Nothing Then
            result = SdoImageInfo.ToPngImageBytes(Me.Image)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Shares the source's Image and byte array rather than copying them.
    ''' </summary>
    Public Sub Import(ByVal source As SdoImageInfo)
        Me.Image = source.Image
        Me.FileBytes = source.FileBytes
        _width = source.Width
        _height = source.Height
    End Sub

#End Region

#Region "Publicシェアメソッド定義"

    ''' <summary>
    ''' Errors from reading and from decoding are both caught and rethrown afterwards, so a failure
    ''' in either step reaches the caller.
    ''' </summary>
    Public Shared Function FromFile(ByVal filePath As String) As SdoImageInfo
        Dim bytes As Byte() = Nothing
        Dim exc As Exception = Nothing

        'ファイル読み込み
        Try
            bytes = File.ReadAllBytes(filePath)
        Catch ex As Exception
            exc = ex
        End Try

        Dim rt As SdoImageInfo = Nothing
        If exc Is Nothing Then
            Try
                rt = SdoImageInfo.FromImageBytes(bytes)
            Catch ex As Exception
                exc = ex
            End Try
        End If
        If exc IsNot Nothing Then Throw exc

        Return rt
    End Function

    Public Shared Function ToPngImageBytes(ByVal sourceImage As Image) As Byte()
        Dim rt As Byte() = Nothing

        If sourceImage IsNot Nothing Then
            Using ms As New System.IO.MemoryStream()
                Try
                    ' Save errors are swallowed, and an empty stream afterwards makes the method
                    ' return Nothing.
                    sourceImage.Save(ms, ImageFormat.Png)
                Catch ex As Exception
                End Try

                If ms.Length <> 0 Then
                    rt = ms.ToArray()
                End If
                ms.Close()
            End Using
        End If

        Return rt
    End Function

    Public Shared Function FromImage(ByVal sourceImage As Image) As SdoImageInfo
        Return SdoImageInfo.FromImageBytes(SdoImageInfo.ToPngImageBytes(sourceImage))
    End Function

    ''' <summary>
    ''' Copies length bytes from startIndex into a new array, so FileBytes holds only this image's
    ''' data.
    ''' </summary>
    Public Shared Function FromImageBytes(ByVal imageBytes As Byte(), ByVal startIndex As Integer, ByVal length As Integer) As SdoImageInfo
        Dim buffer As Byte() = New Byte() {}
        Array.Resize(buffer, length)
        Array.Copy(imageBytes, startIndex, buffer, 0, length)

        Return SdoImageInfo.FromImageBytes(buffer)
    End Function


    Public Shared Function FromImageBytes(ByVal imageBytes As Byte()) As SdoImageInfo
        Return New SdoImageInfo(SdoImageInfo.CreateImage(imageBytes), imageBytes)
    End Function

    ''' <summary>
    ''' Nothing input gives Nothing. On success the MemoryStream stays open, because GDI+ needs the
    ''' source stream for as long as the Image lives; it is closed only when decoding fails.
    ''' </summary>
    Public Shared Function CreateImage(ByVal imageBytes As Byte()) As Image
        Dim rt As Image = Nothing

        If imageBytes IsNot Nothing Then
            Dim ms As MemoryStream = Nothing
            Dim exc As Exception = Nothing
            Try
                ms = New MemoryStream(imageBytes)
                rt = Image.FromStream(ms)
            Catch ex As Exception
                exc = ex
            End Try
            If ms IsNot Nothing AndAlso exc IsNot Nothing Then
                ms.Close()
                ms.Dispose()
            End If
            If exc IsNot Nothing Then Throw exc
        End If

        Return rt
    End Function

    ''' <summary>
    ''' Example: an image holding 1200 bytes serializes to four length bytes encoding 1200, then the
    ''' 1200 bytes. No image, or no bytes produced, gives a length of 0.
    ''' </summary>
    Public Shared Function Serialize(ByVal source As SdoImageInfo) As Byte()
        Dim buffer As New List(Of Byte)

        If source Is Nothing OrElse source.Image Is Nothing Then
            'イメージ保持無し
            buffer.AddRange(BitConverter.GetBytes(0))
        Else
            Dim imageBytes As Byte() = source.ToImageBytes()
            If imageBytes Is Nothing Then imageBytes = New Byte() {}
            buffer.AddRange(BitConverter.GetBytes(imageBytes.Length))
            buffer.AddRange(imageBytes)
        End If

        Return buffer.ToArray()
    End Function

    Public Shared Function Deserialize(ByVal bytes As Byte(), ByRef startIndex As Integer) As SdoImageInfo
        Dim img As SdoImageInfo = Nothing

        ' A length of 0 or less returns Nothing, leaving startIndex just after the length field.
        Dim length As Integer = SerializeTools.ToInteger(bytes, startIndex)
        If length > 0 Then
            img = SdoImageInfo.FromImageBytes(bytes, startIndex, length)
            startIndex += length
        End If

        Return img
    End Function

#End Region

End Class
