' Builds read-only catalogues of central controllers, cleanless piping kits and compound solenoid
' valves from tables of an Excel master database. FixedCentralControllers reads each controller
' row in ascending "Order" and uses its CategoryKey to pick a subclass. It stores the new item in
' a list and a key dictionary, then has the item copy its own columns in ReadField. Most
' controller subclasses differ only in which LimitValueSet groups (system, line, link, BACnet)
' they fill. The kit and valve collections get their add and lookup behaviour from the generic
' keyed collection base, and supply only a CreateItem factory and per-row ReadField.
Imports Lorvolin.BaseCollections
Imports Lorvolin.BaseModel.Calculations
Imports Lorvolin.FixedDataObjects.ExcelMasterCommon

Namespace FixedDataObjects
    ''' <summary>
    ''' Controller type whose limits are split into system, line and link levels, with a separate
    ''' BACnet copy of each level; all six sets are created empty in the constructor so ReadField
    ''' can assign into them.
    ''' </summary>
    Public Class FixedP_AIMS
        Inherits FixedCentralControllerBase
        ''' <summary>
        ''' Filled by ReadField from a comma-separated column and only appended to, so a second
        ''' ReadField call on the same object would add the keys again.
        ''' </summary>
        Public AvailableSoftwareKeys As List(Of Integer)
        Public PAIMSCategoryKey As PAIMSCategoryTypes = PAIMSCategoryTypes.None
        Public SystemLimit As LimitValueSet
        Public LineLimit As LimitValueSet
        Public LinkLimit As LimitValueSet
        Public BACnetSystemLimit As LimitValueSet
        Public BACnetLineLimit As LimitValueSet
        Public BACnetLinkLimit As LimitValueSet
        ''' <summary>
        ''' Read from the "IuRecommendeCount" column; it is not used in any limit calculation in
        ''' this class.
        ''' </summary>
        Public Property BN_RecomendedNumberOfIndoorUnitsInSystem As Integer = 0

        Public Sub New(owner As FixedCentralControllers, key As Integer)
            MyBase.New(owner, key, CentralControllerTypes.P_AIMS)
            AvailableSoftwareKeys = New List(Of Integer)
            SystemLimit = New LimitValueSet
            LineLimit = New LimitValueSet
            LinkLimit = New LimitValueSet
            BACnetSystemLimit = New LimitValueSet
            BACnetLineLimit = New LimitValueSet
            BACnetLinkLimit = New LimitValueSet
        End Sub
        ''' <summary>
        ''' Calls the base reader first, then maps one column to each limit field. Every column must
        ''' hold something CInt can convert, otherwise the conversion throws and the rest of the row
        ''' is not read.
        ''' </summary>
        Public Overrides Sub ReadField(dr As ExcelMasterDatabase.Record)
            MyBase.ReadField(dr)
            ' Pieces that are empty or not numeric are dropped silently; for example "1,2,,x,5"
            ' yields keys 1, 2 and 5.
            For Each ss In dr.Item("AvailableSoftwares").ToString().Split(","c)
                If ss.Length > 0 AndAlso IsNumeric(ss) Then
                    AvailableSoftwareKeys.Add(CInt(ss))
                End If
            Next
            ' The integer is assigned straight to the enum field, so an unknown number is kept as
            ' an enum value with no named member.
            PAIMSCategoryKey = CInt(dr.Item("PAIMSCategory"))

            ' The system level fills seven of the counts, including Lines, which the calculation
            ' at the end of this method depends on.
            SystemLimit.OutdoorUnits = CInt(dr.Item("OuCountInSys"))
            SystemLimit.IndoorUnits = CInt(dr.Item("IuCountInSys"))
            SystemLimit.Controllers = CInt(dr.Item("ControllerCountInSys"))
            SystemLimit.Meters = CInt(dr.Item("MeterCountInSys"))
            SystemLimit.CommunicationAdaptors = CInt(dr.Item("CACountInSys"))
            SystemLimit.Links = CInt(dr.Item("LinkCountInSys"))
            SystemLimit.Lines = CInt(dr.Item("LineCountInSys"))

            LineLimit.OutdoorUnits = CInt(dr.Item("OuCountInLine"))
            LineLimit.IndoorUnits = CInt(dr.Item("IuCountInLine"))
            LineLimit.Controllers = CInt(dr.Item("ControllerCountInLine"))
            LineLimit.Meters = CInt(dr.Item("MeterCountInLine"))
            LineLimit.CommunicationAdaptors = CInt(dr.Item("CACountInLine"))
            LineLimit.Links = CInt(dr.Item("LinkCountInLine"))

            LinkLimit.OutdoorUnits = CInt(dr.Item("OuCountInLink"))
            LinkLimit.IndoorUnits = CInt(dr.Item("IuCountInLink"))
            LinkLimit.Controllers = CInt(dr.Item("ControllerCountInLink"))
            LinkLimit.Meters = CInt(dr.Item("MeterCountInLink"))
            ' Link-level sets fill Units in place of the communication adaptor, link and line
            ' counts used at the other levels.
            LinkLimit.Units = CInt(dr.Item("UnitsCountInLink"))

            ' BACnet system limits read no controller column; BACnetSystemLimit.Controllers is set
            ' only by the product at the end of this method.
            BACnetSystemLimit.OutdoorUnits = CInt(dr.Item("OuCountInSysBACnet"))
            BACnetSystemLimit.IndoorUnits = CInt(dr.Item("IuCountInSysBACnet"))
            BACnetSystemLimit.CommunicationAdaptors = CInt(dr.Item("CACountInSysBACnet"))
            BACnetSystemLimit.Lines = CInt(dr.Item("LineCountInSysBACnet"))

            BACnetLineLimit.OutdoorUnits = CInt(dr.Item("OuCountInLineBACnet"))
            BACnetLineLimit.IndoorUnits = CInt(dr.Item("IuCountInLineBACnet"))
            BACnetLineLimit.Controllers = CInt(dr.Item("ControllerCountInLineBACnet"))
            BACnetLineLimit.Meters = CInt(dr.Item("MeterCountInLineBACnet"))
            BACnetLineLimit.CommunicationAdaptors = CInt(dr.Item("CACountInLineBACnet"))
            BACnetLineLimit.Links = CInt(dr.Item("LinkCountInLineBACnet"))

            BACnetLinkLimit.OutdoorUnits = CInt(dr.Item("OuCountInLinkBACnet"))
            BACnetLinkLimit.IndoorUnits = CInt(dr.Item("IuCountInLinkBACnet"))
            BACnetLinkLimit.Controllers = CInt(dr.Item("ControllerCountInLinkBACnet"))
            BACnetLinkLimit.Meters = CInt(dr.Item("MeterCountInLinkBACnet"))
            BACnetLinkLimit.Units = CInt(dr.Item("UnitsCountInLinkBACnet"))

            BN_RecomendedNumberOfIndoorUnitsInSystem = CInt(dr.Item("IuRecommendeCount"))

            ' Replaces the value read from "ControllerCountInSys" with lines times controllers per
            ' line, e.g. 4 lines × 64 controllers = 256. It must stay after the line limits are
            ' read, or it would multiply by unset values.
            SystemLimit.Controllers = SystemLimit.Lines * LineLimit.Controllers
            BACnetSystemLimit.Controllers = BACnetSystemLimit.Lines * BACnetLineLimit.Controllers
        End Sub

    End Class

    ''' <summary>
    ''' Holds only system-level and link-level limits, read with the same column names P_AIMS uses,
    ''' with no line level and no BACnet sets.
    ''' </summary>
    Public Class FixedIntelligentController
        Inherits FixedCentralControllerBase
        Public SystemLimit As LimitValueSet
        Public LinkLimit As LimitValueSet

        Public Sub New(owner As FixedCentralControllers, key As Integer)
            MyBase.New(owner, key, CentralControllerTypes.IntelligentController)
            SystemLimit = New LimitValueSet
            LinkLimit = New LimitValueSet
        End Sub
        Public Overrides Sub ReadField(dr As ExcelMasterDatabase.Record)
            MyBase.ReadField(dr)
            SystemLimit.OutdoorUnits = CInt(dr.Item("OuCountInSys"))
            SystemLimit.IndoorUnits = CInt(dr.Item("IuCountInSys"))
            SystemLimit.Controllers = CInt(dr.Item("ControllerCountInSys"))
            SystemLimit.Meters = CInt(dr.Item("MeterCountInSys"))
            SystemLimit.CommunicationAdaptors = CInt(dr.Item("CACountInSys"))
            SystemLimit.Links = CInt(dr.Item("LinkCountInSys"))

            LinkLimit.OutdoorUnits = CInt(dr.Item("OuCountInLink"))
            LinkLimit.IndoorUnits = CInt(dr.Item("IuCountInLink"))
            LinkLimit.Controllers = CInt(dr.Item("ControllerCountInLink"))
            LinkLimit.Meters = CInt(dr.Item("MeterCountInLink"))
            LinkLimit.Units = CInt(dr.Item("UnitsCountInLink"))
        End Sub

    End Class

    ''' <summary>
    ''' Reads only the six system-level columns; there is no link-level set.
    ''' </summary>
    Public Class FixedSystemController
        Inherits FixedCentralControllerBase
        Public SystemLimit As LimitValueSet

        Public Sub New(owner As FixedCentralControllers, key As Integer)
            MyBase.New(owner, key, CentralControllerTypes.SystemController)
            SystemLimit = New LimitValueSet
        End Sub

        Public Overrides Sub ReadField(dr As ExcelMasterDatabase.Record)
            MyBase.ReadField(dr)
            SystemLimit.OutdoorUnits = CInt(dr.Item("OuCountInSys"))
            SystemLimit.IndoorUnits = CInt(dr.Item("IuCountInSys"))
            SystemLimit.Controllers = CInt(dr.Item("ControllerCountInSys"))
            SystemLimit.Meters = CInt(dr.Item("MeterCountInSys"))
            SystemLimit.CommunicationAdaptors = CInt(dr.Item("CACountInSys"))
            SystemLimit.Links = CInt(dr.Item("LinkCountInSys"))
        End Sub

    End Class

    ''' <summary>
    ''' Same columns and limit layout as FixedIntelligentController; it differs only in the
    ''' controller type passed to the base.
    ''' </summary>
    Public Class Fixed3rdPartyController
        Inherits FixedCentralControllerBase
        Public SystemLimit As LimitValueSet
        Public LinkLimit As LimitValueSet

        Public Sub New(owner As FixedCentralControllers, key As Integer)
            MyBase.New(owner, key, CentralControllerTypes.ThirdPartyExternalController)
            SystemLimit = New LimitValueSet
            LinkLimit = New LimitValueSet
        End Sub

        Public Overrides Sub ReadField(dr As ExcelMasterDatabase.Record)
            MyBase.ReadField(dr)
            SystemLimit.OutdoorUnits = CInt(dr.Item("OuCountInSys"))
            SystemLimit.IndoorUnits = CInt(dr.Item("IuCountInSys"))
            SystemLimit.Controllers = CInt(dr.Item("ControllerCountInSys"))
            SystemLimit.Meters = CInt(dr.Item("MeterCountInSys"))
            SystemLimit.CommunicationAdaptors = CInt(dr.Item("CACountInSys"))
            SystemLimit.Links = CInt(dr.Item("LinkCountInSys"))

            LinkLimit.OutdoorUnits = CInt(dr.Item("OuCountInLink"))
            LinkLimit.IndoorUnits = CInt(dr.Item("IuCountInLink"))
            LinkLimit.Controllers = CInt(dr.Item("ControllerCountInLink"))
            LinkLimit.Meters = CInt(dr.Item("MeterCountInLink"))
            LinkLimit.Units = CInt(dr.Item("UnitsCountInLink"))
        End Sub

    End Class

    ''' <summary>
    ''' Same system and link columns as FixedIntelligentController, tagged as a cloud controller
    ''' type.
    ''' </summary>
    Public Class FixedCloudController
        Inherits FixedCentralControllerBase
        Public SystemLimit As LimitValueSet
        Public LinkLimit As LimitValueSet

        Public Sub New(owner As FixedCentralControllers, key As Integer)
            MyBase.New(owner, key, CentralControllerTypes.CloudController)
            SystemLimit = New LimitValueSet
            LinkLimit = New LimitValueSet
        End Sub

        Public Overrides Sub ReadField(dr As ExcelMasterDatabase.Record)
            MyBase.ReadField(dr)
            SystemLimit.OutdoorUnits = CInt(dr.Item("OuCountInSys"))
            SystemLimit.IndoorUnits = CInt(dr.Item("IuCountInSys"))
            SystemLimit.Controllers = CInt(dr.Item("ControllerCountInSys"))
            SystemLimit.Meters = CInt(dr.Item("MeterCountInSys"))
            SystemLimit.CommunicationAdaptors = CInt(dr.Item("CACountInSys"))
            SystemLimit.Links = CInt(dr.Item("LinkCountInSys"))

            LinkLimit.OutdoorUnits = CInt(dr.Item("OuCountInLink"))
            LinkLimit.IndoorUnits = CInt(dr.Item("IuCountInLink"))
            LinkLimit.Controllers = CInt(dr.Item("ControllerCountInLink"))
            LinkLimit.Meters = CInt(dr.Item("MeterCountInLink"))
            LinkLimit.Units = CInt(dr.Item("UnitsCountInLink"))
        End Sub

    End Class

    ''' <summary>
    ''' Keeps a single number instead of a LimitValueSet.
    ''' </summary>
    Public Class FixedCommunicationAdaptor
        Inherits FixedCentralControllerBase
        Public MaxNumberOfLinks As Integer = 0
        Public Sub New(owner As FixedCentralControllers, key As Integer)
            MyBase.New(owner, key, CentralControllerTypes.CommunicationAdaptor)
        End Sub

        Public Overrides Sub ReadField(dr As ExcelMasterDatabase.Record)
            MyBase.ReadField(dr)
            ' The link maximum comes from the same "LinkCountInSys" column that other types store
            ' as SystemLimit.Links.
            MaxNumberOfLinks = CInt(dr.Item("LinkCountInSys"))
        End Sub
    End Class

    ''' <summary>
    ''' Fallback for every category that CreateItem has no dedicated case for. It keeps whatever
    ''' controller type it is given and reads the common system and link columns.
    ''' </summary>
    Public Class FixedOtherCentralController
        Inherits FixedCentralControllerBase
        Public MaxNumberOfLinkSystem As Integer = 0
        Public SystemLimit As LimitValueSet
        Public LinkLimit As LimitValueSet

        Public Sub New(owner As FixedCentralControllers, key As Integer, controllerType As CentralControllerTypes)
            MyBase.New(owner, key, controllerType)
            SystemLimit = New LimitValueSet
            LinkLimit = New LimitValueSet
        End Sub

        Public Overrides Sub ReadField(dr As ExcelMasterDatabase.Record)
            MyBase.ReadField(dr)
            SystemLimit.OutdoorUnits = CInt(dr.Item("OuCountInSys"))
            SystemLimit.IndoorUnits = CInt(dr.Item("IuCountInSys"))
            SystemLimit.Controllers = CInt(dr.Item("ControllerCountInSys"))
            SystemLimit.Meters = CInt(dr.Item("MeterCountInSys"))
            SystemLimit.CommunicationAdaptors = CInt(dr.Item("CACountInSys"))
            SystemLimit.Links = CInt(dr.Item("LinkCountInSys"))

            LinkLimit.OutdoorUnits = CInt(dr.Item("OuCountInLink"))
            LinkLimit.IndoorUnits = CInt(dr.Item("IuCountInLink"))
            LinkLimit.Controllers = CInt(dr.Item("ControllerCountInLink"))
            LinkLimit.Meters = CInt(dr.Item("MeterCountInLink"))
            LinkLimit.Units = CInt(dr.Item("UnitsCountInLink"))
        End Sub
    End Class

    ''' <summary>
    ''' Exposes enumeration in load order and lookup by key, and builds every item from the master
    ''' table when it is constructed.
    ''' </summary>
    Public Class FixedCentralControllers
        Implements IEnumerable(Of FixedCentralControllerBase)

        Private Const _tableName As String = "CentralControllers"

        ''' <summary>
        ''' Keeps insertion order, which after LoadMaster is ascending "Order"; enumeration and
        ''' GetPrimaryCentralController depend on it.
        ''' </summary>
        Protected _items As List(Of FixedCentralControllerBase) = Nothing
        ''' <summary>
        ''' Indexes the same instances as _items by Key. Both collections are updated together in
        ''' the protected Add.
        ''' </summary>
        Protected _keyItems As Dictionary(Of Integer, FixedCentralControllerBase) = Nothing
        Public Sub New(table As ExcelMasterDatabase.Table)
            _items = New List(Of FixedCentralControllerBase)
            _keyItems = New Dictionary(Of Integer, FixedCentralControllerBase)
            LoadMaster(table)
        End Sub

        ''' <summary>
        ''' Each row is added to the collection before its fields are read, so the item already sits
        ''' in both collections while ReadField runs.
        ''' </summary>
        Private Sub LoadMaster(table As ExcelMasterDatabase.Table)
            ' Sorts on the raw field value, so the ordering follows whatever type the "Order"
            ' field holds.
            For Each record In table.RecordSet.OrderBy(Function(a) a.Fields("Order"))
                ' The numeric category is cast to the enum without checking, and a value with no
                ' matching Case goes to FixedOtherCentralController.
                Dim controllerType = CType(CInt(record.Item("CategoryKey")), CentralControllerTypes)
                Add(CInt(record.Item("Key")), controllerType).ReadField(record)
            Next
        End Sub

        ''' <summary>
        ''' Factory that maps a category to its subclass. It is overridable so a derived collection
        ''' can supply other item types while keeping the same Add path.
        ''' </summary>
        Protected Overridable Function CreateItem(key As Integer, controllerType As CentralControllerTypes) As FixedCentralControllerBase
            Dim item As FixedCentralControllerBase = Nothing
            Select Case controllerType
                Case CentralControllerTypes.P_AIMS
                    item = New FixedP_AIMS(Me, key)
                Case CentralControllerTypes.IntelligentController
                    item = New FixedIntelligentController(Me, key)
                Case CentralControllerTypes.SystemController
                    item = New FixedSystemController(Me, key)
                Case CentralControllerTypes.ThirdPartyExternalController
                    item = New Fixed3rdPartyController(Me, key)
                Case CentralControllerTypes.CloudController
                    item = New FixedCloudController(Me, key)
                Case CentralControllerTypes.CommunicationAdaptor
                    item = New FixedCommunicationAdaptor(Me, key)
                Case Else
                    item = New FixedOtherCentralController(Me, key, controllerType)
            End Select
            Return item
        End Function

        ''' <summary>
        ''' Dictionary.Add throws on a duplicate key, and because the list add runs first, a
        ''' duplicate still leaves the item in _items.
        ''' </summary>
        Protected Overridable Sub Add(item As FixedCentralControllerBase)
            _items.Add(item)
            _keyItems.Add(item.Key, item)
        End Sub

        ''' <summary>
        ''' Convenience overload that adds an item with no image.
        ''' </summary>
        Public Overridable Function Add(key As Integer, controllerType As CentralControllerTypes) As FixedCentralControllerBase
            Return Add(key, controllerType, Nothing)
        End Function

        ''' <summary>
        ''' Creates the item through CreateItem, sets its Image (Nothing from the shorter overload),
        ''' stores it, and returns it so the caller can chain ReadField.
        ''' </summary>
        Public Overridable Function Add(key As Integer, controllerType As CentralControllerTypes, image As Image) As FixedCentralControllerBase
            Dim item As FixedCentralControllerBase = CreateItem(key, controllerType)
            item.Image = image
            Add(item)
            Return item
        End Function

        ''' <summary>
        ''' Both enumerators walk _items, so iteration follows load order, not key order.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of FixedCentralControllerBase) Implements IEnumerable(Of FixedCentralControllerBase).GetEnumerator
            Return _items.GetEnumerator
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator
        End Function

        Public Function Contains(key As Integer) As Boolean
            Return _keyItems.ContainsKey(key)
        End Function

        ''' <summary>
        ''' Returns Nothing instead of throwing when the key is absent.
        ''' </summary>
        Public Function GetValue(key As Integer) As FixedCentralControllerBase
            If _keyItems.ContainsKey(key) Then
                Return _keyItems(key)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Linear scan that returns the first controller of the given category in load order, i.e.
        ''' the one with the lowest "Order" value, or Nothing if none has that category.
        ''' </summary>
        Public Function GetPrimaryCentralController(categoryKey As CentralControllerTypes) As FixedCentralControllerBase
            Dim target As FixedCentralControllerBase = Nothing
            For Each controller In Me
                If controller.CategoryKey = categoryKey Then
                    target = controller
                    Exit For
                End If
            Next
            Return target
        End Function
    End Class

    ''' <summary>
    ''' One row of the cleanless piping kit table; its display text is the model name.
    ''' </summary>
    <Serializable>
    Public Class FixedCleanlessPipingKit
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedCleanlessPipingKits, Integer, FixedCleanlessPipingKit)

        Public Sub New(ownerCollection As FixedCleanlessPipingKits, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public GroupKey As Integer = 0
        Public DivisionName As String = ""
        Public ModelName As String = "" 'モデルNo

        ''' <summary>
        ''' Sets the base display text from the "ModelName" field, then copies the division, model
        ''' and group columns.
        ''' </summary>
        Public Sub ReadField(dr As ExcelMasterDatabase.Record)
            Me._text = dr.Item("ModelName")

            Me.DivisionName = dr.Item("DivisionName").ToString()
            Me.ModelName = dr.Item("ModelName").ToString()
            Me.GroupKey = CInt(dr.Item("GroupKey"))

        End Sub


    End Class

    ''' <summary>
    ''' Filled from every record in table order with no sorting. Items are created through the base
    ''' Add, which calls the CreateItem override below.
    ''' </summary>
    Public Class FixedCleanlessPipingKits
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedCleanlessPipingKits, Integer, FixedCleanlessPipingKit)

        Private Const _tableName As String = "Cleanless Piping Kit"

        Public Sub New(table As ExcelMasterDatabase.Table)
            For Each record As ExcelMasterDatabase.Record In table.RecordSet
                ' The base Add returns the new item typed as the kit, so ReadField can be chained
                ' on it directly.
                Me.Add(CInt(record.Fields("Key"))).ReadField(record)
            Next
        End Sub

        ''' <summary>
        ''' Returns the first kit whose model name equals the argument, or Nothing when no kit
        ''' matches.
        ''' </summary>
        Public Function FindModelName(_modelName As String) As FixedCleanlessPipingKit
            For Each _Kit As FixedCleanlessPipingKit In Me
                If _Kit.ModelName = _modelName Then
                    Return _Kit
                End If
            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Factory hook called by the base collection when Add creates an item for a key.
        ''' </summary>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedCleanlessPipingKit(Me, key)
        End Function

        ''' <summary>
        ''' True when any kit with this model name has group key 1. The loop keeps scanning after a
        ''' match in another group, so if one model name appears in several rows, only one of them
        ''' needs group 1.
        ''' </summary>
        Public Function IsNaizo(_modelName As String) As Boolean
            For Each _Kit As FixedCleanlessPipingKit In Me
                If _Kit.ModelName = _modelName Then
                    If _Kit.GroupKey = CleanlessPipingKitGroupKeyKeys.内蔵式洗浄レス配管キット Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' The first member is 1 and the second, having no value given, becomes 2; these match the
        ''' GroupKey numbers stored in the kit rows.
        ''' </summary>
        Private Enum CleanlessPipingKitGroupKeyKeys
            内蔵式洗浄レス配管キット = 1
            洗浄レス配管キット
        End Enum
    End Class


    ''' <summary>
    ''' One row of the compound solenoid valve table, with its capacity values read as doubles.
    ''' </summary>
    <Serializable>
    Public Class FixedCompoundSolenoidValve
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedCompoundSolenoidValves, Integer, FixedCompoundSolenoidValve)

        Public Sub New(ownerCollection As FixedCompoundSolenoidValves, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public GroupID As Integer = 0
        Public Order As Integer = 0
        Public DivisionName As String = ""
        Public ModelName As String = "" 'モデルNo
        Public Capacity As Double = 0.0 '能力
        Public MaxCapacity As Double = 0.0
        Public PortMaxCapacity As Double = 0.0

        ''' <summary>
        ''' Copies each column into a field; CDbl and CInt throw if a column holds text they cannot
        ''' convert.
        ''' </summary>
        Public Sub ReadField(dr As ExcelMasterDatabase.Record)
            Me._text = dr.Item("ModelName").ToString()
            ' Order is stored on the item, but the collection constructor does not sort by it;
            ' rows stay in table order.
            Me.Order = CInt(dr.Item("Order"))
            Me.GroupID = CInt(dr.Item("GroupKey"))
            Me.DivisionName = dr.Item("DivisionName").ToString()
            Me.ModelName = dr.Item("ModelName").ToString()
            Me.Capacity = CDbl(dr.Item("Capacity"))
            Me.MaxCapacity = CDbl(dr.Item("MaxCapacity"))
            Me.PortMaxCapacity = CDbl(dr.Item("PortMaxCapacity"))
        End Sub

    End Class

    ''' <summary>
    ''' Keyed collection of solenoid valves, filled in table order from every record.
    ''' </summary>
    Public Class FixedCompoundSolenoidValves
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedCompoundSolenoidValves, Integer, FixedCompoundSolenoidValve)

        Private Const _tableName As String = "Compound Solenoid Valve"

        Public Sub New(table As ExcelMasterDatabase.Table)
            For Each record As ExcelMasterDatabase.Record In table.RecordSet
                ' The base Add returns the new valve, so its ReadField can be chained directly.
                Me.Add(CInt(record.Fields("Key"))).ReadField(record)
            Next
        End Sub

        ''' <summary>
        ''' Factory hook the base collection uses to create a valve for each added key.
        ''' </summary>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New FixedCompoundSolenoidValve(Me, key)
        End Function
    End Class

End Namespace
