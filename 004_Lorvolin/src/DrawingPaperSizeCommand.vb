' Provides the command that opens the drawing paper size dialog and builds a caption describing
' paper, orientation and scale. ButtonText reads these values from the command's page when one was
' given. Otherwise it reads the application's configured defaults and looks up the paper name in a
' lazily created paper collection. Enabled requires a page that is idle in both operation mode and
' action mode. Click passes that page to ShowDrawingPaperSizeDialog as a one-element array, then
' zooms to fit and marks the page unsaved if the dialog returned OK.
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports C1.C1Excel

Public Class DrawingPaperSizeCommand

    Inherits CommandBase

#Region "privateメンバ変数宣言"

    ''' <summary>
    ''' Created on the first caption request made without a page. DisposeDocumentResource drops it,
    ''' so the next request builds a fresh one.
    ''' </summary>
    Private _papers As Belnedex.DrawingObjects.SdoPaperCollection = Nothing

#End Region

#Region "Protectedメンバ変数宣言"

    ''' <summary>
    ''' Page the command acts on. It is Nothing when the two-argument constructor is used, which
    ''' keeps Enabled False.
    ''' </summary>
    Protected _page As Belnedex.DrawingObjects.SdoPage = Nothing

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

#Region "DisposeDocumentResource"

    Public Overrides Sub DisposeDocumentResource()
        _papers = Nothing
    End Sub
#End Region

#Region "Textプロパティ"

    Public Overrides ReadOnly Property Text() As String
        Get
            Return _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定)
        End Get
    End Property
#End Region

#Region "ButtonTextプロパティ"
    Public Overrides ReadOnly Property ButtonText() As String
        Get
            Dim result As String = _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定) & " : "


            Dim page As Belnedex.DrawingObjects.SdoPage = _page

            If page Is Nothing = True Then

                ' Without a page, the caption comes from the configured defaults. For example,
                ' scale 50 ends the caption with " 1/50".
                Dim drawingPaperSizeDatas As AppConfig.DrawingPaperSizeDatas = _root.AppConfig.GetDrawingPaperSizeDatas()
                If _papers Is Nothing = True Then
                    _papers = New Belnedex.DrawingObjects.SdoPaperCollection
                End If
                result = result & _papers(drawingPaperSizeDatas.PaperKey).Text

                ' The Original paper key gets no orientation text. Every other key appends the
                ' landscape entry (17) or the portrait entry (16).
                If drawingPaperSizeDatas.PaperKey = Belnedex.DrawingObjects.SdoPaperKeys.Original Then
                Else
                    If drawingPaperSizeDatas.PaperOrientation = Belnedex.DrawingObjects.SdoPaperOrientations.Landscape Then
                        '横
                        result = result & _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 17)
                    Else
                        '縦
                        result = result & _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 16)
                    End If

                End If

                result = result & " 1/" & drawingPaperSizeDatas.PaperScale.ToString()

            Else
                ' With a page, the caption has the same shape, built from the page's own paper,
                ' orientation and scale.
                result = result & page.Paper.Text

                If page.Paper.Key = Belnedex.DrawingObjects.SdoPaperKeys.Original Then
                Else
                    If page.PaperOrientation = Belnedex.DrawingObjects.SdoPaperOrientations.Landscape Then
                        '横
                        result = result & _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 17)
                    Else
                        '縦
                        result = result & _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 16)
                    End If
                End If

                result = result & " 1/" & page.PaperScale.ToString()
            End If

            Return result
        End Get
    End Property
#End Region

#Region "Enabledプロパティ"
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim result As Boolean = False

            ' Select Case True takes the first case that is true, in order, so the null check runs
            ' before any member of _page is read. The two mode cases leave result False whenever
            ' the page is busy.
            Select Case True
                'アクティブなページがない
                Case _page Is Nothing
                Case _page.OperationMode <> Belnedex.DrawingObjects.SdoOperationModes.None

                Case _page.ActionMode <> Belnedex.DrawingObjects.SdoActionModes.None

                Case Else
                    result = True
            End Select

            Return result
        End Get
    End Property
#End Region


#Region "Execute"
    Public Overrides Sub Click()
        Dim targetPages() As Belnedex.DrawingObjects.SdoPage = {_page}
        Dim document = _root.ActiveDocument
        ' Scale editing is turned on and the fixed button is hidden for this single-page call.
        Dim result As DialogResult = ShowDrawingPaperSizeDialog(targetPages, True, False)
        If result = System.Windows.Forms.DialogResult.OK Then
            '再描画
            _page.ZoomAll()
            _page.Saved = False
        End If

    End Sub

#End Region

    Public Function ShowDrawingPaperSizeDialog(ByVal pages() As Belnedex.DrawingObjects.SdoPage, ByVal isEditScale As Boolean, ByVal isVisibleFixedButton As Boolean) As System.Windows.Forms.DialogResult
        Dim result As DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' A null or empty array returns Cancel without showing the dialog.
        If pages Is Nothing = False AndAlso pages.Length <> 0 Then

            ' The dialog is initialised from the first page only, even when several pages are
            ' passed.
            Dim paperSizeDialog As DialogObjects.DrawingPaperSizeDialog = New DialogObjects.DrawingPaperSizeDialog(_root, pages(0), isEditScale, isVisibleFixedButton)
            result = paperSizeDialog.ShowDialog()

            If result = System.Windows.Forms.DialogResult.OK Then
                ' On OK, the same dialog settings are written into every page in the array.
                For Each p As Belnedex.DrawingObjects.SdoPage In pages
                    paperSizeDialog.SaveProperties(p)
                Next
            End If
            ' The modal dialog is disposed explicitly, because ShowDialog does not dispose the
            ' form when it closes.
            paperSizeDialog.Dispose()
        End If

        Return result
    End Function


End Class
