Imports System

Namespace DocumentObjects

    ''' <summary>
    ''' ドキュメントに含まれる配列表現コレクション基本クラス（キー値が連続しているとは限らないコレクション）
    ''' </summary>
    ''' <typeparam name="TCollection"></typeparam>
    ''' <typeparam name="TItem"></typeparam>
    ''' <remarks></remarks>
    <Serializable()>
    Public MustInherit Class DocumentDataCountKeyCollectionBase(Of
            ''' <summary>
            ''' Self-referencing constraint: TCollection must be the derived collection itself and
            ''' TItem its matching item class, so base members can work with the concrete types.
            ''' </summary>
            TCollection As DocumentDataCountKeyCollectionBase(Of TCollection, TItem),
            TItem As DocumentDataCountKeyObjectItemBase(Of TCollection, TItem))
        Inherits BaseCollections.DataCountKeyCollectionBase(Of TCollection, TItem)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------
        Public Sub New(ByVal document As Document)
            ' Unlike the sequential-key collection, no start key is passed; the base parameterless
            ' constructor decides how keys are handled.
            MyBase.New()
            ' The field is NonSerialized, so this reference is lost when the collection is
            ' deserialized.
            Me._document = document
        End Sub

        '----------------------------------------------------------------------------------
        '
        '----------------------------------------------------------------------------------
        ' ドキュメント
        <NonSerialized()>
        Protected _document As Document = Nothing

        '----------------------------------------------------------------------------------
        ' 破棄
        '----------------------------------------------------------------------------------
        ' 破棄
        Public Overrides Sub Dispose()
            ' Guarded by disposed; the base is disposed first, and then the document reference is
            ' released.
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
                ' Returns the document given to the constructor, or Nothing after Dispose or
                ' deserialization.
                Return Me._document
            End Get
        End Property

        ' ルート
        Public ReadOnly Property Root() As Root
            Get
                ' Throws NullReferenceException when _document is Nothing, as after Dispose or
                ' deserialization.
                Return Me._document.Root
            End Get
        End Property

    End Class

End Namespace
