''' <summary>
''' Factory for the application's document, fixed-data, print and text-export objects, with one
''' overridable Create method per type. Callers obtain instances through it instead of calling New,
''' so a derived creator can override a method and return a specialised subclass. Most methods just
''' forward their arguments to the matching constructor. The _Schematic and _Drawing pairs choose
''' between related types for the two drawing modes. MainModule has a shared ObjectCreator field
''' through which one instance can be reached.
''' </summary>
Public Class ObjectCreator

    Protected _root As Root = Nothing

    Public Sub New(ByVal root As Root)
        _root = root
    End Sub

    ''' <summary>
    ''' Both wrapper factories receive the root as an argument instead of reading _root, and differ
    ''' only in the type they build.
    ''' </summary>
    Public Overridable Function CreatePPGDSSdoWrapper_Schematic(ByVal root As Root) As PPGDSSdoWrapper_Schematic
        Return New PPGDSSdoWrapper_Schematic(root)
    End Function

    Public Overridable Function CreatePPGDSSdoWrapper_Drawing(ByVal root As Root) As PPGDSSdoWrapper_Drawing
        Return New PPGDSSdoWrapper_Drawing(root)
    End Function

    ''' <summary>
    ''' Overriding this two-argument version also changes the one-argument overload below, which
    ''' forwards to it.
    ''' </summary>
    Public Overridable Function CreateTube(ByVal ownerCollection As DocumentObjects.Tubes, ByVal key As Integer) As DocumentObjects.Tube
        Return New DocumentObjects.Tube(ownerCollection, key)
    End Function
    ''' <summary>
    ''' This overload is not Overridable and always passes key 0, so any customisation belongs in
    ''' the overload it calls.
    ''' </summary>
    Public Function CreateTube(ByVal ownerCollection As DocumentObjects.Tubes) As DocumentObjects.Tube
        Return CreateTube(ownerCollection, 0)
    End Function

    ''' <summary>
    ''' Callers choose the owner collection, key and drawing mode. The fourth constructor argument
    ''' is fixed here and cannot be supplied by callers.
    ''' </summary>
    Public Overridable Function CreateTubingSystem(ByVal ownerCollection As DocumentObjects.TubingSystems, ByVal key As Integer, ByVal drawingMode As DocumentObjects.DrawingModeKeys) As DocumentObjects.TubingSystem
        Return New DocumentObjects.TubingSystem(ownerCollection, key, drawingMode, "")
    End Function

    ''' <summary>
    ''' The _Schematic variants return the plain document types, while the _Drawing variants return
    ''' the _Drawing types. Each takes the tubing system it belongs to.
    ''' </summary>
    Public Overridable Function CreateTubingSystemDrawing_Schematic(ByVal ts As DocumentObjects.TubingSystem) As DocumentObjects.TubingSystemDrawing
        Return New DocumentObjects.TubingSystemDrawing(ts)
    End Function

    Public Overridable Function CreateTubingSystemDrawing_Drawing(ByVal ts As DocumentObjects.TubingSystem) As DocumentObjects.TubingSystemDrawing_Drawing
        Return New DocumentObjects.TubingSystemDrawing_Drawing(ts)
    End Function

    Public Overridable Function CreateTubingSystemErrorCheck_Schematic(ByVal ts As DocumentObjects.TubingSystem) As DocumentObjects.TubingSystemErrorCheck
        Return New DocumentObjects.TubingSystemErrorCheck(ts)
    End Function

    Public Overridable Function CreateTubingSystemErrorCheck_Drawing(ByVal ts As DocumentObjects.TubingSystem) As DocumentObjects.TubingSystemErrorCheck_Drawing
        Return New DocumentObjects.TubingSystemErrorCheck_Drawing(ts)
    End Function

    Public Overridable Function CreateTubingSystemConnection_Schematic(ByVal ts As DocumentObjects.TubingSystem) As DocumentObjects.TubingSystemConnection
        Return New DocumentObjects.TubingSystemConnection(ts)
    End Function

    Public Overridable Function CreateTubingSystemConnection_Drawing(ByVal ts As DocumentObjects.TubingSystem) As DocumentObjects.TubingSystemConnection_Drawing
        Return New DocumentObjects.TubingSystemConnection_Drawing(ts)
    End Function

    ''' <summary>
    ''' The keyed overload ties the new unit to its owner collection. The parameterless overload
    ''' below passes neither.
    ''' </summary>
    Public Overridable Function CreateOutdoorUnit(ByVal ownerCollection As DocumentObjects.OutdoorUnits, ByVal key As Integer) As DocumentObjects.OutdoorUnit
        Return New DocumentObjects.OutdoorUnit(ownerCollection, key)
    End Function

    Public Overridable Function CreateOutdoorUnit() As DocumentObjects.OutdoorUnit
        Return New DocumentObjects.OutdoorUnit()
    End Function

    Public Overridable Function CreateIndoorUnit(ByVal ownerCollection As DocumentObjects.IndoorUnits, ByVal key As Integer) As DocumentObjects.IndoorUnit
        Return New DocumentObjects.IndoorUnit(ownerCollection, key)
    End Function

    Public Overridable Function CreateIndoorUnit() As DocumentObjects.IndoorUnit
        Return New DocumentObjects.IndoorUnit()
    End Function

    Public Overridable Function CreateCalculationActualCapacity(ByVal ts As DocumentObjects.TubingSystem) As DocumentObjects.CalculationActualCapacity
        Return New DocumentObjects.CalculationActualCapacity(ts)
    End Function

    Public Overridable Function CreateUnitListManager(ByVal root As Root) As DocumentObjects.UnitListManager
        Return New DocumentObjects.UnitListManager(root)
    End Function

    ''' <summary>
    ''' Fixed-data divisions are created the same way as the document units: owner collection plus
    ''' key.
    ''' </summary>
    Public Overridable Function CreateFixedOutdoorUnitDivision(ByVal ownerCollection As FixedDataObjects.FixedOutdoorUnitDivisions, ByVal key As Integer) As FixedDataObjects.FixedOutdoorUnitDivision
        Return New FixedDataObjects.FixedOutdoorUnitDivision(ownerCollection, key)
    End Function

    ''' <summary>
    ''' The print factories take the root explicitly. The system diagram factories also take the
    ''' print item or the tubing system to draw.
    ''' </summary>
    Public Overridable Function CreatePrintEquipmentList(ByVal root As Root) As PrintObjects.PrintEquipmentList
        Return New PrintObjects.PrintEquipmentList(root)
    End Function

    Public Overridable Function CreatePrintSystemDiagram(ByVal root As Root, ByVal printItem As DocumentObjects.SystemDiaglamPrintItem) As PrintObjects.PrintSystemDiagram
        Return New PrintObjects.PrintSystemDiagram(root, printItem)
    End Function

    Public Overridable Function CreatePrintCaptureModeSystemDiagram(ByVal root As Root, ByVal ts As DocumentObjects.TubingSystem) As PrintObjects.PrintCaptureModeSystemDiagram
        Return New PrintObjects.PrintCaptureModeSystemDiagram(root, ts)
    End Function

    Public Overridable Function CreatePrintTotalTable(ByVal root As Root) As PrintObjects.PrintTotalTable
        Return New PrintObjects.PrintTotalTable(root)
    End Function

    ''' <summary>
    ''' The export factories pass the target file path through unchanged together with the root.
    ''' </summary>
    Public Overridable Function CreateTextExportTotalTable(ByVal root As Root, ByVal filePath As String) As TextExportObjects.TextExportTotalTable
        Return New TextExportObjects.TextExportTotalTable(root, filePath)
    End Function

    Public Overridable Function CreateTextExportTotalTabledetails(ByVal root As Root, ByVal filePath As String) As TextExportObjects.TextExportTotalTableDetails
        Return New TextExportObjects.TextExportTotalTableDetails(root, filePath)
    End Function

End Class
