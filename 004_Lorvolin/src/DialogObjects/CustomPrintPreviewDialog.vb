' Shows a print preview for one of several print documents, letting the user pick the document,
' the page and the zoom level through toolbar combo boxes. Callers build the dialog with the root
' object, then register documents with AddPrintDocument. Each registration stores the document
' under its position in a sorted list and adds its text to the document combo box, so list key and
' combo index stay equal. Picking a document resets it and hands its underlying PrintDocument to
' the preview control. A RefreshPageCount event from any registered document rebuilds the page
' combo box, and window bounds are read from and saved to the application configuration.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PrintObjects

Namespace DialogObjects
Friend Class CustomPrintPreviewDialog

    ''' <summary>
    ''' Entry of the zoom combo box. ToString returns Text so the combo box shows the label, and
    ''' Value holds the percentage, or -1 for automatic fit.
    ''' </summary>
    Private Structure ZoomItem
        Public Text As String
        Public Value As Integer
        Public Sub New(ByVal textArg As String, ByVal valueArg As Integer)
            Me.Text = textArg
            Me.Value = valueArg
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Text
        End Function
    End Structure

    ''' <summary>
    ''' The declaration order gives the underlying values 0 to 6. Because the zoom list is sorted by
    ''' this key, the combo box lists 500% first and the automatic fit entry last.
    ''' </summary>
    Private Enum ZoomIndexKeys
        zoom500
        zoom300
        zoom200
        zoom150
        zoom100
        zoom50
        zoomAll
    End Enum

    Protected _root As Root = Nothing
    Protected _document As Document = Nothing
    ''' <summary>
    ''' Designer size captured in InitializeForm before the saved size replaces it, and later
    ''' applied as the minimum size in this_Load.
    ''' </summary>
    Private _saveSize As New Size

    ''' <summary>
    ''' Keys are 0, 1, 2… in registration order and match the indices of printItemToolStripComboBox.
    ''' </summary>
    Private _printDocuments As SortedList(Of Integer, PrintDocumentBase) = Nothing
    Private _zoomItems As SortedList(Of ZoomIndexKeys, ZoomItem) = Nothing

    Public Sub New(ByVal root As Root)

        ' The wait cursor stays on the main window until this_Load sets it back to the default.
        root.MainWindow.Cursor = Cursors.WaitCursor
        Me._root = root
        Me._document = root.ActiveDocument

        AddHandler Me.Load, AddressOf Me.this_Load
        AddHandler Me.FormClosed, AddressOf Me.this_FormClosed

        InitializeComponent()

        ' Runs after InitializeComponent so the designer size is still in place when
        ' InitializeForm saves it.
        Me.InitializeForm()
        Me._root.TextManager.InitializeWindow(Me)

        Me._printDocuments = New SortedList(Of Integer, PrintDocumentBase)
        Me.printItemToolStripComboBox.Items.Clear()

        Me._zoomItems = New SortedList(Of ZoomIndexKeys, ZoomItem)
        Dim zoomItem As New ZoomItem
        Dim zoomValue As Integer = 0
        ' Only indices 0 to 5 get percentages here; index 6 (zoomAll) is added separately below
        ' with the value -1.
        For index As Integer = 0 To 5
            Dim key As ZoomIndexKeys = CType(index, ZoomIndexKeys)
            Select Case key
                Case ZoomIndexKeys.zoom500
                    zoomValue = 500
                Case ZoomIndexKeys.zoom300
                    zoomValue = 300
                Case ZoomIndexKeys.zoom200
                    zoomValue = 200
                Case ZoomIndexKeys.zoom150
                    zoomValue = 150
                Case ZoomIndexKeys.zoom100
                    zoomValue = 100
                Case ZoomIndexKeys.zoom50
                    zoomValue = 50
            End Select
            ' For example, zoom150 gives the item "150%" with Value 150.
            zoomItem = New ZoomItem(CStr(zoomValue) & "%", zoomValue)
            Me._zoomItems.Add(key, zoomItem)
        Next
        zoomItem = New ZoomItem(Me._root.TextManager.GetText(TextResourceKeys.画面_印刷プレビュー, TestResourceOffsetKeys.ComboBox), -1)
        Me._zoomItems.Add(ZoomIndexKeys.zoomAll, zoomItem)

        Me.zoomToolStripComboBox.Items.Clear()
        For Each zoomItem In Me._zoomItems.Values
            Me.zoomToolStripComboBox.Items.Add(zoomItem)
        Next
        ' The dialog opens in automatic fit mode, because selecting this item sets AutoZoom in the
        ' zoom handler.
        Me.zoomToolStripComboBox.SelectedItem = Me._zoomItems(ZoomIndexKeys.zoomAll)

        root.SetHelpTopic(Me, HelpPageKeys.印刷_印刷プレビュー)

    End Sub

    ''' <summary>
    ''' Replaces the page combo box with a new instance rather than clearing it, and puts it back at
    ''' its old toolbar position. Items are the 1-based page numbers, while their indices are the
    ''' 0-based start pages.
    ''' </summary>
    Private Sub On_PrintDocumentPageRefresh(ByVal pageCount As Integer)

        RemoveHandler Me.pageToolStripComboBox.SelectedIndexChanged, AddressOf Me.pageToolStripComboBox_SelectedIndexChanged
        Me.ToolStrip1.Items.Remove(Me.pageToolStripComboBox)
        Me.pageToolStripComboBox.Dispose()
        Me.pageToolStripComboBox = Nothing

        Me.pageToolStripComboBox = New Windows.Forms.ToolStripComboBox
        Me.pageToolStripComboBox.Width = 75
        Me.pageToolStripComboBox.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.pageToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList

        AddHandler Me.pageToolStripComboBox.SelectedIndexChanged, AddressOf Me.pageToolStripComboBox_SelectedIndexChanged

        ' Inserting at the index of the previous button places the combo box just before that
        ' button.
        Me.ToolStrip1.Items.Insert(Me.ToolStrip1.Items.IndexOf(Me.previousToolStripButton), Me.pageToolStripComboBox)

        ' With three pages the items are "1", "2" and "3". Selecting index 0 raises the selection
        ' event, so the preview jumps to the first page.
        If pageCount > 0 Then
            For pageNum As Integer = 1 To pageCount
                pageToolStripComboBox.Items.Add(pageNum.ToString)
            Next
            pageToolStripComboBox.SelectedIndex = 0
        End If
        ' With zero pages the index stays -1, so -1 > 0 and -1 < -1 are both false and both arrow
        ' buttons are disabled.
        Me.RefreshPageButtonState()

    End Sub

    Public Sub AddPrintDocument(ByVal printDocument As PrintDocumentBase)
        ' Using Count as the key keeps the keys contiguous and equal to the combo box index of the
        ' text added below. Adding documents any other way would break that alignment.
        Me._printDocuments.Add(Me._printDocuments.Count, printDocument)
        AddHandler printDocument.RefreshPageCount, AddressOf Me.On_PrintDocumentPageRefresh
        Me.printItemToolStripComboBox.Items.Add(printDocument.ToString)
    End Sub

    ''' <summary>
    ''' Returns the live list, so changes made by callers affect the lookups in the selection
    ''' handler.
    ''' </summary>
    Public ReadOnly Property PrintDocuments() As SortedList(Of Integer, PrintDocumentBase)
        Get
            Return Me._printDocuments
        End Get
    End Property

    Public Property PrintDocument() As System.Drawing.Printing.PrintDocument
        Get
            Return Me.printPreview.Document
        End Get
        Set(ByVal value As System.Drawing.Printing.PrintDocument)
            Me.printPreview.Document = value
        End Set
    End Property

    Private Sub printItemToolStripComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles printItemToolStripComboBox.SelectedIndexChanged
        Dim selectedItem As Object = Me.printItemToolStripComboBox.SelectedItem
        Dim printDocument As PrintDocumentBase = Nothing
        ' A SelectedIndex of -1 (nothing selected) is not a key, so the preview is cleared
        ' instead.
        If Me._printDocuments.ContainsKey(Me.printItemToolStripComboBox.SelectedIndex) Then
            printDocument = Me._printDocuments(Me.printItemToolStripComboBox.SelectedIndex)
        Else
            printDocument = Nothing
        End If
        ' Old page numbers are removed first, so they never show for the newly chosen document.
        Me.pageToolStripComboBox.Items.Clear()
        If printDocument IsNot Nothing Then

            ' Each known type is cast before Reset is called, so a Reset declared on that type
            ' itself is the one used. Any other type uses the Reset of PrintDocumentBase.
            If TypeOf printDocument Is PrintSystemDiagram Then
                DirectCast(printDocument, PrintSystemDiagram).Reset()
            ElseIf TypeOf printDocument Is PrintCalculationTable Then
                DirectCast(printDocument, PrintCalculationTable).Reset()
            ElseIf TypeOf printDocument Is PrintControllerTable Then
                DirectCast(printDocument, PrintControllerTable).Reset()
            ElseIf TypeOf printDocument Is PrintTotalTable Then
                DirectCast(printDocument, PrintTotalTable).Reset()
            ElseIf TypeOf printDocument Is PrintTotalTableDetails Then
                DirectCast(printDocument, PrintTotalTableDetails).Reset()
            ElseIf TypeOf printDocument Is PrintEquipmentList Then
                DirectCast(printDocument, PrintEquipmentList).Reset()
            ElseIf TypeOf printDocument Is PrintCentralizedControlEquipmentDialog Then
                DirectCast(printDocument, PrintCentralizedControlEquipmentDialog).Reset()
            ElseIf TypeOf printDocument Is PrintCaptureModeSystemDiagram Then
                DirectCast(printDocument, PrintCaptureModeSystemDiagram).Reset()
            Else
                printDocument.Reset()
            End If

            printDocument.ResetPageCount()
            Me.printPreview.Document = printDocument.PrintDocument


        Else
            Me.printPreview.Document = Nothing
        End If
        ' Makes the preview control rebuild its pages for the newly assigned document, or show
        ' nothing when the document is Nothing.
        Me.printPreview.InvalidatePreview()
        Me.RefreshPageButtonState()

    End Sub

    Private Sub zoomToolStripComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zoomToolStripComboBox.SelectedIndexChanged
        If (zoomToolStripComboBox.SelectedItem IsNot Nothing) Then
            Dim zoomItem As ZoomItem = DirectCast(zoomToolStripComboBox.SelectedItem, ZoomItem)
            ' A Value of -1 marks the automatic fit entry; any other value is a fixed percentage.
            If (zoomItem.Value = -1) Then
                Me.printPreview.AutoZoom = True
            Else
                Me.printPreview.AutoZoom = False
                ' Both operands are Integer but "/" yields a Double, so 150 becomes a scale of 1.5
                ' and 50 becomes 0.5.
                Me.printPreview.Zoom = zoomItem.Value / 100
            End If
        End If
    End Sub

    Private Sub closeToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closeToolStripButton.Click
        Me.Close()
    End Sub

    Private Sub CustomPrintPreviewDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me._root.AppConfig.SetFormBounds(Me)
    End Sub

    Private Sub pageToolStripComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pageToolStripComboBox.SelectedIndexChanged
        ' Page "3" sits at index 2, which is StartPage 2, the third page.
        Me.printPreview.StartPage = Me.pageToolStripComboBox.SelectedIndex
        Me.RefreshPageButtonState()
    End Sub

    Private Sub RefreshPageButtonState()
        ' The previous button needs a page before the current one, and the next button needs a
        ' page after it.
        Me.previousToolStripButton.Enabled = (Me.pageToolStripComboBox.SelectedIndex > 0)
        Me.nextToolStripButton.Enabled = (Me.pageToolStripComboBox.SelectedIndex < Me.pageToolStripComboBox.Items.Count - 1)
    End Sub

    Private Sub previousToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles previousToolStripButton.Click
        ' Changing SelectedIndex raises the page combo box event, which moves the preview and
        ' refreshes the buttons.
        If (Me.pageToolStripComboBox.SelectedIndex > 0) Then
            Me.pageToolStripComboBox.SelectedIndex -= 1
        End If
    End Sub

    Private Sub nextToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles nextToolStripButton.Click
        If (Me.pageToolStripComboBox.SelectedIndex < Me.pageToolStripComboBox.Items.Count - 1) Then
            Me.pageToolStripComboBox.SelectedIndex += 1
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved size and location, then lets AppConfig adjust the position within the
    ''' screen.
    ''' </summary>
    Private Sub CustomPrintPreviewDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Size = Me._root.AppConfig.GetFormSize(Me)
        Me.Location = Me._root.AppConfig.GetFormLocation(Me)
        Me._root.AppConfig.SetFormPosInScreen(Me)
    End Sub

    Private Sub printItemToolStripComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles printItemToolStripComboBox.Click

    End Sub

    ''' <summary>
    ''' Focus is taken on mouse entry so that wheel events reach the preview control and drive the
    ''' zoom below.
    ''' </summary>
    Private Sub printPreview_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles printPreview.MouseEnter
        Me.printPreview.Focus()
    End Sub

    Private Sub printPreview_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles printPreview.MouseWheel
        ' Wheel up moves toward the top of the list (larger zoom, e.g. from 100% to 150%). Wheel
        ' down moves toward 50% and then to automatic fit; both ends are clamped.
        If e.Delta > 0 Then
            If Me.zoomToolStripComboBox.SelectedIndex > 0 Then
                Me.zoomToolStripComboBox.SelectedIndex -= 1
            End If
        ElseIf e.Delta < 0 Then
            If Me.zoomToolStripComboBox.SelectedIndex < Me.zoomToolStripComboBox.Items.Count - 1 Then
                Me.zoomToolStripComboBox.SelectedIndex += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' 初期化処理 （フォーム生成時に自動で実行）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForm()
        ' Skipped in the designer, where _root is not available.
        If Me.DesignMode = False Then

            '最小サイズの保存
            Me._saveSize = New Size(Me.Size.Width, Me.Size.Height)

            'フォームサイズの再設定
            If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                ' Only resizable forms take the saved size; fixed-border forms keep their designer
                ' size.
                Me.Size = Me._root.AppConfig.GetFormSize(Me)
                Me._root.AppConfig.SetFormPosInScreen(Me)
            End If

        End If
    End Sub

    ''' <summary>
    ''' このフォームのLoadイベント時の宣言スタイル
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The minimum size set here is the designer size saved in InitializeForm, so the user
        ' cannot shrink the form below its designed layout.
        If Me.DesignMode = False Then

            '最小サイズをセットする
            Me.MinimumSize = Me._saveSize

            Me._root.MainWindow.Cursor = Cursors.Default

        End If

    End Sub

    ''' <summary>
    ''' フォームの利用終了時に、フォーム位置サイズをxmlに保存
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' Bounds are saved only for resizable forms, matching the condition used when the size is
        ' restored in InitializeForm.
        If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then

            'フォームサイズの保存
            Me._root.AppConfig.SetFormBounds(Me)

        End If

    End Sub

    ''' <summary>
    ''' ダイアログ用初期化処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog() As Boolean

        ' In design mode nothing is returned explicitly, so the function yields False.
        If Me.DesignMode = False Then
            Return Me.InitializeOfDialog(Nothing)
        End If

    End Function

    ''' <summary>
    ''' ダイアログ用初期化処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean

        If Me.DesignMode = False Then

            Dim success As Boolean = False

            ' Without a main window nothing is initialised and the result stays False.
            If Me._root.MainWindow IsNot Nothing Then

                Me._root.BeginWaitCursor()
                Me._document = document
                ' A Nothing argument falls back to the root's active document.
                If (Me._document Is Nothing) Then
                    Me._document = Me._root.ActiveDocument
                End If

                'サイズ変更ができる場合、最小サイズをセットする
                Me.MinimumSize = Me.Size
                success = True
            End If

            Return success
        End If

    End Function

End Class
End Namespace
