Imports System

Namespace DocumentObjects

    ''' <summary>
    ''' Event data that carries a single document; Documents raises it for ItemAdded and
    ''' ActiveItemChanged with the added or newly active document.
    ''' </summary>
    <Serializable()> _
    Public Class DocumentEventArgs
        Inherits EventArgs

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------

        Public Sub New(ByVal document As Document)
            ' Stored exactly as given, Nothing included; no check is made.
            Me._document = document
        End Sub

        '----------------------------------------------------------------------------------
        '
        '----------------------------------------------------------------------------------

        Protected _document As Document = Nothing

        '----------------------------------------------------------------------------------
        ' プロパティ
        '----------------------------------------------------------------------------------

        ' ドキュメント
        Public ReadOnly Property Document() As Document
            Get
                ' Read-only, so handlers cannot swap the document that the event carries.
                Return Me._document
            End Get
        End Property

    End Class

End Namespace
