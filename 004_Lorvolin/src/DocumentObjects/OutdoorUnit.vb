' Models a refrigerant-system outdoor unit: its entered settings, a link to the fixed master data
' for its model, and its image shape on a drawing page. Import copies another unit's settings,
' master and floor placement, optionally with its shape, and pushes the floor height onto the
' owning collection. LoadXml reads the fields back and resolves the master from its key before
' handling the shape, because the master supplies the shape's image. GetCapacity picks the rated
' cooling or heating value for 50 Hz or 60 Hz from the master. OutdoorUnitCalcResult copies those
' rated values when it is constructed and holds per-mode correction values for calculations.
Imports System.Drawing
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys

Namespace DocumentObjects
    '=========================================================
    '冷媒方式の室外機クラス
    '=========================================================
    <Serializable()> _
    Public Class OutdoorUnit
        Inherits SpgDocumentCountKeyObjectItemBase(Of OutdoorUnits, OutdoorUnit)

        '----------------
        '固有のメンバー
        '----------------
        '表示番号（データ入力欄の番号（1..2..））
        Private _drawingNumber As String = ""
        ''' <summary>
        ''' Read and written in XML only when the application runs in 海外版 mode; in other modes,
        ''' loading leaves it unchanged.
        ''' </summary>
        Private _unitNumber As Integer
        '必要流量（必要流量は全モード共通と考える）
        Private _waterFlow As Double
        'ボールバルブ（ボールバルブは全モード共通と考える）
        Private _ballvalve As Boolean
        'リレーボード（リレーボードは全モード共通と考える）
        Private _relayBoard As Boolean
        'リレーボードアドレス
        Private _outdoorUnitAddress As Integer = 0
        'システムアドレス
        Private _systemAddress As Integer = 0
        '配管計算
        Private _reducerConnected As Boolean

        '----------------
        '参照する機器データ
        '----------------
        'PRMSデータ
        Private _master As FixedDataObjects.FixedOutdoorUnit
        'マスター種類
        Private _masterDivision As FixedDataObjects.FixedOutdoorUnitDivision

        '--------
        '図面表示
        '--------
        Private _shape As SdoImageShape

        ''' <summary>
        ''' Builds an ownerless unit with key 0. Import then skips the shape and the collection
        ''' height. GetCapacity with one argument, LoadXml and AppendXml all read _ownerCollection,
        ''' so they need an owner.
        ''' </summary>
        Public Sub New()
            MyBase.New(Nothing, 0)

            _ballvalve = False
            _reducerConnected = False
            _master = Nothing
            _masterDivision = Nothing
            _shape = Nothing
        End Sub

        Public Sub New(ByVal ownerCollection As OutdoorUnits, ByVal key As Integer)
            MyBase.New(ownerCollection, key)

            _ballvalve = False
            _reducerConnected = False
            _master = Nothing
            _masterDivision = Nothing
            _shape = Nothing
        End Sub

        ''' <summary>
        ''' Copies water flow, ball valve, drawing number, unit number and relay board, then master,
        ''' floor and height; the two address fields and ReducerConnected are not copied. Unlike the
        ''' controller classes, the shape is left alone unless shapeImport is passed as True.
        ''' </summary>
        Public Overridable Shadows Sub Import(ByVal item As OutdoorUnit, Optional ByVal shapeImport As Boolean = False)
            MyBase.Import(item)

            _waterFlow = item.WaterFlow
            _ballvalve = item.Ballvalve
            _drawingNumber = item.DrawingNumber
            _unitNumber = item.UnitNumber
            _relayBoard = item.RelayBoard

            If shapeImport Then
                If _ownerCollection IsNot Nothing Then
                    If _shape Is Nothing Then
                        ' A missing shape is created with the source shape's pin, image and layer,
                        ' and Import then gives it the rest of the source shape's state.
                        _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, item.Shape.Image, item.Shape.LayerKey)
                    End If
                    _shape.Import(item.Shape)
                    _shape.Refresh()
                    _shape.Tag = Me
                End If
            End If

            _master = item.Master
            _masterDivision = item.MasterDivision
            _floor = item.Floor
            _heightAboveFloor = item.HeightAboveFloor
            ' The owning collection's ElevationAboveFloor follows the height of the unit imported
            ' last.
            If _ownerCollection IsNot Nothing Then _ownerCollection.ElevationAboveFloor = _heightAboveFloor
        End Sub

#Region "Properties"

        Public Property Master() As FixedDataObjects.FixedOutdoorUnit
            Get
                Return _master
            End Get
            Set(ByVal value As FixedDataObjects.FixedOutdoorUnit)
                _master = value
            End Set
        End Property

        Public Property MasterDivision() As FixedDataObjects.FixedOutdoorUnitDivision
            Get
                Return _masterDivision
            End Get
            Set(ByVal value As FixedDataObjects.FixedOutdoorUnitDivision)
                _masterDivision = value
            End Set
        End Property

        Public Property Shape As SdoImageShape
            Get
                Return _shape
            End Get
            Set(ByVal value As SdoImageShape)
                _shape = value
            End Set
        End Property

        Public ReadOnly Property BlockIndex() As Point
            Get
                Dim x As Integer = 0
                Dim y As Integer = 0

                If _shape IsNot Nothing Then
                    ' Pin coordinates are rounded by CInt and then integer-divided by 200, which
                    ' gives a cell of a 200-unit grid; a pin at (450, 199.6) gives (2, 1). Without
                    ' a shape the result is (0, 0).
                    x = CInt(_shape.Pin.X) \ 200
                    y = CInt(_shape.Pin.Y) \ 200
                End If

                Return New Point(x, y)
            End Get
        End Property

        Public Property DrawingNumber() As String
            Get
                Return _drawingNumber
            End Get
            Set(ByVal value As String)
                _drawingNumber = value
            End Set
        End Property

        Public Property UnitNumber() As Integer
            Get
                Return _unitNumber
            End Get
            Set(ByVal value As Integer)
                _unitNumber = value
            End Set
        End Property

        Public Property WaterFlow() As Double
            Get
                Return _waterFlow
            End Get
            Set(ByVal value As Double)
                _waterFlow = value
            End Set
        End Property

        Public Property Ballvalve() As Boolean
            Get
                Return _ballvalve
            End Get
            Set(ByVal value As Boolean)
                _ballvalve = value
            End Set
        End Property

        Public Property RelayBoard() As Boolean
            Get
                Return _relayBoard
            End Get
            Set(ByVal value As Boolean)
                _relayBoard = value
            End Set
        End Property

        Public Property OutdoorUnitAddress As Integer
            Get
                Return _outdoorUnitAddress
            End Get
            Set(value As Integer)
                _outdoorUnitAddress = value
            End Set
        End Property

        Public Property SystemAddress As Integer
            Get
                Return _systemAddress
            End Get
            Set(value As Integer)
                _systemAddress = value
            End Set
        End Property

        Public Property ReducerConnected As Boolean
            Get
                Return _reducerConnected
            End Get
            Set(value As Boolean)
                _reducerConnected = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' このオブジェクトの定格冷房能力を、現在のプロパティを元に取得する
        ''' </summary>
        ''' <param name="reiDan">冷暖房</param>
        ''' <returns>計算結果</returns>
        Public Function GetCapacity(ByVal reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
            Dim capaTemp As Decimal

            capaTemp = 0

            ' Returns 0 without a master. The document's Cycle selects the 50 Hz values only for
            ' Hz50, and any other cycle gets the 60 Hz values; any mode other than 冷房 gets the
            ' heating values.
            If _master IsNot Nothing Then
                If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
                    capaTemp = If(_ownerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _master.Cool50Hz, _master.Cool60Hz)
                Else
                    capaTemp = If(_ownerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _master.Hot50Hz, _master.Hot60Hz)
                End If
            End If

            Return capaTemp
        End Function

        ''' <summary>
        ''' このオブジェクトの定格冷房能力を、指定された周波数を元に取得する
        ''' </summary>
        '''<param name="reiDan">冷暖房</param>
        ''' <param name="cycle">周波数</param>
        ''' <returns>計算結果</returns>
        Public Function GetCapacity(ByVal reiDan As PpgGlobalModule.CoolHeatKeys, ByVal cycle As CycleKeys) As Decimal
            Dim capaTemp As Decimal

            capaTemp = 0

            ' Uses the same selection as the overload above, but the cycle is passed in, so this
            ' overload does not read the owning collection's document.
            If _master IsNot Nothing Then
                If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
                    capaTemp = If(cycle = CycleKeys.Hz50, _master.Cool50Hz, _master.Cool60Hz)
                Else
                    capaTemp = If(cycle = CycleKeys.Hz50, _master.Hot50Hz, _master.Hot60Hz)
                End If
            End If

            Return capaTemp
        End Function

        Public Overrides Sub LoadXml(ByVal parent As Xml.XmlElement)
            MyBase.LoadXml(parent)

            'ID							
            _drawingNumber = XmlTools.GetValue(parent, "DrawingNumber")
            ' UnitNumber is read only in 海外版 mode, matching AppendXml, which writes it only in
            ' that mode.
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                '号機
                _unitNumber = ConvertValue.ToInt(XmlTools.GetValue(parent, "UnitNumber"))
            End If
            '必要流量
            _waterFlow = ConvertValue.ToDouble(XmlTools.GetValue(parent, "WaterFlow"))
            'ボールバルブ
            _ballvalve = ConvertValue.ToBool(XmlTools.GetValue(parent, "Ballvalve"))
            'リレーボード
            _relayBoard = ConvertValue.ToBool(XmlTools.GetValue(parent, "RelayBoard"))

            'リレーボードアドレス
            _outdoorUnitAddress = ConvertValue.ToInt(XmlTools.GetValue(parent, "OutdoorUnitAddress"))
            'システムアドレス
            _systemAddress = ConvertValue.ToInt(XmlTools.GetValue(parent, "SystemAddress"))

            Dim masterKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "MasterKey"))
            ' A key of 0 or below leaves the master and its division as they were; otherwise the
            ' master is looked up in the fixed data and its Division is copied.
            If (masterKey > 0) Then
                _master = FixedDataObjects.FixedDatas.OutdoorUnits(masterKey)
                _masterDivision = _master.Division
            End If

            ' Where the shape is added depends on the drawing mode. 系統図 mode uses the
            ' tubing-system page. Other modes use the floor page only when a floor is set; with
            ' neither, the stored shape is not loaded.
            If parent("Shape") IsNot Nothing Then
                If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    '計算書作成用はこちら
                    _shape = CType(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing), SdoImageShape)
                    ' In this branch the shape is loaded even without a master. Its image is
                    ' replaced with the master's image only when a master exists, and
                    ' ResetImageShapeSize runs either way.
                    _shape.Tag = Me

                    ' エスコン読込対応
                    '配置階への設定がデータに無ければ変る事が多いので存在する型番画像を再設定
                    If _master IsNot Nothing Then _shape.Image = _ownerCollection.Root.ImageManager.GetImage(_master.ImageKey)

                    ' エスコン読込対応 強制リサイズ
                    ResetImageShapeSize(_shape)

                ElseIf _floor IsNot Nothing AndAlso _master IsNot Nothing Then
                    '機器図面作成用はこちら
                    _shape = CType(_floor.Page.Shapes.Add(parent("Shape"), Nothing), SdoImageShape)
                    ' The floor-page shape takes its image from the master's CAD image name on the
                    ' shape's own layer, and its size is then locked.
                    _shape.Image = GetImageFromDxfFile(_master.CadImageName, _shape.Layer)

                    _shape.SizeLocked = True
                    _shape.Tag = Me

                    _shape.Refresh()
                End If
            End If
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As Xml.XmlElement)
            MyBase.AppendXml(parent)

            ' Booleans are written as True or False text by ToString and read back through
            ' ConvertValue.ToBool.
            XmlTools.AppendValue(parent, "DrawingNumber", _drawingNumber)
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                XmlTools.AppendValue(parent, "UnitNumber", _unitNumber.ToString)
            End If
            XmlTools.AppendValue(parent, "WaterFlow", _waterFlow.ToString)
            XmlTools.AppendValue(parent, "Ballvalve", _ballvalve.ToString)
            XmlTools.AppendValue(parent, "RelayBoard", _relayBoard.ToString)
            XmlTools.AppendValue(parent, "OutdoorUnitAddress", _outdoorUnitAddress.ToString)
            XmlTools.AppendValue(parent, "SystemAddress", _systemAddress.ToString)
            ' MasterKey is written only when there is a master; LoadXml looks the master up only
            ' for keys above 0.
            If _master IsNot Nothing Then XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString)

            ' The shape goes under a Shape child element, which LoadXml places on a page chosen by
            ' the drawing mode.
            If _shape IsNot Nothing Then
                Dim element As Xml.XmlElement
                element = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(element)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Calculation result for one outdoor unit, which adds per-mode (cooling or heating) correction
    ''' values to the inherited CalcResult members.
    ''' </summary>
    Public Class OutdoorUnitCalcResult
        Inherits CalcResult

        '冷媒方式用になし子
        Protected _ou As OutdoorUnit

        'ユニット台数容量による補正
        Protected _capaEstimationByUnit() As Decimal = New Decimal(1) {}

        '除霜時補正容量
        Protected _capaEstimationByFrostDefrost() As Decimal = New Decimal(1) {}

        '? 暫定色々
        Protected _tempCapacity() As Decimal = New Decimal(1) {}
        ''' <summary>
        ''' A second scratch per-mode pair with the same two-element layout as _tempCapacity.
        ''' </summary>
        Protected _tempCapacity2() As Decimal = New Decimal(1) {}

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New()
            ' Leaves the unit as Nothing and every per-mode array at 0.
            MyBase.New()
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        ''' <param name="ou">計算元室外機</param>
        Public Sub New(ByVal ou As OutdoorUnit)
            ' The base constructor runs first, then the unit's rated cooling and heating
            ' capacities are copied once into the inherited _ratedCapacity. Later changes to the
            ' master or the document cycle are therefore not reflected. GetCapacity's one-argument
            ' form reads the unit's owning collection, so a unit with a master needs an owner
            ' here.
            MyBase.New()

            ' 室外機
            _ou = ou

            ' 定格容量をこのクラスに移しておく
            _ratedCapacity(PpgGlobalModule.CoolHeatKeys.冷房) = _ou.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)
            _ratedCapacity(PpgGlobalModule.CoolHeatKeys.暖房) = _ou.GetCapacity(PpgGlobalModule.CoolHeatKeys.暖房)
        End Sub


        ''' <summary>
        ''' 計算元室外機
        ''' </summary>
        Public ReadOnly Property OutdoorUnit() As OutdoorUnit
            Get
                Return _ou
            End Get
        End Property

        ''' <summary>
        ''' ユニット台数容量による補正
        ''' </summary>
        ''' <param name="reiDan"></param>
        Default Public Property CapaEstimationByUnit(ByVal reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
            Get
                ' The CoolHeatKeys value is used directly as the index into a two-element array
                ' (indices 0 and 1). As the Default property, result(mode) reads this correction.
                Return _capaEstimationByUnit(reiDan)
            End Get
            Set(ByVal value As Decimal)
                _capaEstimationByUnit(reiDan) = value
            End Set
        End Property

        Public Property CapaEstimationByFrostDefrost(ByVal reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
            Get
                Return _capaEstimationByFrostDefrost(reiDan)
            End Get
            Set(ByVal value As Decimal)
                _capaEstimationByFrostDefrost(reiDan) = value
            End Set
        End Property

        Public Property TempCapacity(ByVal reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
            Get
                Return _tempCapacity(reiDan)
            End Get
            Set(ByVal value As Decimal)
                _tempCapacity(reiDan) = value
            End Set
        End Property

        Public Property TempCapacity2(ByVal reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
            Get
                Return _tempCapacity2(reiDan)
            End Get
            Set(ByVal value As Decimal)
                _tempCapacity2(reiDan) = value
            End Set
        End Property

        Public ReadOnly Property RevisionCapacity(ByVal reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
            Get
                ' Rated capacity scaled by the inherited CapaEstimationByTemp taken as a
                ' percentage; for example, rated 28.0 with 90 gives 25.2. It is computed on each
                ' read and not stored.
                Return (RatedCapacity(reiDan) * CapaEstimationByTemp(reiDan)) / 100
            End Get
        End Property

    End Class
End Namespace
