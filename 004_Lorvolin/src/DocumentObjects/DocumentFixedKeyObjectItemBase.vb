Imports System
Imports System.collections
Imports BaseColl = Lorvolin.BaseCollections

Namespace DocumentObjects

    ''' <summary>
    ''' ドキュメントに含まれる連想表現要素基本クラス（キー値を直接指定するオブジェクト）
    ''' </summary>
    ''' <typeparam name="TCollection"></typeparam>
    ''' <typeparam name="TKey"></typeparam>
    ''' <typeparam name="TItem"></typeparam>
    ''' <remarks></remarks>
    <Serializable()> _
    Friend MustInherit Class DocumentFixedKeyObjectItemBase(Of TCollection As DocumentFixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As DocumentFixedKeyObjectItemBase(Of TCollection, TKey, TItem))
        Inherits BaseCollections.FixedKeyObjectItemBase(Of TCollection, TKey, TItem)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------

        Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
            ' TKey is constrained to a value type and is passed with the owner to the base item;
            ' this class adds no fields of its own.
            MyBase.New(ownerCollection, key)
        End Sub

        '----------------------------------------------------------------------------------
        ' プロパティ
        '----------------------------------------------------------------------------------

        ' ドキュメント
        Public ReadOnly Property Document() As Document
            Get
                ' Resolved through OwnerCollection on each call, so the item sees whatever
                ' document its owner currently holds, and the call fails when the owner is
                ' Nothing.
                Return Me.OwnerCollection.Document
            End Get
        End Property

        ' ルート
        Public ReadOnly Property Root() As Root
            Get
                ' Same route as Document: the owner first, then the owner's Root, which reads the
                ' owner's document.
                Return Me.OwnerCollection.Root
            End Get
        End Property

    End Class

End Namespace
