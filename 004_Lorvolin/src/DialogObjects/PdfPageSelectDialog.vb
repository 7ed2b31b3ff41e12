' A Windows Forms dialog that shows the pages of an Aspose.Pdf document as thumbnails in a
' virtual-mode ListView and lets the user pick one. On first activation, LoadData sets
' VirtualListSize, and the ListView then asks for rows through RetrieveVirtualItem. Each row is
' built once by CreateListViewItem and cached by index; its thumbnail is written into the image
' list at the same index, and its Tag holds the Aspose Page. Selection tracking enables OK, and
' GetSelectedPage returns the Page of the tracked item. The wait cursor set on the main window in
' the constructor is cleared in this_Load, and the form size is saved through AppConfig on close.
Option Explicit On
Imports Aspose.Pdf
Imports System.IO
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D

Namespace DialogObjects
''' <summary>
''' PDFページ選択ダイアログ
''' </summary>
Public Class PdfPageSelectDialog
    Inherits Form

    ''' <summary>親のルートクラス</summary>
    Protected _root As Root = Nothing
    ''' <summary>橋渡しクラス</summary>
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>サイズ／位置を反映する前のデフォルトサイズ</summary>
    Private _saveSize As Size

    ''' <summary>
    ''' Resolution given to Aspose's PngDevice for each page render; CreateThumbnailImage then
    ''' scales the result to the image list cell size.
    ''' </summary>
    Private Const ThumbnailResolution As Integer = 30
    Private _pdfDocument As Document = Nothing
    ''' <summary>
    ''' Row items keyed by zero-based row index; entries are never removed, so each page is rendered
    ''' at most once while the dialog lives.
    ''' </summary>
    Private _cacheListItems As New Dictionary(Of Integer, ListViewItem)
    ''' <summary>
    ''' Item last reported as selected; its Tag is the Aspose Page returned by GetSelectedPage.
    ''' </summary>
    Private _selectedItem As ListViewItem = Nothing

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root">Rootオブジェクト</param>
    Public Sub New(ByVal root As Root, ByVal pdfDocument As Document)
        ' The main window keeps this cursor until this_Load resets it.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        _pdfDocument = pdfDocument

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        'テキストの設定
        'フォームコントロールの初期化はInitialize()で行う。新規作成時もこれ
        InitializeOfDialog()

        'フォームの文字列設定
        Text = _root.TextManager.GetText(TextResourceKeys.画面_PDF選択画面, 0)
        Label1.Text = _root.TextManager.GetText(TextResourceKeys.画面_PDF選択画面, 1)
        _waitMessageLabel.Text = _root.TextManager.GetText(TextResourceKeys.画面_PDF選択画面, 2)
        _cancelButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_PDF選択画面, 3)
    End Sub

#Region "Events"
    ''' <summary>
    ''' Aspose pages are 1-based, so loop index i reads page i+1; the first page that throws stops
    ''' the count, so the list only shows pages before it. With no document the size stays 0.
    ''' </summary>
    Private Sub LoadData()
        Dim pageCount As Integer = 0
        If (Not _pdfDocument Is Nothing) Then
            For i As Integer = 0 To _pdfDocument.Pages.Count - 1
                Try
                    Dim pdfPage As Page = _pdfDocument.Pages(i + 1)
                    pageCount += 1
                Catch ex As Exception
                    Exit For
                End Try
            Next
        End If

        ' Setting a non-zero size is what makes the ListView start raising RetrieveVirtualItem.
        _pagelistView.VirtualListSize = pageCount
    End Sub

    ''' <summary>
    ''' Returns Nothing when the page cannot be fetched; otherwise renders it, stores the thumbnail
    ''' at image-list slot index and returns an item pointing at that slot.
    ''' </summary>
    Private Function CreateListViewItem(ByVal index As Integer) As ListViewItem
        Dim saveCur As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Dim viewItem As ListViewItem = Nothing
        Dim pageNum As Integer = index + 1

        Dim pdfPage As Page = Nothing

        Try
            pdfPage = _pdfDocument.Pages(pageNum)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If (Not pdfPage Is Nothing) Then
            Dim ms As New MemoryStream
            Dim res As New Devices.Resolution(ThumbnailResolution)

            Dim pngDev As New Devices.PngDevice(res)

            ' The page is rendered as PNG into memory and then loaded back as a System.Drawing
            ' image.
            pngDev.Process(pdfPage, ms)
            Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
            ' サムネイル画像を作る
            Dim tmpImg As System.Drawing.Image = CreateThumbnailImage(img, _pageImageList.ImageSize.Width, _pageImageList.ImageSize.Height, pageNum.ToString + _root.TextManager.GetText(TextResourceKeys.画面_PDF選択画面, 4))
            ' The handle is created first so that each Add copies the thumbnail into the image list.
            Dim imageListHandle As IntPtr = _pageImageList.Handle
            ' 追加するリストの場所によって、場合分け
            If index >= _pageImageList.Images.Count Then
                ' ImageIndex = index needs a slot at index even when rows arrive out of order.
                ' E.g. with 2 images and index 5, this thumbnail fills slots 2 to 4 and is then
                ' added at 5, giving 6 images. Later requests for rows 2 to 4 take the Else branch
                ' and overwrite those placeholder copies.
                Try
                    For i As Integer = _pageImageList.Images.Count To index - 1
                        _pageImageList.Images.Add(tmpImg)
                    Next
                    _pageImageList.Images.Add(tmpImg)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            Else
                _pageImageList.Images.Item(index) = tmpImg
            End If
            tmpImg.Dispose()
            img.Dispose()
            ms.Dispose()

            ' ListView にサムネイル画像を表示する
            viewItem = New ListViewItem
            ' Matches the slot filled above, so row and image stay aligned.
            viewItem.ImageIndex = index
            viewItem.Tag = pdfPage
        End If

        Me.Cursor = saveCur

        Return viewItem
    End Function

    ''' <summary>
    ''' Fits the page inside w by h while keeping its aspect ratio and centring it. E.g. a 200x300
    ''' render into 100x100 gives rMin of about 0.333, nW 67 and nH 100, and the image is drawn at x
    ''' 16, y 0. The caption is drawn last, over the bottom centre.
    ''' </summary>
    Private Function CreateThumbnailImage(ByVal image As System.Drawing.Image, ByVal w As Integer, ByVal h As Integer, ByVal pageName As String) As System.Drawing.Image
        Dim bmp As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim b As New SolidBrush(SystemColors.Window)
        Dim f As New SolidBrush(SystemColors.WindowText)
        Dim textRect As System.Drawing.Rectangle
        g.Clear(SystemColors.Window)
        Dim rW As Double = CDbl(w) / CDbl(image.Width)
        Dim rH As Double = CDbl(h) / CDbl(image.Height)
        Dim rMin As Double = Math.Min(rW, rH)
        Dim nW As Integer = CInt(image.Width * rMin)
        Dim nH As Integer = CInt(image.Height * rMin)
        Dim fitRect As New System.Drawing.Rectangle((w - nW) \ 2, (h - nH) \ 2, nW, nH)
        g.DrawImage(image, fitRect)
        ' DrawRectangle covers width+1 by height+1 pixels, so shrinking by one keeps the border on
        ' the image's own edge.
        fitRect.Width -= 1
        fitRect.Height -= 1
        g.DrawRectangle(Pens.LightGray, fitRect)

        ' Measuring with wrap width nW lets a long caption wrap to the image width instead of
        ' running past it.
        Dim sz As SizeF = g.MeasureString(pageName, _pagelistView.Font, nW)
        'マスク用の四角形作成
        textRect = New System.Drawing.Rectangle((w - CInt(sz.Width) + 1) \ 2, h - CInt(sz.Height) - 1, CInt(sz.Width) + 1, CInt(sz.Height))
        ' A window-coloured box masks the page image behind the caption so the text stays
        ' readable.
        g.FillRectangle(b, textRect)
        g.DrawString(pageName, _pagelistView.Font, f, textRect)

        f.Dispose()
        b.Dispose()
        g.Dispose()

        Return bmp
    End Function

    Public Function GetSelectedPage() As Page
        Dim result As Page = Nothing

        If (Not _selectedItem Is Nothing) Then
            ' Tag was set to the Page object in CreateListViewItem.
            result = _selectedItem.Tag
        End If

        Return result
    End Function

    ''' <summary>
    ''' Activated fires each time the form gains focus; the zero-size check limits loading to the
    ''' first time, but an empty document is recounted on each activation. Refresh paints the wait
    ''' label before the blocking count.
    ''' </summary>
    Private Sub me_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        If (_pagelistView.VirtualListSize = 0) Then
            Dim saveCur As Cursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            Me.Refresh()
            LoadData()

            _waitMessageLabel.Visible = False
            Me.Cursor = saveCur
        End If
    End Sub

    ''' <summary>
    ''' Deselect events for other items leave the tracked item alone; only deselecting the tracked
    ''' item clears it.
    ''' </summary>
    Private Sub _pagelistView_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles _pagelistView.ItemSelectionChanged
        If e.IsSelected Then
            _selectedItem = e.Item
        ElseIf e.Item Is _selectedItem Then
            _selectedItem = Nothing
        End If
        _okButton.Enabled = (Not _selectedItem Is Nothing)
    End Sub

    Private Sub _pagelistView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles _pagelistView.MouseDoubleClick
        If (_okButton.Enabled = True) Then
            _okButton.PerformClick()
        End If
    End Sub

    Private Sub _pagelistView_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles _pagelistView.RetrieveVirtualItem
        ' Caching means scrolling back to a row reuses its item without rendering the page again.
        If (Not _cacheListItems.ContainsKey(e.ItemIndex)) Then
            _cacheListItems.Add(e.ItemIndex, CreateListViewItem(e.ItemIndex))
        End If

        e.Item = _cacheListItems(e.ItemIndex)
    End Sub

    ''' <summary>
    ''' フォーム初期化処理
    ''' </summary>
    Public Sub InitializeForm()
        If Me.DesignMode = False Then
            ' サイズ／位置の反映
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)

            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse                    'サイズ変更を可能としていない場合は、再生不要と判断する
               Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                ' Only resizable forms restore a saved size, matching the forms whose bounds
                ' this_FormClosed saves.
                Me.Size = _root.AppConfig.GetFormSize(Me)           'サイズの変更
                _root.AppConfig.SetFormPosInScreen(Me)              'もしもディスプレイ状況に変化があった場合のフォーム位置の復正
            End If
        End If
    End Sub

    ''' <summary>
    ''' フォームの読み込みが完了した後に発生する
    ''' </summary>
    Private Sub this_Load(sender As Object, e As EventArgs)
        If Me.DesignMode = False Then
            ' これ以上小さくはならないよう現在のサイズを保存する
            Me.MinimumSize = _saveSize

            ' Ends the wait cursor that the constructor set on the main window.
            _root.MainWindow.Cursor = Cursors.Default

        End If
    End Sub

    Private Sub this_FormClosed(sender As Object, e As FormClosedEventArgs)
        ' サイズ変更可能なフォームのサイズ／位置を記憶する
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse
           Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then

            ' Stores the final bounds so that InitializeForm can restore them the next time.
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub
#End Region

#Region "パブリック メソッド"
    ''' <summary>
    ''' ダイアログの初期化処理(コントロールの文字列初期化含む)
    ''' </summary>
    ''' <remarks>デフォルトの初期化を実行するラッパー関数</remarks>
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then Return False
        Return InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' ダイアログの初期化処理(コントロールの文字列初期化含む)
    ''' </summary>
    ''' <param name="document">初期化ドキュメント。無指定の場合NOTHING</param>
    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean
        Dim ret As Boolean = False
        If Me.DesignMode Then Return False

        If _root.MainWindow IsNot Nothing Then
            _root.BeginWaitCursor()

            ' With Nothing, the root's active document is used instead.
            _document = document                ' 橋渡しクラスの設定
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If

            ' This minimum is replaced in this_Load by the size that InitializeForm saved.
            Me.MinimumSize = Me.Size            ' それ以上小さくできないよう現在のサイズを保存する

            ret = True
        End If
        Return ret
    End Function
#End Region

End Class
End Namespace
