Imports System

Namespace DocumentObjects
    ''' <summary>
    ''' ドキュメントに含まれる配列表現要素基本クラス（キー値が連続しているとは限らないオブジェクト）
    ''' </summary>
    ''' <typeparam name="TCollection"></typeparam>
    ''' <typeparam name="TItem"></typeparam>
    ''' <remarks></remarks>
    <Serializable()>
    Public MustInherit Class DocumentDataCountKeyObjectItemBase(Of
            ''' <summary>
            ''' TCollection must be the matching DocumentDataCountKeyCollectionBase, which gives
            ''' OwnerCollection the Document and Root members used below.
            ''' </summary>
            TCollection As Lorvolin.DocumentObjects.DocumentDataCountKeyCollectionBase(
                Of TCollection, TItem),
            TItem As DocumentDataCountKeyObjectItemBase(Of TCollection, TItem))
        Inherits BaseCollections.DataCountKeyObjectItemBase(Of TCollection, TItem)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------
        Public Sub New(ByVal ownerCollection As TCollection, ByVal key As Integer)
            ' Key and owner are handed to the base item unchanged; this layer adds no state.
            MyBase.New(ownerCollection, key)
        End Sub

        '----------------------------------------------------------------------------------
        ' プロパティ
        '----------------------------------------------------------------------------------
        ' ドキュメント
        Public ReadOnly Property Document() As Document
            Get
                ' No cached copy: every call reads the owner's current Document, so it needs a
                ' non-Nothing OwnerCollection.
                Return Me.OwnerCollection.Document
            End Get
        End Property

        ' ルート
        Public ReadOnly Property Root() As Root
            Get
                ' Follows the owner to its document's Root, and fails if the owner's document was
                ' cleared by Dispose.
                Return Me.OwnerCollection.Root
            End Get
        End Property

    End Class

End Namespace
