' Defines a paper size entry and the fixed collection of standard sizes (A1–A4, B1–B5, Letter and
' a zero-size custom entry) keyed by SdoPaperKeys. The collection constructor adds each entry
' through its Add overload, which creates the item through the base class and then stores its
' millimetre size. Sizes are stored with the shorter side as width. GetSize returns them unchanged
' for portrait and swapped for any other orientation, and GetViewText formats a size for display.
' ToPaperKind maps an entry's key onto the printing PaperKind enumeration by its integer value.
Imports System.Drawing
Imports Belnedex.BaseCollections

''' --------------------------------------------------
''' <summary>
''' 用紙クラス
''' </summary>
''' <remarks></remarks>
''' --------------------------------------------------
<Serializable()> _
Public Class SdoPaper
    Inherits DataFixedKeyObjectItemBase(Of SdoPaperCollection, SdoPaperKeys, SdoPaper)
    ''' <summary>
    ''' Starts as landscape and is overwritten by SetSize; GetSize works from its argument, not from
    ''' this field.
    ''' </summary>
    Private _orientation As SdoPaperOrientations = SdoPaperOrientations.Landscape
    ''' <summary>
    ''' Width and height in millimetres, narrow side first; the default is overwritten by SetSize
    ''' when the collection adds the entry.
    ''' </summary>
    Private _size As Size = New Size(210, 297)
    ''' --------------------------------------------------
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="OwnerCollection">オーナーコレクション</param>
    ''' <param name="key">キー</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public Sub New(ByVal OwnerCollection As SdoPaperCollection, _
                   ByVal key As SdoPaperKeys)
        MyBase.New(OwnerCollection, key)
    End Sub
    ''' --------------------------------------------------
    ''' <summary>
    ''' 指定された用紙方向の用紙サイズを取得します。
    ''' </summary>
    ''' <param name="orientation">用紙方向</param>
    ''' <returns>横幅,高さ(単位mm)</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public Function GetSize(ByVal orientation As SdoPaperOrientations) As Size
        ' Only Portrait returns the stored size as is; any other value swaps the sides. Example:
        ' A4 stored as 210 × 297 comes back as 297 × 210 for landscape.
        If orientation = SdoPaperOrientations.Portrait Then
            Return _size
        Else
            Return New Size(_size.Height, _size.Width)
        End If
    End Function
    ''' --------------------------------------------------
    ''' <summary>
    ''' 用紙方向別にサイズを設定します。
    ''' </summary>
    ''' <param name="orientation">用紙方向</param>
    ''' <param name="size">横幅,高さ(単位mm)</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public Sub SetSize(ByVal orientation As SdoPaperOrientations, ByVal size As Size)
        _orientation = orientation
        _size = size
    End Sub
    ''' --------------------------------------------------
    ''' <summary>
    ''' 表示文字列を取得します。
    ''' </summary>
    ''' <param name="size">サイズ</param>
    ''' <returns>表示文字列</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public Function GetViewText(ByVal size As Size) As String
        ' Example: text "A4" with size 297 × 210 gives "A4 (297mm × 210mm)".
        Return Me._text & " (" & CType(size.Width, String) & "mm × " & CType(size.Height, String) & "mm)"
    End Function
    ''' --------------------------------------------------
    ''' <summary>
    ''' 横幅
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public ReadOnly Property Width() As Integer
        Get
            ' Gives the stored width, whatever orientation was passed to SetSize.
            Return _size.Width
        End Get
    End Property
    ''' --------------------------------------------------
    ''' <summary>
    ''' 高さ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public ReadOnly Property Height() As Integer
        Get
            Return _size.Height
        End Get
    End Property
    ''' --------------------------------------------------
    ''' <summary>
    ''' PaperKind列挙型に変換します。
    ''' </summary>
    ''' <returns>変換結果</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public Function ToPaperKind() As Printing.PaperKind
        ' The key's integer value is turned into a string so TryParse matches it by number.
        Dim s As String = CType(Key, Integer).ToString()
        Dim result As Printing.PaperKind = Printing.PaperKind.Custom
        ' A numeric string parses to the PaperKind with the same integer value; if parsing fails,
        ' TryParse leaves the enum's zero value, which is Custom.
        [Enum].TryParse(s, result)

        Return result
    End Function
End Class
''' --------------------------------------------------
''' <summary>
''' 用紙コレクション
''' </summary>
''' <remarks></remarks>
''' --------------------------------------------------
<Serializable()> _
Public Class SdoPaperCollection
    Inherits DataFixedKeyCollectionBase(Of SdoPaperCollection, SdoPaperKeys, SdoPaper)
    ''' --------------------------------------------------
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public Sub New()
        ' Every entry is stored as landscape with portrait-order dimensions, so callers get
        ' landscape by passing that orientation to GetSize.
        Me.Add(SdoPaperKeys.A1, "A1", SdoPaperOrientations.Landscape, New Size(594, 841))
        Me.Add(SdoPaperKeys.A2, "A2", SdoPaperOrientations.Landscape, New Size(420, 594))
        Me.Add(SdoPaperKeys.A3, "A3", SdoPaperOrientations.Landscape, New Size(297, 420))
        Me.Add(SdoPaperKeys.A4, "A4", SdoPaperOrientations.Landscape, New Size(210, 297))
        Me.Add(SdoPaperKeys.B1, "B1", SdoPaperOrientations.Landscape, New Size(728, 1030))
        Me.Add(SdoPaperKeys.B2, "B2", SdoPaperOrientations.Landscape, New Size(515, 728))
        Me.Add(SdoPaperKeys.B3, "B3", SdoPaperOrientations.Landscape, New Size(364, 515))
        Me.Add(SdoPaperKeys.B4, "B4", SdoPaperOrientations.Landscape, New Size(257, 364))
        Me.Add(SdoPaperKeys.B5, "B5", SdoPaperOrientations.Landscape, New Size(182, 257))
        Me.Add(SdoPaperKeys.Letter, "Letter", SdoPaperOrientations.Landscape, New Size(216, 279))
        ' The custom entry has a 0 × 0 size, so its dimensions carry no real size.
        Me.Add(SdoPaperKeys.Original, "カスタム", SdoPaperOrientations.Landscape, New Size(0, 0))
    End Sub
    ''' --------------------------------------------------
    ''' <summary>
    ''' オブジェクトを生成します。
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <returns>オブジェクト</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Protected Overrides Function CreateItem(ByVal key As SdoPaperKeys) As Object
        ' Each created item is tied to this collection as its owner.
        Return New SdoPaper(Me, key)
    End Function
    ''' --------------------------------------------------
    ''' <summary>
    ''' 項目を追加します。
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <param name="text">表示文字列</param>
    ''' <param name="orientation">用紙方向</param>
    ''' <param name="size">横幅,高さ</param>
    ''' <returns>生成された項目</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------
    Public Overridable Overloads Function Add(ByVal key As SdoPaperKeys, _
                                   ByVal text As String, _
                                   ByVal orientation As SdoPaperOrientations, _
                                   ByVal size As Size) As SdoPaper
        ' The base Add creates the entry with its display text; its orientation and size are then
        ' applied through SetSize.
        Dim result As SdoPaper = MyBase.Add(key, text)
        result.SetSize(orientation, size)

        Return result
    End Function

End Class
