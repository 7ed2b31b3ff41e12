Imports System
Imports System.collections
Imports BaseColl = Lorvolin.BaseCollections

Namespace DocumentObjects

    ''' <summary>
    ''' ドキュメントに含まれる配列表現コレクション基本クラス（連続したキー値を連番で管理するコレクション）
    ''' </summary>
    ''' <typeparam name="TCollection"></typeparam>
    ''' <typeparam name="TItem"></typeparam>
    ''' <remarks></remarks>
    <Serializable()> _
    Public MustInherit Class DocumentCountKeyCollectionBase(Of TCollection As DocumentCountKeyCollectionBase(Of TCollection, TItem), TItem As DocumentCountKeyObjectItemBase(Of TCollection, TItem))
        Inherits Lorvolin.BaseCollections.CountKeyCollectionBase(Of TCollection, TItem)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------

        Public Sub New(ByVal document As Document)
            ' Default constructor: forwards to the two-argument overload with startKey 1, so the
            ' base collection starts its key sequence at 1.
            Me.New(document, 1)
        End Sub

        ''' <summary>
        ''' Lets a derived collection choose where the key sequence begins; the base collection
        ''' receives startKey before the document is stored.
        ''' </summary>
        Public Sub New(ByVal document As Document, ByVal startKey As Integer)
            MyBase.New(startKey)
            ' Kept only in memory, because the field is NonSerialized, so after deserialization it
            ' is Nothing until it is set again.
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
            ' Runs only while disposed is False; base disposal goes first while the document is
            ' still reachable, and then the reference is dropped.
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
                Return Me._document
            End Get
        End Property

        ' ルート
        Public ReadOnly Property Root() As Root
            Get
                ' Goes through _document, so it throws NullReferenceException once Dispose has
                ' cleared the field, and also after deserialization.
                Return Me._document.Root
            End Get
        End Property

    End Class

End Namespace
