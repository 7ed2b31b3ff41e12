' Supplies the Japanese edition's classes to the shared object-creation calls. Each override
' builds an instance of a _JP class and returns it typed as the base class the override declares.
' Code that asks this creator for a wrapper, tubing system, drawing, text exporter or outdoor-unit
' division therefore gets the regional behaviour without knowing the concrete type.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Public Class ObjectCreator_JP
    Inherits ObjectCreator
    ''' <summary>
    ''' Requires a Root_JP, so only the Japanese document root can build this creator, yet the
    ''' overrides below accept any Root.
    ''' </summary>
    Public Sub New(ByVal root As Root_JP)
        MyBase.New(root)
    End Sub
    Public Overrides Function CreatePPGDSSdoWrapper_Schematic(ByVal root As Root) As PPGDSSdoWrapper_Schematic
        Return New PPGDSSdoWrapper_JP(root)
    End Function
    Public Overrides Function CreatePPGDSSdoWrapper_Drawing(ByVal root As Root) As PPGDSSdoWrapper_Drawing
        Return New PPGDSSdoWrapper_Drawing_JP(root)
    End Function

    Public Overrides Function CreateTubingSystem(ByVal ownerCollection As TubingSystems, ByVal key As Integer, ByVal drawingMode As DrawingModeKeys) As TubingSystem
        ' The drawing mode is passed straight through, and the fourth constructor argument is
        ' always an empty string here.
        Return New TubingSystem_JP(ownerCollection, key, drawingMode, "")
    End Function

    Public Overrides Function CreateTubingSystemDrawing_Schematic(ByVal ts As TubingSystem) As TubingSystemDrawing
        Return New TubingSystemDrawing_JP(ts)
    End Function

    '代理店管路図対応
    Public Overrides Function CreateTubingSystemDrawing_Drawing(ByVal ts As TubingSystem) As TubingSystemDrawing_Drawing
        Return New TubingSystemDrawing_Drawing_JP(ts)
    End Function

    Public Overrides Function CreateTextExportTotalTable(ByVal root As Root, ByVal filePath As String) As TextExportObjects.TextExportTotalTable
        ' Global makes the path resolve from the global namespace, above the root namespace.
        Return New Global.Lorvolin.TextExportObjects.TextExportTotalTable_JP(root, filePath)
    End Function

    '管路材 集計表の出力
    Public Overrides Function CreateTextExportTotalTabledetails(ByVal root As Root, ByVal filePath As String) As TextExportObjects.TextExportTotalTableDetails
        ' The details table is built from the same root and file path as the total table above.
        Return New TextExportTotalTableDetails_JP(root, filePath)
    End Function

    Public Overrides Function CreateFixedOutdoorUnitDivision(ByVal ownerCollection As FixedOutdoorUnitDivisions, ByVal key As Integer) As FixedOutdoorUnitDivision
        Return New FixedOutdoorUnitDivision_JP(ownerCollection, key)
    End Function
End Class
