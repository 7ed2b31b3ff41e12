' Holds the Tube objects of one tubing system, keyed by integer through the base collection. New
' tubes for a key come from the root's object creator, and CheckConnectionAllTubes checks each
' tube's connections.
Imports Lorvolin.Utility.PpgGlobalModule

Namespace DocumentObjects

    ''' <summary>配管コレクション</summary>
    ''' <result>Tube</result>
    ''' <remarks>SpgDocumentCountKeyCollectionBaseからの継承</remarks>
    <Serializable()>
    Public Class Tubes
        Inherits SpgDocumentCountKeyCollectionBase(Of Tubes, Tube)

        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.配管
        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' The tube is built from this collection and its key.
            Dim ft = _ts.Root.ObjectCreator.CreateTube(Me, key)
            Return ft
        End Function

        ''' <summary>
        ''' 各配管の入出力リストの状態を確認して接続されている配管が存在するかを返す.
        ''' </summary>
        Public Function CheckConnectionAllTubes() As Boolean
            ' An empty collection returns True; a tube with one input and no output returns False.
            For Each tube In items
                '何れかの入出力配管がない場合はFalseを返す
                If tube.InItems.Count = 0 OrElse tube.OutItems.Count = 0 Then
                    Return False
                End If
            Next

            Return True
        End Function
    End Class

End Namespace
