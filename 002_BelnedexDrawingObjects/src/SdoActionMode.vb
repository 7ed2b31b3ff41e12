''' <summary>
''' Defines the item and collection for drawing action modes. The collection's constructor registers
''' each SdoActionModes member once, each with a label string equal to that member's name.
''' CreateItem overrides the base member to produce an SdoActionModeItem bound to this collection
''' for a given key. The item adds nothing of its own beyond passing the owner and key to the base
''' class.
''' </summary>
<Serializable()> _
Public Class SdoActionModeItem
    Inherits BaseCollections.DataFixedKeyObjectItemBase(Of SdoActionModeItemCollection, SdoActionModes, SdoActionModeItem)

    Public Sub New(ByVal ownerCollection As SdoActionModeItemCollection, ByVal key As SdoActionModes)
        MyBase.New(ownerCollection, key)
    End Sub

End Class

<Serializable()> _
Public Class SdoActionModeItemCollection
    Inherits BaseCollections.DataFixedKeyCollectionBase(Of SdoActionModeItemCollection, SdoActionModes, SdoActionModeItem)

    Public Sub New()
        ' Each label is the enum member's own name written out, so renaming a member leaves its
        ' label unchanged unless the string here is edited too.
        Add(SdoActionModes.選択, "選択")
        Add(SdoActionModes.単線, "単線")
        Add(SdoActionModes.折線, "折線")
        Add(SdoActionModes.長方形の線分, "長方形の線分")
        Add(SdoActionModes.円弧, "円弧")
        Add(SdoActionModes.円弧2, "円弧2")
        Add(SdoActionModes.長方形, "長方形")
        Add(SdoActionModes.円, "円")
        Add(SdoActionModes.楕円, "楕円")

        Add(SdoActionModes.ポリライン, "ポリライン")
        Add(SdoActionModes.直角ポリライン, "直角ポリライン")
        Add(SdoActionModes.スプライン, "スプライン")

        Add(SdoActionModes.点, "点")
        Add(SdoActionModes.図面間表示位置同期点, "図面間表示位置同期点")
        Add(SdoActionModes.領域, "領域")
        Add(SdoActionModes.テキスト, "テキスト")
        Add(SdoActionModes.貼り付け, "貼り付け")

        Add(SdoActionModes.接続ポイント, "接続ポイント")
        Add(SdoActionModes.所在ポイント, "所在ポイント")

        Add(SdoActionModes.計測, "計測")
    End Sub

    ''' <summary>
    ''' The new item receives Me as its owner, so every item created this way belongs to this
    ''' collection instance.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As SdoActionModes) As Object
        Return New SdoActionModeItem(Me, key)
    End Function
End Class
