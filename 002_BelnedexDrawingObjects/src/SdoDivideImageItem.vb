' One tile of a divided picture. OffsetX and OffsetY place it in the whole picture, ImageInfo
' holds its image, and Viewport selects the part of that image to draw, leaving out the margin of
' a padded crop. Serialize and Deserialize convert these fields to and from bytes, and Import
' copies them from another tile.
Imports Belnedex.DrawingObjects.Utilities

<Serializable> _
Public Class SdoDivideImageItem
    Implements IDisposable

    Public OffsetX, OffsetY As Integer
    Public Viewport As Rectangle
    Public ImageInfo As SdoImageInfo

#Region "Dispose"
    Public Sub New(ByVal offsetX As Integer, ByVal offsetY As Integer, ByVal imageInfo As SdoImageInfo)
        ' The viewport defaults to the whole image, so imageInfo must not be Nothing here.
        Me.New(offsetX, offsetY, imageInfo, New Rectangle(0, 0, imageInfo.Width, imageInfo.Height))
    End Sub
    Public Sub New(ByVal offsetX As Integer, ByVal offsetY As Integer, ByVal imageInfo As SdoImageInfo, ByVal viewport As Rectangle)
        Me.OffsetX = offsetX
        Me.OffsetY = offsetY
        Me.ImageInfo = imageInfo
        Me.Viewport = viewport
    End Sub

    Private _isDisposed As Boolean = False
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
            End If

            ' Only clears the ImageInfo reference; Dispose is not called on it here.
            Me.ImageInfo = Nothing

            _isDisposed = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Copies the fields; ImageInfo becomes the same object as the source's, not a duplicate.
    ''' </summary>
    Public Sub Import(ByVal source As SdoDivideImageItem)
        Me.OffsetX = source.OffsetX
        Me.OffsetY = source.OffsetY
        Me.ImageInfo = source.ImageInfo
        Me.Viewport = source.Viewport
    End Sub

    ''' <summary>
    ''' Layout: a Boolean presence flag, then OffsetX, OffsetY, the SdoImageInfo bytes, and the
    ''' viewport X, Y, Width and Height as 4-byte integers. A Nothing tile is written as the False
    ''' flag alone.
    ''' </summary>
    Public Shared Function Serialize(ByVal source As SdoDivideImageItem) As Byte()
        Dim result As New List(Of Byte)

        If source Is Nothing Then
            result.AddRange(BitConverter.GetBytes(False))
        Else
            result.AddRange(BitConverter.GetBytes(True))
            result.AddRange(BitConverter.GetBytes(source.OffsetX))
            result.AddRange(BitConverter.GetBytes(source.OffsetY))
            result.AddRange(SdoImageInfo.Serialize(source.ImageInfo))
            result.AddRange(BitConverter.GetBytes(source.Viewport.X))
            result.AddRange(BitConverter.GetBytes(source.Viewport.Y))
            result.AddRange(BitConverter.GetBytes(source.Viewport.Width))
            result.AddRange(BitConverter.GetBytes(source.Viewport.Height))
        End If

        Return result.ToArray
    End Function

    ''' <summary>
    ''' Reads the fields in the order Serialize wrote them. A False flag returns Nothing without
    ''' reading any further fields.
    ''' </summary>
    Public Shared Function Deserialize(ByVal bytes() As Byte, ByRef startIndex As Integer) As SdoDivideImageItem
        Dim result As SdoDivideImageItem = Nothing

        Dim isNotNull As Boolean = SerializeTools.ToBoolean(bytes, startIndex)

        If isNotNull Then
            Dim offsetX As Integer = SerializeTools.ToInteger(bytes, startIndex)
            Dim offsetY As Integer = SerializeTools.ToInteger(bytes, startIndex)
            Dim imageInfo As SdoImageInfo = SdoImageInfo.Deserialize(bytes, startIndex)
            Dim viewportX As Integer = SerializeTools.ToInteger(bytes, startIndex)
            Dim viewportY As Integer = SerializeTools.ToInteger(bytes, startIndex)
            Dim viewportW As Integer = SerializeTools.ToInteger(bytes, startIndex)
            Dim viewportH As Integer = SerializeTools.ToInteger(bytes, startIndex)

            result = New SdoDivideImageItem(
                                    offsetX, offsetY,
                                    imageInfo, New Rectangle(viewportX, viewportY, viewportW, viewportH))
        End If

        Return result
    End Function

End Class
