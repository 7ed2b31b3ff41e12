Imports Lorvolin.BaseCollections

Namespace DocumentObjects
    ''' <summary>
    ''' One entry of an error list: a type key, a message, two supplementary texts, a level and an
    ''' optional related object, plus the tubing system taken from its owner collection.
    ''' </summary>
    Public Class ErrorListItem
        Inherits DocumentDataCountKeyObjectItemBase(Of ErrorListItems, ErrorListItem)
        ''' <summary>
        ''' obj is stored only when it is given; otherwise _relatedObject keeps its initial Nothing.
        ''' ErrorListItems.Add sets RelatedObject afterwards in any case.
        ''' </summary>
        Sub New(ByVal ownerCollection As ErrorListItems, ByVal key As Integer, Optional obj As Object = Nothing)
            MyBase.New(ownerCollection, key)
            If obj IsNot Nothing Then
                _relatedObject = obj
            End If
            ' Both supplementary texts start as empty strings, which matches their field
            ' initializers.
            Me._subMessage = ""
            Me._subMessage2 = ""
        End Sub


        ''' <summary>
        ''' Has no initializer, so a new item holds the enum's zero value until ErrorListItems.Add
        ''' assigns the type.
        ''' </summary>
        Private _errorTypeKey As ErrorListTypeKeys
        ''' <summary>ErrorListTypeKeys</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ErrorTypeKey() As ErrorListTypeKeys
            Get
                Return Me._errorTypeKey
            End Get
            Set(ByVal value As ErrorListTypeKeys)
                Me._errorTypeKey = value
            End Set
        End Property

        Private _errorMessage As String = ""
        ''' <summary>エラー発生メッセージ</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ErrorMessage() As String
            Get
                Return Me._errorMessage
            End Get
            Set(ByVal value As String)
                Me._errorMessage = value
            End Set
        End Property

        Private _subMessage As String = ""
        ''' <summary>補足情報</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SubMessage() As String
            Get
                Return Me._subMessage
            End Get
            Set(ByVal value As String)
                Me._subMessage = value
            End Set
        End Property
        Private _subMessage2 As String = ""
        ''' <summary>補足情報2</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SubMessage2() As String
            Get
                Return Me._subMessage2
            End Get
            Set(ByVal value As String)
                Me._subMessage2 = value
            End Set
        End Property

        ''' <summary>
        ''' Like the type key, this starts at the enum's zero value; ErrorListItems.Add defaults it
        ''' to Exclamation.
        ''' </summary>
        Private _errorLevel As ErrorLevelKeys
        ''' <summary>Level</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ErrorLevel() As ErrorLevelKeys
            Get
                Return Me._errorLevel
            End Get
            Set(ByVal value As ErrorLevelKeys)
                Me._errorLevel = value
            End Set
        End Property


        ''' <summary>
        ''' Untyped link to whatever object the error concerns; nothing here checks its type.
        ''' </summary>
        Private _relatedObject As Object = Nothing
        ''' <summary></summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RelatedObject As Object
            Get
                Return Me._relatedObject
            End Get
            Set(ByVal value As Object)
                Me._relatedObject = value
            End Set
        End Property

        ''' <summary>この部位が設置されている系統</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TubingSystem As TubingSystem
            Get
                ' Returns Nothing for an item with no owner collection instead of throwing.
                If Me._ownerCollection IsNot Nothing Then
                    Return Me._ownerCollection.TubingSystem
                End If
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
