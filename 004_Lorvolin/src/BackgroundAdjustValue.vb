''' <summary>
''' Derives a per-axis scale factor as the design size, held as text, divided by the measured size,
''' and builds copies of instances together with their measuring-shape data. The adjust mode picks
''' each factor's source: 縦 makes the width factor return the height factor, 横 does the reverse, and
''' 両方 lets each axis use its own ratio. A measured size of zero or less, or a Nothing or empty
''' design text, gives 0, while any exception inside the calculation gives 1; a design text
''' converting to 500 over a measure of 250 gives 2. FromItem copies the values and mode and
''' duplicates each non-Nothing MeasureShapeInfo through its own FromItem, so the copy's shape infos
''' are separate objects.
''' </summary>
Public Class BackgroundAdjustValue
    ''' <summary>
    ''' 計測実寸（計測結果実寸）
    ''' </summary>
    Private _widthMeasure As Double = 0
    ''' <summary>
    ''' 計測実寸（計測結果実寸）
    ''' </summary>
    Private _heightMeasure As Double = 0
    ''' <summary>
    ''' 設計寸法（指定実寸）
    ''' </summary>
    Private _widthReal As String = Nothing
    ''' <summary>
    ''' 設計寸法（指定実寸）
    ''' </summary>
    Private _heightReal As String = Nothing
    ''' <summary>
    ''' 調整方法
    ''' </summary>
    Private _adjustMode As BackgroundAdjustModeKeys = BackgroundAdjustModeKeys.両方
    ''' <summary>
    ''' 標準コンストラクタです。
    ''' </summary>
    Public Sub New(Optional ByVal adjustMode As BackgroundAdjustModeKeys = BackgroundAdjustModeKeys.両方)
        _adjustMode = adjustMode
    End Sub
    ''' <summary>
    ''' X方向の寸法を取得した図形情報。
    ''' </summary>
    Public Property XMeasureShapeInfo() As MeasureShapeInfo = Nothing
    ''' <summary>
    ''' Y方向の寸法を取得した図形情報。
    ''' </summary>
    Public Property YMeasureShapeInfo() As MeasureShapeInfo = Nothing

    ''' <summary>
    ''' 計測実寸（計測結果実寸）を取得または設定します。
    ''' </summary>
    Public Property WidthMeasure() As Double
        Get
            Return _widthMeasure
        End Get
        Set(ByVal Value As Double)
            _widthMeasure = Value
        End Set
    End Property
    ''' <summary>
    ''' 計測実寸（計測結果実寸）を取得または設定します。
    ''' </summary>
    Public Property HeightMeasure() As Double
        Get
            Return _heightMeasure
        End Get
        Set(ByVal Value As Double)
            _heightMeasure = Value
        End Set
    End Property
    ''' <summary>
    ''' 設計寸法（指定実寸）を取得または設定します。
    ''' </summary>
    Public Property WidthReal() As String
        Get
            Return _widthReal
        End Get
        Set(ByVal Value As String)
            If Me._widthReal <> Value Then
                Me._widthReal = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' 設計寸法（指定実寸）を取得または設定します。
    ''' </summary>
    Public Property HeightReal() As String
        Get
            Return _heightReal
        End Get
        Set(ByVal Value As String)
            If Me._heightReal <> Value Then
                Me._heightReal = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' 設計寸法（指定実寸）をDouble型で取得します。
    ''' </summary>
    Public ReadOnly Property WidthRealDouble() As Double
        Get
            Return Belnedex.Utilities.ConvertValue.ToDouble(WidthReal)
        End Get
    End Property

    ''' <summary>
    ''' 設計寸法（指定実寸）をDouble型で取得します。
    ''' </summary>
    Public ReadOnly Property HeightRealDouble() As Double
        Get
            Return Belnedex.Utilities.ConvertValue.ToDouble(HeightReal)
        End Get
    End Property


    ''' <summary>
    ''' Width : 基本設計に基づいた現在のスケール値を取得します。
    ''' </summary>
    Public ReadOnly Property WidthScale() As Double
        Get
            If _adjustMode = BackgroundAdjustModeKeys.縦 Then
                Return HeightScale
            Else
                Dim ret As Double = 0
                Try
                    If WidthMeasure > 0 AndAlso WidthReal IsNot Nothing AndAlso WidthReal.Length <> 0 Then
                        ret = WidthRealDouble / WidthMeasure
                    End If
                Catch ex As Exception
                    ret = 1
                End Try
                Return ret
            End If
        End Get
    End Property

    ''' <summary>
    ''' Height : 基本設計に基づいた現在のスケール値を取得します。
    ''' </summary>
    Public ReadOnly Property HeightScale() As Double
        Get
            If _adjustMode = BackgroundAdjustModeKeys.横 Then
                Return WidthScale
            Else
                Dim ret As Double = 0
                Try
                    If HeightMeasure > 0 AndAlso HeightReal IsNot Nothing AndAlso HeightReal.Length <> 0 Then
                        ret = HeightRealDouble / HeightMeasure
                    End If
                Catch ex As Exception
                    ret = 1
                End Try
                Return ret
            End If
        End Get
    End Property

    Public Shared Function FromItem(ByVal item As BackgroundAdjustValue) As BackgroundAdjustValue
        ' The copy is built with the mode of item.
        Dim ret As New BackgroundAdjustValue(item._adjustMode)
        ret.WidthMeasure = item.WidthMeasure
        ret.HeightMeasure = item.HeightMeasure
        ret.WidthReal = item.WidthReal
        ret.HeightReal = item.HeightReal
        ret.XMeasureShapeInfo = Nothing
        ret.YMeasureShapeInfo = Nothing
        If item.XMeasureShapeInfo IsNot Nothing Then
            ret.XMeasureShapeInfo = MeasureShapeInfo.FromItem(item.XMeasureShapeInfo)
        End If
        If item.YMeasureShapeInfo IsNot Nothing Then
            ret.YMeasureShapeInfo = MeasureShapeInfo.FromItem(item.YMeasureShapeInfo)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' 寸法を測定している図形のための図形情報クラスです。
    ''' </summary>
    Public Class MeasureShapeInfo
        Public Sub New()
            PinType = Belnedex.DrawingObjects.SdoShapePinTypes.LeftTop
            Pin = Nothing
            Width = 0
            Height = 0
            Angle = 0
        End Sub
        ''' <summary>
        ''' PinTypeを取得または設定します。
        ''' </summary>
        Public Property PinType() As Belnedex.DrawingObjects.SdoShapePinTypes
            Get
                Return Me._PinType
            End Get
            Set(value As Belnedex.DrawingObjects.SdoShapePinTypes)
                Me._PinType = value
            End Set
        End Property
        Private _PinType As Belnedex.DrawingObjects.SdoShapePinTypes

        ''' <summary>
        ''' Pinを取得または設定します。
        ''' </summary>
        Public Property Pin() As Belnedex.DrawingObjects.SdoPoint
            Get
                Return Me._Pin
            End Get
            Set(value As Belnedex.DrawingObjects.SdoPoint)
                Me._Pin = value
            End Set
        End Property
        Private _Pin As Belnedex.DrawingObjects.SdoPoint

        ''' <summary>
        ''' Widthを取得または設定します。
        ''' </summary>
        Public Property Width() As Double
            Get
                Return Me._Width
            End Get
            Set(value As Double)
                Me._Width = value
            End Set
        End Property
        Private _Width As Double

        ''' <summary>
        ''' Heightを取得または設定します。
        ''' </summary>
        Public Property Height() As Double
            Get
                Return Me._Height
            End Get
            Set(value As Double)
                Me._Height = value
            End Set
        End Property
        Private _Height As Double

        ''' <summary>
        ''' Angleを取得または設定します。
        ''' </summary>
        Public Property Angle() As Double
            Get
                Return Me._Angle
            End Get
            Set(value As Double)
                Me._Angle = value
            End Set
        End Property
        Private _Angle As Double

        Public Shared Function FromItem(ByVal item As MeasureShapeInfo) As MeasureShapeInfo
            Dim ret As New MeasureShapeInfo With
            {
                .PinType = item.PinType,
                .Pin = item.Pin,
                .Width = item.Width,
                .Height = item.Height,
                .Angle = item.Angle
            }
            Return ret
        End Function
    End Class
End Class
