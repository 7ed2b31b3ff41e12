' Shows a file-properties dialog in two modes: creating a new file, or editing the active document
' when showProperty is True. The constructor records the root, arranges group boxes for the
' application mode and shows a wait cursor until Load resets it. The Load handler fills the
' controls either from the active document's properties or from AppConfig defaults. The floor
' manager button may create a blank Document that the OK check and the Document property then
' expose. The three note-style text boxes share save and reload handlers that write to or read
' from AppConfig.
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Friend Class filePropertyDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' このプロパティダイアログを呼び出しているrootオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Protected _root As Root = Nothing

    ''' <summary>
    ''' プロパティの設定に使うドキュメント
    ''' </summary>
    ''' <remarks></remarks>
    Protected _document As Document = Nothing

    ''' <summary>
    ''' ページ設定に変更があったかを表すフラグ
    ''' </summary>
    ''' <remarks></remarks>
    Protected _pageSettingChanged As Boolean = False

    ''' <summary>
    ''' 物件プロパティを表示するかを表すフラグ
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _showProperty As Boolean = False

#Region " コンストラクタ "

    ''' <summary>
    ''' _root must be assigned before InitializeForm and the TextManager call below, since both read
    ''' it.
    ''' </summary>
    Public Sub New(ByVal root As Root, Optional ByVal showProperty As Boolean = False)

        MyBase.New()

        'マウスカーソルの設定
        root.MainWindow.Cursor = Cursors.WaitCursor

        'rootオブジェクトの参照を取得
        _root = root
        ' This stays Nothing for a new file or when no document is open. The floor button and the
        ' OK check handle that case.
        If showProperty Then
            _document = root.ActiveDocument
        End If

        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
        InitializeForm()

        'プロパティの表示フラグを保存
        _showProperty = showProperty

        'テキスト管理クラスの初期化
        root.TextManager.InitializeWindow(Me)

        'ダイアログの戻り値を初期化
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        '運用モード毎の設定
        Select Case _root.ApplicationMode

            ' In domestic mode the boxes run left to right as frequency, gas type, canvas size,
            ' with a 6-pixel gap between each.
            Case Root.ApplicationModeKeys.国内

                '国内モードの時は、周波数の選択を可とする
                Me.frequencyGroupBox.Visible = True

                '各グループボックスの位置合わせ
                Me.gasTypeGroupBox.Left = Me.frequencyGroupBox.Left + Me.frequencyGroupBox.Width + 6
                Me.canvasSizeGroupBox.Left = Me.gasTypeGroupBox.Left + Me.gasTypeGroupBox.Width + 6

            ' With the frequency box hidden, the gas-type box takes its left position so no empty
            ' gap is left.
            Case Root.ApplicationModeKeys.海外版

                '海外版の時は、周波数は選択不可とする
                Me.frequencyGroupBox.Visible = False

                '各グループボックスの位置合わせ
                Me.gasTypeGroupBox.Left = Me.frequencyGroupBox.Left
                Me.canvasSizeGroupBox.Left = Me.gasTypeGroupBox.Left + Me.gasTypeGroupBox.Width + 6

        End Select

        If showProperty Then

            ' In property mode the title is replaced with a different text from the same resource
            ' group.
            Me.Text = _root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, TestResourceOffsetKeys.Base, 1)

        End If

        ' Values assigned to the control later, the default 9 and the document's
        ' DefaultBlockCount, must fall within 5 to 99, or NumericUpDown raises an exception.
        blockSizeNumericUpDown.Maximum = 99
        blockSizeNumericUpDown.Minimum = 5

        'ヘルプ対応
        root.SetHelpTopic(Me, HelpPageKeys.物件ファイル_新規ファイル)
    End Sub

#End Region

#Region " 画面コントロールのイベント "

    ''' <summary>
    ''' Runs on the same Load event as this_Load. The combo items must be added before any
    ''' SelectedIndex or Text is set below.
    ''' </summary>
    Private Sub filePropertyDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '周波数の候補を設定
        Me.frequencyComboBox.Items.Add("50Hz")
        ' Item order matters: index 0 is 50 Hz and index 1 is 60 Hz, matching the Cycle check and
        ' the CInt of DefaultFrequency below.
        Me.frequencyComboBox.Items.Add("60Hz")

        'ガス種の候補を設定
        For i As Integer = 0 To FixedDataObjects.FixedDatas.GasTypes.Count - 1
            Me.gasTypeComboBox.Items.Add(FixedDataObjects.FixedDatas.GasTypes.Item(i))
        Next i

        If _showProperty And _root.ActiveDocument IsNot Nothing Then

            Me.projectNameTextBox.Text = _root.ActiveDocument.Properties.SubjectName
            Me.designerTextBox.Text = _root.ActiveDocument.Properties.DesignerName
            Me.notesTextBox.Text = _root.ActiveDocument.Properties.SubjectNote
            Me.disclaimerTextBox.Text = _root.ActiveDocument.Properties.Disclaimer
            Me.clausesTextBox.Text = _root.ActiveDocument.Properties.Clauses

            '周波数の選択肢インデックス
            If _root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50 Then

                ' Any Cycle other than Hz50 selects 60 Hz.
                Me.frequencyComboBox.SelectedIndex = 0

            Else

                Me.frequencyComboBox.SelectedIndex = 1

            End If

            Me.gasTypeComboBox.Text = _root.ActiveDocument.Properties.GasTypeName
            Me.blockSizeNumericUpDown.Value = _root.ActiveDocument.Properties.DefaultBlockCount

            '描画モードの項目を非表示にする分、項目を上に移動する
            Dim moveUpHeight As Integer = Me.drawingModeGroupBox.Height + (Me.frequencyGroupBox.Top - Me.drawingModeGroupBox.Bottom)

            Me.frequencyGroupBox.Location = New Drawing.Point(Me.frequencyGroupBox.Left, Me.frequencyGroupBox.Top - moveUpHeight)
            Me.gasTypeGroupBox.Location = New Drawing.Point(Me.gasTypeGroupBox.Left, Me.gasTypeGroupBox.Top - moveUpHeight)
            Me.canvasSizeGroupBox.Location = New Drawing.Point(Me.canvasSizeGroupBox.Left, Me.canvasSizeGroupBox.Top - moveUpHeight)
            Me.notesGroupBox.Location = New Drawing.Point(Me.notesGroupBox.Left, Me.notesGroupBox.Top - moveUpHeight)
            Me.Size = New Drawing.Size(Me.Width, Me.Height - moveUpHeight)

            Me.drawingModeGroupBox.Visible = False

        Else

            ' DefaultFrequency is used directly as an index, so 0 means 50 Hz and 1 means 60 Hz.
            Me.frequencyComboBox.SelectedIndex = CInt(_root.AppConfig.DefaultFrequency)
            ' FindString returns -1 when no item starts with the configured gas type, which leaves
            ' no gas type selected.
            Me.gasTypeComboBox.SelectedIndex = Me.gasTypeComboBox.FindString(_root.AppConfig.DefaultGasType)
            Me.blockSizeNumericUpDown.Value = 9

            ' The default drawing mode depends on the mode: schematic for domestic, drawing
            ' capture for overseas. Checking a radio button also fires the handler that enables
            ' the floor button.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                Me.schematicRadioButton.Checked = True

            ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

                Me.drawingCaptureRadioButton.Checked = True

            End If

            Me.notesTextBox.Text = _root.AppConfig.Notes
            Me.disclaimerTextBox.Text = _root.AppConfig.Disclaimer
            Me.clausesTextBox.Text = _root.AppConfig.Clauses

        End If

    End Sub

#End Region

#Region " ウィンドウ制御 "

    ''' <summary>
    ''' フォームのサイズと位置をAppConfigから復元します.
    ''' </summary>
    ''' <remarks>InitializeComponent()呼び出しの後で呼びます.</remarks>
    Public Sub InitializeForm()

        ' Only resizable forms have their size and position restored, matching the condition under
        ' which this_FormClosed saves them.
        If Not Me.DesignMode Then
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable _
                OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then

                '大きさと位置を戻す
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)

            End If
        End If

    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not Me.DesignMode Then

            'マウスカーソルの設定
            Me._root.MainWindow.Cursor = Cursors.Default

        End If

    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' Saves the bounds that InitializeForm restores the next time a resizable form opens.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable _
            OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then

            Me._root.AppConfig.SetFormBounds(Me)

        End If

    End Sub

#End Region

#Region " フロア管理ダイアログの開始 "

    Private Sub _floorManagerButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _floorManagerButton.Click

        ' The blank document is kept in _document, so later clicks edit the same floors, and the
        ' OK check and the Document property see it.
        If _document Is Nothing Then
            _document = New Document(_root.Documents, 0, _root.MainWindow.SdoWrapper)
        End If

        Dim dlg As New FloorManagerDialog(_root, _document, True, False)

        ' The flag is replaced on each OK, so it reflects only the most recent accepted
        ' floor-manager session; Cancel keeps the previous value.
        If dlg.ShowDialog = DialogResult.OK Then

            'ページ設定に変更があったかのフラグを保存
            _pageSettingChanged = dlg.PageSettingChanged

        End If

        'ダイアログの解放
        dlg.Dispose()

    End Sub

#End Region

#Region " 描画モードの設定についてのイベント "

    Private Sub DrawingModeRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles schematicRadioButton.CheckedChanged, drawingCaptureRadioButton.CheckedChanged

        ' Enabled is set from which radio button raised the event, not from its Checked value.
        Me._floorManagerButton.Enabled = sender Is Me.drawingCaptureRadioButton

    End Sub

#End Region
    ''' <summary>
    ''' ページ設定に変更があったかを取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PageSettingChanged() As Boolean
        Get
            Return Me._pageSettingChanged
        End Get
    End Property

    ''' <summary>
    ''' プロパティを適用したドキュメントを取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Document() As Document
        Get
            ' Returns the active document in property mode, the document created by the floor
            ' manager button if one was created, and otherwise Nothing.
            Return Me._document
        End Get
    End Property

#Region " ボタンイベント "

    ''' <summary>
    ''' OKボタンのClickイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' The floor check applies only when creating a new file with drawing capture selected. It
        ' needs a document with at least one floor, which can only come from the floor manager
        ' button.
        If Not Me._showProperty Then
            If drawingCaptureRadioButton.Checked Then
                Dim floorSet As Boolean = False

                If Me._document IsNot Nothing Then
                    If Me._document.Floors.Count > 0 Then
                        floorSet = True
                    End If
                End If

                If Not floorSet Then
                    System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, TestResourceOffsetKeys.Message, 1) & Microsoft.VisualBasic.vbNewLine & _
                                                         _root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, TestResourceOffsetKeys.Message, 2), _
                                                         System.Windows.Forms.Application.ProductName, _
                                                         System.Windows.Forms.MessageBoxButtons.OK, _
                                                         System.Windows.Forms.MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
        End If

        ' Hide leaves the form undisposed, so the caller can still read Document and
        ' PageSettingChanged after ShowDialog returns.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' 初期化ボタンのClickイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _notesSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _notesSaveButton.Click, _disclaimerSaveButton.Click, _clausesSaveButton.Click

        Dim currentValue As String = ""
        Dim defaultValue As String = ""
        Dim targetValue As String = ""
        Dim isDefaultSetting As Boolean = False

        ' One handler serves all three save buttons. The sender chooses which text box is read and
        ' which AppConfig value is written, and targetValue is the label inserted into the
        ' messages.
        If sender Is Me._notesSaveButton Then

            currentValue = Me.notesTextBox.Text
            defaultValue = Me._root.AppConfig.Notes
            targetValue = _root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, 138)

        ElseIf sender Is Me._disclaimerSaveButton Then

            currentValue = Me.disclaimerTextBox.Text
            defaultValue = Me._root.AppConfig.Disclaimer
            targetValue = _root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, 129)

        ElseIf sender Is Me._clausesSaveButton Then

            currentValue = Me.clausesTextBox.Text
            defaultValue = Me._root.AppConfig.Clauses
            targetValue = _root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, 130)

        End If

        ' Non-empty text asks for confirmation, with the text shown above the question. Empty text
        ' only shows a warning and never changes AppConfig.
        If currentValue <> "" Then

            If Windows.Forms.MessageBox.Show(currentValue + vbNewLine + vbNewLine + String.Format(_root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, TestResourceOffsetKeys.Message, 3), targetValue), _
                                             Windows.Forms.Application.ProductName, _
                                             Windows.Forms.MessageBoxButtons.YesNo, _
                                             Windows.Forms.MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then

                '初期化フラグを設定
                isDefaultSetting = True

            End If

        Else

            '確認メッセージをだして, 更新フラグは変更しない
            Windows.Forms.MessageBox.Show(String.Format(_root.TextManager.GetText(TextResourceKeys.画面_物件新規作成, TestResourceOffsetKeys.Message, 4), targetValue), _
                                          Windows.Forms.Application.ProductName, _
                                          Windows.Forms.MessageBoxButtons.OK, _
                                          Windows.Forms.MessageBoxIcon.Exclamation)

        End If

        '初期化実行
        If isDefaultSetting Then

            ' The text box's current text becomes the new AppConfig default, which later new files
            ' load in filePropertyDialog_Load.
            If sender Is Me._notesSaveButton Then
                _root.AppConfig.Notes = currentValue

            ElseIf sender Is Me._disclaimerSaveButton Then
                _root.AppConfig.Disclaimer = currentValue

            ElseIf sender Is Me._clausesSaveButton Then
                _root.AppConfig.Clauses = currentValue

            End If

        End If

    End Sub

    ''' <summary>
    ''' 初期値ボタンのClickイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _notesInitialValueButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _notesInitialValueButton.Click, _disclaimerInitialValueButton.Click, _clausesInitialValueButton.Click

        ' Replaces the text box contents with the stored AppConfig default without asking, so
        ' unsaved edits in that box are lost.
        If sender Is Me._notesInitialValueButton Then
            notesTextBox.Text = _root.AppConfig.Notes

        ElseIf sender Is Me._disclaimerInitialValueButton Then
            disclaimerTextBox.Text = _root.AppConfig.Disclaimer

        ElseIf sender Is Me._clausesInitialValueButton Then
            clausesTextBox.Text = _root.AppConfig.Clauses

        End If

    End Sub



#End Region

End Class
End Namespace
