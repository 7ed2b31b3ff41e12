' Holds the input state for one indoor unit row during equipment selection: the unit and room
' names, three choice lists each paired with a selected index, the entered capacities and air
' temperatures, and a selection mode. Every property is a plain get/set over its backing field,
' with no validation or change notification. Callers therefore keep each index consistent with its
' list themselves. WizardMainDialog keeps a list of these in IndoorUnitDatas.
Namespace DialogObjects
Public Class EquipmentSelectionIndoorUnit

    Private _unitName As String

    Public Property UnitName() As String
        Get
            Return _unitName
        End Get
        Set(ByVal value As String)
            _unitName = value
        End Set
    End Property

    ''' <summary>
    ''' This is the non-generic SortedList, so entries are ordered by key and values come back as
    ''' Object for callers to cast. Nothing is created here, so the list is Nothing until a caller
    ''' assigns one.
    ''' </summary>
    Private _floorList As SortedList

    Public Property FloorList() As SortedList
        Get
            Return _floorList
        End Get
        Set(ByVal value As SortedList)
            _floorList = value
        End Set
    End Property

    ''' <summary>
    ''' The index is stored as given, and nothing here relates it to FloorList.Count. It starts at
    ''' 0.
    ''' </summary>
    Private _floorSelectedIndex As Integer

    Public Property FloorSelectedIndex() As Integer
        Get
            Return _floorSelectedIndex
        End Get
        Set(ByVal value As Integer)
            _floorSelectedIndex = value
        End Set
    End Property

    Private _roomName As String

    Public Property RoomName() As String
        Get
            Return _roomName
        End Get
        Set(ByVal value As String)
            _roomName = value
        End Set
    End Property

    Private _typeList As SortedList

    Public Property TypeList() As SortedList
        Get
            Return _typeList
        End Get
        Set(ByVal value As SortedList)
            _typeList = value
        End Set
    End Property

    Private _typeIndex As Integer

    Public Property typeindex() As Integer
        Get
            Return _typeIndex
        End Get
        Set(ByVal value As Integer)
            _typeIndex = value
        End Set
    End Property

    ''' <summary>
    ''' GetIndoorUnitModel in WizardMainDialog returns lists of this shape. Key 0 holds an empty
    ''' string, and keys 1, 2, ... hold FixedIndoorUnit entries, so key 0 is a blank entry ahead of
    ''' the models.
    ''' </summary>
    Private _modelList As SortedList

    Public Property ModelList() As SortedList
        Get
            Return _modelList
        End Get
        Set(ByVal value As SortedList)
            _modelList = value
        End Set
    End Property

    Private _modelIndex As Integer

    Public Property ModelIndex() As Integer
        Get
            Return _modelIndex
        End Get
        Set(ByVal value As Integer)
            _modelIndex = value
        End Set
    End Property

    ''' <summary>
    ''' The capacity and temperature fields start at 0 until set, and nothing in this class fills
    ''' them from WizardMainDialog's constants.
    ''' </summary>
    Private _rated As Double

    Public Property Rated() As Double
        Get
            Return _rated
        End Get
        Set(ByVal value As Double)
            _rated = value
        End Set
    End Property

    Private _sencible As Double

    Public Property Sencible() As Double
        Get
            Return _sencible
        End Get
        Set(ByVal value As Double)
            _sencible = value
        End Set
    End Property

    Private _heating As Double

    Public Property Heating() As Double
        Get
            Return _heating
        End Get
        Set(ByVal value As Double)
            _heating = value
        End Set
    End Property

    Private _coolingDB As Double

    Public Property CoolingDB() As Double
        Get
            Return _coolingDB
        End Get
        Set(ByVal value As Double)
            _coolingDB = value
        End Set
    End Property

    Private _coolingWB As Double

    Public Property CoolingWB() As Double
        Get
            Return _coolingWB
        End Get
        Set(ByVal value As Double)
            _coolingWB = value
        End Set
    End Property

    Private _heatingDB As Double

    Public Property HeatingDB() As Double
        Get
            Return _heatingDB
        End Get
        Set(ByVal value As Double)
            _heatingDB = value
        End Set
    End Property

    ''' <summary>
    ''' Enum fields start at 0, so a new instance is in マニュアルモード until SelectionMode is assigned.
    ''' </summary>
    Private _selectionMode As SelectionModeType

    Public Property SelectionMode() As SelectionModeType
        Get
            Return _selectionMode
        End Get
        Set(ByVal value As SelectionModeType)
            _selectionMode = value
        End Set
    End Property

    Public Enum SelectionModeType
        マニュアルモード = 0
        自動選定モード = 1
    End Enum
End Class
End Namespace
