' Holds one indoor unit of a tubing system: its fixed-data master entry, room and drawing details,
' design temperatures, elevation, remote controllers, capacity requirements and the drawing shape
' that represents it. Construction seeds defaults from the owning collection and fixed data.
' Import copies another unit's state, and LoadXml and AppendXml restore and save it as XML child
' values, with the master and remote controllers stored as fixed-data keys. Elevation is derived
' from floor levels relative to the first outdoor unit when the tubing system is in 平面図 mode.
' GetCapacity reads the master's rating for the chosen frequency, and GetConnectInfo sums the tube
' run from this unit up to its first branching point.
Imports System.Drawing
Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys

Namespace DocumentObjects
<Serializable()>
Partial Public Class IndoorUnit
	Inherits SpgDocumentCountKeyObjectItemBase(Of IndoorUnits, IndoorUnit)


#Region "メンバー"
	''' <summary>
	''' Fixed-data entry for this unit; LoadXml resolves it from the saved MasterKey and derives
	''' _masterDivision from it, and the capacity functions return 0 while it is Nothing.
	''' </summary>
	Private _master As FixedDataObjects.FixedIndoorUnit = Nothing
	Private _masterDivision As FixedDataObjects.FixedIndoorUnitDivision = Nothing
	''' <summary>
	''' One-based position in the owning collection when created with an owner (IndexOf + 1);
	''' otherwise it keeps the imported or loaded value.
	''' </summary>
	Private _order As Integer
	Private _roomName As String = ""
	Private _drawingNumber As String = ""
	Private _temperature As Temperature = Nothing
	''' <summary>
	''' Height difference from the outdoor-unit reference down to this unit; RefreshElevation
	''' recomputes it in 平面図 mode, and other modes keep the stored value.
	''' </summary>
	Private _elevation As Double = 0.0
	Private _timer As Boolean = False
	Private _relayBoard As Boolean = False
	''' <summary>
	''' LoadXml reads this from the RemoteController value, but AppendXml always writes 0 there, so
	''' after a save and reload it holds the enum value 0.
	''' </summary>
	Private _remoteControllerKey As PpgGlobalModule.RemoteControllerKeys = PpgGlobalModule.RemoteControllerKeys.None
	Private _remoteControllerCount As Integer = 0
	Private _extension As Boolean = False
	Private _controlWiringGroupKey As Integer = 0
	''' <summary>
	''' Neither this nor _groupControlWiringError is written by AppendXml or copied by Import, so
	''' both keep their initial values after a load, and Import leaves the target's values as they
	''' were.
	''' </summary>
	Private _remoteControllerError As RemoteControllerErrorState = RemoteControllerErrorState.None
	Private _groupControlWiringError As Boolean = False
	Private _econaviKey As PpgGlobalModule.EcoNaviSensorKeys = PpgGlobalModule.EcoNaviSensorKeys.空白
	Private _panel As FixedDataObjects.FixedRemoteController					'パネル
	Private _mainRm As FixedDataObjects.FixedRemoteController					'主リモコン
	Private _mainRmOption As FixedDataObjects.FixedRemoteController				'主リモコンオプション
	Private _subRm As FixedDataObjects.FixedRemoteController					'副リモコン
	Private _subRmOption As FixedDataObjects.FixedRemoteController				'副リモコンオプション

	Private _isCapacityError As Boolean = False   ' 馬力超えエラー
	Private _requrementRated As Double = 0.0		' 要求定格能力
	Private _requrementSensible As Double = 0.0		' 要求顕熱能力
	Private _requrementHeating As Double = 0.0		' 要求暖房能力

	''' <summary>
	''' Not written by AppendXml, read by LoadXml or copied by Import.
	''' </summary>
	Private _targetSSV As SafetyShutoffValveKit = Nothing 'の接続する追加、同封された制御ボックス



#End Region


#Region "CAD関連"

	''' <summary>
	''' Excluded from binary serialization; the shape is saved instead as the Shape element in
	''' AppendXml and rebuilt on the owning page in LoadXml.
	''' </summary>
	<NonSerialized()>
		Private _shape As SdoImageShape = Nothing

#End Region

	''' <summary>
	''' Creates an unowned unit. With no owner collection, SetDefaultValues skips order and
	''' elevation and only seeds the temperatures.
	''' </summary>
	Public Sub New()
		Call MyBase.New(Nothing, 0)

		Call SetDefaultValues()
	End Sub
	''' <summary>
	''' An owned unit lets SetDefaultValues use the collection to set the order and the starting
	''' elevation.
	''' </summary>
	Public Sub New(ownerCollection As IndoorUnits, key As Integer)
		Call MyBase.New(ownerCollection, key)

		Call SetDefaultValues()
	End Sub

	''' <summary>
	''' Seeds order, starting elevation and design temperatures. Order is this item's index plus
	''' one, so the first item gets 1.
	''' </summary>
	Private Sub SetDefaultValues()
		If _ownerCollection IsNot Nothing Then
			Me._order = Me.IndexOf + 1

			' Only in 平面図 mode with an active floor: elevation is the outdoor units' height above
			' ground minus the active floor's level, e.g. 12.0 - 6.0 = 6.0.
			If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
				If _ownerCollection.TubingSystem.ActiveFloor IsNot Nothing Then
					Dim highestLevel As Double = _ownerCollection.TubingSystem.OutdoorUnits.ElevationAboveGround
					_elevation = highestLevel - _ownerCollection.Document.Floors(_ownerCollection.TubingSystem.ActiveFloor.Key).GetFloorLevel()
				End If
			End If
		End If
		_temperature = New Temperature
		With _temperature
			.DB.Summer = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.DefaultValues(PpgGlobalModule.DefaultValueKeys.室内夏季_DB))
			.DB.Winter = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.DefaultValues(PpgGlobalModule.DefaultValueKeys.室内冬季_DB))
			.WB.Summer = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.DefaultValues(PpgGlobalModule.DefaultValueKeys.室内夏季_WB))
			.WB.Winter = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.DefaultValues(PpgGlobalModule.DefaultValueKeys.室内冬季_WB))
			.RH.Summer = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.DefaultValues(PpgGlobalModule.DefaultValueKeys.室内夏季_RH))
			.RH.Winter = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.DefaultValues(PpgGlobalModule.DefaultValueKeys.室内冬季_RH))
		End With
	End Sub

	''' <summary>
	''' Copies another unit's state into this one. The temperature is rebuilt as a new Temperature,
	''' so later edits to one unit's temperature don't show in the other's. Remote controllers and
	''' master are assigned directly.
	''' </summary>
	Public Overloads Sub Import(item As IndoorUnit, Optional shapeImport As Boolean = False)
		Call MyBase.Import(item)

		_order = item.Order
		_drawingNumber = item.DrawingNumber
		_roomName = item.RoomName
		_temperature = New Temperature(item.Temperature.DB.Summer, item.Temperature.DB.Winter,
									   item.Temperature.WB.Summer, item.Temperature.WB.Winter,
									   item.Temperature.RH.Summer, item.Temperature.RH.Winter)
		_elevation = item.Elevation
		_timer = item.Timer
		_relayBoard = item.RelayBoard
		_remoteControllerKey = item.RemoteControllerKey
		_remoteControllerCount = item.RemoteControllerCount
		_controlWiringGroupKey = item.ControlWiringGroupKey
		_extension = item.Extension
		_econaviKey = item.EcoNaviKey

		' Floor and height must be copied before RefreshElevation. In 平面図 mode it overwrites the
		' elevation copied above.
		_floor = item.Floor
		_heightAboveFloor = item.HeightAboveFloor
		Me.RefreshElevation()

		_panel = item.Panel
		_mainRm = item.MainRemoteController
		_mainRmOption = item.MainRmOption
		_subRm = item.SubRemoteController
		_subRmOption = item.SubRmOption
		_isCapacityError = item.IsCapacityError
		_requrementRated = item.RequirementRated
		_requrementSensible = item.RequirementSensible
		_requrementHeating = item.RequirementHeating

		' With shapeImport, item.Shape must not be Nothing. A shape is created on the tubing
		' system's page only if this unit has none yet. Either way it then takes item's shape
		' state, is refreshed and is tagged with this unit.
		If shapeImport AndAlso _ownerCollection IsNot Nothing Then
			If _shape Is Nothing Then
				_shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, item.Shape.Image, item.Shape.LayerKey)
			End If

			Call _shape.Import(item.Shape)
			Call _shape.Refresh()
			_shape.Tag = Me
		End If

		_master = item.Master
		_masterDivision = item.MasterDivision
	End Sub

	''' <summary>
	''' Recomputes _elevation only in 平面図 mode. The reference height is the first outdoor unit's
	''' floor level plus the outdoor units' height above floor. The unit's own height is its floor
	''' level plus HeightAboveFloor, and elevation is their difference. Example: 9.0 + 1.0 = 10.0
	''' and 3.0 + 2.5 = 5.5 give 4.5, which is positive when the unit sits below the reference.
	''' Without outdoor units or a floor it becomes 0, and other modes leave it unchanged.
	''' </summary>
	Public Sub RefreshElevation()
		If _ownerCollection IsNot Nothing Then
			If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
				If _ownerCollection.TubingSystem.OutdoorUnits.Count > 0 AndAlso Me.Floor IsNot Nothing Then
					Dim ou As OutdoorUnit = _ownerCollection.TubingSystem.OutdoorUnits.ItemAt(0)
					Dim gl As Double = _ownerCollection.Document.Floors(ou.Floor.Key).GetFloorLevel() + ou.OwnerCollection.ElevationAboveFloor
					Dim floorLevel As Double = _ownerCollection.Document.Floors(Me.Floor.Key).GetFloorLevel()
					Dim iu As Double = floorLevel + Me.HeightAboveFloor
					_elevation = gl - iu
				Else
					_elevation = 0
				End If
			End If
		End If
	End Sub

#Region "プロパティ"
	Public Property Master() As FixedDataObjects.FixedIndoorUnit
		Get
			Return _master
		End Get
		Set(ByVal value As FixedDataObjects.FixedIndoorUnit)
			_master = value
		End Set
	End Property
	Public Property MasterDivision() As FixedDataObjects.FixedIndoorUnitDivision
		Get
			Return _masterDivision
		End Get
		Set(ByVal value As FixedDataObjects.FixedIndoorUnitDivision)
			_masterDivision = value
		End Set
	End Property
	Public Property Shape() As Belnedex.DrawingObjects.SdoImageShape
		Get
			Return _shape
		End Get
		Set(ByVal value As Belnedex.DrawingObjects.SdoImageShape)
			_shape = value
		End Set
	End Property
	Public Property Order() As Integer
		Get
			Return _order
		End Get
		Set(ByVal value As Integer)
			_order = value
		End Set
	End Property
	Public Property RoomName() As String
		Get
			Return _roomName
		End Get
		Set(ByVal value As String)
			_roomName = value
		End Set
	End Property
	Public Property Extension() As Boolean
		Get
			Return _extension
		End Get
		Set(ByVal value As Boolean)
			_extension = value
		End Set
	End Property
	Public Property DrawingNumber() As String
		Get
			Return _drawingNumber
		End Get
		Set(ByVal value As String)
			_drawingNumber = value
		End Set
	End Property
	Public Property Temperature() As Temperature
		Get
			Return _temperature
		End Get
		Set(ByVal value As Temperature)
			_temperature = value
		End Set
	End Property
	Public Property Elevation() As Double
		Get
			Return _elevation
		End Get
		Set(ByVal value As Double)
			_elevation = value
		End Set
	End Property
	''' <summary>
	''' Absolute height of the unit: floor level plus HeightAboveFloor in 平面図 mode with a floor,
	''' else 0. Unlike Elevation it is computed on each read and never stored.
	''' </summary>
	Public ReadOnly Property ElevationGL() As Double
		Get
			Dim _elevationGL As Double = 0
			If _ownerCollection IsNot Nothing Then
				If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.平面図 AndAlso Me.Floor IsNot Nothing Then

					_elevationGL = _ownerCollection.Document.Floors(Me.Floor.Key).GetFloorLevel() + Me.HeightAboveFloor
				End If
			End If
			Return _elevationGL
		End Get
	End Property
	Public Property Timer() As Boolean
		Get
			Return _timer
		End Get
		Set(ByVal value As Boolean)
			_timer = value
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
	Public Property RemoteControllerKey() As PpgGlobalModule.RemoteControllerKeys
		Get
			Return _remoteControllerKey
		End Get
		Set(ByVal value As PpgGlobalModule.RemoteControllerKeys)
			_remoteControllerKey = value
		End Set
	End Property
	Public Property RemoteControllerCount() As Integer
		Get
			Return _remoteControllerCount
		End Get
		Set(ByVal value As Integer)
			_remoteControllerCount = value
		End Set
	End Property
	Public Property EcoNaviKey() As PpgGlobalModule.EcoNaviSensorKeys
		Get
			Return _econaviKey
		End Get
		Set(ByVal value As PpgGlobalModule.EcoNaviSensorKeys)
			_econaviKey = value
		End Set
	End Property
	Public Property ControlWiringGroupKey() As Integer
		Get
			Return _controlWiringGroupKey
		End Get
		Set(ByVal value As Integer)
			_controlWiringGroupKey = value
		End Set
	End Property
	Public Property RemoteControllerError() As RemoteControllerErrorState
		Get
			Return _remoteControllerError
		End Get
		Set(ByVal value As RemoteControllerErrorState)
			_remoteControllerError = value
		End Set
	End Property
	Public Property GroupControlWiringError() As Boolean
		Get
			Return _groupControlWiringError
		End Get
		Set(ByVal value As Boolean)
			_groupControlWiringError = value
		End Set
	End Property

	''' <summary>
	''' Groups units into 200-by-200 cells by integer-dividing the shape's pin coordinates, e.g. pin
	''' (450, 199) gives (2, 0). CInt rounds to nearest and \ truncates toward zero, so -250 gives
	''' -1 but -150 gives 0. Without a shape the result is (0, 0).
	''' </summary>
	Public ReadOnly Property BlockIndex() As Point
		Get
			Dim blockIndexX As Integer = 0, blockIndexY As Integer = 0

			If _shape IsNot Nothing Then
				blockIndexX = CInt(_shape.Pin.X) \ 200
				blockIndexY = CInt(_shape.Pin.Y) \ 200
			End If

			Return New Point(blockIndexX, blockIndexY)
		End Get
	End Property

	Public Property Panel() As FixedDataObjects.FixedRemoteController
		Get
			Return _panel
		End Get
		Set(ByVal value As FixedDataObjects.FixedRemoteController)
			_panel = value
		End Set
	End Property

	Public Property MainRemoteController() As FixedDataObjects.FixedRemoteController
		Get
			Return _mainRm
		End Get
		Set(ByVal value As FixedDataObjects.FixedRemoteController)
			_mainRm = value
		End Set
	End Property

	Public Property MainRmOption() As FixedDataObjects.FixedRemoteController
		Get
			Return _mainRmOption
		End Get
		Set(ByVal value As FixedDataObjects.FixedRemoteController)
			_mainRmOption = value
		End Set
	End Property
	Public Property SubRemoteController() As FixedDataObjects.FixedRemoteController
		Get
			Return _subRm
		End Get
		Set(ByVal value As FixedDataObjects.FixedRemoteController)
			_subRm = value
		End Set
	End Property


	Public Property SubRmOption() As FixedDataObjects.FixedRemoteController
		Get
			Return _subRmOption
		End Get
		Set(ByVal value As FixedDataObjects.FixedRemoteController)
			_subRmOption = value
		End Set
	End Property


	Public Property IsCapacityError() As Boolean
		Get
			Return _isCapacityError
		End Get
		Set(ByVal value As Boolean)
			_isCapacityError = value
		End Set
	End Property

	Public Property RequirementRated() As Double
		Get
			Return _requrementRated
		End Get
		Set(ByVal value As Double)
			_requrementRated = value
		End Set
	End Property


	Public Property RequirementSensible() As Double
		Get
			Return _requrementSensible
		End Get
		Set(ByVal value As Double)
			_requrementSensible = value
		End Set
	End Property

	Public Property RequirementHeating() As Double
		Get
			Return _requrementHeating
		End Get
		Set(ByVal value As Double)
			_requrementHeating = value
		End Set
	End Property

	Public Property TargetSSV() As SafetyShutoffValveKit
		Get
			Return _targetSSV
		End Get
		Set(ByVal value As SafetyShutoffValveKit)
			_targetSSV = value
		End Set
	End Property
#End Region


#Region "パブリック関数"
	''' <summary>
	''' Rated capacity from the master for the frequency set in the document's properties. 冷房
	''' selects the cooling values, and any other key selects the heating values. An owner
	''' collection is required when a master is set; without a master the result is 0.
	''' </summary>
	Public Function GetCapacity(reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
		Dim ret As Decimal = 0
		If _master IsNot Nothing Then
			If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
				Return If(_ownerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _master.Cool50Hz, _master.Cool60Hz)
			Else
				Return If(_ownerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _master.Hot50Hz, _master.Hot60Hz)
			End If
		End If
		Return ret
	End Function


	''' <summary>
	''' Same lookup with the frequency supplied by the caller, so no owner collection is needed.
	''' </summary>
	Public Function GetCapacity(reiDan As PpgGlobalModule.CoolHeatKeys, cycle As CycleKeys) As Decimal
		Dim ret As Decimal = 0
		If _master IsNot Nothing Then
			If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
				Return If(cycle = CycleKeys.Hz50, _master.Cool50Hz, _master.Cool60Hz)
			Else
				Return If(cycle = CycleKeys.Hz50, _master.Hot50Hz, _master.Hot60Hz)
			End If
		End If
		Return ret
	End Function


	''' <summary>
	''' Same as the first overload, but returns the master's _SH rating columns.
	''' </summary>
	Public Function GetCapacity_SH(reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
		Dim ret As Decimal = 0
		If _master IsNot Nothing Then
			If reiDan = PpgGlobalModule.CoolHeatKeys.冷房 Then
				Return If(_ownerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _master.Cool50Hz_SH, _master.Cool60Hz_SH)
			Else
				Return If(_ownerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _master.Hot50Hz_SH, _master.Hot60Hz_SH)
			End If
		End If
		Return ret
	End Function

	''' <summary>
	''' Reads values written by AppendXml. Order and Elevation go through CInt and CDbl, which throw
	''' on non-numeric text, while the other fields use ConvertValue or TryParse.
	''' </summary>
	Public Overrides Sub LoadXml(parent As XmlElement)
		Call MyBase.LoadXml(parent)

		_order = CInt(XmlTools.GetValue(parent, "Order"))
		_roomName = XmlTools.GetValue(parent, "RoomName")
		_drawingNumber = XmlTools.GetValue(parent, "DrawingNumber")

		_elevation = CDbl(XmlTools.GetValue(parent, "Elevation"))
		_timer = ConvertValue.ToBool(XmlTools.GetValue(parent, "Timer"))
		_relayBoard = ConvertValue.ToBool(XmlTools.GetValue(parent, "RelayBoard"))
		_remoteControllerKey = CType(ConvertValue.ToInt(XmlTools.GetValue(parent, "RemoteController")), PpgGlobalModule.RemoteControllerKeys)
		_remoteControllerCount = ConvertValue.ToInt(XmlTools.GetValue(parent, "RemoteControllerCount"))
		_econaviKey = CType(ConvertValue.ToInt(XmlTools.GetValue(parent, "EcoNaviKey")), PpgGlobalModule.EcoNaviSensorKeys)
		_controlWiringGroupKey = ConvertValue.ToInt(XmlTools.GetValue(parent, "ControlWiringGroupKey"))

		Dim floorKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "FloorKey"))

		' Each remote controller slot is set only when its key parses, is positive and exists in
		' the fixed remote-controller table; otherwise the field keeps its current value.
		' AppendXml omits empty slots, so missing entries are expected.
		Dim PanelKey As Integer
		If Integer.TryParse(XmlTools.GetValue(parent, "Panel"), PanelKey) Then
			If PanelKey > 0 Then
				If FixedDataObjects.FixedDatas.RemoteControllers.Contains(PanelKey) Then
					_panel = FixedDataObjects.FixedDatas.RemoteControllers(PanelKey)
				End If
			End If
		End If

		Dim mainRemoteControllerKey As Integer
		If Integer.TryParse(XmlTools.GetValue(parent, "MainRemoteController"), mainRemoteControllerKey) Then
			If mainRemoteControllerKey > 0 Then
				If FixedDataObjects.FixedDatas.RemoteControllers.Contains(mainRemoteControllerKey) Then
					_mainRm = FixedDataObjects.FixedDatas.RemoteControllers(mainRemoteControllerKey)
				End If
			End If
		End If

		Dim mainRemoteControllerOptionKey As Integer
		If Integer.TryParse(XmlTools.GetValue(parent, "MainRemoteControllerOption"), mainRemoteControllerOptionKey) Then
			If mainRemoteControllerOptionKey > 0 Then
				If FixedDataObjects.FixedDatas.RemoteControllers.Contains(mainRemoteControllerOptionKey) Then
					_mainRmOption = FixedDataObjects.FixedDatas.RemoteControllers(mainRemoteControllerOptionKey)
				End If
			End If
		End If

		Dim subRemoteControllerKey As Integer
		If Integer.TryParse(XmlTools.GetValue(parent, "SubRemoteController"), subRemoteControllerKey) Then
			If subRemoteControllerKey > 0 Then
				If FixedDataObjects.FixedDatas.RemoteControllers.Contains(subRemoteControllerKey) Then
					_subRm = FixedDataObjects.FixedDatas.RemoteControllers(subRemoteControllerKey)
				End If
			End If
		End If

		Dim subRemoteControllerOptionKey As Integer
		If Integer.TryParse(XmlTools.GetValue(parent, "SubRemoteControllerOption"), subRemoteControllerOptionKey) Then
			If subRemoteControllerOptionKey > 0 Then
				If FixedDataObjects.FixedDatas.RemoteControllers.Contains(subRemoteControllerOptionKey) Then
					_subRmOption = FixedDataObjects.FixedDatas.RemoteControllers(subRemoteControllerOptionKey)
				End If
			End If
		End If

		' Optional values: an empty result keeps the default. The element names spelled Requrement
		' must stay identical to those in AppendXml for the values to survive a round trip.
		If XmlTools.GetValue(parent, "IsCapacityError").ToString <> "" Then
			_isCapacityError = CType(XmlTools.GetValue(parent, "IsCapacityError"), Boolean)
		Else
			_isCapacityError = False
		End If

		If XmlTools.GetValue(parent, "RequrementRated").ToString <> "" Then
			_requrementRated = CType(XmlTools.GetValue(parent, "RequrementRated"), Double)
		Else
			_requrementRated = 0.0
		End If
		If XmlTools.GetValue(parent, "RequrementSensible").ToString <> "" Then
			_requrementSensible = CType(XmlTools.GetValue(parent, "RequrementSensible"), Double)
		Else
			_requrementSensible = 0.0
		End If

		If XmlTools.GetValue(parent, "RequrementHeating").ToString <> "" Then
			_requrementHeating = CType(XmlTools.GetValue(parent, "RequrementHeating"), Double)
		Else
			_requrementHeating = 0.0
		End If

		' Temperature reads its own values from the same parent element, into the instance created
		' by SetDefaultValues.
		_temperature.LoadXml(parent)

		' The division is taken from the master rather than stored separately; an unknown or
		' missing key leaves both as they were.
		Dim masterKey As Integer = 0
		Integer.TryParse(XmlTools.GetValue(parent, "MasterKey"), masterKey)
		If masterKey > 0 AndAlso FixedDataObjects.FixedDatas.IndoorUnits.Contains(masterKey) Then
			_master = FixedDataObjects.FixedDatas.IndoorUnits(masterKey)
			_masterDivision = _master.Division
		End If

		' Applies when the RemoteController value is positive: in 国内 application mode with no main
		' remote controller loaded, the fixed entry keyed 24 becomes the main one unless it lists
		' this unit's division as not combinable. It runs after the master lookup because it needs
		' MasterDivision. AppendXml writes 0 here, so files it produced skip this branch.
		Dim remoteKey As Integer = 0

		If Integer.TryParse(XmlTools.GetValue(parent, "RemoteController"), remoteKey) Then
			If remoteKey > 0 Then
				If _mainRm Is Nothing AndAlso _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
					If FixedDataObjects.FixedDatas.RemoteControllers.Contains(24) AndAlso MasterDivision IsNot Nothing Then
						If FixedDataObjects.FixedDatas.RemoteControllers(24).NotCombinedIndoorUnitDivisions.Contains(MasterDivision.Key) = False Then
							_mainRm = FixedDataObjects.FixedDatas.RemoteControllers(24)
						End If
					End If
				End If
			End If
		End If

		' In 系統図 mode the shape goes on the tubing system page with the master's image, or the
		' exclamation image when no master resolved. Otherwise it goes on the floor's page with a
		' DXF-based image and locked size, but only when both floor and master exist. If not,
		' _shape stays Nothing and the next AppendXml writes no Shape element.
		If parent("Shape") IsNot Nothing Then
			If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
				_shape = CType(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing), SdoImageShape)
				If _master IsNot Nothing Then
					_shape.Image = _ownerCollection.Root.ImageManager.GetImage(_master.ImageKey)
				Else
					_shape.Image = _ownerCollection.Root.ImageManager.GetImage("exclamation")
				End If

				_shape.Tag = Me
				Call ResetImageShapeSize(_shape)
			Else
				If _floor IsNot Nothing AndAlso _master IsNot Nothing Then
					_shape = CType(_floor.Page.Shapes.Add(parent("Shape"), Nothing), SdoImageShape)
					_shape.Image = GetImageFromDxfFile(_master.CadImageName, _shape.Layer)
					_shape.SizeLocked = True
					_shape.Tag = Me
					CType(_ownerCollection.Root.MainWindow.SdoWrapper, PPGDSSdoWrapper_Drawing).RefreshIndoorUnitFunctionPoints(Me)
					_shape.Refresh()
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Writes each persisted field as a child value of parent. Fixed-data references are saved by
	''' key, and an absent remote controller or master is omitted, which LoadXml treats as not set.
	''' </summary>
	Public Overrides Sub AppendXml(parent As XmlElement)
		Call MyBase.AppendXml(parent)

		XmlTools.AppendValue(parent, "Order", _order.ToString())
		XmlTools.AppendValue(parent, "RoomName", _roomName)
		XmlTools.AppendValue(parent, "DrawingNumber", _drawingNumber)
		XmlTools.AppendValue(parent, "Elevation", _elevation.ToString())
		XmlTools.AppendValue(parent, "Timer", _timer.ToString())
		XmlTools.AppendValue(parent, "RelayBoard", _relayBoard.ToString())
		XmlTools.AppendValue(parent, "RemoteController", "0")
		XmlTools.AppendValue(parent, "RemoteControllerCount", _remoteControllerCount.ToString())
		XmlTools.AppendValue(parent, "EcoNaviKey", CInt(_econaviKey).ToString())
		XmlTools.AppendValue(parent, "ControlWiringGroupKey", _controlWiringGroupKey.ToString())

		If _panel IsNot Nothing Then
			XmlTools.AppendValue(parent, "Panel", _panel.Key.ToString())
		End If
		If _mainRm IsNot Nothing Then
			XmlTools.AppendValue(parent, "MainRemoteController", _mainRm.Key.ToString())
		End If
		If _mainRmOption IsNot Nothing Then
			XmlTools.AppendValue(parent, "MainRemoteControllerOption", _mainRmOption.Key.ToString())
		End If
		If _subRm IsNot Nothing Then
			XmlTools.AppendValue(parent, "SubRemoteController", _subRm.Key.ToString())
		End If
		If _subRmOption IsNot Nothing Then
			XmlTools.AppendValue(parent, "SubRemoteControllerOption", _subRmOption.Key.ToString())
		End If


		XmlTools.AppendValue(parent, "IsCapacityError", _isCapacityError.ToString())

		XmlTools.AppendValue(parent, "RequrementRated", _requrementRated.ToString())
		XmlTools.AppendValue(parent, "RequrementSensible", _requrementSensible.ToString())
		XmlTools.AppendValue(parent, "RequrementHeating", _requrementHeating.ToString())

		' Temperature adds its own child values to the same parent element, matching the read in
		' LoadXml.
		_temperature.AppendXml(parent)

		If _master IsNot Nothing Then
			XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString())
		End If

		If _shape IsNot Nothing Then
			Dim el As XmlElement
			el = XmlTools.AppendElement(parent, "Shape")
			_shape.AppendXml(el)
		End If
	End Sub

	''' <summary>
	''' Collects the tubes from this unit toward the typical outdoor unit, up to the first branching
	''' point, and sums their lengths. The result has an empty list, length 0 and Over30m False when
	''' nothing is connected, there is no owner, or the tubing system has no outdoor units.
	''' </summary>
	Public Overridable Function GetConnectInfo() As ConnectTubes
		Dim info As ConnectTubes = Nothing
		info.TubeList = New List(Of Tube)

		If _inItems.Count = 0 Then
			info.ConnectLength = 0.0
			info.Over30m = False
			Return info
		End If

		' In a 3-way system the walk stops at an HRBox or 電磁弁; otherwise it stops at a 分岐菅 or
		' ヘッダー. The tube leading into the stop is added before the loop exits, so it counts toward
		' the length.
		Dim is3way As Boolean = False
		If _ownerCollection IsNot Nothing AndAlso _ownerCollection.TubingSystem IsNot Nothing Then
			Dim ts As TubingSystem = _ownerCollection.TubingSystem
			If ts.OutdoorUnitDivision IsNot Nothing Then
				is3way = ts.OutdoorUnitDivision.Is3way
			End If
			If ts.OutdoorUnits.Count > 0 Then
				Dim stopType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.分岐菅
				If is3way Then
					stopType = PpgGlobalModule.ObjectTypeKeys.電磁弁
				End If

				For Each connectedTube As Tube In ts.Connection.GetTopConnectedTubes(Me, ts.OutdoorUnits.Typical)
					info.TubeList.Add(connectedTube)
					If is3way Then
						If connectedTube.InItems.Count > 0 AndAlso (PpgGlobalModule.GetObjectType(connectedTube.InItems(0)) = PpgGlobalModule.ObjectTypeKeys.HRBox OrElse PpgGlobalModule.GetObjectType(connectedTube.InItems(0)) = PpgGlobalModule.ObjectTypeKeys.電磁弁) Then
							Exit For
						End If
					Else
						If connectedTube.InItems.Count > 0 Then
							Select Case PpgGlobalModule.GetObjectType(connectedTube.InItems(0))
								Case PpgGlobalModule.ObjectTypeKeys.分岐菅, PpgGlobalModule.ObjectTypeKeys.ヘッダー
									Exit For
							End Select
						End If
					End If

					If connectedTube.InItems.Count > 0 AndAlso PpgGlobalModule.GetObjectType(connectedTube.InItems(0)) = stopType Then
						Exit For
					End If

					' Reaching a main tube discards everything collected except the first tube,
					' e.g. [A, B, C] becomes [A]; later tubes are then appended after A.
					If connectedTube.IsMainTube Then
						For i As Integer = info.TubeList.Count - 1 To 1 Step -1
							info.TubeList.RemoveAt(i)
						Next
					End If
				Next

				For Each connectedTube As Tube In info.TubeList
					info.ConnectLength += connectedTube.Length
				Next
				' The test is strictly greater than 30.0: tubes of 12.0, 10.5 and 9.0 total 31.5
				' and set Over30m, while a total of exactly 30.0 does not.
				info.Over30m = info.ConnectLength > 30.0
			End If
			ts = Nothing
		End If
		Return info
	End Function

	' @20150423 負荷計算用の接続情報
	Public Structure ConnectTubes
		''' <summary>
		''' Tubes counted in ConnectLength, in walk order.
		''' </summary>
		Public TubeList As List(Of Tube)
		Public ConnectLength As Double
		Public Over30m As Boolean
	End Structure

	Public Enum RemoteControllerErrorState
		None
		リモコン台数エラー  ' IndoorUnitDetailエラー
		グループ配線エラー  ' TubingSystem一覧
	End Enum


#End Region

End Class
End Namespace
