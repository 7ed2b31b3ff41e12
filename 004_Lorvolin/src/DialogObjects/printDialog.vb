' Windows Forms dialog that lets the user choose parts of the active document and send them to a
' printer, a print preview or a PDF file, or write an Excel workbook, while moving page, date and
' diagram display settings between the form, the document's PrintSetting and the application
' config. The constructor fills the printer, paper and date lists, matches the document's
' system-diagram print items to its tubing systems and restores saved control values, with
' _nowLoading holding back the paper-size handler. Load then writes those values back to the
' document and builds the print tree. In that tree a Nothing Tag marks a group whose children hold
' SystemDiaglamPrintItem, PrintCaptureModeSystemDiagram or CentralizedControllerNode objects, and
' any other Tag is a PrintDocumentBase. OnPrintButton_Click walks the tree in order, sets up each
' checked object through InitPrintItem, either queues it for preview or prints it at once, and
' then rebuilds the tree so the next run gets new print objects.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.DocumentPropertys
Imports Lorvolin.Utilitys
Imports System.Drawing.Printing
Imports C1.C1Pdf
Imports Lorvolin.PrintObjects

Namespace DialogObjects
Public Class printDialog

    ''' <summary>
    ''' Application root that gives access to the main window, text resources, config and object
    ''' creator; every method goes through it.
    ''' </summary>
    Protected _root As Root = Nothing
    ''' <summary>
    ''' Document whose PrintSetting and SystemDiagramPrintItems are read and written. It starts as
    ''' ActiveDocument and InitializeOfDialog can replace it, but several methods read
    ''' _root.ActiveDocument directly, so the two agree only while _document is the active document.
    ''' </summary>
    Protected _document As Document = Nothing
    ''' <summary>
    ''' Form size as laid out in the designer, captured by InitializeForm before any saved size is
    ''' applied; this_Load turns it into MinimumSize so the dialog cannot shrink below its designed
    ''' layout.
    ''' </summary>
    Private _saveSize As Size = Nothing
    ''' <summary>
    ''' Display text for each date class. A SortedList enumerates Values in key order, so the combo
    ''' box items follow the enum order, and ReadPrintSetting, WritePrintSetting and
    ''' dateClassComboBox_SelectedIndexChanged convert directly between combo index and
    ''' DateClassKeys value on that basis.
    ''' </summary>
    Private _dateClassList As SortedList(Of DateClassKeys, String) = Nothing

    ''' <summary>
    ''' True only while the constructor fills the controls, so that selecting a paper size there
    ''' does not trigger WritePrintSetting and ReadPrintItem before the form is ready.
    ''' </summary>
    Private _nowLoading As Boolean = False
    Private _firstActivate As Boolean = False

    Public Sub New(ByVal root As Root)

        ' The main window shows a wait cursor during the slow setup below; this_Load sets it back
        ' to the default.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument

        ' Load is also handled by printDialog_Load through its Handles clause, and FormClosed by
        ' printDialog_FormClosed, so both handlers run for each event.
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        ' この呼び出しは、Windowsフォーム デザイナで必要です。
        Me.InitializeComponent()
        ' InitializeComponent() コールの後で初期化を追加します。

        Me._root.TextManager.InitializeWindow(Me)
        ' Runs after InitializeComponent so that _saveSize records the designer size before lines
        ' below apply the saved size from AppConfig.
        Me.InitializeForm()

        ' Set only at this point because the printer and paper selections below raise
        ' SelectedIndexChanged events; the paper-size handler checks this flag.
        Me._nowLoading = True

        Size = _root.AppConfig.GetFormSize(Me)
        Location = _root.AppConfig.GetFormLocation(Me)
        'フォームのマルチディスプレイの設定保存を戻す。
        _root.AppConfig.SetFormPosInScreen(Me)

        ' A new PrintDocument is bound to the system default printer, so its PrinterName
        ' identifies the default and its PaperSizes are the default printer's sizes.
        Dim tempPrintDocument As New System.Drawing.Printing.PrintDocument()
        Dim printerName As String = ""
        For Each printerName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            ' Any printer whose name contains "PDF" (case-sensitive) is left out of the list.
            ' Selecting an entry raises printerComboBox_SelectedIndexChanged, which recomputes
            ' whether colour can be chosen.
            If printerName.IndexOf("PDF") = -1 Then
                Me.printerComboBox.Items.Add(printerName)
                If printerName = tempPrintDocument.PrinterSettings.PrinterName Then
                    Me.printerComboBox.SelectedIndex = Me.printerComboBox.Items.Count - 1
                End If
            End If
        Next
        ' Falls back to the first listed printer when the default was filtered out or not found;
        ' with no printers at all the combo stays empty and has no selection.
        If Me.printerComboBox.SelectedIndex < 0 And Me.printerComboBox.Items.Count > 0 Then
            Me.printerComboBox.SelectedIndex = 0
        End If

        ' Keys are added out of display order, but the SortedList reorders them by key, so the
        ' order of these calls does not affect the combo box order.
        Me._dateClassList = New SortedList(Of DateClassKeys, String)
        Me._dateClassList.Add(DateClassKeys.None, Me._root.TextManager.GetText(TextResourceKeys.画面_印刷, _
                              TestResourceOffsetKeys.ComboBox, 2))
        Me._dateClassList.Add(DateClassKeys.System, Me._root.TextManager.GetText(TextResourceKeys.画面_印刷, _
                              TestResourceOffsetKeys.ComboBox, 0))
        Me._dateClassList.Add(DateClassKeys.Input, Me._root.TextManager.GetText(TextResourceKeys.画面_印刷, _
                              TestResourceOffsetKeys.ComboBox, 1))

        Dim dateClassName As String = ""
        For Each dateClassName In Me._dateClassList.Values
            Me.dateClassComboBox.Items.Add(dateClassName)
        Next

        ' Image index 0 is used for top-level print documents and index 1 for group nodes and
        ' their children, as assigned in ReadPrintItem and ReadExcelOutputItem.
        Me.printItemImageList.Images.Add(Lorvolin.Properties.Resources.Document_H_Text)
        Me.printItemImageList.Images.Add(Lorvolin.Properties.Resources.Document_H_Line)
        Me.printItemTreeView.ImageList = printItemImageList

        Dim paperSise As PaperSize = Nothing
        ' Only A3, A4, B4 and B5 from the default printer are offered, whichever printer the user
        ' later picks. A4 is preselected when present; if no A4 exists, nothing is selected until
        ' the restored settings or the user choose a size.
        For Each paperSise In tempPrintDocument.PrinterSettings.PaperSizes
            ' Mono reports a CUPS printer's A3 and A4 as Custom sizes: their names give the kind.
            If paperSise.Kind = PaperKind.Custom AndAlso [Enum].IsDefined(GetType(PaperKind), paperSise.PaperName) Then paperSise.RawKind = CInt([Enum].Parse(GetType(PaperKind), paperSise.PaperName))
            Select Case paperSise.Kind
                Case PaperKind.A3, PaperKind.A4, PaperKind.B4, PaperKind.B5
                    Me.paperSizeComboBox.Items.Add(paperSise)
                    If paperSise.Kind = PaperKind.A4 Then
                        Me.paperSizeComboBox.SelectedIndex = Me.paperSizeComboBox.Items.Count - 1
                    End If
            End Select
        Next

        ' With no stored items the list is built from scratch; otherwise existing items are kept
        ' and only matched against the current tubing systems.
        If Me._document.SystemDiagramPrintItems.Count = 0 Then
            Me.InitializeSystemDiagramPrintItems()
        Else
            Dim ts As TubingSystem = Nothing
            ' For each tubing system, every print item whose details reference it has its
            ' BlockCount raised to the system's current extent. Exit For leaves only the detail
            ' loop, so the search continues through the remaining print items. A system that no
            ' item references gets new items of its own.
            For Each ts In Me._document.TubingSystems
                Dim existsTS As Boolean = False
                Dim spi As SystemDiaglamPrintItem = Nothing
                For Each spi In Me._document.SystemDiagramPrintItems
                    Dim pid As PrintItemDetail = Nothing
                    For Each pid In spi.Details
                        If pid.TubingSystem Is ts Then
                            Dim blockCount As Integer = 0
                            ' Extent in blocks of 200 drawing units along each axis, with the
                            ' larger one kept. Example: X2 = 1050 and Y2 = 800 give 5 and 4, so
                            ' blockCount is 5. Math.Round rounds halves to even, so 1050.5 also
                            ' gives 1050.
                            Dim blockX As Integer = Math.Round(ts.BorderRect.X2) \ 200
                            Dim blockY As Integer = Math.Round(ts.BorderRect.Y2) \ 200
                            If blockX > blockY Then
                                blockCount = blockX
                            Else
                                blockCount = blockY
                            End If
                            ' Only ever raises BlockCount, so a system that has shrunk keeps its
                            ' earlier, larger count.
                            If blockCount > spi.BlockCount Then
                                spi.BlockCount = blockCount
                            End If

                            existsTS = True
                            Exit For
                        End If
                    Next
                Next
                If existsTS = False Then
                    ' Adds items only for this system, and only if its DrawingMode is 系統図; systems
                    ' in other modes get none.
                    Me.InitializeSystemDiagramPrintItems(ts)
                End If
            Next
        End If

        ' Order matters: the document settings are loaded first, then colour availability for the
        ' chosen printer, then the diagram display radios. The quality default and
        ' GetPrintDialogSettings come after, so the values saved in the config override any of
        ' these.
        Me.ReadPrintSetting()
        Me.InitColorRadioButtons()
        Me.InitSystemDiaglamPrintSetting()

        'デフォルトのSystemDiaglam Qualityを設定
        qualityComboBox.SelectedIndex = 1

        '設定を戻す
        _root.AppConfig.GetPrintDialogSettings(Me)

        ' Guards against restored settings that left the date class unselected; index 0 is the
        ' first key in sorted order.
        If Me.dateClassComboBox.SelectedItem Is Nothing AndAlso Me.dateClassComboBox.Items.Count > 0 Then
            Me.dateClassComboBox.SelectedItem = Me.dateClassComboBox.Items(0)
        End If

        ' Makes sure exactly one colour mode is chosen when neither was restored, for example
        ' because InitColorRadioButtons unchecked colour for a monochrome printer.
        If Me.monochromeRadioButton.Checked = False And Me.colorRadioButton.Checked = False Then
            Me.monochromeRadioButton.Checked = True
        End If

        root.SetHelpTopic(Me, HelpPageKeys.印刷_印刷)

        ' From here on, paper-size changes write the settings and rebuild the print tree.
        Me._nowLoading = False
    End Sub

    Private Sub closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closeButton.Click
        ' Closing with OK triggers both FormClosed handlers, which write the settings back and
        ' save the form bounds.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub editOfSystemChartPrintItemButton_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                               Handles editOfSystemChartPrintItemButton.Click
        ' The edit dialog changes the document's system-diagram print items. On OK the tree is
        ' rebuilt from them, and nodes whose FullPath is unchanged keep their checked state.
        Dim printItemEditDialog As New printItemEditDialog(Me._root)
        Dim result As DialogResult = printItemEditDialog.ShowDialog()
        If result = DialogResult.OK Then
            Me.ReadPrintItem()
        End If
    End Sub

    ''' <summary>
    ''' Copies the document's PrintSetting into the controls; WritePrintSetting is its inverse.
    ''' </summary>
    Private Sub ReadPrintSetting()
        Dim printSetting As PrintSetting = Me._document.PrintSetting
        Me.sendToTextBox.Text = printSetting.SendTo
        ' An empty company name in the document falls back to the company name stored in
        ' AppConfig.
        If printSetting.CompanyName.Length > 0 Then
            Me.companyNameTextBox.Text = printSetting.CompanyName
        Else
            Me.companyNameTextBox.Text = Me._root.AppConfig.CompanyName
        End If
        ' Format "0" shows whole numbers only, so a stored margin of 12.6 appears as "13" and is
        ' written back as 13.
        Me.marginLeftTextBox.Text = printSetting.MarginLeft.ToString("0")
        Me.marginTopTextBox.Text = printSetting.MarginTop.ToString("0")
        Me.marginRightTextBox.Text = printSetting.MarginRight.ToString("0")
        Me.marginBottomTextBox.Text = printSetting.MarginBottom.ToString("0")
        ' Relies on the enum's integer value matching the combo index taken from _dateClassList.
        ' Setting the index raises dateClassComboBox_SelectedIndexChanged, which for System
        ' already puts today's date in the picker.
        Me.dateClassComboBox.SelectedIndex = CInt(printSetting.DateClassKey)
        ' A stored date is shown only for Input; for the other classes the picker keeps the value
        ' set by the date-class handler.
        If printSetting.DateClassKey = DateClassKeys.Input Then
            Me.dateTimePicker.Value = printSetting.DateValue
        End If
        printSetting = Nothing
    End Sub

    ''' <summary>
    ''' Pushes the control values into the document's PrintSetting; it is called on Load, on close,
    ''' before printing and after a paper-size change.
    ''' </summary>
    Private Sub WritePrintSetting()
        Dim printSetting As PrintSetting = Me._document.PrintSetting
        printSetting.SendTo = Me.sendToTextBox.Text
        printSetting.CompanyName = Me.companyNameTextBox.Text
        printSetting.MarginLeft = ConvertValue.ToDouble(Me.marginLeftTextBox.Text)
        printSetting.MarginTop = ConvertValue.ToDouble(Me.marginTopTextBox.Text)
        printSetting.MarginRight = ConvertValue.ToDouble(Me.marginRightTextBox.Text)
        printSetting.MarginBottom = ConvertValue.ToDouble(Me.marginBottomTextBox.Text)
        ' Reverse of the index-to-key mapping in ReadPrintSetting.
        printSetting.DateClassKey = CType(Me.dateClassComboBox.SelectedIndex, DateClassKeys)
        ' The picker date is stored for every date class, not only for Input.
        printSetting.DateValue = Me.dateTimePicker.Value
        ' With no paper size selected, for example when the default printer offers none of the
        ' four listed sizes, the document records A4.
        If Me.paperSizeComboBox.SelectedItem IsNot Nothing Then
            printSetting.PaperSize = CType(Me.paperSizeComboBox.SelectedItem, PaperSize).Kind
        Else
            printSetting.PaperSize = PaperKind.A4
        End If
        printSetting = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds the print tree from the document. It saves each node's checked state by FullPath,
    ''' clears the tree, adds the nodes again in print order and restores the saved states. The
    ''' print objects in the Tags are created anew on every call.
    ''' </summary>
    Private Sub ReadPrintItem()
        Dim printItem As PrintDocumentBase = Nothing
        Dim treeNode As TreeNode = Nothing
        ' FullPath joins node texts with the TreeView path separator, so a node whose text
        ' changes, such as a renamed print item, loses its saved check.
        Dim checkedList As SortedList(Of String, Boolean) = New SortedList(Of String, Boolean)
        With Me.printItemTreeView
            .BeginUpdate()
            Dim tn1 As TreeNode
            For Each tn1 In .Nodes
                checkedList.Add(tn1.FullPath, tn1.Checked)
                If tn1.Nodes.Count > 0 Then
                    Dim tn2 As TreeNode
                    For Each tn2 In tn1.Nodes
                        ' Child paths are checked for duplicates before adding, because two
                        ' children of one group with the same text would otherwise add the same
                        ' key twice.
                        If checkedList.ContainsKey(tn2.FullPath) = False Then
                            checkedList.Add(tn2.FullPath, tn2.Checked)
                        End If
                    Next
                End If
            Next

            ' The order in which nodes are added below is the order in which OnPrintButton_Click
            ' outputs them and in which the cover sheet lists them.
            .Nodes.Clear()
            printItem = New PrintCoverSheet(Me._root)
            treeNode = .Nodes.Add(printItem.ToString)
            treeNode.Tag = printItem

            'Cd_X 20130731 Add 機器表印刷の設定を追加 -------------------------------------------------- Start
            printItem = Me._root.ObjectCreator.CreatePrintEquipmentList(Me._root)
            treeNode = .Nodes.Add(printItem.ToString)
            treeNode.Tag = printItem
            'Cd_X End --------------------------------------------------------------------------------- End
            '****************************************************************
            '* 冷媒配管系統図
            '****************************************************************
            Dim refrigerationTreeNode As TreeNode = .Nodes.Add(Me._root.TextManager.GetText _
                                                   (TextResourceKeys.画面_印刷, TestResourceOffsetKeys.CheckBox, 8))
            ' A Nothing Tag marks a group node. OnPrintButton_Click, InitPrintItem, the AfterCheck
            ' handlers and RefreshButtonEnabled treat such nodes as groups and look at their
            ' children instead.
            refrigerationTreeNode.Tag = Nothing '印刷ドキュメントではないので、Nothingをセット

            ' The refrigerant group is always added, even when the document has no system-diagram
            ' print items and the group stays empty.
            Dim spi As SystemDiaglamPrintItem = Nothing
            For Each spi In Me._document.SystemDiagramPrintItems
                With refrigerationTreeNode.Nodes.Add(spi.Text)
                    .Tag = spi 'SystemDiaglamPrintItemはIPrintObjectを継承している
                End With
            Next spi
            refrigerationTreeNode.Expand()
            refrigerationTreeNode = Nothing

            '****************************************************************
            '* 平面図（キャプチャモード）
            '****************************************************************
            Dim captureModeTreeNode As TreeNode = Nothing
            Dim ts As TubingSystem = Nothing
            For Each ts In Me._document.TubingSystems
                ' Only systems in 平面図 mode get a capture-mode node. The group node is created on
                ' the first such system, so it is absent when there are none, and each child's Tag
                ' holds a ready print object rather than a data item.
                If ts.DrawingMode = DrawingModeKeys.平面図 Then

                    ' The lazily created group node keeps its Tag as Nothing, which marks it as a
                    ' group like the others.
                    If captureModeTreeNode Is Nothing Then
                        captureModeTreeNode = .Nodes.Add(Me._root.TextManager.GetText _
                                              (TextResourceKeys.画面_印刷, TestResourceOffsetKeys.CheckBox, 14))
                    End If

                    With captureModeTreeNode.Nodes.Add(ts.SystemName)
                        .Tag = Me._root.ObjectCreator.CreatePrintCaptureModeSystemDiagram _
                                  (Me._root, ts)
                    End With
                End If
            Next
            If captureModeTreeNode IsNot Nothing Then
                captureModeTreeNode.Expand()
            End If

            '****************************************************************
            '* 集中管理機器図
            '****************************************************************
            If Me._root.ActiveDocument.Controllers.Count > 0 Then
                ' Only top-level controllers (no Parent) that have at least one child get a node;
                ' the group node itself is still added when every controller is filtered out.
                Dim con As CentralizedControllerNode = Nothing
                Dim conTreeNode As TreeNode = .Nodes.Add(Me._root.TextManager.GetText _
                                    (TextResourceKeys.画面_印刷, TestResourceOffsetKeys.CheckBox, 13))
                conTreeNode.Tag = Nothing '印刷ドキュメントではないので、Nothingをセット
                For Each con In Me._root.ActiveDocument.Controllers
                    If con.Parent Is Nothing AndAlso con.Childs.Count > 0 Then
                        With conTreeNode.Nodes.Add(con.NodeText)
                            .Tag = con 'ControllerNodeはIPrintObjectを継承している
                        End With
                    End If
                Next
                conTreeNode.Expand()
            End If
            '****************************************************************

            printItem = Me._root.ObjectCreator.CreatePrintTotalTable(Me._root)
            treeNode = .Nodes.Add(printItem.ToString)
            treeNode.Tag = printItem

            ' The detailed total table is offered only in 国内 mode.
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' 国外ならば以下(詳細の合計表印刷)は呼ばない。
                printItem = New PrintTotalTableDetails(Me._root)
                treeNode = .Nodes.Add(printItem.ToString)
                treeNode.Tag = printItem
            End If

            ' The controller table appears when any of the three controller lists has entries; Or
            ' evaluates all three counts, which has no side effects here.
            If (Me._root.ActiveDocument.IntelligentControllers.Count > 0) Or _
               (Me._root.ActiveDocument.SystemControllers.Count > 0) Or _
               (Me._root.ActiveDocument.MultiControllers.Count > 0) Then
                printItem = New PrintControllerTable(Me._root)
                treeNode = .Nodes.Add(printItem.ToString)
                treeNode.Tag = printItem
            End If

            printItem = New PrintCalculationTable(Me._root)
            treeNode = .Nodes.Add(printItem.ToString)
            treeNode.Tag = printItem

            ' Adds up the error entries across all tubing systems; the error-list page is offered
            ' when this sum or the main window's general error list is non-empty.
            Dim errorCount As Integer = 0
            Dim errorTs As TubingSystem = Nothing
            For Each errorTs In Me._root.ActiveDocument.TubingSystems
                If errorTs.ErrorLists.Count > 0 Then
                    errorCount += errorTs.ErrorLists.Count
                End If
            Next

            Dim sList As List(Of String) = Me._root.MainWindow.GetGeneralErrorList()
            If errorCount > 0 OrElse sList.Count > 0 Then
                printItem = New PrintErrorList(Me._root)
                treeNode = .Nodes.Add(printItem.ToString)
                treeNode.Tag = printItem
            End If

            ' The project info page appears when either the disclaimer or the clauses text is
            ' non-empty.
            If Me._root.ActiveDocument.Properties.Disclaimer <> "" OrElse _
               Me._root.ActiveDocument.Properties.Clauses <> "" Then
                printItem = New PrintProjectInfoPage(Me._root)
                treeNode = .Nodes.Add(printItem.ToString)
                treeNode.Tag = printItem
            End If

            ' Top-level printable nodes get icon 0; group nodes and all their children get icon 1.
            For Each treeNode In .Nodes
                If treeNode.Tag Is Nothing Then
                    treeNode.ImageIndex = 1
                Else
                    treeNode.ImageIndex = 0
                End If
                treeNode.SelectedImageIndex = treeNode.ImageIndex
                Dim tn2 As TreeNode
                For Each tn2 In treeNode.Nodes
                    tn2.ImageIndex = 1
                    tn2.SelectedImageIndex = tn2.ImageIndex
                Next
            Next

            ' Setting Checked raises printItemTreeView_AfterCheck even inside BeginUpdate, so
            ' restoring a group first cascades its state to all children. The child loop then
            ' restores each known child's own saved state, so only children that are new under a
            ' checked group end up checked.
            Dim tn As TreeNode
            For Each tn In .Nodes
                If checkedList.ContainsKey(tn.FullPath) Then
                    tn.Checked = checkedList(tn.FullPath)
                End If
                If tn.Nodes.Count > 0 Then
                    Dim childTn As TreeNode
                    For Each childTn In tn.Nodes
                        If checkedList.ContainsKey(childTn.FullPath) Then
                            childTn.Checked = checkedList(childTn.FullPath)
                        End If
                    Next
                End If
            Next
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Builds the Excel tree with the same save-by-FullPath, rebuild and restore steps as
    ''' ReadPrintItem; its single group and single child are created checked, and a saved state can
    ''' override that.
    ''' </summary>
    Private Sub ReadExcelOutputItem()
        Dim treeNode As TreeNode = Nothing
        Dim checkedList As SortedList(Of String, Boolean) = New SortedList(Of String, Boolean)
        With Me.ExcelOutputItemTreeView
            .BeginUpdate()
            Dim tn1 As TreeNode
            For Each tn1 In .Nodes
                checkedList.Add(tn1.FullPath, tn1.Checked)
                If tn1.Nodes.Count > 0 Then
                    Dim tn2 As TreeNode
                    For Each tn2 In tn1.Nodes
                        If checkedList.ContainsKey(tn2.FullPath) = False Then
                            checkedList.Add(tn2.FullPath, tn2.Checked)
                        End If
                    Next
                End If
            Next

            .Nodes.Clear()
            Dim excelTreeNode As TreeNode = .Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_印刷, 146))
            excelTreeNode.Tag = Nothing
            excelTreeNode.Checked = True
            excelTreeNode.Nodes.Add(_root.TextManager.GetText(TextResourceKeys.画面_印刷, 151)).Checked = True
            excelTreeNode.Expand()

            For Each treeNode In .Nodes
                If treeNode.Tag Is Nothing Then
                    treeNode.ImageIndex = 1
                Else
                    treeNode.ImageIndex = 0
                End If
                treeNode.SelectedImageIndex = treeNode.ImageIndex
                Dim tn2 As TreeNode
                For Each tn2 In treeNode.Nodes
                    tn2.ImageIndex = 1
                    tn2.SelectedImageIndex = tn2.ImageIndex
                Next
            Next

            Dim tn As TreeNode
            For Each tn In .Nodes
                If checkedList.ContainsKey(tn.FullPath) Then
                    tn.Checked = checkedList(tn.FullPath)
                End If
                If tn.Nodes.Count > 0 Then
                    Dim childTn As TreeNode
                    For Each childTn In tn.Nodes
                        If checkedList.ContainsKey(childTn.FullPath) Then
                            childTn.Checked = checkedList(childTn.FullPath)
                        End If
                    Next
                End If
            Next
            .EndUpdate()
        End With
        ' The open-after-output option is switched on every time this runs, whatever the user
        ' chose before.
        OpenTheOutputFileAfterExcelOutputCheckBox.Checked = True
    End Sub

    ''' <summary>
    ''' Builds system-diagram print items. With no argument it clears the list and creates items for
    ''' every 系統図 system; with a system it only appends items for that one system.
    ''' </summary>
    Private Sub InitializeSystemDiagramPrintItems(Optional ByVal targetTs As TubingSystem = Nothing)
        If targetTs Is Nothing Then
            Me._document.SystemDiagramPrintItems.Clear()
        End If
        Dim ts As TubingSystem = Nothing
        For Each ts In Me._document.TubingSystems
            ' A target system that is not in 系統図 mode matches nothing here, so the call adds no
            ' items.
            If ts.DrawingMode = DrawingModeKeys.系統図 AndAlso
               (targetTs Is Nothing Or ts Is targetTs) Then

                Dim inputMode As InputModeTypes = InputModeTypes.冷媒配管
                ' Steps the enum by one from InputModeTypes.冷媒配管 and stops once its integer value
                ' passes 3. A value that matches none of the three cases, or 電源配線 when
                ' PowerWiringSupported is False, leaves inputModeName empty and creates no item.
                Do
                    Dim inputModeName As String = ""
                    Select Case inputMode
                        Case InputModeTypes.冷媒配管 : inputModeName = Me._root.TextManager.GetText _
                                (TextResourceKeys.印刷_冷媒配管系統図)
                        Case InputModeTypes.操作配線 : inputModeName = Me._root.TextManager.GetText _
                                (TextResourceKeys.印刷_操作配線系統図)
                        Case InputModeTypes.電源配線 : If Me._root.PowerWiringSupported = True Then _
                                inputModeName = Me._root.TextManager.GetText(TextResourceKeys.印刷_電源配線系統図)
                    End Select

                    If inputModeName.Length > 0 Then
                        Dim spi As SystemDiaglamPrintItem = Me._document.SystemDiagramPrintItems.Add()
                        ' The item text is the system text followed by the mode name in brackets,
                        ' for example "Sys1 - [name]"; ReadPrintItem uses it as the node text, and
                        ' so as the key for restoring checks.
                        spi.Text = ts.Text + " - [" + inputModeName + "]"
                        ' Each new item starts with a single detail for this system and mode,
                        ' placed at origin (0, 0).
                        Dim details As PrintItemDetail = New PrintItemDetail(ts, inputMode, New Belnedex.DrawingObjects.SdoPoint(0.0, 0.0))

                        spi.Details.Add(details)

                        ' Same block calculation as in the constructor, applied to the new item:
                        ' the larger of the two 200-unit extents becomes its BlockCount if that is
                        ' higher.
                        Dim blockCount As Integer = 0
                        Dim blockX As Integer = Math.Round(ts.BorderRect.X2) \ 200
                        Dim blockY As Integer = Math.Round(ts.BorderRect.Y2) \ 200
                        If blockX > blockY Then
                            blockCount = blockX
                        Else
                            blockCount = blockY
                        End If
                        If blockCount > spi.BlockCount Then
                            spi.BlockCount = blockCount
                        End If
                    End If

                    inputMode += 1
                Loop Until CInt(inputMode) > 3
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lists the document's system-diagram print items with each item as its Tag; the items are
    ''' shared with the print tree, not copied by this method.
    ''' </summary>
    Private Sub ReadSystemDiagramPrintItem()
        Me.systemDiagramPrintItemListView.Items.Clear()
        Dim spi As SystemDiaglamPrintItem = Nothing
        For Each spi In Me._document.SystemDiagramPrintItems
            Me.systemDiagramPrintItemListView.Items.Add(spi.Text).Tag = spi
        Next
    End Sub

    Private Sub printButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles printButton.Click
        ' Print and preview pass no file path; only PDF output needs one.
        Me.OnPrintButton_Click(PrintObjects.PrintDocumentBase.OutputModes.Print, Nothing)
    End Sub

    Private Sub printPreviewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles printPreviewButton.Click
        Me.OnPrintButton_Click(PrintObjects.PrintDocumentBase.OutputModes.Preview, Nothing)
    End Sub

    Private Sub pdfOutputButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles pdfOutputButton.Click

        Dim saveFileDialog As New SaveFileDialog()

        ' Suggests the document's default save path with a .pdf extension, split into folder and
        ' file name for the dialog.
        Dim defaultPath As String = IO.Path.ChangeExtension(Me._document.GetSaveAsDefaultFilePath, ".pdf")
        saveFileDialog.InitialDirectory = IO.Path.GetDirectoryName(defaultPath)
        saveFileDialog.FileName = IO.Path.GetFileName(defaultPath)
        saveFileDialog.DefaultExt = ".pdf"
        saveFileDialog.Filter = "PDF File (*.pdf)|*.pdf"

        'ダイアログを表示する
        If saveFileDialog.ShowDialog() = DialogResult.OK Then
            ' Repaints the dialog after the save dialog closes, before the long output run starts.
            Me.Refresh()
            ' Output errors are caught and shown inside OnPrintButton_Click, so the code continues
            ' here even after a failure and opens the file only if it exists.
            Me.OnPrintButton_Click(PrintObjects.PrintDocumentBase.OutputModes.PDF, saveFileDialog.FileName)
            If System.IO.File.Exists(saveFileDialog.FileName) Then
                Try
                    ' Opens the PDF with the program associated with the file type; failure, for
                    ' example when no viewer is installed, is reported rather than thrown.
                    System.Diagnostics.Process.Start(saveFileDialog.FileName)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If
        End If
        saveFileDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Shared output routine. It applies the diagram display settings, prepares a preview dialog or
    ''' a PDF document, saves the settings, and outputs every checked node in tree order. It then
    ''' shows or saves the result and rebuilds the tree so that the next run gets new print objects.
    ''' </summary>
    Private Sub OnPrintButton_Click(ByVal outputMode As PrintObjects.PrintDocumentBase.OutputModes, ByVal pdfFilePath As String)

        'カーソル
        Me.Cursor = Cursors.WaitCursor

        ' At most one of these two is created, depending on the mode; Print mode uses neither.
        Dim printPreviewDialog As CustomPrintPreviewDialog = Nothing
        Dim pdfDocument As C1PdfDocument = Nothing

        ' 毎回、印刷ボタンを押すと更新されるようにする。9/26
        Me.SetSystemDiaglamPrintSetting()

        Select Case outputMode
            Case PrintObjects.PrintDocumentBase.OutputModes.Preview
                'プレビュー
                printPreviewDialog = New CustomPrintPreviewDialog(Me._root)
            Case PrintObjects.PrintDocumentBase.OutputModes.PDF
                'PDF出力
                pdfDocument = New C1PdfDocument(PaperKind.A4)
                pdfDocument.FontType = FontTypeEnum.Embedded
                pdfDocument.Pages.Clear()
        End Select

        'プリント出力時にシステム図で選択されていない場合広い画面サイズになるため、
        '配管系統図の場合も"印刷設定読取"実行(2013-1-24)
        Me.WritePrintSetting()
        ' The document settings and dialog config are saved before output, so they persist even if
        ' printing fails.
        Me._root.AppConfig.SetPrintDialogSettings(Me)

        Try
            Dim treeNode As TreeNode = Nothing
            ' Group nodes (Nothing Tag) are skipped themselves and their checked children are
            ' output; other nodes are output when checked. Checking a group without any child
            ' checked therefore prints nothing.
            For Each treeNode In Me.printItemTreeView.Nodes

                If treeNode.Tag Is Nothing Then
                    Dim childNode As TreeNode = Nothing
                    For Each childNode In treeNode.Nodes

                        If childNode.Checked Then
                            If TypeOf (childNode.Tag) Is SystemDiaglamPrintItem Then
                                Dim spi As SystemDiaglamPrintItem = CType(childNode.Tag, SystemDiaglamPrintItem)
                                ' A new diagram print object is created from the data item on each
                                ' run; capture-mode children already carry their print object in
                                ' the Tag.
                                Dim printDocumentBase As PrintSystemDiagram = _
                                    Me._root.ObjectCreator.CreatePrintSystemDiagram(Me._root, spi)
                                ' In Preview mode the object is only queued; in Print and PDF
                                ' modes Print() runs straight away, with the mode and the shared
                                ' PDF document already set by InitPrintItem.
                                Me.InitPrintItem(printDocumentBase, outputMode, pdfDocument)

                                If outputMode = PrintObjects.PrintDocumentBase.OutputModes.Preview Then
                                    printPreviewDialog.AddPrintDocument(printDocumentBase)
                                Else
                                    printDocumentBase.Print()
                                End If

                            ElseIf TypeOf (childNode.Tag) Is PrintCaptureModeSystemDiagram Then
                                '平面図（キャプチャモード）
                                Dim printDocumentBase As PrintCaptureModeSystemDiagram = _
                                    CType(childNode.Tag, PrintCaptureModeSystemDiagram)
                                ' Capture-mode diagrams print all floors unless the single-floor
                                ' option is chosen; the background image is printed unless the
                                ' user opted out.
                                Dim captureModeDiagramPageSettings As PrintCaptureModeSystemDiagram.CaptureModeDiagramPageSettings = PrintCaptureModeSystemDiagram.CaptureModeDiagramPageSettings.AllFloors
                                If Me._captureSingleFloorRadioButton.Checked Then
                                    captureModeDiagramPageSettings = PrintCaptureModeSystemDiagram.CaptureModeDiagramPageSettings.SingleFloor
                                End If
                                printDocumentBase.PageMode = captureModeDiagramPageSettings
                                printDocumentBase.PrintBackGroundImage = Not (Me.backGroundImageNotPrintCheckBox.Checked)
                                Me.InitPrintItem(printDocumentBase, outputMode, pdfDocument)

                                If outputMode = PrintObjects.PrintDocumentBase.OutputModes.Preview Then
                                    printPreviewDialog.AddPrintDocument(printDocumentBase)
                                Else
                                    printDocumentBase.Print()
                                End If
                            ElseIf TypeOf (childNode.Tag) Is CentralizedControllerNode Then
                                '集中管理機器図
                                Dim conNode As CentralizedControllerNode = _
                                    CType(childNode.Tag, CentralizedControllerNode)
                                ' A new controller diagram print object is built from the
                                ' controller node each time it is output.
                                Dim printDocumentBase As PrintCentralizedControlEquipmentDialog = _
                                    New PrintCentralizedControlEquipmentDialog(Me._root, conNode)
                                Me.InitPrintItem(printDocumentBase, outputMode, pdfDocument)

                                If outputMode = PrintObjects.PrintDocumentBase.OutputModes.Preview Then
                                    printPreviewDialog.AddPrintDocument(printDocumentBase)
                                Else
                                    printDocumentBase.Print()
                                End If
                            End If
                        End If
                    Next

                Else
                    If treeNode.Checked Then
                        ' Top-level Tags are always PrintDocumentBase objects created in
                        ' ReadPrintItem.
                        Dim printDocumentBase As PrintDocumentBase = CType(treeNode.Tag, PrintDocumentBase)
                        Me.InitPrintItem(printDocumentBase, outputMode, pdfDocument)

                        If outputMode = PrintObjects.PrintDocumentBase.OutputModes.Preview Then
                            printPreviewDialog.AddPrintDocument(printDocumentBase)
                        Else
                            printDocumentBase.Print()
                        End If
                    End If
                End If
            Next
            ' The preview dialog opens only when at least one document was queued, with the first
            ' queued item selected; it is disposed either way.
            If printPreviewDialog IsNot Nothing Then
                If printPreviewDialog.PrintDocuments.Count > 0 Then
                    printPreviewDialog.printItemToolStripComboBox.SelectedItem = _
                        printPreviewDialog.printItemToolStripComboBox.Items(0)
                    printPreviewDialog.ShowDialog()
                End If
                printPreviewDialog.Dispose()
                printPreviewDialog = Nothing
            ElseIf pdfDocument IsNot Nothing Then
                pdfDocument.Save(pdfFilePath)
                pdfDocument.Dispose()
                pdfDocument = Nothing
            End If
        Catch ex As Exception
            ' The cursor is reset before the message box so the user is not left with a wait
            ' cursor while reading the error.
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' After a normal run both references are already Nothing, so this only disposes
            ' objects left by an exception.
            If printPreviewDialog IsNot Nothing Then
                printPreviewDialog.Dispose()
                printPreviewDialog = Nothing
            End If
            If pdfDocument IsNot Nothing Then
                pdfDocument.Dispose()
                pdfDocument = Nothing
            End If
        End Try
        ' Rebuilding discards the print objects used in this run while keeping the checked states
        ' by FullPath.
        Me.ReadPrintItem()
        Me.RefreshButtonEnabled()

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Applies the dialog's printer, paper, colour, margins and output mode to one print object.
    ''' For the cover sheet it also lists the names of the other checked items.
    ''' </summary>
    Private Sub InitPrintItem(ByVal printItem As PrintObjects.PrintDocumentBase, ByVal outputMode As PrintObjects.PrintDocumentBase.OutputModes, ByVal pdfDocument As C1PdfDocument)
        ' The printer is chosen by the combo box text, which is the printer name as listed in the
        ' constructor.
        printItem.PrintDocument.PrinterSettings.PrinterName = Me.printerComboBox.Text
        printItem.PrintDocument.PrinterSettings.DefaultPageSettings.Color = False
        Dim isValid As Boolean = printItem.PrintDocument.PrinterSettings.IsValid

        Select Case outputMode
            Case PrintObjects.PrintDocumentBase.OutputModes.Print
                ' StandardPrintController sends pages to the printer without the progress dialog.
                ' PreviewPrintController renders pages in memory, which preview and PDF output
                ' both use.
                printItem.PrintDocument.PrintController = New StandardPrintController()
            Case Else
                printItem.PrintDocument.PrintController = New PreviewPrintController()
        End Select

        ' Paper size and colour come from the controls at the moment of output, not from the
        ' document's stored PrintSetting.
        printItem.PrintDocument.DefaultPageSettings.PaperSize = CType(Me.paperSizeComboBox.SelectedItem, PaperSize)
        printItem.PrintDocument.DefaultPageSettings.Color = Me.colorRadioButton.Checked
        ' The margin text is converted with CInt, which rounds; for example "12.5" gives 12.
        ' Non-numeric text throws, and OnPrintButton_Click catches that and shows it as a message.
        printItem.Margins = New Printing.Margins( _
            CInt(Me.marginLeftTextBox.Text), _
            CInt(Me.marginRightTextBox.Text), _
            CInt(Me.marginTopTextBox.Text), _
            CInt(Me.marginBottomTextBox.Text))

        printItem.OutputMode = outputMode
        printItem.PdfDocument = pdfDocument
        ' The cover sheet's document list is rebuilt from the current tree on every output,
        ' numbered from 1 in tree order.
        If TypeOf (printItem) Is PrintCoverSheet Then
            Dim coverSheet As PrintCoverSheet = CType(printItem, PrintCoverSheet)
            coverSheet.DocumentNames.Clear()

            Dim treeNode As TreeNode = Nothing
            For Each treeNode In Me.printItemTreeView.Nodes
                ' A group adds its own name once, at its first checked child that is a
                ' system-diagram item or a controller node; checked capture-mode children add no
                ' name.
                If treeNode.Tag Is Nothing Then
                    Dim childNode As TreeNode = Nothing
                    For Each childNode In treeNode.Nodes
                        If childNode.Checked Then
                            If TypeOf (childNode.Tag) Is SystemDiaglamPrintItem Then
                                coverSheet.DocumentNames.Add(coverSheet.DocumentNames.Count + 1, Me._root.TextManager.GetText(TextResourceKeys.画面_印刷, TestResourceOffsetKeys.CheckBox, 8))
                                Exit For
                            ElseIf TypeOf (childNode.Tag) Is CentralizedControllerNode Then
                                coverSheet.DocumentNames.Add(coverSheet.DocumentNames.Count + 1, Me._root.TextManager.GetText(TextResourceKeys.画面_印刷, TestResourceOffsetKeys.CheckBox, 13))
                                Exit For
                            End If
                        End If
                    Next
                ElseIf treeNode.Checked AndAlso (treeNode.Tag Is printItem) = False Then
                    coverSheet.DocumentNames.Add(coverSheet.DocumentNames.Count + 1, treeNode.Text)
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Saves the control values into the document and the dialog, and saves the form bounds,
    ''' however the form is closed.
    ''' </summary>
    Private Sub printDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
                Handles Me.FormClosed
        Me.WritePrintSetting()

        Me._root.AppConfig.SetPrintDialogSettings(Me)
        Me._root.AppConfig.SetFormBounds(Me)
    End Sub

    ''' <summary>
    ''' Checking or unchecking a group copies its state to all its children. Each child's change
    ''' raises this handler again, but child Tags are not Nothing, so the copying stops there.
    ''' Checking a child never changes its group.
    ''' </summary>
    Private Sub printItemTreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
                Handles printItemTreeView.AfterCheck
        If e.Node.Tag Is Nothing Then
            Dim tn As TreeNode = Nothing
            For Each tn In e.Node.Nodes
                tn.Checked = e.Node.Checked
            Next
        End If
        Me.RefreshButtonEnabled()
    End Sub

    Private Sub ExcelOutputItemTreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
                Handles ExcelOutputItemTreeView.AfterCheck
        ' Same group-to-children copying for the Excel tree. RefreshButtonEnabled looks only at
        ' the print tree, so the Excel checks do not enable the print buttons.
        If e.Node.Tag Is Nothing Then
            Dim tn As TreeNode = Nothing
            For Each tn In e.Node.Nodes
                tn.Checked = e.Node.Checked
            Next
        End If
        Me.RefreshButtonEnabled()
    End Sub

    ''' <summary>
    ''' Only top-level nodes are set here; group nodes pass the check on to their children through
    ''' printItemTreeView_AfterCheck.
    ''' </summary>
    Private Sub selectAllPrintItemButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                    Handles selectAllPrintItemButton.Click
        Dim tn As TreeNode = Nothing
        For Each tn In Me.printItemTreeView.Nodes
            tn.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Checks every system-diagram child that has at least one detail of type 冷媒配管. It only ever
    ''' checks, never unchecks, and leaves other nodes as they are.
    ''' </summary>
    Private Sub selectRefSystemPrintItemButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles selectRefSystemPrintItemButton.Click
        For Each treeNode As TreeNode In Me.printItemTreeView.Nodes
            If treeNode.Tag Is Nothing Then
                For Each childNode As TreeNode In treeNode.Nodes
                    If TypeOf (childNode.Tag) Is SystemDiaglamPrintItem Then
                        Dim spi As SystemDiaglamPrintItem = CType(childNode.Tag, SystemDiaglamPrintItem)
                        If spi.Details.Count = 1 AndAlso _
                           spi.Details(0).Type = InputModeTypes.冷媒配管 Then
                            childNode.Checked = True
                        Else
                            ' The loop covers every detail, including the single-detail case
                            ' tested just above.
                            For Each details In spi.Details
                                If details.Type = InputModeTypes.冷媒配管 Then
                                    childNode.Checked = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' None hides the date picker, Input lets the user edit it, and System shows today's date
    ''' read-only. This relies on the combo index being the DateClassKeys value.
    ''' </summary>
    Private Sub dateClassComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles dateClassComboBox.SelectedIndexChanged
        Dim dateClassKey As DateClassKeys = CType(Me.dateClassComboBox.SelectedIndex, DateClassKeys)
        Select Case dateClassKey
            Case DateClassKeys.None
                dateTimePicker.Visible = False
            Case DateClassKeys.Input
                dateTimePicker.Visible = True
                dateTimePicker.Enabled = True
            Case DateClassKeys.System
                dateTimePicker.Visible = True
                dateTimePicker.Enabled = False
                dateTimePicker.Value = Date.Today()
        End Select
    End Sub

    ''' <summary>
    ''' Writes the values the constructor restored into the document before the trees are built, so
    ''' PrintSetting, including the paper size, already matches the controls when the print objects
    ''' are created.
    ''' </summary>
    Private Sub printDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Me.Load
        Me.WritePrintSetting()

        Me._root.AppConfig.SetPrintDialogSettings(Me)

        Me.ReadPrintItem()
        Me.ReadExcelOutputItem()
        Me.ReadSystemDiagramPrintItem()

        Me.RefreshButtonEnabled()
    End Sub

    Private Sub printerSettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles printerSettingsButton.Click
        Dim printDocument As New System.Drawing.Printing.PrintDocument()
    End Sub

    ''' <summary>
    ''' A new printer may differ in colour support, so the colour options are re-evaluated.
    ''' </summary>
    Private Sub printerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles printerComboBox.SelectedIndexChanged
        Me.InitColorRadioButtons()
    End Sub

    ''' <summary>
    ''' Asks the selected printer whether it supports colour. If not, the colour option is disabled
    ''' and, if it was chosen, monochrome is selected instead.
    ''' </summary>
    Private Sub InitColorRadioButtons()
        Dim printDocument As New System.Drawing.Printing.PrintDocument()
        printDocument.PrinterSettings.PrinterName = Me.printerComboBox.Text
        Dim supportsColor As Boolean = printDocument.PrinterSettings.SupportsColor
        If supportsColor Then
            Me.colorRadioButton.Enabled = True
        Else
            Me.colorRadioButton.Enabled = False
            If Me.colorRadioButton.Checked Then
                Me.monochromeRadioButton.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the diagram display radios from the document properties. Two-state settings show "hide"
    ''' only for TextDisplayModes.Hide and "show" for any other value; a value outside the listed
    ''' cases leaves the three-way radios as they were.
    ''' </summary>
    Private Sub InitSystemDiaglamPrintSetting()
        If _root.ActiveDocument.Properties.PipeLengthDisplayMode = TextDisplayModes.Hide Then
            Me.PipeLengthHideRadioButton.Checked = True
            Me.PipeLengthShowRadioButton.Checked = False
        Else
            Me.PipeLengthHideRadioButton.Checked = False
            Me.PipeLengthShowRadioButton.Checked = True
        End If
        Select Case _root.ActiveDocument.Properties.PipeDisplayMode
            Case TextDisplayModes.Hide
                Me.PipeInformmationHideRadioButton.Checked = True
                Me.PipeInformmationCodeRadioButton.Checked = False
                Me.PipeInformmationSizeRadioButton.Checked = False
            Case TextDisplayModes.Code
                Me.PipeInformmationHideRadioButton.Checked = False
                Me.PipeInformmationCodeRadioButton.Checked = True
                Me.PipeInformmationSizeRadioButton.Checked = False
            Case TextDisplayModes.Size
                Me.PipeInformmationHideRadioButton.Checked = False
                Me.PipeInformmationCodeRadioButton.Checked = False
                Me.PipeInformmationSizeRadioButton.Checked = True
        End Select
        If _root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide Then
            Me.BalanceHideRadioButton.Checked = True
            Me.BalanceShowRadioButton.Checked = False
        Else
            Me.BalanceHideRadioButton.Checked = False
            Me.BalanceShowRadioButton.Checked = True
        End If
        Select Case _root.ActiveDocument.Properties.AccessoriesDisplayMode
            Case TextDisplayModes.Hide
                Me.BranchHideRadioButton.Checked = True
                Me.BranchCodeRadioButton.Checked = False
                Me.BranchModelRadioButton.Checked = False
            Case TextDisplayModes.Code
                Me.BranchHideRadioButton.Checked = False
                Me.BranchCodeRadioButton.Checked = True
                Me.BranchModelRadioButton.Checked = False
            Case TextDisplayModes.Model
                Me.BranchHideRadioButton.Checked = False
                Me.BranchCodeRadioButton.Checked = False
                Me.BranchModelRadioButton.Checked = True
        End Select
        If _root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Hide Then
            Me.TerminalConnectionHideRadioButton.Checked = True
            Me.TerminalConnectionShowRadioButton.Checked = False
        Else
            Me.TerminalConnectionHideRadioButton.Checked = False
            Me.TerminalConnectionShowRadioButton.Checked = True
        End If
        ' Power information is offered only in 海外版 mode; otherwise its label and Panel6 are
        ' hidden.
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

            If _root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Hide Then
                Me.PowerInformationHideRadioButton.Checked = True
                Me.PowerInformationShowRadioButton.Checked = False
            Else
                Me.PowerInformationHideRadioButton.Checked = False
                Me.PowerInformationShowRadioButton.Checked = True
            End If
        Else
            Me.PowerInformationLabel.Visible = False
            Me.Panel6.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Inverse of InitSystemDiaglamPrintSetting. It stores the radio choices in the document
    ''' properties, mirrors them onto the main window's view menu checks and redraws every tubing
    ''' system, so printed diagrams use the chosen display modes. A "show" choice is stored as
    ''' TextDisplayModes.Code.
    ''' </summary>
    Private Sub SetSystemDiaglamPrintSetting()
        If Me.PipeLengthHideRadioButton.Checked Then
            _root.ActiveDocument.Properties.PipeLengthDisplayMode = TextDisplayModes.Hide
            _root.MainWindow.viewHideLengthMenuItem.Checked = True
            _root.MainWindow.viewShowTotalLengthMenuItem1.Checked = False
        Else
            _root.ActiveDocument.Properties.PipeLengthDisplayMode = TextDisplayModes.Code
            _root.MainWindow.viewHideLengthMenuItem.Checked = False
            _root.MainWindow.viewShowTotalLengthMenuItem1.Checked = True
        End If
        ' With tmp True, each test picks the first checked radio of its group; if none is checked,
        ' the property and menu items keep their current state.
        Dim tmp As Boolean = True
        If tmp = Me.PipeInformmationHideRadioButton.Checked Then
            _root.ActiveDocument.Properties.PipeDisplayMode = TextDisplayModes.Hide
            _root.MainWindow.viewHidePipeInformationMenuItem.Checked = True
            _root.MainWindow.viewShowPipeCodeMenuItem1.Checked = False
            _root.MainWindow.viewShowPipeSizesMenuItem.Checked = False
        ElseIf tmp = Me.PipeInformmationCodeRadioButton.Checked Then
            _root.ActiveDocument.Properties.PipeDisplayMode = TextDisplayModes.Code
            _root.MainWindow.viewHidePipeInformationMenuItem.Checked = False
            _root.MainWindow.viewShowPipeCodeMenuItem1.Checked = True
            _root.MainWindow.viewShowPipeSizesMenuItem.Checked = False
        ElseIf tmp = Me.PipeInformmationSizeRadioButton.Checked Then
            _root.ActiveDocument.Properties.PipeDisplayMode = TextDisplayModes.Size
            _root.MainWindow.viewHidePipeInformationMenuItem.Checked = False
            _root.MainWindow.viewShowPipeCodeMenuItem1.Checked = False
            _root.MainWindow.viewShowPipeSizesMenuItem.Checked = True
        End If
        If Me.BalanceHideRadioButton.Checked Then
            _root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide
            _root.MainWindow.viewShowBalancePipeMenuItem.Checked = False
            _root.MainWindow.viewHideBalancePipeMenuItem.Checked = True
        Else
            _root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Code
            _root.MainWindow.viewShowBalancePipeMenuItem.Checked = True
            _root.MainWindow.viewHideBalancePipeMenuItem.Checked = False
        End If
        tmp = True
        If tmp = Me.BranchHideRadioButton.Checked Then
            _root.ActiveDocument.Properties.AccessoriesDisplayMode = TextDisplayModes.Hide
            _root.MainWindow.viewHideBranchInformationMenuItem.Checked = True
            _root.MainWindow.viewShowBranchCodeMenuItem.Checked = False
            _root.MainWindow.viewShowBranchModelsMenuItem.Checked = False
        ElseIf tmp = Me.BranchCodeRadioButton.Checked Then
            _root.ActiveDocument.Properties.AccessoriesDisplayMode = TextDisplayModes.Code
            _root.MainWindow.viewHideBranchInformationMenuItem.Checked = False
            _root.MainWindow.viewShowBranchCodeMenuItem.Checked = True
            _root.MainWindow.viewShowBranchModelsMenuItem.Checked = False
        ElseIf tmp = Me.BranchModelRadioButton.Checked Then
            _root.ActiveDocument.Properties.AccessoriesDisplayMode = TextDisplayModes.Model
            _root.MainWindow.viewHideBranchInformationMenuItem.Checked = False
            _root.MainWindow.viewShowBranchCodeMenuItem.Checked = False
            _root.MainWindow.viewShowBranchModelsMenuItem.Checked = True
        End If
        If Me.TerminalConnectionHideRadioButton.Checked Then
            _root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Hide
            _root.MainWindow.viewHideTerminalConnectionMenuItem.Checked = True
            _root.MainWindow.viewShowTerminalConnectionMenuItem.Checked = False
        Else
            _root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Code
            _root.MainWindow.viewHideTerminalConnectionMenuItem.Checked = False
            _root.MainWindow.viewShowTerminalConnectionMenuItem.Checked = True
        End If
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

            If Me.PowerInformationHideRadioButton.Checked Then
                _root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Hide
                _root.MainWindow.viewHidepowerInformationMenuItem.Checked = True
                _root.MainWindow.viewShowpowerInformationMenuItem.Checked = False
            Else
                _root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Code
                _root.MainWindow.viewHidepowerInformationMenuItem.Checked = False
                _root.MainWindow.viewShowpowerInformationMenuItem.Checked = True
            End If

        End If
        'メモリに展開されている図面を再描画する
        Dim tubingSysytem As TubingSystem
        ' Layer visibility is changed only where the governing layer is visible: balance tubes
        ' under a visible refrigerant-tubing layer, and terminal and power layers under a visible
        ' control-wiring layer. Other layers keep their current visibility.
        Dim tubingSystems As TubingSystems = _root.ActiveDocument.TubingSystems
        For Each tubingSysytem In tubingSystems
            Select Case tubingSysytem.DrawingMode
                Case DrawingModeKeys.系統図
                    If tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.RefrigerantTubing).Visible = True Then
                        If Me._root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide Then
                            tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = False
                        Else
                            tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = True
                        End If
                    End If
                    If tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.ControlWiring).Visible = True Then
                        If Me._root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Hide Then
                            tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.TerminalConnection).Visible = False
                        Else
                            tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.TerminalConnection).Visible = True
                        End If
                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            If _root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Hide Then
                                tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.PowerInformation).Visible = False
                            Else
                                tubingSysytem.SdoPage.Layers.Item(ReservedLayerKeys.PowerInformation).Visible = True
                            End If
                        End If
                    End If
                ' In 平面図 mode the balance-tube layer is set on every floor's page, whatever state
                ' the other layers are in.
                Case DrawingModeKeys.平面図
                    For Each itm As Floor In tubingSysytem.FloorList.Values
                        If Me._root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide Then
                            itm.Page.Layers.Item(ReservedLayerKeys.DrawingCaptureBalanceTube).Visible = False
                        Else
                            itm.Page.Layers.Item(ReservedLayerKeys.DrawingCaptureBalanceTube).Visible = True
                        End If
                    Next
            End Select
            ' Every system's information layer is refreshed and its page redrawn, including
            ' systems whose layers were not changed.
            tubingSysytem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            tubingSysytem.SdoPage.Draw()
        Next
    End Sub

    ''' <summary>
    ''' Enables print, preview and PDF output when at least one printable node is checked: a checked
    ''' top-level print document, or a checked child under a group. A checked group whose children
    ''' are all unchecked does not count.
    ''' </summary>
    Private Sub RefreshButtonEnabled()
        Dim existsChecked As Boolean = False
        For Each treeNode As TreeNode In Me.printItemTreeView.Nodes
            If treeNode.Tag Is Nothing Then
                For Each childNode As TreeNode In treeNode.Nodes
                    If childNode.Checked Then
                        existsChecked = True
                        Exit For
                    End If
                Next
                ' Moves on to the next node when this group has no checked child, and stops
                ' searching once one is found.
                If existsChecked = False Then Continue For
                Exit For
            Else
                If treeNode.Checked Then
                    existsChecked = True
                    Exit For
                End If
            End If
        Next
        Me.printButton.Enabled = existsChecked
        Me.printPreviewButton.Enabled = existsChecked
        Me.pdfOutputButton.Enabled = existsChecked
    End Sub

    Private Sub printItemInitializeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                            Handles printItemInitializeButton.Click
        ' Asks for confirmation with No as the default button, because rebuilding discards any
        ' edited system-diagram print items.
        Dim result As DialogResult = MessageBox.Show( _
            Me._root.TextManager.GetText(14230) + vbCrLf + _
            Me._root.TextManager.GetText(14231), _
            Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        If result = DialogResult.Yes Then
            ' Rebuilds the system-diagram items for every system from scratch; nodes whose text
            ' matches a previous node keep their check.
            Me.InitializeSystemDiagramPrintItems()
            Me.ReadPrintItem()
            Me.RefreshButtonEnabled()
        End If
    End Sub

    Private Sub paperSizeComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles paperSizeComboBox.SelectedIndexChanged
        ' Ignored during the constructor. After that, the new paper size is written to the
        ' document and the print objects are recreated.
        If Me._nowLoading = False Then
            Me.WritePrintSetting()
            Me.ReadPrintItem()
        End If
    End Sub

    ''' <summary>
    ''' Records the current size for _saveSize. For forms that open at a manual position with a
    ''' sizable border, it also applies the saved size and keeps the form on a connected screen.
    ''' </summary>
    Public Sub InitializeForm()
        If Not Me.DesignMode Then

            Me._saveSize = New Size(Me.Size.Width, Me.Size.Height)

            ' Non-sizable forms or forms that are not placed manually skip the saved size here;
            ' the constructor applies the saved size and location anyway afterwards.
            If Me.StartPosition = FormStartPosition.Manual Then
                If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then

                    Me.Size = Me._root.AppConfig.GetFormSize(Me)

                    Me._root.AppConfig.SetFormPosInScreen(Me)

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs on Load together with printDialog_Load. It fixes the minimum size to the designer size
    ''' and ends the main window's wait cursor started in the constructor.
    ''' </summary>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.DesignMode Then
            Me.MinimumSize = Me._saveSize
            Me._root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Saves the bounds only for sizable forms; printDialog_FormClosed also saves them, whatever
    ''' the border style.
    ''' </summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            Me._root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    ''' <summary>
    ''' Returns False in the designer; otherwise binds the dialog to the active document.
    ''' </summary>
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        End If
        Return Me.InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' Binds the dialog to the given document, or to the active document when given Nothing, and
    ''' fixes the current size as the minimum. It returns True only when the main window exists; in
    ''' that case it starts the root's wait cursor.
    ''' </summary>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If Me.DesignMode Then
            Return False
        End If

        Dim result As Boolean = False
        If Me._root.MainWindow IsNot Nothing Then
            Me._root.BeginWaitCursor()

            Me._document = document
            If Me._document Is Nothing Then
                Me._document = Me._root.ActiveDocument
            End If

            Me.MinimumSize = Me.Size

            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes the Excel workbook. It requires at least one checked child in the Excel tree, asks
    ''' for a target path and waits until that file is no longer in use. It then copies the template
    ''' there and fills it, and opens it if asked to.
    ''' </summary>
    Private Sub OutputExcelFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles OutputExcelFileButton.Click
        '出力対象のExcelファイルが選択されているか
        Dim selectFlg As Boolean = False
        For Each node1 As TreeNode In ExcelOutputItemTreeView.Nodes
            For Each node2 As TreeNode In node1.Nodes
                If node2.Checked Then
                    selectFlg = True
                End If
            Next
        Next
        ' Leaves silently when no Excel item is checked; only child nodes count, not the group
        ' node itself.
        If selectFlg = False Then Exit Sub

        Dim saveFileDialog As New SaveFileDialog()
        Dim defaultPath As String = IO.Path.ChangeExtension(Me._root.ActiveDocument.GetSaveAsDefaultFilePath, ".xlsx")
        saveFileDialog.InitialDirectory = IO.Path.GetDirectoryName(defaultPath)
        saveFileDialog.FileName = IO.Path.GetFileName(defaultPath)
        saveFileDialog.DefaultExt = ".xlsx"
        saveFileDialog.Filter = "EXCEL File (*.xlsx)|*.xlsx"
        If saveFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim savePath As String = saveFileDialog.FileName
        Dim flg As Boolean = True
        ' Loops while the chosen file is in use: OK checks the file again after the user has had a
        ' chance to close it, and Cancel ends the export.
        Do
            If Me.CheckFileUsing(savePath) Then
                If MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.印刷_機器表エクセル出力, 19), Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                    Exit Sub
                Else
                    flg = False
                End If
            Else
                flg = True
            End If
        Loop Until flg = True

        Try
            ' The workbook is written into a copy of the template, so nothing is written when the
            ' template is missing.
            If Me.CopyTemplate(savePath) Then
                Dim ex As New ExcelOutput(Me._root)
                ex.OutputExcel(savePath)
                If OpenTheOutputFileAfterExcelOutputCheckBox.Checked Then
                    System.Diagnostics.Process.Start(savePath)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Try
                If IO.File.Exists(savePath) Then
                    IO.File.Delete(savePath)
                End If
            Catch
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Copies the equipment-list template from the path in the run arguments over the target,
    ''' replacing any existing file; it returns False and shows a message when the template does not
    ''' exist.
    ''' </summary>
    Private Function CopyTemplate(ByVal filePath As String) As Boolean
        Dim tempPath As String = Me._root.RootRunArgs.EquipmentListTemplatePath

        If IO.File.Exists(tempPath) = False Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.印刷_機器表エクセル出力, 20), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            IO.File.Copy(tempPath, filePath, True)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the file exists and cannot be renamed, which is taken to mean another
    ''' process holds it open. A missing file counts as not in use.
    ''' </summary>
    Private Function CheckFileUsing(ByVal vstrFilePath As String) As Boolean
        Dim mfiFile As System.IO.FileInfo = New System.IO.FileInfo(vstrFilePath)
        ' The name is captured first because MoveTo makes the FileInfo point at the new ".BK"
        ' path, so the rename back needs the original name.
        Dim fileName = mfiFile.Name
        If mfiFile.Exists = False Then
            Return False
        End If
        Try
            ' Renames the file to the same name with ".BK" appended and then back to its original
            ' name; either step failing is reported as in use.
            mfiFile.MoveTo(System.IO.Path.Combine(mfiFile.DirectoryName, mfiFile.Name + ".BK"))
            mfiFile.MoveTo(System.IO.Path.Combine(mfiFile.DirectoryName, fileName))
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

End Class
End Namespace
