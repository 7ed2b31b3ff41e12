Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Supplies shared settings for the drawing code: pixel sizes for hit testing, handles, snap marks
''' and drag thresholds, numeric limits and tolerances for points, angles, radii, zoom, paper size
''' and scale, and sample lists kept as strings. Every scaled pixel value is computed from
''' _envPixelRate. Shared field initializers run in textual order, so that field must stay declared
''' above the fields that use it, or they would be computed from zero. A paper collection and eight
''' cursors are created on first access of their properties and kept for the life of the process;
''' each cursor is loaded from an embedded resource through a memory stream.
''' </summary>
<Serializable()> _
Public NotInheritable Class SdoConstants

    ''' <summary>
    ''' Ratio of the primary screen width to 1600 pixels, read once at type initialization. A
    ''' later display change does not update it. A 1920-pixel screen gives 1.2.
    ''' </summary>
    Private Shared ReadOnly _envPixelRate As Double = Screen.PrimaryScreen.Bounds.Width / 1600.0

    ''' <summary>
    ''' At a ratio of 1.2 this is (19, 19).
    ''' </summary>
    Public Shared ReadOnly PaperMarginPixel As Point = New Point(CInt(16 * _envPixelRate), CInt(16 * _envPixelRate))


    ''' <summary>
    ''' Pixel sizes below scale with the ratio. CInt rounds half to even: at 1.25, 10 becomes 12
    ''' (12.5) and 5 becomes 6 (6.25).
    ''' </summary>
    Public Shared ReadOnly HitTestShapeMarginPixel As Integer = CInt(5 * _envPixelRate)
    ''' <summary>
    ''' At ratio 1.2 this margin is 14 (14.4 rounded). On a 1280-pixel screen the ratio is 0.8 and
    ''' it becomes 10 (9.6), so scaled sizes can fall below their written values.
    ''' </summary>
    Public Shared ReadOnly HitTestTipPointMarginPixel As Integer = CInt(12 * _envPixelRate)
    Public Shared ReadOnly HitTestIntersectPointMarginPixel As Integer = CInt(12 * _envPixelRate)
    Public Shared ReadOnly HitTestMiddlePointMarginPixel As Integer = CInt(10 * _envPixelRate)
    Public Shared ReadOnly HitTestPointMarginPixel As Integer = CInt(10 * _envPixelRate)
    Public Shared ReadOnly HitTestFunctionPointMarginPixel As Integer = CInt(12 * _envPixelRate)
    Public Shared ReadOnly HitTestGridLineMarginPixel As Integer = CInt(12 * _envPixelRate)
    Public Shared ReadOnly HitTestPoleMarginPixel As Integer = CInt(12 * _envPixelRate)

    ''' <summary>
    ''' Not scaled by the screen ratio, unlike the pixel margins.
    ''' </summary>
    Public Shared ReadOnly HitTestShapeMarginMM As Double = 1.0

    ''' <summary>
    ''' Scaled the same way as the hit-test margins. At ratio 1.0 they keep their written
    ''' values.
    ''' </summary>
    Public Shared ReadOnly SelectHandleMarkHarfPixel As Integer = CInt(4 * _envPixelRate)
    ''' <summary>
    ''' At ratio 1.2 the snap mark half size is 8 (8.4), and the select handle half size above is 5
    ''' (4.8).
    ''' </summary>
    Public Shared ReadOnly DrawSnapMarkHarfPixel As Integer = CInt(7 * _envPixelRate)
    ''' <summary>
    ''' At ratio 1.2 both drag thresholds become 7 (7.2).
    ''' </summary>
    Public Shared ReadOnly ActionShapeMoveMinPixel As Integer = CInt(6 * _envPixelRate)
    Public Shared ReadOnly ActionShapeHandleMoveMinPixel As Integer = CInt(6 * _envPixelRate)

    ''' <summary>
    ''' Kept as strings. Every entry lies within MinPaperScale..MaxPaperScale (1..1000).
    ''' </summary>
    Public Shared ReadOnly PaperScaleSamples As String() = New String() {"1", "10", "20", "30", "40", "50", "100", "200", "300", "400", "500", "600", "700", "800", "900", "1000"}

    ''' <summary>
    ''' Line width and text margin each have a paired lower and upper bound, and both lower bounds
    ''' are zero.
    ''' </summary>
    Public Const MinValueLineWidth As Double = 0
    Public Const MaxValueLineWidth As Double = 999999.9
    Public Const MinValueTextMargin As Double = 0
    Public Const MaxValueTextMargin As Double = 9999
    ''' <summary>
    ''' Kept as strings. DefaultTextFontHeight (200) is one of the entries.
    ''' </summary>
    Public Shared ReadOnly TextFontHeightSamples As String() = New String() {"50", "75", "100", "125", "150", "200", "250", "300", "350", "400", "450", "500", "600", "700", "800", "900", "1000"}
    ''' <summary>
    ''' These two counts and ShapeStartingPointHarfMM are plain integers that are not scaled by the
    ''' screen ratio, unlike the pixel sizes around them.
    ''' </summary>
    Public Shared ReadOnly CircleDivMinCount As Integer = 32
    Public Shared ReadOnly CircleDivMaxLineLength As Integer = 1000
    Public Shared ReadOnly ShapeStartingPointHarfMM As Integer = 1000

    ''' <summary>
    ''' At ratio 1.2 these shape point half sizes are 5 (4.8), 4 (3.6) and 6.
    ''' </summary>
    Public Shared ReadOnly ShapePointHarfPixel As Integer = CInt(4 * _envPixelRate)
    Public Shared ReadOnly ShapeConnectPointHarfPixel As Integer = CInt(3 * _envPixelRate)
    Public Shared ReadOnly ShapeLocationPointHarfPixel As Integer = CInt(5 * _envPixelRate)

    ''' <summary>
    ''' Unlike the other public shared values, this field is neither ReadOnly nor Const, so any code
    ''' can replace it for the whole process.
    ''' </summary>
    <NonSerialized()> Public Shared DefaultCursor As Cursor = Cursors.Default

    ''' <summary>
    ''' Each cache is shared by the whole process and filled on first access of its property.
    ''' </summary>
    <NonSerialized()> Private Shared _papers As SdoPaperCollection = Nothing
    <NonSerialized()> Private Shared _handCloseCursor As Cursor = Nothing
    <NonSerialized()> Private Shared _handOpenCursor As Cursor = Nothing
    <NonSerialized()> Private Shared _crossCursor As Cursor = Nothing
    <NonSerialized()> Private Shared _objectHandleEnterCursor As Cursor = Nothing
    <NonSerialized()> Private Shared _objectMovingCursor As Cursor = Nothing
    <NonSerialized()> Private Shared _objectMovingCopyCursor As Cursor = Nothing
    <NonSerialized()> Private Shared _createRegionCursor As Cursor = Nothing
    <NonSerialized()> Private Shared _areaZoomCursor As Cursor = Nothing

    ''' <summary>
    ''' The coordinate limits are symmetric around zero and have the same magnitude as
    ''' MaxValueRadius.
    ''' </summary>
    Public Const MinValuePoint As Double = -9999999.9999
    Public Const MaxValuePoint As Double = 9999999.9999
    ''' <summary>
    ''' Paper size runs from 10 to 2000 and paper scale from 1 to 1000; every entry in
    ''' PaperScaleSamples falls within the scale range.
    ''' </summary>
    Public Const MinPaperSize As Integer = 10
    Public Const MaxPaperSize As Integer = 2000
    Public Const MinPaperScale As Integer = 1
    Public Const MaxPaperScale As Integer = 1000
    ''' <summary>
    ''' Floor size is a Decimal rather than a Double, so the maximum 99.999 is held exactly.
    ''' </summary>
    Public Const MinValueFloorSize As Decimal = 0
    Public Const MaxValueFloorSize As Decimal = 99.999D
    ''' <summary>
    ''' Equal to Math.PI at Double precision.
    ''' </summary>
    Public Const Pai As Double = 3.1415926535897931
    ''' <summary>
    ''' Each range equals ten to the minus matching count: 0.0001 with 4, 0.000001 with 6.
    ''' </summary>
    Public Const EqualPointPermitRange As Double = 0.0001
    Public Const EqualPointPermitCount As Integer = 4
    Public Const EqualAnglePermitRange As Double = 0.000001
    Public Const EqualAnglePermitCount As Integer = 6
    Public Const EqualAngleDegreesPermitCount As Integer = 1
    Public Const MinValueRadius As Double = 0.0001
    Public Const MaxValueRadius As Double = 9999999.9999
    ''' <summary>
    ''' Zoom is bounded from 0.01 to 2000, a factor of 200000 between the smallest and largest
    ''' values.
    ''' </summary>
    Public Const MinZoom As Double = 0.01
    Public Const MaxZoom As Double = 2000.0R
    Public Const MouseWheelZoomRate As Double = 1.6
    Public Const AutoScrollInterval As Integer = 50
    Public Const DefaultLayerName As String = "#General"
    Public Const DefaultMaxUndoCount As Integer = 50
    Public Const DefaultTextFontHeight As Single = 200
    Public Const SplineSeparateCount As Integer = 50
    Public Const TextMaxLength As Integer = 16384

    '   プロパティ(ReadOnly)
    Public Shared ReadOnly Property Papers() As SdoPaperCollection
        Get
            ' The first call creates the collection, and later calls return that same instance, so
            ' any change made through it is seen by every caller.
            If _papers Is Nothing Then
                _papers = New SdoPaperCollection
            End If
            Return _papers
        End Get
    End Property

    Public Shared ReadOnly Property HandCloseCursor() As Cursor
        Get
            If _handCloseCursor Is Nothing Then
                ' The cursor is cached and handed to every caller, so callers must not dispose
                ' it.
                Using ms As New MemoryStream(My.Resources.HandClose)
                    ' Using closes the memory stream once the constructor returns. The cursor is
                    ' stored in the field, so the resource is read only on the first call.
                    _handCloseCursor = New Cursor(ms)
                End Using
            End If
            Return _handCloseCursor
        End Get
    End Property

    Public Shared ReadOnly Property HandOpenCursor() As Cursor
        Get
            ' Uses the same cache-on-first-call pattern as HandCloseCursor, with the HandOpen
            ' resource, and the same rule that callers must not dispose the shared cursor.
            If _handOpenCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.HandOpen)
                    _handOpenCursor = New Cursor(ms)
                End Using
            End If
            Return _handOpenCursor
        End Get
    End Property

    Public Shared ReadOnly Property CrossCursor() As Cursor
        Get
            ' Uses the same lazy pattern with the Cross resource. This cursor is separate from the
            ' framework's Cursors.Cross.
            If _crossCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.Cross)
                    _crossCursor = New Cursor(ms)
                End Using
            End If
            Return _crossCursor
        End Get
    End Property

    Public Shared ReadOnly Property ObjectHandleEnterCursor() As Cursor
        Get
            ' Uses the same lazy pattern with the ObjectHandleEnter resource; the cached instance
            ' is returned to every caller.
            If _objectHandleEnterCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.ObjectHandleEnter)
                    _objectHandleEnterCursor = New Cursor(ms)
                End Using
            End If
            Return _objectHandleEnterCursor
        End Get
    End Property

    Public Shared ReadOnly Property ObjectMovingCursor() As Cursor
        Get
            ' Uses the same lazy pattern with the ObjectMoving resource.
            If _objectMovingCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.ObjectMoving)
                    _objectMovingCursor = New Cursor(ms)
                End Using
            End If
            Return _objectMovingCursor
        End Get
    End Property

    Public Shared ReadOnly Property ObjectMovingCopyCursor() As Cursor
        Get
            ' Uses the same lazy pattern with the ObjectMovingCopy resource, kept in its own field
            ' separate from the moving cursor.
            If _objectMovingCopyCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.ObjectMovingCopy)
                    _objectMovingCopyCursor = New Cursor(ms)
                End Using
            End If
            Return _objectMovingCopyCursor
        End Get
    End Property

    Public Shared ReadOnly Property CreateRegionCursor() As Cursor
        Get
            ' Uses the same lazy pattern with the CreateRegion resource.
            If _createRegionCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.CreateRegion)
                    _createRegionCursor = New Cursor(ms)
                End Using
            End If
            Return _createRegionCursor
        End Get
    End Property

    Public Shared ReadOnly Property AreaZoomCursor() As Cursor
        Get
            ' Uses the same lazy pattern with the AreaZoom resource. Once set, this field is never
            ' reset, so the cursor lasts as long as the process.
            If _areaZoomCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.AreaZoom)
                    _areaZoomCursor = New Cursor(ms)
                End Using
            End If
            Return _areaZoomCursor
        End Get
    End Property

End Class
