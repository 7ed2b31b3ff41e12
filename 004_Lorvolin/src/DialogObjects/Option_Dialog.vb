' Implements the settings dialog, which loads application options and drawing colors into
' controls, lets the user edit them, and writes them back only when OK is pressed. The constructor
' fills every control from AppConfig and SpgDrawingConfig and copies the drawing colors into the
' private _colors list. On Load, RefreshListViewImage draws one swatch per color. The color button
' and the double-click handler change only that working copy. RefrectionOptons pushes the controls
' and _colors back to the shared configuration, so closing any other way discards the edits.
Imports Lorvolin.FixedDataObjects

Namespace DialogObjects
''' <summary>
''' 環境設定ダイアログクラスです.
''' </summary>
''' <remarks></remarks>
Partial Friend Class Option_Dialog

#Region "列挙体の定義"
    ''' <summary>
    ''' 色の定数
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum colorKeys
        ''' <summary>背景</summary>
        BackGround
        ''' <summary>余白</summary>
        Margin
        ''' <summary>グリッド</summary>
        Grid
        ''' <summary>ブロック枠</summary>
        BlockBorder
        ''' <summary>ページ中央</summary>
        PageCenter
        ''' <summary>システム枠</summary>
        SystemBorder
        ''' <summary>ユニット背景</summary>
        UnitBackground
        ''' <summary>冷媒配管2分歧</summary>
        Ref_2way
        ''' <summary>冷媒配管3分歧</summary>
        Ref_3way
        ''' <summary>制御信号線</summary>
        ControlWire
        ''' <summary>グルーピング線</summary>
        GroupingWire
        ''' <summary>電源線単相</summary>
        PowerSupply_Single
        ''' <summary>電源線三相</summary>
        PowerSupply_Multiple
    End Enum

#End Region

#Region "メンバー変数の定義"
    ''' <summary>ルートオブジェクト</summary>
    Protected _root As Root = Nothing
    ''' <summary>ドキュメントオブジェクト</summary>
    Protected _document As Lorvolin.DocumentObjects.Document = Nothing
    ''' <summary>フォームサイズ</summary>
    Private _saveSize As New System.Drawing.Size

    ''' <summary>
    ''' Working copy of the drawing colors keyed by colorKeys. It is filled in the constructor,
    ''' edited by the color dialog and written back in RefrectionOptons. As a SortedList it
    ''' enumerates in enum value order, which sets the order of the swatch images.
    ''' </summary>
    Private _colors As System.Collections.Generic.SortedList(Of colorKeys, Drawing.Color) = Nothing
    ''' <summary>
    ''' Holds the 16x16 swatch images shown in colorListView; it is created in the constructor and
    ''' refilled by each RefreshListViewImage call.
    ''' </summary>
    Private _imageList As ImageList = Nothing

#End Region

#Region "コンストラクタとディストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root">ルートオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal root As Root)

        ' The main window shows the wait cursor until this_Load restores the default cursor once
        ' the dialog has loaded.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument

        '============================
        ' フォームのロード時
        AddHandler Me.Load, AddressOf this_Load
        ' フォームクローズ時
        AddHandler Me.FormClosed, AddressOf Me.this_FormClosed
        ' 初期化
        Me.InitializeComponent()

        ' 初期化
        InitializeForm()

        ' テキストリソースの位置情報を初期化する.
        _root.TextManager.InitializeWindow(Me)

        ' コンフィグファイルからウィンドウの位置と大きさを復元する.
        _root.AppConfig.GetFormLocation(Me)

        ' フォームの位置をスクリーン内に調整する.
        _root.AppConfig.SetFormPosInScreen(Me)

        ' Every colorKeys value gets an entry, so the later lookups by key in
        ' RefreshListViewImage, the color button and RefrectionOptons always find one.
        _colors = New System.Collections.Generic.SortedList(Of colorKeys, System.Drawing.Color)
        For Each ckey As colorKeys In [Enum].GetValues(GetType(colorKeys))
            Dim rgb As Drawing.Color
            Select Case ckey
                Case colorKeys.BackGround : rgb = SpgDrawingConfig.PaperColor
                Case colorKeys.Margin : rgb = SpgDrawingConfig.MarginColor
                Case colorKeys.Grid : rgb = SpgDrawingConfig.GridLightColor
                Case colorKeys.BlockBorder : rgb = SpgDrawingConfig.GridColor
                Case colorKeys.SystemBorder : rgb = SpgDrawingConfig.SystemBorderColor
                Case colorKeys.PageCenter : rgb = SpgDrawingConfig.PageCenterColor
                Case colorKeys.UnitBackground : rgb = SpgDrawingConfig.CaptureModeUnitBackground
                Case colorKeys.Ref_2way : rgb = SpgDrawingConfig.RefrigerantTube_2way
                Case colorKeys.Ref_3way : rgb = SpgDrawingConfig.RefrigerantTube_3way
                Case colorKeys.ControlWire : rgb = SpgDrawingConfig.ControlWire
                Case colorKeys.GroupingWire : rgb = SpgDrawingConfig.GroupingWire
                ' When power wiring is not supported, rgb keeps the default value of Drawing.Color
                ' for the two power supply keys; their list items are not created later, so this
                ' value is never shown or written back.
                Case colorKeys.PowerSupply_Single : If _root.PowerWiringSupported Then rgb = SpgDrawingConfig.PowerSupplyWire_Single
                Case colorKeys.PowerSupply_Multiple : If _root.PowerWiringSupported Then rgb = SpgDrawingConfig.PowerSupplyWire_Multiple
            End Select
            ' Enum values are distinct, so Add never meets a duplicate key here.
            _colors.Add(ckey, rgb)
        Next

        ' The stored frequency is used directly as the list index, so index 0 shows 50Hz and index
        ' 1 shows 60Hz; RefrectionOptons casts the index back the same way.
        frequencyComboBox.Items.Add("50Hz")
        frequencyComboBox.Items.Add("60Hz")
        frequencyComboBox.SelectedIndex = _root.AppConfig.DefaultFrequency

        ' In domestic mode the frequency controls stay visible and the gas type controls are
        ' stacked 5 px below them. In overseas mode the frequency controls are hidden and the gas
        ' type controls take their exact position.
        Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                frequencyLabel.Visible = True
                frequencyComboBox.Visible = True

                '1個上のTop:50Hzコンボボックス + 5
                gasTypeLabel.Top = frequencyComboBox.Top + frequencyComboBox.Height + 5
                '1個上のTop:ガスタイプラベル + 5
                gasTypeComboBox.Top = gasTypeLabel.Top + gasTypeLabel.Height + 5

            Case Root.ApplicationModeKeys.海外版
                frequencyLabel.Visible = False
                frequencyComboBox.Visible = False
                gasTypeLabel.Top = frequencyLabel.Top
                gasTypeComboBox.Top = frequencyComboBox.Top
        End Select
        ' Fits the group box to its lowest visible control plus a 10 px bottom margin, after
        ' either layout above.
        defaultSettings_GroupBox.Height = gasTypeComboBox.Top + gasTypeComboBox.Height + 10

        ' Selects the item equal to the stored default gas type; if none matches, nothing is
        ' selected, and if several match, the last one wins.
        For i As Integer = 0 To FixedDatas.GasTypes.Count - 1
            gasTypeComboBox.Items.Add(FixedDatas.GasTypes(i))
            If FixedDatas.GasTypes(i) = _root.AppConfig.DefaultGasType Then
                gasTypeComboBox.SelectedIndex = gasTypeComboBox.Items.Count - 1
            End If
        Next

        ' The list is only created here; its images are drawn on Load, when RefreshListViewImage
        ' first runs.
        _imageList = New ImageList

        Me.companyNameTextBox.Text = _root.AppConfig.CompanyName
        Me.projectDataFolderTextBox.Text = _root.AppConfig.CurrentFolderPath
        Me.textExportFolderTextBox.Text = _root.AppConfig.TextExportFolderPath
        Me.dxfExportFolderTextBox.Text = _root.AppConfig.DXFExportFolderPath

        ' Any print mode other than 系統図 checks the second radio button.
        If _root.AppConfig.SystemDiagramPrintMode = SystemDiagramPrintModeKeys.系統図 Then
            Me.systemDiagramRadioButton1.Checked = True
        Else
            Me.systemDiagramRadioButton2.Checked = True
        End If

        ' 選択周波数等の初期表示
        Select Case _root.ApplicationMode
            ' The region panel exists only in overseas mode. If the stored region matches none of
            ' the four keys, no region button is checked, and RefrectionOptons then stores None.
            Case Root.ApplicationModeKeys.国内
                Me.settingOfUseRegion.Visible = False
            Case Root.ApplicationModeKeys.海外版
                Me.settingOfUseRegion.Visible = True
                If _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.Europe Then
                    Me.defaultRegionRadioButton1.Checked = True
                ElseIf _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.GeneralArea50Hz Then
                    Me.defaultRegionRadioButton2.Checked = True
                ElseIf _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.Oceania Then
                    Me.defaultRegionRadioButton3.Checked = True
                ElseIf _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.GeneralArea60Hz Then
                    Me.defaultRegionRadioButton4.Checked = True
                End If
        End Select

        With Me.systemDiagramSectionListView
            .BeginUpdate()
            .Items.Clear()
            ' Each section's caption is the resource key offset by secKey - 1. A section whose key
            ' value is 1 reads the base key 画面_環境設定_系統図印刷項目 itself, and value 6 reads base + 5.
            ' The Tag keeps the section key for write-back.
            For secKey As SystemDiagramSectionKeys = SystemDiagramSectionKeys.冷媒配管_配管サイズ To 6
                With .Items.Add(_root.TextManager.GetText(TextResourceKeys.画面_環境設定_系統図印刷項目 + secKey - 1))
                    .Tag = secKey
                    .Checked = _root.AppConfig.PrintSystemDiagramSection(secKey)
                End With
            Next
            .EndUpdate()
        End With

        ' The operation mode group is always hidden, and the company and default settings groups
        ' move up into its place. The folder group then sits 6 px below the company group.
        operationMode_GroupBox.Visible = False
        companyName_GroupBox.Top = operationMode_GroupBox.Top
        defaultSettings_GroupBox.Top = operationMode_GroupBox.Top
        selectFolder_GroupBox.Top = companyName_GroupBox.Bottom + 6

        ' ヘルプID登録
        root.SetHelpTopic(Me, HelpPageKeys.環境設定_環境設定)

    End Sub
#End Region

#Region "関数の定義"

    ''' <summary>
    ''' Rebuilds the color list and its swatches from _colors; it runs on Load and after every color
    ''' change.
    ''' </summary>
    Private Sub RefreshListViewImage()

        colorListView.BeginUpdate()
        colorListView.Items.Clear()
        ' Detaches the image list before its images are cleared, so the list view does not draw
        ' from a list that is being rebuilt.
        colorListView.SmallImageList = Nothing

        Dim bmp As Bitmap = Nothing
        Try
            _imageList.Images.Clear()
            _imageList.ImageSize = New System.Drawing.Size(16, 16)
            ' The handle is created first so that each Add copies the bitmap into the image list.
            Dim imageListHandle As IntPtr = _imageList.Handle
            ' Each swatch is filled with its color and framed in black; the frame uses width - 1
            ' and height - 1 so the right and bottom edges land inside the 16x16 image. The image
            ' key is the enum value as text, for example Ref_2way gives "7".
            For Each key In _colors.Keys
                Dim rgb As Drawing.Color = _colors.Item(key)
                bmp = New System.Drawing.Bitmap(16, 16)
                Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                Using br As New Drawing.SolidBrush(rgb)
                    g.FillRectangle(br, 0, 0, bmp.Size.Width, bmp.Size.Height)
                    g.DrawRectangle(Pens.Black, 0, 0, bmp.Size.Width - 1, bmp.Size.Height - 1)
                    _imageList.Images.Add(CInt(key).ToString(), bmp)
                End Using
                g.Dispose()
                bmp.Dispose()
            Next
        Catch ex As Exception
            ' A drawing failure is only reported; the list is still rebuilt below, and items whose
            ' image key was not added show no swatch.
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        colorListView.SmallImageList = _imageList

        ' An empty caption means the key is skipped, which happens only for the power supply keys
        ' when power wiring is unsupported; those keys then never appear and are never written
        ' back.
        For Each ckey As colorKeys In [Enum].GetValues(GetType(colorKeys))
            Dim caption As String = ""
            Select Case ckey
                Case colorKeys.BackGround : caption = "BackGround"
                Case colorKeys.Margin : caption = "MarginColor"
                Case colorKeys.Grid : caption = "Grid"
                Case colorKeys.BlockBorder : caption = "BlockBorder"
                Case colorKeys.SystemBorder : caption = "SystemBorder"
                Case colorKeys.PageCenter : caption = "PageCenter"
                Case colorKeys.UnitBackground : caption = "UnitBackground(Capture)"
                Case colorKeys.Ref_2way : caption = "RefTube(2way)"
                Case colorKeys.Ref_3way : caption = "RefTube(3way)"
                Case colorKeys.ControlWire : caption = "ControlWire"
                Case colorKeys.GroupingWire : caption = "GroupingWire"
                Case colorKeys.PowerSupply_Single : If _root.PowerWiringSupported Then caption = "PowerSupplyWire_Single"
                Case colorKeys.PowerSupply_Multiple : If _root.PowerWiringSupported Then caption = "PowerSupplyWire_Multiple"
            End Select
            If caption <> "" Then
                ' Uses the same numeric text as item key and image key, so each row shows its
                ' swatch. The Tag keeps the colorKeys value for the color dialog and for
                ' write-back.
                colorListView.Items.Add(CInt(ckey).ToString(), caption, CInt(ckey).ToString()).Tag = ckey
            End If
        Next
        colorListView.EndUpdate()

    End Sub

    ''' <summary>
    ''' Copies every control and the working colors into AppConfig and SpgDrawingConfig; only the OK
    ''' button calls this.
    ''' </summary>
    Private Sub RefrectionOptons()
        _root.AppConfig.CompanyName = Me.companyNameTextBox.Text
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' In overseas mode the default frequency is not read from the combo box and is derived
            ' from the chosen region further down.
            _root.AppConfig.DefaultFrequency = CType(frequencyComboBox.SelectedIndex, FrequencyKeys)
        End If
        ' Stores the combo box text, which is empty when nothing was selected during construction.
        _root.AppConfig.DefaultGasType = gasTypeComboBox.Text
        _root.AppConfig.CurrentFolderPath = Me.projectDataFolderTextBox.Text
        _root.AppConfig.TextExportFolderPath = Me.textExportFolderTextBox.Text
        _root.AppConfig.DXFExportFolderPath = Me.dxfExportFolderTextBox.Text

        ' Walks the list items rather than _colors, so colors whose rows were skipped keep their
        ' current configuration values.
        For Each item As ListViewItem In colorListView.Items
            Dim key As colorKeys = CType(item.Tag, colorKeys)
            Select Case key
                Case colorKeys.BackGround : SpgDrawingConfig.PaperColor = Me._colors(key)
                Case colorKeys.Margin : SpgDrawingConfig.MarginColor = Me._colors(key)
                Case colorKeys.Grid : SpgDrawingConfig.GridLightColor = Me._colors(key)
                Case colorKeys.BlockBorder : SpgDrawingConfig.GridColor = Me._colors(key)
                Case colorKeys.SystemBorder : SpgDrawingConfig.SystemBorderColor = Me._colors(key)
                Case colorKeys.PageCenter : SpgDrawingConfig.PageCenterColor = Me._colors(key)
                Case colorKeys.UnitBackground : SpgDrawingConfig.CaptureModeUnitBackground = Me._colors(key)
                Case colorKeys.Ref_2way : SpgDrawingConfig.RefrigerantTube_2way = Me._colors(key)
                Case colorKeys.Ref_3way : SpgDrawingConfig.RefrigerantTube_3way = Me._colors(key)
                Case colorKeys.ControlWire : SpgDrawingConfig.ControlWire = Me._colors(key)
                Case colorKeys.GroupingWire : SpgDrawingConfig.GroupingWire = Me._colors(key)
                Case colorKeys.PowerSupply_Single : SpgDrawingConfig.PowerSupplyWire_Single = Me._colors(key)
                Case colorKeys.PowerSupply_Multiple : SpgDrawingConfig.PowerSupplyWire_Multiple = Me._colors(key)
            End Select
        Next

        With Me.systemDiagramSectionListView
            Dim secKey As SystemDiagramSectionKeys
            For Each item As ListViewItem In .Items
                ' The Tag holds the section key set in the constructor, so each checkbox maps back
                ' to its own print section.
                secKey = item.Tag
                _root.AppConfig.PrintSystemDiagramSection(secKey) = item.Checked
            Next
        End With

        ' The first radio button means 系統図; any other state stores コメント.
        _root.AppConfig.SystemDiagramPrintMode = If(Me.systemDiagramRadioButton1.Checked, SystemDiagramPrintModeKeys.系統図, SystemDiagramPrintModeKeys.コメント)

        ' 選択周波数等の適用
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            ' Europe, general 50Hz and Oceania all store Hz50, and only general 60Hz stores Hz60.
            ' If no region button is checked, Hz50 and None are stored.
            If Me.defaultRegionRadioButton1.Checked Then
                _root.AppConfig.DefaultFrequency = FrequencyKeys.Hz50
                _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.Europe
            ElseIf Me.defaultRegionRadioButton2.Checked Then
                _root.AppConfig.DefaultFrequency = FrequencyKeys.Hz50
                _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.GeneralArea50Hz
            ElseIf Me.defaultRegionRadioButton3.Checked Then
                _root.AppConfig.DefaultFrequency = FrequencyKeys.Hz50
                _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.Oceania
            ElseIf Me.defaultRegionRadioButton4.Checked Then
                _root.AppConfig.DefaultFrequency = FrequencyKeys.Hz60
                _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.GeneralArea60Hz
            Else
                '初期値は50Hz
                _root.AppConfig.DefaultFrequency = FrequencyKeys.Hz50
                _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.None
            End If
        End If

    End Sub

#End Region

#Region "[イベントハンドラ]"

    ''' <summary>
    ''' キャンセルボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        ' Closes without calling RefrectionOptons, so color and text edits are discarded.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves the window bounds on every close, whatever the border style. this_FormClosed, attached
    ''' in the constructor, also runs on close and saves them only for sizable styles.
    ''' </summary>
    Private Sub Option_Dialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _root.AppConfig.SetFormBounds(Me)
    End Sub

    ''' <summary>
    ''' Runs alongside this_Load, which is attached in the constructor; this handler draws the
    ''' swatches.
    ''' </summary>
    Private Sub Option_Dialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshListViewImage()
    End Sub

    ''' <summary>
    ''' Changes only the working copy in _colors; the new color reaches SpgDrawingConfig only
    ''' through OK.
    ''' </summary>
    Private Sub colorSetting_Button_Click(sender As Object, e As EventArgs) Handles colorSetting_Button.Click
        If colorListView.SelectedItems.Count = 0 Then
            Return
        End If
        Dim dlg As New ColorDialog
        Dim key As colorKeys = CType(colorListView.SelectedItems(0).Tag, colorKeys)
        ' The color dialog opens on the color currently in the working copy for the selected row.
        dlg.Color = Me._colors(key)
        If dlg.ShowDialog = DialogResult.OK Then
            Me._colors(key) = dlg.Color
            RefreshListViewImage()
        End If
    End Sub

    ''' <summary>
    ''' OKボタンクリック
    ''' </summary>
    ''' <param name="sender">呼び出し元コントロール</param>
    ''' <param name="e">イベントデータを格納しているクラス</param>
    ''' <remarks></remarks>
    Private Sub ok_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ok_Button.Click
        ' Writes all edited values to the shared configuration objects.
        RefrectionOptons()
    End Sub

    ''' <summary>
    ''' Shared by the three browse buttons; the sender picks which text box is read as the start
    ''' folder and receives the chosen path. The dialog description follows the application mode's
    ''' language.
    ''' </summary>
    Private Sub BrowseButton_Click(sender As Object, e As EventArgs) Handles projectDataFolderBrowseButton.Click, textOutputFolderBrowseButton.Click, dxfOutputFolderBrowseButton.Click
        Dim fd As New System.Windows.Forms.FolderBrowserDialog
        Dim tbox As TextBox = Nothing
        If sender Is projectDataFolderBrowseButton Then
            tbox = projectDataFolderTextBox
        ElseIf sender Is textOutputFolderBrowseButton Then
            tbox = textExportFolderTextBox
        ElseIf sender Is dxfOutputFolderBrowseButton Then
            tbox = dxfExportFolderTextBox
        End If
        fd.SelectedPath = tbox.Text
        Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                fd.Description = "フォルダを選択してください。"
            Case Root.ApplicationModeKeys.海外版
                fd.Description = "Please select a folder."
        End Select
        If fd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            tbox.Text = fd.SelectedPath
        End If
    End Sub

    Private Sub colorListView_DoubleClick(sender As Object, e As EventArgs) Handles colorListView.DoubleClick
        If colorListView.SelectedItems.Count > 0 Then
            ' Reuses the color button's handler, so a double-click opens the color dialog for the
            ' selected row.
            Call colorSetting_Button.PerformClick()
        End If
    End Sub

    Private Sub positionSetting_Button_Click(sender As Object, e As EventArgs) _
        Handles positionSetting_Button.Click
        ' Shows the comment settings dialog modally, owned by this dialog, and disposes it when it
        ' closes.
        Using dlg As New CommentSettingsDialog(Me._root)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' 最近使ったファイルクリアボタンがクリックされた時の処理
    ''' </summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub clearRecentFilesButton_Click(sender As Object, e As EventArgs) Handles clearRecentFilesButton.Click
        Dim sCaption As String = Application.ProductName
        Dim iButton As MessageBoxButtons = MessageBoxButtons.YesNo
        Dim iIcon As MessageBoxIcon = MessageBoxIcon.Exclamation
        ' The second button, No, is the default, so pressing Enter does not clear the history.
        Dim iDefault As MessageBoxDefaultButton = MessageBoxDefaultButton.Button2
        ' The question is built from two text resources joined by a line break.
        If MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_環境設定, TestResourceOffsetKeys.Message, 2) _
                           & vbCrLf _
                           & _root.TextManager.GetText(TextResourceKeys.画面_環境設定, TestResourceOffsetKeys.Message, 3) _
                           , sCaption, iButton, iIcon, iDefault) _
            = System.Windows.Forms.DialogResult.Yes Then
            ' The stored history is cleared first, then the main window rebuilds its recent-file
            ' display from the now empty list.
            _root.Documents.ClearFileAccessHistrys()
            _root.MainWindow.RefreshDocumentFileAccessHistrys()
        End If
    End Sub

    Private Sub colorListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles colorListView.SelectedIndexChanged
        ' The color button is enabled only while a row is selected, which matches the early return
        ' in its handler.
        colorSetting_Button.Enabled = (colorListView.SelectedItems.Count > 0)
    End Sub

#End Region

#Region "フォーム関連処理"
    ''' <summary>
    ''' フォーム初期化処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForm()
        ' Records the designer size before any restored size is applied; this_Load later uses it
        ' as the minimum size. Size and position are restored only for resizable border styles.
        If Not Me.DesignMode Then
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                'コンフィグファイルからウィンドウの位置と大きさを復元する.
                Me.Size = _root.AppConfig.GetFormSize(Me)
                'フォームの位置をスクリーン内に調整する.
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub


    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.DesignMode Then
            ' Because _saveSize holds the designer size, the user cannot shrink the dialog below
            ' its designed layout.
            Me.MinimumSize = _saveSize      'Minimum Sizeを現在のサイズに設定
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' コンフィグファイルにウィンドウの位置と大きさを保存する.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub
    ''' <summary>
    ''' フォーム初期化処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog() As Boolean
        ' Same as the document overload with Nothing, which falls back to the active document.
        If Me.DesignMode Then Return False
        Return InitializeOfDialog(Nothing)
    End Function
    ''' <summary>
    ''' フォーム初期化処理
    ''' </summary>
    ''' <param name="document">ドキュメント</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog(ByVal document As Lorvolin.DocumentObjects.Document) As Boolean
        ' Returns False in design mode or when there is no main window. Otherwise it uses the
        ' given document, or the active document when given Nothing, and fixes the minimum size at
        ' the current size.
        If Me.DesignMode Then Return False
        Dim ret As Boolean = False
        If Not _root.MainWindow Is Nothing Then
            _root.BeginWaitCursor()

            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If
            Me.MinimumSize = Me.Size
            ret = True
        End If
        Return ret
    End Function
#End Region

    Private Sub companyNameTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) _
        Handles companyNameTextBox.KeyPress

        ' Only Enter is checked. Lines are counted as carriage returns plus one, so text holding 7
        ' returns counts as 8 lines, and the new Enter is suppressed.
        If e.KeyChar <> ControlChars.Cr Then
            Return
        End If

        Dim newValue As String = Me.companyNameTextBox.Text
        Dim lineCount As Integer = 1
        For i As Integer = 0 To newValue.Length - 1
            If newValue.Substring(i, 1) = ControlChars.Cr Then
                lineCount += 1
            End If
        Next
        If lineCount >= 8 Then
            e.Handled = True
        End If

    End Sub

    Private Sub companyNameTextBox_TextChanged(sender As Object, e As EventArgs) _
        Handles companyNameTextBox.TextChanged

        ' Covers text that arrives without KeyPress, such as pasted text. The text is cut just
        ' before the eighth carriage return, so at most eight lines remain. Setting Text raises
        ' this event again, but the shorter text has only seven returns and is left as it is.
        Dim newValue As String = Me.companyNameTextBox.Text
        Dim lineCount As Integer = 0
        Dim removeStartIndex As Integer = -1
        For i As Integer = 0 To newValue.Length - 1
            If newValue.Substring(i, 1) = ControlChars.Cr Then
                lineCount += 1
            End If
            If lineCount >= 8 Then
                removeStartIndex = i
                Exit For
            End If
        Next
        If removeStartIndex > -1 Then
            Me.companyNameTextBox.Text = newValue.Substring(0, removeStartIndex)
        End If

    End Sub

End Class
End Namespace
