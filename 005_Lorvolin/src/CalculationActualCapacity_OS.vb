Imports Lorvolin.DocumentObjects

''' <summary>
''' 実能力計算 of the overseas edition. The core calculation already branches on 海外版 for
''' every overseas rule, so this edition adds nothing of its own to it.
''' </summary>
Public Class CalculationActualCapacity_OS
    Inherits DocumentObjects.CalculationActualCapacity

    Public Sub New(ByVal ts As TubingSystem)
        MyBase.New(ts)
    End Sub

End Class
