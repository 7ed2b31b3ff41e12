' Supplies the OS-specific subclass for each object the base ObjectCreator can build. Code that
' asks the creator for a wrapper, Tube, TubingSystem, drawing, unit, capacity calculation, unit
' list manager or print object gets the _OS variant while seeing only the base type. Every
' override passes its arguments straight to the matching _OS constructor and returns the result.
' None of them caches or registers anything, so each call yields a new instance. The creator
' itself is bound to an OS root when it is constructed.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PrintObjects

''' <summary>
''' OS用ObjectCreatorオブジェクトクラス
''' </summary>
Public Class ObjectCreator_OS
    Inherits ObjectCreator

    ''' <summary>
    ''' Accepts only a Root_OS, so this creator can be built only for an OS document root.
    ''' </summary>
    Public Sub New(ByVal root As Root_OS)
        MyBase.New(root)
    End Sub

    ''' <summary>
    ''' The schematic wrapper is supplied by PPGDSSdoWrapper_OS, while the drawing wrapper below
    ''' uses PPGDSSdoWrapper_Drawing_OS.
    ''' </summary>
    Public Overrides Function CreatePPGDSSdoWrapper_Schematic(ByVal root As Root) As PPGDSSdoWrapper_Schematic
        Return New PPGDSSdoWrapper_OS(root)
    End Function

    Public Overrides Function CreatePPGDSSdoWrapper_Drawing(ByVal root As Root) As PPGDSSdoWrapper_Drawing
        Return New PPGDSSdoWrapper_Drawing_OS(root)
    End Function

    Public Overrides Function CreateTube(ByVal ownerCollection As Tubes, ByVal key As Integer) As Tube
        Return New Tube_OS(ownerCollection, key)
    End Function


    ''' <summary>
    ''' The drawing mode is passed through unchanged, but the fourth TubingSystem_OS argument is
    ''' fixed to an empty string, so callers of this override cannot set it.
    ''' </summary>
    Public Overrides Function CreateTubingSystem(ByVal ownerCollection As TubingSystems, _
    ByVal key As Integer, ByVal drawingMode As DrawingModeKeys) As TubingSystem
        Return New TubingSystem_OS(ownerCollection, key, drawingMode, "")
    End Function

    Public Overrides Function CreateTubingSystemDrawing_Schematic(ByVal ts As TubingSystem) As TubingSystemDrawing
        Return New TubingSystemDrawing_OS(ts)
    End Function

    Public Overrides Function CreateTubingSystemDrawing_Drawing(ByVal ts As TubingSystem) As TubingSystemDrawing_Drawing
        Return New TubingSystemDrawing_Drawing_OS(ts)
    End Function

    Public Overrides Function CreateOutdoorUnit(ByVal ownerCollection As OutdoorUnits, _
    ByVal key As Integer) As OutdoorUnit
        Return New OutdoorUnit_OS(ownerCollection, key)
    End Function

    ''' <summary>
    ''' Builds an outdoor unit that is not yet attached to any OutdoorUnits collection or key.
    ''' </summary>
    Public Overrides Function CreateOutdoorUnit() As OutdoorUnit
        Return New OutdoorUnit_OS()
    End Function

    Public Overrides Function CreateIndoorUnit(ByVal ownerCollection As IndoorUnits, _
    ByVal key As Integer) As IndoorUnit
        Return New IndoorUnit_OS(ownerCollection, key)
    End Function

    Public Overrides Function CreateIndoorUnit() As IndoorUnit
        Return New IndoorUnit_OS()
    End Function

    Public Overrides Function CreateCalculationActualCapacity(ByVal ts As TubingSystem) As CalculationActualCapacity
        Return New CalculationActualCapacity_OS(ts)
    End Function

    Public Overrides Function CreateUnitListManager(ByVal root As Root) As UnitListManager
        Return New UnitListManager_OS(root)
    End Function

    Public Overrides Function CreatePrintEquipmentList(ByVal root As Root) As PrintEquipmentList
        Return New PrintEquipmentList_OS(root)
    End Function

    Public Overrides Function CreatePrintSystemDiagram(ByVal root As Root, _
    ByVal printItem As SystemDiaglamPrintItem) As PrintSystemDiagram
        Return New PrintSystemDiagram_OS(root, printItem)
    End Function

    Public Overrides Function CreatePrintCaptureModeSystemDiagram(ByVal root As Root, _
    ByVal ts As TubingSystem) As PrintCaptureModeSystemDiagram
        Return New PrintCaptureModeSystemDiagram_OS(root, ts)
    End Function

    Public Overrides Function CreatePrintTotalTable(ByVal root As Root) As PrintTotalTable
        Return New PrintTotalTable_OS(root)
    End Function

End Class
