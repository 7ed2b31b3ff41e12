' Abstract, assembly-internal base that limits fixed-key collections to value-type keys and adds
' no members of its own.
Imports Lorvolin.BaseCollections

Namespace FixedDataObjects
    ''' <summary>
    ''' TCollection must derive from this class itself, and each item type must be built on the same
    ''' three type arguments.
    ''' </summary>
    Friend MustInherit Class MasterDataFixedKeyCollectionBase(Of TCollection As MasterDataFixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As FixedKeyObjectItemBase(Of TCollection, TKey, TItem))
        Inherits FixedKeyCollectionBase(Of TCollection, TKey, TItem)

        Public Sub New()
        End Sub
    End Class
End Namespace
