' Keyed collection of the control wires of one tubing system, tagged with the 操作配線 object type;
' its TubingSystem supplies the page on which each wire's shape is drawn.
Namespace DocumentObjects
    <Serializable()> _
    Public Class ControlWires
      Inherits SpgDocumentCountKeyCollectionBase(Of ControlWires, ControlWire)

#Region "オブジェクトの作成、初期化"

      Sub New(ByVal document As Document, ByVal ts As TubingSystem)

        MyBase.New(document, ts)
        _objectType = PpgGlobalModule.ObjectTypeKeys.操作配線
      End Sub

#End Region

#Region "プロパティ、メソッド"

      Protected Overrides Function CreateItem(ByVal key As Integer) As Object


        Return New ControlWire(Me, key)

      End Function

#End Region

    End Class
End Namespace
