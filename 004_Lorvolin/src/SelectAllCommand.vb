Imports Belnedex.DrawingObjects

''' <summary>
''' Selects every shape on the active page.
''' </summary>
Public Class SelectAllCommand
    Inherits CommandBase

#Region "コンストラクタ"
    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)

    End Sub
#End Region

#Region "Textプロパティ"
    Public Overrides ReadOnly Property Text() As String
        Get
            ' Caption shown for the command, meaning "Select All".
            Return "すべて選択"
        End Get
    End Property
#End Region

#Region "Enabledプロパティ"
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim result As Boolean = False

            If result = False Then
                ' True only when a page is active, its picture box has focus, it holds at least
                ' one shape, and no operation or action mode is in progress; an empty page keeps
                ' the command disabled.
                Dim page As Belnedex.DrawingObjects.SdoPage = _root.ActiveSdoPage
                'ドキュメントがある
                If page Is Nothing = False AndAlso page.WindowPictureBoxFocus = True AndAlso page.Shapes.Count > 0 AndAlso page.OperationMode = SdoOperationModes.None AndAlso page.ActionMode = SdoActionModes.None Then
                    result = True
                End If
            End If


            Return result
        End Get
    End Property
#End Region

#Region "Execute"
    Public Overrides Sub Click()
        ' Click repeats none of the Enabled checks, so it must only be invoked while an active
        ' page exists.
        Root.ActiveSdoPage.SelectAll()

    End Sub

#End Region
End Class
