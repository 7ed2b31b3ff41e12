' Collection of ball valves in a tubing system. The base class calls CreateItem with a sequence
' key to build each BallValve bound to this collection. The constructor tags the collection with
' the ヘッダー object type.
Namespace DocumentObjects

    ''' <summary>
    ''' BallValveのコレクション
    ''' </summary>
    <Serializable()>
    Public Class BallValves
        Inherits SpgDocumentCountKeyCollectionBase(Of BallValves, BallValve)

        ''' <summary>
        ''' |帳票|配管|BallValvesのコンストラクタ
        ''' </summary>
        ''' <param name="document">|帳票</param>
        ''' <param name="ts">|帳票|配管|</param>
        Public Sub New(document As Document, ts As TubingSystem)

            MyBase.New(document, ts)

            Me._objectType = ObjectTypeKeys.ヘッダー

        End Sub

        ''' <summary>
        ''' |帳票|配管|BallValveの生成
        ''' </summary>
        ''' <param name="key">シーケンス－キー</param>
        Protected Overrides Function CreateItem(key As Integer) As Object


            ' Each new item receives this collection, which gives it access to the tubing system
            ' page.
            Return New BallValve(Me, key)

        End Function

    End Class

End Namespace
