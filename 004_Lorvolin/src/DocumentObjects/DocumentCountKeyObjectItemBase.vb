Imports System
Imports System.collections
Imports BaseColl = Lorvolin.BaseCollections

Namespace DocumentObjects

    ''' <summary>
    ''' Base for items of a DocumentCountKeyCollectionBase; an item holds no document of its own and
    ''' reaches Document and Root through its owner collection.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class DocumentCountKeyObjectItemBase(Of TCollection As DocumentCountKeyCollectionBase(Of TCollection, TItem), TItem As DocumentCountKeyObjectItemBase(Of TCollection, TItem))
        Inherits Lorvolin.BaseCollections.CountKeyObjectItemBase(Of TCollection, TItem)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------

        Public Sub New(ByVal ownerCollection As TCollection, ByVal key As Integer)
            ' Passes the owner and the integer key straight to the base item; this layer stores
            ' nothing extra.
            MyBase.New(ownerCollection, key)
        End Sub

        '----------------------------------------------------------------------------------
        ' プロパティ
        '----------------------------------------------------------------------------------

        ' ドキュメント
        Public ReadOnly Property Document() As Document
            Get
                ' Reads the owner's Document on every call, so it follows the owner and fails if
                ' OwnerCollection is Nothing.
                Return Me.OwnerCollection.Document
            End Get
        End Property

        ' ルート
        Public ReadOnly Property Root() As Root
            Get
                ' Delegates to the owner's Root, which in turn dereferences the owner's document.
                Return Me.OwnerCollection.Root
            End Get
        End Property

    End Class

End Namespace
