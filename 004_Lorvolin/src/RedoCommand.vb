' Redo command bound to the page given at construction. Enabled is True only when that page
' exists, is idle in both operation and action modes, and reports that it can redo. Click replays
' the page's next change under a wait cursor and marks the page unsaved.
Imports Belnedex.DrawingObjects

Public Class RedoCommand
    Inherits CommandBase

#Region "privateメンバー"

    Private _page As Belnedex.DrawingObjects.SdoPage = Nothing

#End Region

#Region "コンストラクタ"
    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)

    End Sub
    Public Sub New(ByVal root As Root, ByVal page As Belnedex.DrawingObjects.SdoPage, ByVal image As Image)
        MyBase.New(root, image)
        _page = page
    End Sub
#End Region

#Region "Textプロパティ"
    Public Overrides ReadOnly Property Text() As String
        Get
            Return _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 229)
        End Get
    End Property
#End Region

#Region "Enabledプロパティ"
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim result As Boolean = False

            Dim page As Belnedex.DrawingObjects.SdoPage = _page
            ' The cases are tested in order, so the null check guards the member reads after it.
            ' The busy-mode cases leave result False without asking CanRedo.
            Select Case True
                Case page Is Nothing
                Case page.OperationMode <> SdoOperationModes.None

                Case page.ActionMode <> SdoActionModes.None

                Case Else
                    result = page.CanRedo()

            End Select

            Return result
        End Get
    End Property
#End Region

#Region "Click"
    ''' <summary>
    ''' Click needs a non-null _page, which only the three-argument constructor supplies. Clearing
    ''' Saved makes the page count as modified after the redo.
    ''' </summary>
    Public Overrides Sub Click()
        Root.BeginWaitCursor()

        _page.Redo()
        _page.Saved = False

        Root.EndWaitCursor()
    End Sub
#End Region


End Class
