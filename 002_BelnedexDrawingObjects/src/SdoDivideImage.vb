' Splits an image into 1024-pixel tiles and treats them as one picture of Width by Height pixels,
' which it can draw, merge, save and reload. Each tile is cut with an 8-pixel border of
' neighbouring pixels. FromImageInfo builds the tiles. DrawImage maps each tile's viewport onto a
' destination parallelogram that may be rotated, and skips tiles outside the visible clip.
' ToOneImage and ToOneImageBytes paste the tiles back together at full size. WriteXml and FromXml
' store the tile layout as XML attributes with one image file per tile, Serialize and Deserialize
' use a flat byte layout, and ImageZoomQuality supplies the GDI+ settings for enlarging and for
' reducing.
Imports Belnedex.DrawingObjects.Utilities

<Serializable> _
Public Class SdoDivideImage
    Implements IDisposable

    ''' <summary>
    ''' Size of the whole picture in pixels. Tile offsets are measured in this space, and DrawImage
    ''' divides the destination size by it to get the zoom.
    ''' </summary>
    Public Width, Height As Integer
    ''' <summary>
    ''' Tiles in insertion order. ToOneImage and DrawImage paint them in this order, so where tiles
    ''' overlap, later ones cover earlier ones.
    ''' </summary>
    Private _items As New SdoDivideImageCollection

    ''' <summary>
    ''' Tile size used by FromImageInfo. The last tile in a row or column is narrower or shorter
    ''' when the picture size is not a multiple of 1024.
    ''' </summary>
    Private Shared ReadOnly _divideImageWidthPixel As Integer = 1024
    Private Shared ReadOnly _divideImageHeightPixel As Integer = 1024
    ''' <summary>
    ''' Extra pixels taken on every side of a tile when it is cut, clipped at the picture edges. The
    ''' viewport then picks the tile proper out of the padded crop, so scaled drawing has real
    ''' neighbouring pixels to sample at tile seams.
    ''' </summary>
    Private Shared ReadOnly _divideImageMarginPixel As Integer = 8

#Region "Dispose"
    ''' <summary>
    ''' Creates an empty picture of the given size; tiles are added through Items.
    ''' </summary>
    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        Me.Width = width
        Me.Height = height
    End Sub

    Private _isDisposed As Boolean = False
    ''' <summary>
    ''' Only drops the reference to the tile collection. After this, Items returns Nothing, so any
    ''' later call that walks the tiles fails.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
            End If

            _items = Nothing

            _isDisposed = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public ReadOnly Property Items As SdoDivideImageCollection
        Get
            Return _items
        End Get
    End Property

    ''' <summary>
    ''' True only when there is exactly one tile and its image is a GDI+ Metafile. WriteXml uses
    ''' this to choose the .emf extension.
    ''' </summary>
    Public Function IsMetaFile() As Boolean
        Dim result As Boolean = False
        If (Me.Items.Count = 1) AndAlso (TypeOf Me.Items(0).ImageInfo.Image Is Imaging.Metafile) Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' A single tile that still holds its file bytes returns those bytes as they are, keeping the
    ''' source format. Otherwise the tiles are merged by ToOneImage and encoded as PNG, and the
    ''' merged bitmap is disposed here.
    ''' </summary>
    Public Function ToOneImageBytes() As Byte()
        Dim result() As Byte = Nothing
        If (Me.Items.Count = 1) AndAlso (Me.Items(0).ImageInfo.FileBytes IsNot Nothing) Then
            result = Me.Items(0).ImageInfo.FileBytes
        Else
            Dim image As Image = Me.ToOneImage
            result = SdoImageInfo.ToPngImageBytes(image)
            image.Dispose()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns a new image that the caller must dispose. A single tile with file bytes is decoded
    ''' afresh from those bytes. Otherwise a Width by Height bitmap is filled by drawing each tile's
    ''' viewport at its offset at 1:1 scale.
    ''' </summary>
    Public Function ToOneImage() As Image
        Dim oneImage As Image = Nothing
        If (Me.Items.Count = 1) AndAlso (Me.Items(0).ImageInfo.FileBytes IsNot Nothing) Then
            oneImage = SdoImageInfo.CreateImage(Me.Items(0).ImageInfo.FileBytes)
        Else
            oneImage = New Bitmap(Me.Width, Me.Height)
            Dim g As Graphics = Graphics.FromImage(oneImage)
            For Each item In Me.Items
                Dim wp As New Point(0, 0)
                Dim vp1 As Integer = item.OffsetX
                Dim vp2 As Integer = item.OffsetX + item.Viewport.Width
                Dim vp3 As Integer = item.OffsetY
                Dim vp4 As Integer = item.OffsetY + item.Viewport.Height
                ' p1 and p2 are the tile's upper-left and lower-right corners in the merged
                ' bitmap, p4 is its upper-right corner and p3 its lower-left. The array order
                ' upper-left, upper-right, lower-left is what DrawImage expects for a destination
                ' parallelogram. Example: OffsetX 1024 with viewport width 1024 spans x from 1024
                ' to 2048.
                Dim p1 As Point = New Point(wp.X + vp1, wp.Y + vp3)
                Dim p2 As Point = New Point(wp.X + vp2, wp.Y + vp4)
                Dim p3 As Point = New Point(p1.X, p2.Y)
                Dim p4 As Point = New Point(p2.X, p1.Y)
                Dim destPs() As Point = {p1, p4, p3}
                Try
                    ' A tile that fails to draw is left blank, and the remaining tiles are still
                    ' drawn.
                    g.DrawImage(item.ImageInfo.Image, destPs, item.Viewport, GraphicsUnit.Pixel)
                Catch ex As Exception
                End Try
            Next
            g.Dispose()
        End If
        Return oneImage
    End Function

    ''' <summary>
    ''' Returns the first tile whose rectangle contains the point, bounds inclusive, or Nothing when
    ''' none does. The rectangle is built from the tile's offset and the width and height of its
    ''' ImageInfo. Example: a tile at OffsetX 1024 whose image is 1032 wide covers x from 1024 to
    ''' 2055.
    ''' </summary>
    Protected Function GetPointInDivideImageItem(ByVal x As Integer, ByVal y As Integer) As SdoDivideImageItem
        Dim result As SdoDivideImageItem = Nothing
        For Each item In Me.Items
            If (x >= item.OffsetX) AndAlso (x <= item.OffsetX + item.ImageInfo.Width - 1) AndAlso
                 (y >= item.OffsetY) AndAlso (y <= item.OffsetY + item.ImageInfo.Height - 1) Then
                result = item
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Takes over the source's size and its tile objects themselves. Both instances then share the
    ''' same SdoDivideImageItem references, so a change to a tile through one is seen through the
    ''' other.
    ''' </summary>
    Public Sub Import(ByVal source As SdoDivideImage)
        Me.Width = source.Width
        Me.Height = source.Height

        Me._items.Clear()
        Me._items.AddRange(source.Items)
    End Sub

    ''' <summary>
    ''' Builds the three destination corners from two world points. The row at destP2.Y becomes the
    ''' upper edge and the row at destP1.Y the lower edge, each converted by the device, and the
    ''' result is drawn on the device's Graphics.
    ''' </summary>
    Public Sub DrawImage(ByVal device As SdoDevice, ByVal destP1 As SdoPoint, ByVal destP2 As SdoPoint,
                                ByVal imageZoomQuality As ImageZoomQuality,
                                ByVal imageAttr As System.Drawing.Imaging.ImageAttributes,
                                Optional ByVal checkViewClipBounds As Boolean = True)
        Dim destPs(2) As Point
        destPs(0) = device.GetDevicePoint(destP1.X, destP2.Y)
        destPs(1) = device.GetDevicePoint(destP2.X, destP2.Y)
        destPs(2) = device.GetDevicePoint(destP1.X, destP1.Y)
        Me.DrawImage(device.Graph, destPs, imageZoomQuality, Nothing, checkViewClipBounds)
    End Sub

    ''' <summary>
    ''' Needs a corner collection of at least four points: point 3 is the upper-left, point 2 the
    ''' upper-right and point 0 the lower-left of the destination.
    ''' </summary>
    Public Sub DrawImage(ByVal device As SdoDevice, ByVal wps As SdoPointCollection,
                                ByVal imageZoomQuality As ImageZoomQuality,
                                ByVal imageAttr As System.Drawing.Imaging.ImageAttributes,
                                Optional ByVal checkViewClipBounds As Boolean = True)
        Dim destPs(2) As Point
        destPs(0) = device.GetDevicePoint(wps.Item(3))
        destPs(1) = device.GetDevicePoint(wps.Item(2))
        destPs(2) = device.GetDevicePoint(wps.Item(0))
        Me.DrawImage(device.Graph, destPs, imageZoomQuality, imageAttr, checkViewClipBounds)
    End Sub

    ''' <summary>
    ''' destPs holds the upper-left, upper-right and lower-left device points. Each tile is scaled
    ''' by destination size over Width and Height and placed relative to the upper-left point. It is
    ''' turned with the destination when the top edge is not horizontal, culled against the visible
    ''' clip, and drawn with the optional image attributes.
    ''' </summary>
    Public Sub DrawImage(ByVal g As Graphics, ByVal destPs() As Point, ByVal imageZoomQuality As ImageZoomQuality,
                         ByVal imageAttr As System.Drawing.Imaging.ImageAttributes,
                         Optional ByVal checkViewClipBounds As Boolean = True)
        Dim tlDestP As Point = destPs(0)
        Dim trDestP As Point = destPs(1)
        Dim blDestP As Point = destPs(2)
        Dim brDestP As New Point(destPs(2).X + destPs(1).X - destPs(0).X,
                                 destPs(2).Y + destPs(1).Y - destPs(0).Y)
        ' Axis-aligned size, which is only right for an unrotated destination; below, edge lengths
        ' replace it when the destination is rotated.
        Dim destWidth As Integer = trDestP.X - tlDestP.X
        Dim destHeight As Integer = blDestP.Y - tlDestP.Y

        ' Angle of the top edge from upper-left to upper-right; any non-zero value switches to the
        ' rotated path.
        Dim rotationAngle As Double = SdoTools.GetLineAngle(New SdoPoint(tlDestP), New SdoPoint(trDestP))
        If rotationAngle <> 0.0 Then
            destWidth = CInt(SdoTools.GetPointDistance(New SdoPoint(tlDestP), New SdoPoint(trDestP)))
            destHeight = CInt(SdoTools.GetPointDistance(New SdoPoint(tlDestP), New SdoPoint(blDestP)))
        End If

        ' Example: a Width of 2048 drawn 1024 pixels wide gives zoomX 0.5, so tile offsets and
        ' sizes are halved.
        Dim zoomX As Double = destWidth / Me.Width
        Dim zoomY As Double = destHeight / Me.Height

        ' Visible area of the Graphics in its own coordinates, rounded to whole pixels for the
        ' culling test.
        Dim viewClipBounds As RectangleF = g.VisibleClipBounds
        Dim viewClipBoundsRect As New Rectangle(CInt(viewClipBounds.X), CInt(viewClipBounds.Y), CInt(viewClipBounds.Width), CInt(viewClipBounds.Height))

        ' Interpolation settings are saved so they can be restored after drawing. Only zoomX
        ' chooses between the enlarging and reducing settings; zoomY plays no part in that choice.
        Dim oldInterpolationMode As System.Drawing.Drawing2D.InterpolationMode = g.InterpolationMode
        Dim oldPixelOffsetMode As System.Drawing.Drawing2D.PixelOffsetMode = g.PixelOffsetMode
        If imageZoomQuality IsNot Nothing Then
            If (zoomX >= 1.0) Then
                g.InterpolationMode = imageZoomQuality.InInterpolationMode
                g.PixelOffsetMode = imageZoomQuality.InPixelOffsetMode
            Else
                g.InterpolationMode = imageZoomQuality.OutInterpolationMode
                g.PixelOffsetMode = imageZoomQuality.OutPixelOffsetMode
            End If
        End If

        For Each item In Me.Items
            ' Both edges are scaled from the picture origin rather than from the tile width, so
            ' the edge two adjacent tiles share rounds to the same pixel and leaves no gap.
            ' Example: OffsetX 1024, viewport width 1024 and zoomX 0.5 give 512 and 1024.
            Dim offsetX As Integer = CInt(item.OffsetX * zoomX)
            Dim xOffsetX As Integer = CInt((item.OffsetX + item.Viewport.Width) * zoomX)
            Dim offsetY As Integer = CInt(item.OffsetY * zoomY)
            Dim xOffsetY As Integer = CInt((item.OffsetY + item.Viewport.Height) * zoomY)

            Dim tlp As New Point(tlDestP.X + offsetX, tlDestP.Y + offsetY)
            Dim brp As New Point(tlDestP.X + xOffsetX, tlDestP.Y + xOffsetY)

            ' Despite the names, trp is the lower-left corner and blp the upper-right corner of
            ' the unrotated tile.
            Dim trp As New Point(tlp.X, brp.Y)
            Dim blp As New Point(brp.X, tlp.Y)

            Dim dimRect1 As Point = tlp
            Dim dimRect2 As Point = brp

            ' All four corners go through SdoTools.GetRotationPoint with tlDestP as pivot and the
            ' destination's angle. dimRect1 and dimRect2 then become the minimum and maximum of
            ' the turned corners, the bounding box used for culling.
            If rotationAngle <> 0.0 Then
                Dim p As SdoPoint
                p = SdoTools.GetRotationPoint(New SdoPoint(tlp), New SdoPoint(tlDestP), rotationAngle)
                tlp.X = CInt(p.X) : tlp.Y = CInt(p.Y)
                p = SdoTools.GetRotationPoint(New SdoPoint(brp), New SdoPoint(tlDestP), rotationAngle)
                brp.X = CInt(p.X) : brp.Y = CInt(p.Y)
                p = SdoTools.GetRotationPoint(New SdoPoint(trp), New SdoPoint(tlDestP), rotationAngle)
                trp.X = CInt(p.X) : trp.Y = CInt(p.Y)
                p = SdoTools.GetRotationPoint(New SdoPoint(blp), New SdoPoint(tlDestP), rotationAngle)
                blp.X = CInt(p.X) : blp.Y = CInt(p.Y)
                dimRect1 = tlp : dimRect2 = tlp

                If brp.X < dimRect1.X Then : dimRect1.X = brp.X : End If
                If trp.X < dimRect1.X Then : dimRect1.X = trp.X : End If
                If blp.X < dimRect1.X Then : dimRect1.X = blp.X : End If

                If brp.X > dimRect2.X Then : dimRect2.X = brp.X : End If
                If trp.X > dimRect2.X Then : dimRect2.X = trp.X : End If
                If blp.X > dimRect2.X Then : dimRect2.X = blp.X : End If

                If brp.Y < dimRect1.Y Then : dimRect1.Y = brp.Y : End If
                If trp.Y < dimRect1.Y Then : dimRect1.Y = trp.Y : End If
                If blp.Y < dimRect1.Y Then : dimRect1.Y = blp.Y : End If

                If brp.Y > dimRect2.Y Then : dimRect2.Y = brp.Y : End If
                If trp.Y > dimRect2.Y Then : dimRect2.Y = trp.Y : End If
                If blp.Y > dimRect2.Y Then : dimRect2.Y = blp.Y : End If
            End If

            '描画範囲内にのみ描画する
            If checkViewClipBounds Then
                ' Skips a tile only when its bounding box lies wholly to one side of the visible
                ' area; partly visible tiles are drawn and GDI+ clips them.
                If (dimRect1.X > viewClipBoundsRect.Right) OrElse
                   (dimRect2.X < viewClipBoundsRect.Left) OrElse
                   (dimRect1.Y > viewClipBoundsRect.Bottom) OrElse
                   (dimRect2.Y < viewClipBoundsRect.Top) Then
                    Continue For
                End If
            End If

            ' Order upper-left, upper-right, lower-left, as the parallelogram overload of
            ' Graphics.DrawImage requires. The viewport picks the tile proper out of its padded
            ' image.
            Dim destPs2() As Point = {tlp, blp, trp}

            Try
                If imageAttr Is Nothing Then
                    g.DrawImage(item.ImageInfo.Image, destPs2, item.Viewport, GraphicsUnit.Pixel)
                Else
                    g.DrawImage(item.ImageInfo.Image, destPs2, item.Viewport, GraphicsUnit.Pixel, imageAttr)
                End If
            Catch ex As Exception
            End Try
        Next

        ' Restores the settings saved above, so the caller's Graphics is left as it was.
        If imageZoomQuality IsNot Nothing Then
            g.InterpolationMode = oldInterpolationMode
            g.PixelOffsetMode = oldPixelOffsetMode
        End If
    End Sub

    ''' <summary>
    ''' Writes Width and Height as attributes on the element the caller has open, then an Items
    ''' element with one Item per tile holding its offsets and viewport. Each tile image is saved as
    ''' its own file in args.DataSubFolderPath, and the folder is created if it does not exist.
    ''' </summary>
    Public Shadows Sub WriteXml(ByVal writer As Xml.XmlWriter,
                                ByVal args As SdoWriteXmlIOArgs, ByVal imageName As String)
        XmlTools.WriteAttribute(writer, "Width", Me.Width)
        XmlTools.WriteAttribute(writer, "Height", Me.Height)
        writer.WriteStartElement("Items")

        Dim suffix As Integer = 1
        For Each item In Me.Items
            writer.WriteStartElement("Item")
            XmlTools.WriteAttribute(writer, "OffsetX", item.OffsetX)
            XmlTools.WriteAttribute(writer, "OffsetY", item.OffsetY)
            XmlTools.WriteAttribute(writer, "ViewportX", item.Viewport.X)
            XmlTools.WriteAttribute(writer, "ViewportY", item.Viewport.Y)
            XmlTools.WriteAttribute(writer, "ViewportWidth", item.Viewport.Width)
            XmlTools.WriteAttribute(writer, "ViewportHeight", item.Viewport.Height)

            If Not IO.Directory.Exists(args.DataSubFolderPath) Then
                IO.Directory.CreateDirectory(args.DataSubFolderPath)
            End If

            Dim newImageFileName As String = Nothing
            Dim newImageFilePath As String = Nothing
            ' Tries imageName_suffix with .png, or .emf for a single metafile, and raises suffix
            ' until no such file exists, so existing files are not overwritten. Example: with
            ' img_1.png present, the first tile is written as img_2.png. If the existence check
            ' throws, the path is taken as free.
            Do
                newImageFileName = imageName & "_" & suffix.ToString() & If(Me.IsMetaFile(), ".emf", ".png")
                newImageFilePath = IO.Path.Combine(args.DataSubFolderPath, newImageFileName)
                Dim checkResult As Boolean = False
                Try
                    checkResult = IO.File.Exists(newImageFilePath)
                Catch ex As Exception
                End Try
                If Not checkResult Then Exit Do
                ' Gives up once suffix reaches Integer.MaxValue; that Item then gets no
                ' ImageFileName attribute and no file is written.
                If suffix < Integer.MaxValue Then
                    suffix += 1
                Else
                    newImageFilePath = Nothing
                    Exit Do
                End If
            Loop
            If newImageFilePath IsNot Nothing Then
                XmlTools.WriteAttribute(writer, "ImageFileName", newImageFileName)
                IO.File.WriteAllBytes(newImageFilePath, item.ImageInfo.ToImageBytes)
            End If
            writer.WriteEndElement()

            ' Moves past the name just used, so the next tile starts its search above it.
            suffix += 1
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Rebuilds a picture from an element written by WriteXml, reading only child elements named
    ''' Item under Items, in document order. Each tile's file is loaded from the data folder. When
    ''' args is Nothing or the name resolves outside that folder, a new empty bitmap of the viewport
    ''' size is used instead, so the layout is kept.
    ''' </summary>
    Public Shared Shadows Function FromXml(ByVal parent As Xml.XmlElement, ByVal args As SdoReadXmlIOArgs) As SdoDivideImage
        Dim imageSdo As New SdoDivideImage(
                               XmlTools.GetAttributeValueInteger(parent, "Width"),
                               XmlTools.GetAttributeValueInteger(parent, "Height"))

        imageSdo.Items.Clear()
        If XmlTools.ContainsChildElement(parent, "Items") Then
            For Each child As Xml.XmlNode In parent("Items")
                If TypeOf child Is Xml.XmlElement AndAlso
                   CType(child, Xml.XmlElement).Name = "Item" Then
                    Dim childElement As Xml.XmlElement = CType(child, Xml.XmlElement)

                    Dim offsetX As Integer = XmlTools.GetAttributeValueInteger(childElement, "OffsetX")
                    Dim offsetY As Integer = XmlTools.GetAttributeValueInteger(childElement, "OffsetY")
                    Dim viewport As New Rectangle(0, 0, 0, 0)
                    viewport.X = XmlTools.GetAttributeValueInteger(childElement, "ViewportX")
                    viewport.Y = XmlTools.GetAttributeValueInteger(childElement, "ViewportY")
                    viewport.Width = XmlTools.GetAttributeValueInteger(childElement, "ViewportWidth")
                    viewport.Height = XmlTools.GetAttributeValueInteger(childElement, "ViewportHeight")
                    Dim imageFileName As String = XmlTools.GetAttributeValueString(childElement, "ImageFileName")
                    Dim imageInfo As SdoImageInfo = Nothing
                    Dim imageFilePath As String = Nothing
                    If args IsNot Nothing Then
                        imageFilePath = GetDataFilePath(args.DataSubFolderPath, imageFileName)
                    End If
                    If imageFilePath IsNot Nothing Then
                        imageInfo = SdoImageInfo.FromFile(imageFilePath)
                    Else
                        imageInfo = SdoImageInfo.FromImage(New Bitmap(viewport.Width, viewport.Height))
                    End If

                    imageSdo.Items.Add(New SdoDivideImageItem(offsetX, offsetY, imageInfo, viewport))
                End If
            Next
        End If

        Return imageSdo
    End Function

    ''' <summary>
    ''' Returns the plain folder-and-file combination only when the fully resolved path lies inside
    ''' the resolved folder; otherwise it returns Nothing. The check compares the path, ignoring
    ''' case, with the folder path plus one trailing separator, and an empty folder means the
    ''' current directory. Example: folder data with file ..\x.png resolves outside and gives
    ''' Nothing, while sub\x.png is accepted.
    ''' </summary>
    Private Shared Function GetDataFilePath(ByVal folderPath As String, ByVal fileName As String) As String
        Dim filePath As String = IO.Path.Combine(folderPath, fileName)
        Dim baseFullPath As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(folderPath), ".", folderPath))
        Dim basePrefix As String = baseFullPath.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) &
                                   IO.Path.DirectorySeparatorChar
        Dim fullPath As String = IO.Path.GetFullPath(IO.Path.Combine(baseFullPath, fileName))
        If fullPath.StartsWith(basePrefix, StringComparison.OrdinalIgnoreCase) Then
            Return filePath
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Flat layout: item count, Width and Height as 4-byte integers in BitConverter's machine byte
    ''' order, followed by each tile's bytes from SdoDivideImageItem.Serialize. A Nothing source
    ''' gives Nothing.
    ''' </summary>
    Public Shared Shadows Function Serialize(ByVal source As SdoDivideImage) As Byte()
        Dim result As Byte() = Nothing

        If source IsNot Nothing Then
            Dim list As New List(Of Byte)

            list.AddRange(BitConverter.GetBytes(source.Items.Count))
            list.AddRange(BitConverter.GetBytes(source.Width))
            list.AddRange(BitConverter.GetBytes(source.Height))

            For Each item In source.Items
                list.AddRange(SdoDivideImageItem.Serialize(item))
            Next

            result = list.ToArray
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads the layout written by Serialize from startIndex, passing startIndex to each read in
    ''' the same field order. A count of zero or less gives Nothing. Tiles that deserialize to
    ''' Nothing are left out, so Items.Count can end up lower than the stored count.
    ''' </summary>
    Public Shared Shadows Function Deserialize(ByVal bytes() As Byte, ByRef startIndex As Integer) As SdoDivideImage
        Dim result As SdoDivideImage = Nothing

        If bytes IsNot Nothing Then
            Dim itemsCount As Integer = SerializeTools.ToInteger(bytes, startIndex)

            If itemsCount > 0 Then
                Dim width As Integer = SerializeTools.ToInteger(bytes, startIndex)
                Dim height As Integer = SerializeTools.ToInteger(bytes, startIndex)

                result = New SdoDivideImage(width, height)

                For i As Integer = 0 To itemsCount - 1
                    Dim item As SdoDivideImageItem = SdoDivideImageItem.Deserialize(bytes, startIndex)
                    If item IsNot Nothing Then result.Items.Add(item)
                Next
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Wraps the image in a temporary SdoImageInfo, divides it, then disposes that wrapper; the
    ''' tiles hold bitmaps cloned from a redrawn copy.
    ''' </summary>
    Public Shared Function FromImage(ByVal image As Image) As SdoDivideImage
        Dim imageInfo As New SdoImageInfo(image)
        FromImage = FromImageInfo(imageInfo)
        imageInfo.Dispose()
    End Function
    Public Shared Function FromImageInfo(ByVal sourceImageInfo As SdoImageInfo) As SdoDivideImage
        FromImageInfo = FromImageInfo(sourceImageInfo, Nothing)
    End Function
    ''' <summary>
    ''' A bitmap is divided into tiles. Any other kind of image becomes a single tile, decoded from
    ''' the source's file bytes, with a full-size viewport. On any exception, retException receives
    ''' it and the result is Nothing; the overload without this parameter does not report the
    ''' failure.
    ''' </summary>
    Public Shared Function FromImageInfo(ByVal sourceImageInfo As SdoImageInfo, ByRef retException As Exception) As SdoDivideImage
        Dim imageSdo As New SdoDivideImage(sourceImageInfo.Width, sourceImageInfo.Height)

        retException = Nothing
        Try
            Dim sourceBitmap As Bitmap = TryCast(sourceImageInfo.Image, Bitmap)
            If sourceBitmap IsNot Nothing Then
                ' The source is redrawn at its own pixel size onto a 96-dpi bitmap, so tiles are
                ' cut from a copy whose resolution does not depend on the source's DPI.
                Dim cloneBitmap As New Bitmap(sourceBitmap.Width, sourceBitmap.Height)
                cloneBitmap.SetResolution(96, 96)

                Dim g As Graphics = Graphics.FromImage(cloneBitmap)
                g.DrawImage(sourceBitmap, 0, 0, cloneBitmap.Width, cloneBitmap.Height)
                g.Dispose()

                ' Example for a 2500 by 1500 picture: tile origins are x 0, 1024, 2048 and y 0,
                ' 1024, with the last column 452 wide and the last row 476 high.
                For y As Integer = 0 To imageSdo.Height - 1 Step _divideImageHeightPixel
                    Dim vHeight As Integer = _divideImageHeightPixel
                    If (imageSdo.Height - y) < vHeight Then vHeight = imageSdo.Height - y
                    For x As Integer = 0 To imageSdo.Width - 1 Step _divideImageWidthPixel
                        Dim vWidth As Integer = _divideImageWidthPixel
                        If (imageSdo.Width - x) < vWidth Then vWidth = imageSdo.Width - x

                        Dim vR As New Rectangle(_divideImageMarginPixel, _divideImageMarginPixel, vWidth, vHeight)
                        ' vR2 is the tile plus the margin on every side, in picture coordinates.
                        ' vR starts as the tile's position inside that padded crop.
                        Dim vR2 As Rectangle = New Rectangle(x - _divideImageMarginPixel, y - _divideImageMarginPixel,
                                                            vWidth + _divideImageMarginPixel * 2, vHeight + _divideImageMarginPixel * 2)
                        ' Clipping the padded crop at the left or top also shifts vR left or up by
                        ' the same amount. Example: the tile at 0,0 gives vR2 -8,-8,1040,1040,
                        ' clipped to 0,0,1032,1032, and vR becomes 0,0,1024,1024.
                        If vR2.X < 0 Then
                            vR2.Width = vR2.Width + vR2.X
                            vR.X = vR.X + vR2.X
                            vR2.X = 0
                        End If
                        If vR2.Y < 0 Then
                            vR2.Height = vR2.Height + vR2.Y
                            vR.Y = vR.Y + vR2.Y
                            vR2.Y = 0
                        End If
                        ' Right and bottom clipping only shrink the crop, because vR's position
                        ' measured from the crop's left and top does not change. Example: the
                        ' 452-wide tile at x 2048 gives vR2 at x 2040 with width 468, trimmed to
                        ' 460 at the 2500 edge, while vR keeps x 8.
                        If vR2.X + vR2.Width > imageSdo.Width Then
                            vR2.Width = vR2.Width + (imageSdo.Width - (vR2.X + vR2.Width))
                        End If
                        If vR2.Y + vR2.Height > imageSdo.Height Then
                            vR2.Height = vR2.Height + (imageSdo.Height - (vR2.Y + vR2.Height))
                        End If
                        Dim image As Bitmap = cloneBitmap.Clone(vR2, cloneBitmap.PixelFormat)
                        ' The tile is stored at its unpadded origin x,y, and vR selects the
                        ' unpadded part of the crop.
                        imageSdo.Items.Add(New SdoDivideImageItem(x, y, New SdoImageInfo(image, Nothing), vR))
                    Next
                Next
                cloneBitmap.Dispose()
            Else
                Dim imageInfo As New SdoImageInfo(SdoImageInfo.CreateImage(sourceImageInfo.FileBytes), sourceImageInfo.FileBytes)
                imageSdo.Items.Add(New SdoDivideImageItem(0, 0, imageInfo))
            End If
        Catch ex As Exception
            retException = ex
            imageSdo = Nothing
        End Try
        Return imageSdo
    End Function
End Class

''' <summary>
''' GDI+ interpolation and pixel-offset settings that DrawImage applies: the In pair when the
''' horizontal zoom is 1 or more, the Out pair when it is below 1.
''' </summary>
<Serializable> _
Public Class ImageZoomQuality
    Public InInterpolationMode As System.Drawing.Drawing2D.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
    Public InPixelOffsetMode As System.Drawing.Drawing2D.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Half
    Public OutInterpolationMode As System.Drawing.Drawing2D.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low
    Public OutPixelOffsetMode As System.Drawing.Drawing2D.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Default

    Public Sub New()
    End Sub
    Public Sub New(ByVal inInterpolationMode As System.Drawing.Drawing2D.InterpolationMode,
                   ByVal inPixelOffsetMode As System.Drawing.Drawing2D.PixelOffsetMode,
                   ByVal outInterpolationMode As System.Drawing.Drawing2D.InterpolationMode,
                   ByVal outPixelOffsetMode As System.Drawing.Drawing2D.PixelOffsetMode)
        Me.InInterpolationMode = inInterpolationMode
        Me.InPixelOffsetMode = inPixelOffsetMode
        Me.OutInterpolationMode = outInterpolationMode
        Me.OutPixelOffsetMode = outPixelOffsetMode
    End Sub
    ''' <summary>
    ''' Copy constructor; sourceItem must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal sourceItem As ImageZoomQuality)
        Me.New(sourceItem.InInterpolationMode, sourceItem.InPixelOffsetMode, sourceItem.OutInterpolationMode, sourceItem.OutPixelOffsetMode)
    End Sub
End Class
