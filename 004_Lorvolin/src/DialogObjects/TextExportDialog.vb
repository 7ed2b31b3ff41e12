' Builds a dialog where the user picks a destination folder and any of six CSV outputs, and then
' runs one export object for each checked box. The constructor sets a wait cursor and restores a
' saved window size in InitializeForm. It then fills the folder box and the per-output file names
' in SetDatas, and in 海外版 mode it hides the total-table rows. Every CheckedChanged handler and the
' select-all button route through SetEnableState, which keeps the OK button and the file-name
' heading in step with the checkboxes. OK_Button_Click walks the group box's checkboxes, exports
' each checked one in turn and stops at the first failure. Load and FormClosed restore the cursor
' and minimum size, and save the window bounds.
Imports Lorvolin.TextExportObjects
Imports Lorvolin.TextResourceKeys
Imports Lorvolin.TestResourceOffsetKeys

Namespace DialogObjects
''' <summary>
''' テキスト出力ダイアログ
''' </summary>
Friend Class TextExportDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ルート
    ''' </summary>
    Protected _root As Root = Nothing

    ''' <summary>
    ''' 処理対象の製品データ
    ''' </summary>
    Protected _document As DocumentObjects.Document = Nothing

    ''' <summary>
    ''' 最小サイズ記憶用
    ''' </summary>
    Private _saveSize As New System.Drawing.Size

    ''' <summary>
    '''  拡張子
    ''' </summary>
    Protected Const _extName As String = "csv"

    ''' <summary>
    ''' ファイル名表示用ツールチップ
    ''' </summary>
    Protected _fileNameToolTip As New ToolTip

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal root As Root)

        ' The busy cursor set here is only reset to the default in this_Load, so the main window
        ' stays busy until this dialog has loaded.
        root.MainWindow.Cursor = System.Windows.Forms.Cursors.WaitCursor

        _root = root

        ' This starts as the active document, and InitializeOfDialog may replace it later.
        _document = root.ActiveDocument

        ' Load and FormClosed are wired by AddHandler instead of Handles clauses, so they are
        ' attached before InitializeComponent and are ready for the first Load.
        AddHandler Load, AddressOf Me.this_Load
        AddHandler FormClosed, AddressOf Me.this_FormClosed

        InitializeComponent()
        ' This runs after InitializeComponent, so Size and FormBorderStyle hold the designer
        ' values when InitializeForm records the minimum size and then applies a stored size.
        InitializeForm()

        '初期化
        _root.TextManager.InitializeWindow(Me)

        ' SetDatas comes after the window text is initialised, and it reads the checkbox states as
        ' the designer left them to set label visibility.
        SetDatas()

        ' This runs after SetDatas, so in 海外版 mode its hiding of the total-table labels overrides
        ' the visibility that SetDatas just gave them.
        If (_root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
            SetControlProperties()
        End If

        root.SetHelpTopic(Me, HelpPageKeys.エクスポート_テキスト)

    End Sub

    ''' <summary>
    ''' データをセットする
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SetDatas()

        ' ファイル保存場所のフォルダのパス
        exportLocationTextBox.Text = _root.AppConfig.TextExportFolderPath

        ' Each file name is the subject name, an underscore, a label text and the csv extension.
        ' For example, subject "P1" with label text "X" gives "P1_X.csv". Offsets 1 to 6 pick the
        ' label for each of the six outputs in the order below.
        Dim subjectName As String = _root.ActiveDocument.Properties.SubjectName

        systemFileNameLabel.Text = subjectName & "_" & _
                _root.TextManager.GetText(TextResourceKeys.エクスポート, TestResourceOffsetKeys.Label, 1) & "." & _extName
        outdoorUnitFileNameLabel.Text = subjectName & "_" & _
                _root.TextManager.GetText(TextResourceKeys.エクスポート, TestResourceOffsetKeys.Label, 2) & "." & _extName
        indoorUnitFileNameLabel.Text = subjectName & "_" & _
                _root.TextManager.GetText(TextResourceKeys.エクスポート, TestResourceOffsetKeys.Label, 3) & "." & _extName
        totalTableFileNameLabel.Text = subjectName & "_" & _
                _root.TextManager.GetText(TextResourceKeys.エクスポート, TestResourceOffsetKeys.Label, 4) & "." & _extName
        totalTableDetailsFileNameLabel.Text = subjectName & "_" & _
                _root.TextManager.GetText(TextResourceKeys.エクスポート, TestResourceOffsetKeys.Label, 5) & "." & _extName
        actualCapacityFileNameLabel.Text = subjectName & "_" & _
                _root.TextManager.GetText(TextResourceKeys.エクスポート, TestResourceOffsetKeys.Label, 6) & "." & _extName

        ' A file-name label is visible only while its checkbox is checked, and each CheckedChanged
        ' handler keeps this true afterwards.
        systemFileNameLabel.Visible = systemCheckBox.Checked
        outdoorUnitFileNameLabel.Visible = outdoorUnitCheckBox.Checked
        indoorUnitFileNameLabel.Visible = indoorUnitCheckBox.Checked
        totalTableFileNameLabel.Visible = totalTableCheckBox.Checked
        totalTableDetailsFileNameLabel.Visible = totalTableDetailsCheckBox.Checked
        actualCapacityFileNameLabel.Visible = actualCapacityCheckBox.Checked

        ' Each tooltip shows the full name in case the label is too narrow. The tooltip text is
        ' set only here, so it must be reset if the label text ever changes.
        _fileNameToolTip.SetToolTip(systemFileNameLabel, systemFileNameLabel.Text)
        _fileNameToolTip.SetToolTip(outdoorUnitFileNameLabel, outdoorUnitFileNameLabel.Text)
        _fileNameToolTip.SetToolTip(indoorUnitFileNameLabel, indoorUnitFileNameLabel.Text)

        _fileNameToolTip.SetToolTip(totalTableFileNameLabel, totalTableFileNameLabel.Text)
        _fileNameToolTip.SetToolTip(totalTableDetailsFileNameLabel, totalTableDetailsFileNameLabel.Text)
        _fileNameToolTip.SetToolTip(actualCapacityFileNameLabel, actualCapacityFileNameLabel.Text)

        ' This sets the initial OK and heading state to match the designer's checked boxes.
        SetEnableState()
    End Sub

    ''' <summary>
    ''' 海外版でのコントロール調整
    ''' </summary>
    ''' <remarks>海外版では合計表は設置されないため非表示にする</remarks>
    Protected Sub SetControlProperties()

        '合計表、合計表詳の関連のコントロール非表示
        Me.totalTableCheckBox.Visible = False
        ' Only Visible is changed here and Checked is left alone. OK_Button_Click guards these two
        ' outputs with a separate test of the 国内 mode.
        Me.totalTableDetailsCheckBox.Visible = False
        Me.totalTableFileNameLabel.Visible = False
        Me.totalTableDetailsFileNameLabel.Visible = False

        '設定値のチェックボックス、ファイル名欄のコントロールの
        'Y軸の位置を変更  
        Me.actualCapacityCheckBox.Location = New System.Drawing.Point( _
                Me.actualCapacityCheckBox.Location.X, totalTableCheckBox.Location.Y)
        ' The actual-capacity row moves up to the Y of the hidden total-table row to close the
        ' gap, and its X is kept.
        Me.actualCapacityFileNameLabel.Location = New System.Drawing.Point( _
                Me.actualCapacityFileNameLabel.Location.X, totalTableFileNameLabel.Location.Y)

    End Sub


    ''' <summary>
    ''' EnabledおよびVisibleをセットする
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SetEnableState()

        ' OK is enabled when at least one checkbox in the group box is checked. The loop does not
        ' test Visible, so a hidden checked box still counts.
        Dim enabled As Boolean = False

        ' Only direct children of exportObjectsGroupBox are examined, so a checkbox nested in
        ' another container inside it would be ignored here and in OK_Button_Click.
        For Each control As Windows.Forms.Control In Me.exportObjectsGroupBox.Controls
            If TypeOf (control) Is CheckBox Then
                If DirectCast(control, CheckBox).Checked Then
                    enabled = True
                    Exit For
                End If
            End If
        Next

        Me.OK_Button.Enabled = enabled
        Me.fileNameLabel.Visible = enabled

    End Sub

    ''' <summary>
    ''' OK_Buttonのクリックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        '処理ファイルパス
        Dim filePath As String = Me.exportLocationTextBox.Text
        ' A backslash is appended only to a non-empty path that lacks one. For example, "C:\out"
        ' becomes "C:\out\", while "C:\out\" is left as it is. An empty box leaves just the bare
        ' file name to be passed on.
        Dim dividecode As String = "\"
        '処理ファイルパスに\を追加
        If filePath.Length > 0 AndAlso Not filePath.EndsWith(dividecode) Then
            filePath = filePath + dividecode
        End If

        ' flg holds the result of the most recent export. A failure sets it False and ends the
        ' loop, so later checked boxes are not exported, and one failure is enough for the warning
        ' message.
        Dim flg As Boolean = False

        ' Exports run in the order of the group box's Controls collection, not in the order of the
        ' If chain below.
        For Each control As Windows.Forms.Control In Me.exportObjectsGroupBox.Controls

            If TypeOf (control) Is CheckBox Then

                Dim checkBox As CheckBox = DirectCast(control, CheckBox)

                If checkBox.Checked Then

                    '出力先
                    Dim fileName As String = filePath
                    Dim textExportObject As TextExportObjectBase = Nothing

                    ' The checkbox is identified by reference. Each branch appends that output's
                    ' file-name label, as built in SetDatas, to the folder path and creates the
                    ' matching export object.
                    If checkBox Is systemCheckBox Then
                        fileName = fileName + systemFileNameLabel.Text
                        textExportObject = New TextExportTubingSystems(_root, fileName)

                    ElseIf checkBox Is outdoorUnitCheckBox Then
                        fileName = fileName + outdoorUnitFileNameLabel.Text
                        textExportObject = New TextExportOutdoorUnits(_root, fileName)

                    ElseIf checkBox Is indoorUnitCheckBox Then
                        fileName = fileName + indoorUnitFileNameLabel.Text
                        textExportObject = New TextExportIndoorUnits(_root, fileName)

                    ElseIf checkBox Is totalTableCheckBox Then
                        ' The total table export object is built through ObjectCreator, and only
                        ' in 国内 mode.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then '海外版では無効
                            fileName = fileName + totalTableFileNameLabel.Text
                            textExportObject = _root.ObjectCreator.CreateTextExportTotalTable(_root, fileName)
                        End If

                    ElseIf checkBox Is totalTableDetailsCheckBox Then
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then '海外版では無効
                            fileName = fileName + totalTableDetailsFileNameLabel.Text
                            textExportObject = _root.ObjectCreator.CreateTextExportTotalTabledetails(_root, fileName)
                        End If

                    ElseIf checkBox Is actualCapacityCheckBox Then
                        fileName = fileName + actualCapacityFileNameLabel.Text
                        textExportObject = New TextExportActualCapacity(_root, fileName)
                    End If

                    ' Export returns whether it succeeded. A True result moves on to the next
                    ' checkbox.
                    If textExportObject.Export Then
                        flg = True
                    Else
                        flg = False
                        Exit For
                    End If

                End If
            End If

        Next

        ' One summary message is shown. The success text appears only if the last export attempted
        ' succeeded, which, given the early exit, means every attempted export did.
        If flg Then
            MessageBox.Show(_root.TextManager.GetText(エクスポート, Message, 4), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(_root.TextManager.GetText(エクスポート, Message, 5), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' DialogResult is OK even after a failed export, so the caller cannot tell success from
        ' failure by this value.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    ''' <summary>
    ''' Cancel_Buttonのクリックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        ' Cancel closes without exporting, and FormClosed still saves the bounds for a sizable
        ' form.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()

    End Sub

    ''' <summary>
    ''' 全選択ボタンのクリックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub selectAllButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles selectAllButton.Click

        For Each control As Windows.Forms.Control In Me.exportObjectsGroupBox.Controls

            If TypeOf (control) Is CheckBox Then

                Dim checkBox As CheckBox = DirectCast(control, CheckBox)

                ' Only visible checkboxes are ticked, so in 海外版 mode the hidden total-table boxes
                ' stay unchecked.
                If checkBox.Visible Then
                    checkBox.Checked = True
                End If
            End If

        Next
        ' EnabledおよびVisibleをセット
        SetEnableState()

    End Sub

    ''' <summary>
    ''' ファイル保存場所の参照ボタン
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub exportLocationRefButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles exportLocationRefButton.Click

        Dim folderBrowserDialog As New FolderBrowserDialog
        folderBrowserDialog.Description = _root.TextManager.GetText(TextResourceKeys.エクスポート, _
                                                                   TestResourceOffsetKeys.Message, 8)
        ' Browsing starts at the folder currently in the text box, and the new choice replaces it
        ' only when the user confirms with OK.
        folderBrowserDialog.SelectedPath = Me.exportLocationTextBox.Text

        If (folderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK) Then

            Me.exportLocationTextBox.Text = folderBrowserDialog.SelectedPath

        End If

        ' The dialog is disposed explicitly because it is created anew on each click.
        folderBrowserDialog.Dispose()

    End Sub

    ''' <summary>
    ''' チェックボックス関連
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub systemCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles systemCheckBox.CheckedChanged
        ' This handler and the five like it each tie one label's visibility to its checkbox, then
        ' refresh the OK button and heading through SetEnableState.
        Me.systemFileNameLabel.Visible = Me.systemCheckBox.Checked
        ' EnabledおよびVisibleをセット
        SetEnableState()
    End Sub

    ''' <summary>
    ''' チェックボックス関連
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub outdoorUnitCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles outdoorUnitCheckBox.CheckedChanged
        Me.outdoorUnitFileNameLabel.Visible = Me.outdoorUnitCheckBox.Checked
        ' EnabledおよびVisibleをセット
        SetEnableState()
    End Sub

    ''' <summary>
    ''' チェックボックス関連
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub indoorUnitCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles indoorUnitCheckBox.CheckedChanged
        Me.indoorUnitFileNameLabel.Visible = Me.indoorUnitCheckBox.Checked
        ' EnabledおよびVisibleをセット
        SetEnableState()
    End Sub

    ''' <summary>
    ''' チェックボックス関連
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub totalTableCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles totalTableCheckBox.CheckedChanged
        Me.totalTableFileNameLabel.Visible = Me.totalTableCheckBox.Checked
        ' EnabledおよびVisibleをセット
        SetEnableState()
    End Sub

    ''' <summary>
    ''' チェックボックス関連
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub totalTableDetailsCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles totalTableDetailsCheckBox.CheckedChanged
        Me.totalTableDetailsFileNameLabel.Visible = Me.totalTableDetailsCheckBox.Checked
        ' EnabledおよびVisibleをセット
        SetEnableState()
    End Sub

    ''' <summary>
    ''' チェックボックス関連
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub actualCapacityCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles actualCapacityCheckBox.CheckedChanged
        Me.actualCapacityFileNameLabel.Visible = Me.actualCapacityCheckBox.Checked
        ' EnabledおよびVisibleをセット
        SetEnableState()
    End Sub

    ''' <summary>
    ''' 外見の整形
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForm()

        ' In the designer _root is not set, so the sizing logic is skipped there.
        If Me.DesignMode = False Then

            ' 外観の整形
            _saveSize = New System.Drawing.Size(Size.Width, Size.Height)

            ' サイズ可変の場合、直前のサイズを適用。表示位置を調整
            If (FormBorderStyle = FormBorderStyle.Sizable) OrElse _
               (FormBorderStyle = FormBorderStyle.SizableToolWindow) Then

                ' A stored size and screen position replace the designer size only for sizable
                ' border styles. _saveSize was captured first, so it keeps the designer size.
                Size = _root.AppConfig.GetFormSize(Me)

                _root.AppConfig.SetFormPosInScreen(Me)
            End If

        End If

    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.DesignMode = False Then

            ' MinimumSize is applied at Load, after any stored size, so the user cannot shrink the
            ' dialog below its designer size.
            MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default

        End If

    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' サイズ可変の場合、サイズを記憶
        If (FormBorderStyle = FormBorderStyle.Sizable) OrElse _
           (FormBorderStyle = FormBorderStyle.SizableToolWindow) Then
            ' Bounds are saved only for the same sizable styles that InitializeForm restores, so
            ' save and restore stay symmetric.
            _root.AppConfig.SetFormBounds(Me)
        End If

    End Sub

    ''' <summary>
    ''' This returns False in design mode, and otherwise delegates with Nothing so that the active
    ''' document is used.
    ''' </summary>
    Public Function InitializeOfDialog() As Boolean

        If Me.DesignMode Then
            Return False
        End If

        Return InitializeOfDialog(Nothing)

    End Function

    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean

        If Me.DesignMode Then
            Return False
        End If

        Dim bRes As Boolean = False

        ' Without a main window nothing changes and the function returns False. Otherwise it
        ' succeeds.
        If _root.MainWindow IsNot Nothing Then

            ' カーソルをビジーに
            _root.BeginWaitCursor()

            ' A given document replaces the one set in the constructor, and Nothing falls back to
            ' the active document.
            _document = document

            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If

            ' 最小サイズを現在のサイズにする
            Me.MinimumSize = Me.Size

            bRes = True

        End If

        Return bRes

    End Function

End Class
End Namespace
