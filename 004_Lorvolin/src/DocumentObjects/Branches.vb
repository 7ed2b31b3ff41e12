Namespace DocumentObjects

    ''' <summary>
    ''' 分岐管のコレクション
    ''' </summary>
    <Serializable()>
    Public Class Branches
        Inherits SpgDocumentCountKeyCollectionBase(Of Branches, Branch)

        ''' <summary>
        ''' |帳票|配管|Branchesのコンストラクタ
        ''' </summary>
        ''' <param name="document">|帳票</param>
        ''' <param name="ts">|帳票|配管</param>
        Public Sub New(document As Document, ts As TubingSystem)

            MyBase.New(document, ts)

            Me._objectType = ObjectTypeKeys.分岐菅

        End Sub

        ''' <summary>
        ''' |帳票|配管|分岐管の生成
        ''' </summary>
        ''' <param name="key">シーケンス－キー</param>
        Protected Overrides Function CreateItem(key As Integer) As Object

            ' Each item gets this collection as its owner, through which it reaches the tubing
            ' system page.

            Return New Branch(Me, key)

        End Function

    End Class

End Namespace
