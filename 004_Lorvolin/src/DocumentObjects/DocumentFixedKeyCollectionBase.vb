Imports System
Imports System.collections
Imports BaseColl = Lorvolin.BaseCollections

Namespace DocumentObjects

    ''' <summary>
    ''' ドキュメントに含まれる連想表現コレクション基本クラス（キー値を直接指定するコレクション）
    ''' </summary>
    ''' <typeparam name="TCollection"></typeparam>
    ''' <typeparam name="TKey"></typeparam>
    ''' <typeparam name="TItem"></typeparam>
    ''' <remarks></remarks>
    <Serializable()> _
    Friend MustInherit Class DocumentFixedKeyCollectionBase(Of TCollection As DocumentFixedKeyCollectionBase(Of TCollection, TKey, TItem), TKey As Structure, TItem As BaseCollections.FixedKeyObjectItemBase(Of TCollection, TKey, TItem))
        Inherits BaseCollections.FixedKeyCollectionBase(Of TCollection, TKey, TItem)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------

        Public Sub New(ByVal document As Document)
            ' TKey is a value type supplied directly by the caller, so the base is built with no
            ' start key; the document is stored after base construction.
            MyBase.New()
            ' The field is NonSerialized, so a deserialized collection has no document until one
            ' is assigned again.
            Me._document = document
        End Sub

        '----------------------------------------------------------------------------------
        '
        '----------------------------------------------------------------------------------

        ' ドキュメント
        <NonSerialized()> _
        Protected _document As Document = Nothing

        '----------------------------------------------------------------------------------
        ' 破棄
        '----------------------------------------------------------------------------------

        ' 破棄
        Public Overrides Sub Dispose()
            ' Skipped once disposed is True; base disposal runs first, and then the document
            ' reference is cleared.
            If disposed = False Then
                MyBase.Dispose()
                Me._document = Nothing
            End If
        End Sub

        '----------------------------------------------------------------------------------
        ' プロパティ
        '----------------------------------------------------------------------------------

        ' ドキュメント
        Public ReadOnly Property Document() As Document
            Get
                ' Returns Nothing after Dispose or after deserialization.
                Return Me._document
            End Get
        End Property

        ' ルート
        Public ReadOnly Property Root() As Root
            Get
                ' Dereferences _document directly, so it throws NullReferenceException whenever
                ' Document would return Nothing.
                Return Me._document.Root
            End Get
        End Property

    End Class

End Namespace
