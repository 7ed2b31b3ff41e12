Imports System

Namespace DocumentObjects
    ''' <summary>
    ''' Collection of PowerSwitch items for one document and one tubing system, built on
    ''' SpgDocumentCountKeyCollectionBase.
    ''' </summary>
    <Serializable()> _
    Public Class PowerSwitches
        Inherits SpgDocumentCountKeyCollectionBase(Of PowerSwitches, PowerSwitch)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------
        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)
            ' The object type is assigned after base construction and marks this collection as
            ' ObjectTypeKeys.ELB.
            Me._objectType = PpgGlobalModule.ObjectTypeKeys.ELB
        End Sub
        '==================================================================================
        ' Create item
        '==================================================================================
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' Each new item gets this collection as its owner, along with the requested key.
            Return New PowerSwitch(Me, key)
        End Function

    End Class
End Namespace
