' Handles the events of a dialog that places a background image or CAD drawing on a drawing page,
' calibrates its scale with measurement bars, and sets its opacity. The file buttons pick a file
' and pass it to UpdateBackgroundFile or UpdateCadFile, and the page is marked unsaved only when
' the load succeeds. Scale adjustment starts with StartBackgroundAdjust, gathers values in
' _workBackgroundAdjustValue from grid edits and bar handle drags, and ends with either
' RunBackgroundAdjust plus EndBackgroundAdjust (OK) or EndBackgroundAdjust alone (Cancel). Each
' step collects its changes in an undo buffer, which is added to the page only when it is not
' empty. Shapes tagged with MeasureShapeTag cannot be pasted or deleted, and most page events just
' call RefreshUI so the toolbar and menus follow the page state.
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Belnedex.CadDrawing
Imports Belnedex.DrawingObjects
Imports Belnedex.Utilities


Namespace DialogObjects

    Partial Public Class BackgroundImportDialogEx
        Inherits System.Windows.Forms.Form

#Region "メンバ／定数"

        ''' <summary>
        ''' The enum values are used directly as grid row numbers, so rows 3 and 4 are the 実寸値 rows
        ''' that the cell-change, key-press and Enter-key handlers check.
        ''' </summary>
        Private Enum BackgroundAdjustSheetRows
            計測値_横 = 1
            計測値_縦 = 2
            実寸値_横 = 3
            実寸値_縦 = 4
            拡大率_横 = 5
            拡大率_縦 = 6
        End Enum

        Public Enum ImageQualityKeys
            高 = 0
            中 = 1
            低 = 2
        End Enum

        Private Class Constants
            Public Shared ReadOnly LayerGroupNameOfBackground As String = "画像"
            Public Shared ReadOnly LayerGroupNameOfCAD As String = "CAD図"
            Public Shared ReadOnly LayerNameOfMeasure As String = "#計測"
        End Class

        ''' <summary>
        ''' Placed in a shape's Tag to mark a measurement bar; the paste, delete and handle-move
        ''' handlers find it with TypeOf or TryCast. Serializable lets the tag go through .NET
        ''' serialization together with its shape.
        ''' </summary>
        <Serializable()>
        Private Class MeasureShapeTag
            ''' <summary>
            ''' Says which axis the bar measures: X計測バー feeds the width measure, Y計測バー feeds the
            ''' height measure, and None matches neither.
            ''' </summary>
            Public ProductCalcTypeKey As ShapeLinkObjectTypeKeys = ShapeLinkObjectTypeKeys.None

            Public Sub New(calcTypeKey As ShapeLinkObjectTypeKeys)
                ProductCalcTypeKey = calcTypeKey
            End Sub
        End Class

#End Region

#Region "イベント処理"

        ''' <summary>
        ''' Title and filter text depend on ApplicationMode: 国内 gives Japanese text, and every other
        ''' mode gives English.
        ''' </summary>
        Private Sub _openBackgroundFileButton_Click(sender As Object, e As System.EventArgs) Handles _openBackgroundFileButton.Click

            Dim title As String = ""
            Dim filter As String = ""
            Dim openDialog As New OpenFileDialog

            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                title = "画像の挿入"
                filter = "画像ファイル (*.bmp;*.png;*.jpg;*.jpeg;*.pdf)|*.bmp;*.png;*.jpg;*.jpeg;*.pdf" +
                        "|ビットマップ (*.bmp)|*.bmp" +
                        "|PNG 形式 (*.png)|*.png" +
                        "|JPEG 形式 (*.jpg;*.jpeg)|*.jpg;*.jpeg" +
                        "|PDF 形式 (*.pdf)|*.pdf" +
                        "|すべてのファイル (*.*)|*.*"
            Else
                title = "Insert Image File"
                filter = "Image File (*.bmp;*.png;*.jpg;*.jpeg;*.pdf)|*.bmp;*.png;*.jpg;*.jpeg;*.pdf" +
                        "|Bitmap (*.bmp)|*.bmp" +
                        "|PNG (*.png)|*.png" +
                        "|JPEG (*.jpg;*.jpeg)|*.jpg;*.jpeg" +
                        "|PDF (*.pdf)|*.pdf" +
                        "|All Files (*.*)|*.*"
            End If

            openDialog.Title = title
            openDialog.FileName = ""
            ' Reuses the folder of the last chosen file, and falls back to the configured current
            ' folder before any file has been chosen.
            openDialog.InitialDirectory = If(_fileInitialDirectory Is Nothing, _root.AppConfig.CurrentFolderPath, _fileInitialDirectory)
            openDialog.Filter = filter

            If openDialog.ShowDialog() = DialogResult.OK Then
                ' The folder is remembered even if the load that follows fails.
                _fileInitialDirectory = Path.GetDirectoryName(openDialog.FileName)
                ' Only a successful load marks the page unsaved; a failed load leaves Saved
                ' unchanged.
                If UpdateBackgroundFile(openDialog.FileName) Then
                    _sdoActivePage.Saved = False
                End If
            End If

            openDialog.Dispose()

        End Sub

        ''' <summary>
        ''' Options passed to UpdateCadFile and read from the form's controls at the moment a file
        ''' is chosen. The defaults are no explode, keep text, and fully opaque.
        ''' </summary>
        Private Class CadImportSettings
            Public Explode As Boolean = False
            Public ExcludeText As Boolean = False
            Public Opacity As Double = 1
        End Class

        ''' <summary>
        ''' CAD import accepts DXF or DWG only, and a large file must be confirmed through
        ''' IsCheckCADFileSize before it is loaded.
        ''' </summary>
        Private Sub _openTraceFileButton_Click(sender As Object, e As EventArgs) Handles _openCadFileButton.Click

            Dim openDialog As New OpenFileDialog
            Dim title = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "CAD図の挿入", "Insert CAD Drawing")

            openDialog.Title = title
            openDialog.FileName = ""
            openDialog.InitialDirectory = If(_fileInitialDirectory Is Nothing, _root.AppConfig.CurrentFolderPath, _fileInitialDirectory)
            Dim nameVersionR2013 As String = "AutoCAD R12～2013 (*.dxf;*.dwg)"
            openDialog.Filter = nameVersionR2013 + "|*.dxf;*.dwg"

            If openDialog.ShowDialog() = DialogResult.OK Then
                _fileInitialDirectory = Path.GetDirectoryName(openDialog.FileName)
                If IsCheckCADFileSize(openDialog.FileName, title) = True Then
                    Dim settings As New CadImportSettings
                    settings.Explode = _explodeCheckBox.Checked
                    settings.ExcludeText = _textExclusionCheckBox.Checked
                    ' Combo items are percentages such as "50%". Val reads the leading digits and
                    ' stops at "%", so "50%" gives 50, which becomes an opacity of 0.5.
                    settings.Opacity = Val(_opacityComboBox.SelectedItem.ToString) / 100

                    If UpdateCadFile(openDialog.FileName, settings) Then
                        _sdoActivePage.Saved = False
                    End If
                End If
            End If

            openDialog.Dispose()

        End Sub

        ''' <summary>
        ''' CAD図の取込をするかどうか、ファイルサイズ警告数をチェックし、判断する。
        ''' </summary>
        ''' <param name="fileName">CADファイル名</param>
        Private Function IsCheckCADFileSize(fileName As String, title As String) As Boolean
            ' Returns True without asking when the file is smaller than the limit. At or above the
            ' limit it shows a Yes/No warning and returns True only when the user answers Yes.
            Dim bReturn As Boolean = False
            'チェック処理ファイルサイズから取込をするかしないか判断する
            Dim fileFino = New FileInfo(fileName)
            Dim fileSize As Long = fileFino.Length
            '10MB = 10485760 byte
            Dim bWarningSizeFlag As Boolean = False
            If fileSize >= 10485760L Then
                bWarningSizeFlag = True
            End If
            If bWarningSizeFlag = True Then
                ' Text resources 46 to 48 are joined by line breaks, and String.Format puts the
                ' dialog title into any {0} placeholder they contain.
                Dim message As String = String.Format(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 46) + vbCrLf +
                                                      _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 47) + vbCrLf +
                                                      _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 48), title)

                If MessageBox.Show(message, title, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                    bReturn = True
                End If
            Else
                bReturn = True
            End If

            Return bReturn
        End Function

        ''' <summary>
        ''' Shared handler for context-menu items, whose Tag holds the CommandBase. Items without a
        ''' command, or whose command is disabled or hidden, do nothing. RefreshUI after the click
        ''' updates the enabled and checked states.
        ''' </summary>
        Private Sub _menuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim item = TryCast(sender, ToolStripItem)
            If item IsNot Nothing Then
                Dim command = TryCast(item.Tag, CommandBase)
                If command IsNot Nothing Then
                    If command.Enabled AndAlso command.Visible Then
                        command.Click()
                        RefreshUI()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Toolbar version of _menuItem_Click. For a command with no check state it also unchecks
        ''' the button afterwards, so a one-shot action button does not stay in the checked look.
        ''' </summary>
        Private Sub _toolButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim item = TryCast(sender, ToolStripItem)
            ' The command runs only while the item reports Selected (Mono reports a clicked button
            ' as Pressed instead) and the command is enabled and visible.
            If item IsNot Nothing AndAlso (item.Selected OrElse item.Pressed) Then
                Dim command = TryCast(item.Tag, CommandBase)
                If command IsNot Nothing Then
                    If command.Enabled AndAlso command.Visible Then
                        command.Click()
                        ' Example: the command supports neither Checked nor CheckState, but the
                        ' click left the ToolStripButton checked; the button is reset to unchecked
                        ' before RefreshUI runs.
                        If Not command.CheckedSupported AndAlso Not command.CheckStateSupported Then
                            Dim button = TryCast(sender, ToolStripButton)
                            If button IsNot Nothing Then
                                If button.Checked OrElse button.CheckState <> CheckState.Unchecked Then
                                    button.Checked = False
                                End If
                            End If
                        End If
                        RefreshUI()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Passes the combo's selection to the command stored in its Tag. A String tag marks a
        ''' combo with no command, and that combo is skipped.
        ''' </summary>
        Private Sub _toolComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim toolCombo = TryCast(sender, ToolStripComboBox)
            If toolCombo.Enabled AndAlso toolCombo IsNot Nothing AndAlso toolCombo.Tag IsNot Nothing AndAlso toolCombo.Tag.GetType IsNot GetType(String) Then
                CType(toolCombo.Tag, CommandBase).SelectedItem(toolCombo.SelectedItem)
                RefreshUI()
            End If
        End Sub

        ''' <summary>
        ''' The status, layer, region-layer and selection events all just call RefreshUI, so the
        ''' controls reflect the current page state.
        ''' </summary>
        Private Sub _sdoActivePage_ActivePageStatusChanged(ByVal sender As Object, ByVal e As EventArgs)
            RefreshUI()
        End Sub

        Private Sub _sdoActivePage_ActiveLayerChanged(ByVal sender As Object, ByVal e As EventArgs)
            RefreshUI()
        End Sub

        Private Sub _sdoActivePage_ActiveRegionFindLayersChanged(ByVal sender As Object, ByVal e As EventArgs)
            RefreshUI()
        End Sub

        Private Sub _sdoActivePage_ShapeSelected(ByVal sender As Object, ByVal e As EventArgs)
            RefreshUI()
        End Sub

        ''' <summary>
        ''' Runs before shapes are added to the page, and setting e.Cancel to True stops the
        ''' addition. Action types other than Input and Paste pass through.
        ''' </summary>
        Private Sub _sdoActivePage_ShapeAdding(ByVal sender As Object, ByVal e As SdoCancelShapesEventArgs)
            Select Case e.ActionType
                Case ShapeEventActionTypes.Input
                    ' Only the first shape in the list is checked. A newly typed text shape opens
                    ' the edit-text dialog before it is added.
                    If e.ShapeList(0).ShapeType = SdoShapeTypes.テキスト Then
                        Dim textShape As SdoTextShape = CType(e.ShapeList(0), SdoTextShape)
                        Dim screenDevice As SdoDevice

                        screenDevice = _sdoActivePage.ScreenDevice

                        ' The text's left-bottom world point becomes a device point in the client
                        ' window and then a screen point. The 8 pixel shift puts the dialog just
                        ' below the text.
                        Dim dlgLeft As Point = screenDevice.GetDevicePoint(textShape.GetLeftBottomPoint())
                        dlgLeft = _sdoActivePage.WindowClient.PointToScreen(dlgLeft)
                        dlgLeft.Y += 8

                        Dim diarogResult As DialogResult = Lorvolin.DialogObjects.Dialogs.ShowEditTextShapeDialog(textShape, dlgLeft, True, False)
                        If diarogResult = System.Windows.Forms.DialogResult.OK Then
                            Exit Sub
                        Else
                            ' Any result other than OK cancels adding the text, so closing the
                            ' dialog discards the new text shape.
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If

                Case ShapeEventActionTypes.Paste

                    Dim bCancel As Boolean = False

                    ' The first measurement-tagged shape cancels the whole paste, untagged shapes
                    ' included, and the warning is shown once.
                    For Each shape In e.ShapeList
                        If TypeOf shape.Tag Is MeasureShapeTag Then
                            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 49),
                                                                       Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            bCancel = True
                            Exit For
                        End If
                    Next

                    If bCancel = True Then
                        e.Cancel = True
                        Exit Sub
                    End If

            End Select

        End Sub

        Private Sub _sdoActivePage_ShapeAdded(ByVal sender As Object, ByVal e As SdoShapesEventArgs)
            SdoPage.Saved = False
        End Sub

        ''' <summary>
        ''' Same guard for delete: a measurement bar anywhere in the list cancels the whole delete.
        ''' Other action types pass through.
        ''' </summary>
        Private Sub _sdoActivePage_ShapeDeleting(ByVal sender As Object, ByVal e As SdoCancelShapesEventArgs)
            Select Case e.ActionType
                Case ShapeEventActionTypes.Delete

                    Dim bCancel As Boolean = False

                    For Each shape In e.ShapeList
                        If TypeOf shape.Tag Is MeasureShapeTag Then
                            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 50),
                                                                       Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            bCancel = True
                            Exit For
                        End If
                    Next

                    If bCancel = True Then
                        e.Cancel = True
                        Exit Sub
                    End If

            End Select
        End Sub

        Private Sub _sdoActivePage_ShapeDeleted(ByVal sender As Object, ByVal e As SdoShapesEventArgs)
            _sdoActivePage.Saved = False
        End Sub

        ''' <summary>
        ''' Only measurement bars update the adjust value: the X bar's width becomes WidthMeasure
        ''' and the Y bar's height becomes HeightMeasure, then LoadBackgroundAdjustValue redisplays
        ''' the values. Any handle drag marks the page unsaved.
        ''' </summary>
        Private Sub _sdoActivePage_ShapeEditHandleMoved(ByVal sender As Object, ByVal e As SdoShapeEditHandleEventArgs)
            '取込図背景調整での計測点か計測値が入力の場合のみ適応とする。
            Dim MeasureTag As MeasureShapeTag = TryCast(e.Shape.Tag, MeasureShapeTag)
            If MeasureTag IsNot Nothing Then
                If MeasureTag.ProductCalcTypeKey = ShapeLinkObjectTypeKeys.X計測バー Then
                    _workBackgroundAdjustValue.WidthMeasure = e.Shape.Width
                    LoadBackgroundAdjustValue(_workBackgroundAdjustValue)
                ElseIf MeasureTag.ProductCalcTypeKey = ShapeLinkObjectTypeKeys.Y計測バー Then
                    _workBackgroundAdjustValue.HeightMeasure = e.Shape.Height
                    LoadBackgroundAdjustValue(_workBackgroundAdjustValue)
                End If
            End If

            _sdoActivePage.Saved = False

        End Sub

        Private Sub _sdoActivePage_ShapeMoved(ByVal sender As Object, ByVal e As SdoShapesEventArgs)
            _sdoActivePage.Saved = False
        End Sub

        Private Sub _sdoActivePage_MouseDoubleClick(ByVal sender As Object, ByVal e As SdoMouseEventArgs)

            ' The search rectangle around the world point is widened by a pixel margin, so a
            ' double-click close to a thin line still finds the shape. Nothing found means no
            ' action.
            Dim findShape As SdoShape = _sdoActivePage.Shapes.HitTest(_sdoActivePage.CreateSearchRect(e.WorldLocation, SdoConstants.HitTestShapeMarginPixel))

            If findShape Is Nothing Then
                Exit Sub
            End If

            '左クリックの場合に通らせる
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ShowPropertyWindows(_sdoActivePage, findShape)
            End If

        End Sub

        Private Sub _sdoActivePage_MouseMove(ByVal sender As Object, ByVal e As SdoMouseEventArgs)
            ' World coordinates use thousands separators and four decimals, so 1234.5 shows as
            ' "X=1,234.5000". Refresh repaints the status strip at once during mouse movement.
            _drawingLocationStatusLabel.Text = "X=" & e.WorldX.ToString("#,##0.0000") & ", Y=" & e.WorldY.ToString("#,##0.0000")
            _statusStrip.Refresh()
        End Sub

        Private Sub _sdoActivePage_ZoomChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' A zoom of 150 shows as "Zoom=150.0%".
            _drawingZoomStatusLabel.Text = "Zoom=" & _sdoActivePage.Zoom.ToString("0.0") & "%"
            _statusStrip.Refresh()
        End Sub

        Private Sub _sdoActivePage_ShowMessage(ByVal sender As Object, ByVal e As SdoMessageEventArgs)
            _mainStatusLabel.Text = e.text
        End Sub

        Private Sub _sdoActivePage_MouseUp(ByVal sender As Object, ByVal e As SdoMouseEventArgs)
            ' The context menu appears only for the right button when no action is in progress and
            ' the operation mode is None. Disable and ReadOnly show nothing. The menu items are
            ' wired to _menuItem_Click.
            If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso _sdoActivePage.ActionMode = SdoActionModes.None Then
                Select Case _sdoActivePage.OperationMode
                    Case SdoOperationModes.None
                        CreateDrawingPageMenu(New System.EventHandler(AddressOf _menuItem_Click), Get_root).Show(_sdoActivePage.WindowClient, e.Location)

                    Case SdoOperationModes.Disable
                    Case SdoOperationModes.ReadOnly
                        'No treatment
                End Select
            End If
        End Sub

        Private Sub _sdoActivePage_WindowClientGotFocus(ByVal sender As Object, ByVal e As EventArgs)
            RefreshUI()
        End Sub

        Private Sub _sdoActivePage_WindowClientLostFocus(ByVal sender As Object, ByVal e As EventArgs)
            RefreshUI()
        End Sub

        Private Sub _sdoActivePage_OperationModeChange(ByVal sender As Object, ByVal e As EventArgs)
            RefreshUI()
        End Sub

        ''' <summary>
        ''' Writes the page back with UpdatePage, and setting DialogResult then closes the modal
        ''' dialog with OK.
        ''' </summary>
        Private Sub _saveCloseButton_Click(sender As Object, e As EventArgs) Handles _saveCloseButton.Click
            UpdatePage()
            DialogResult = Windows.Forms.DialogResult.OK
        End Sub

        ''' <summary>
        ''' StartBackgroundAdjust records its changes in a new undo buffer, which is kept only if it
        ''' holds entries, so no empty undo step is created.
        ''' </summary>
        Private Sub _backgroundAdjustStartToolButton_Click(sender As Object, e As EventArgs) Handles backgroundAdjustStartButton.Click

            Dim undoBuffer = _sdoActivePage.UndoBuffers.Create
            StartBackgroundAdjust(_workBackgroundAdjustValue, undoBuffer)

            If undoBuffer.Count <> 0 Then
                _sdoActivePage.UndoBuffers.Add(undoBuffer)
                _sdoActivePage.Draw()
            End If

            _sdoActivePage.Selection.Clear()
            _sdoActivePage.Draw()

            RefreshUI()

        End Sub

        Private Sub _backgroundAdjustOkButton_Click(sender As Object, e As EventArgs) Handles _backgroundAdjustOkButton.Click

            Dim orgCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            Dim backgroundLayers As List(Of SdoLayer)
            ' Only top-level shapes of the background-picture layers are collected, meaning those
            ' whose ParentShapeKey is -1. Child shapes are left out of the list.
            backgroundLayers = GetBackgroundLayerList(_sdoActivePage, LayerOwnerDatas.BackgroundPicture)

            Dim backgroundShapeKeys = New SdoShapeKeyList

            For Each layer In backgroundLayers
                For Each key In _sdoActivePage.Shapes.GetLayerShapeKeys(layer.Key)
                    If _sdoActivePage.Shapes(key).ParentShapeKey = -1 Then
                        backgroundShapeKeys.Add(key)
                    End If
                Next
            Next

            ' With no background shapes, warning 52 is shown and nothing on the page changes.
            If backgroundShapeKeys.Count <> 0 Then

                Dim undoBuffer = _sdoActivePage.UndoBuffers.Create

                Dim adjustException As Exception = Nothing

                ' RunBackgroundAdjust returns False on failure and passes back the exception
                ' through adjustException. In that case error 51 is shown, and neither
                ' EndBackgroundAdjust nor the undo buffer is applied.
                If RunBackgroundAdjust(_workBackgroundAdjustValue, backgroundShapeKeys, undoBuffer, adjustException) Then

                    EndBackgroundAdjust(undoBuffer)

                    ' The measured values, the real sizes and the bar info are cleared, so the
                    ' next adjustment starts from empty values.
                    _workBackgroundAdjustValue.HeightMeasure = 0
                    _workBackgroundAdjustValue.WidthMeasure = 0
                    _workBackgroundAdjustValue.HeightReal = ""
                    _workBackgroundAdjustValue.WidthReal = ""
                    _workBackgroundAdjustValue.XMeasureShapeInfo = Nothing
                    _workBackgroundAdjustValue.YMeasureShapeInfo = Nothing

                    If undoBuffer.Count <> 0 Then
                        _sdoActivePage.UndoBuffers.Add(undoBuffer)
                    End If

                    _sdoActivePage.Selection.Clear()
                    _sdoActivePage.Draw()
                    ' The undo history is cleared after a completed adjustment, so neither the
                    ' adjustment nor earlier steps can be undone.
                    _sdoActivePage.UndoBuffers.Clear()
                    LoadBackgroundAdjustValue(_workBackgroundAdjustValue)
                    RefreshUI()
                Else
                    ' The original cursor is restored before each message box, so the wait cursor
                    ' does not stay up while the message is shown.
                    Me.Cursor = orgCursor
                    MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 51),
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Else
                Me.Cursor = orgCursor
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 52),
                                Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Me.Cursor = orgCursor
        End Sub

        ''' <summary>
        ''' Cancel ends the adjustment without applying it, and the work values are kept and
        ''' redisplayed.
        ''' </summary>
        Private Sub _backgroundAdjustCancelButton_Click(sender As Object, e As EventArgs) Handles _backgroundAdjustCancelButton.Click

            Dim undoBuffer = _sdoActivePage.UndoBuffers.Create
            EndBackgroundAdjust(undoBuffer)

            If undoBuffer.Count <> 0 Then
                _sdoActivePage.UndoBuffers.Add(undoBuffer)
            End If

            _sdoActivePage.Selection.Clear()
            _sdoActivePage.Draw()
            LoadBackgroundAdjustValue(_workBackgroundAdjustValue)
            RefreshUI()

        End Sub

        ''' <summary>
        ''' Normalizes a typed real size. Commas are removed, non-numeric text becomes "", the value
        ''' is rounded half away from zero, values over 99,999,999 are capped, and negatives become
        ''' "". Example: "1,234.5" becomes 1234.5, then 1235, so the cell shows "1,235" and
        ''' WidthReal holds "1235".
        ''' </summary>
        Private Sub _backgroundAdjustGrid_CellChanged(ByVal sender As System.Object, ByVal e As RowColEventArgs)
            Dim sheet As C1FlexGrid = CType(sender, C1FlexGrid)
            Dim col As Integer = e.Col
            Dim row As Integer = e.Row
            Dim cell As CellRange = sheet.GetCellRange(row, col)

            ' Rows other than the two 実寸値 rows are not normalized, but they still reach
            ' LoadBackgroundAdjustValue below.
            Select Case CType(row, BackgroundAdjustSheetRows)

                Case BackgroundAdjustSheetRows.実寸値_横
                    Dim strVal As String = If(cell.Data IsNot Nothing,
                                                     cell.Data.ToString.Replace(",", ""),
                                                     "")
                    strVal = If(IsNumeric(strVal),
                                strVal,
                                "")

                    If strVal <> "" Then
                        Dim dVal As Double = ConvertValue.ToDouble(strVal)

                        Dim dRound As Double = Math.Round(dVal, MidpointRounding.AwayFromZero)
                        If dRound > 99999999 Then
                            strVal = "99,999,999"
                        ElseIf dRound < 0 Then
                            strVal = ""
                        Else
                            strVal = dRound.ToString("#,##0")
                        End If
                    End If

                    cell.Data = strVal
                    _workBackgroundAdjustValue.WidthReal = strVal.Replace(",", "")
                Case BackgroundAdjustSheetRows.実寸値_縦
                    Dim strVal As String = If(cell.Data IsNot Nothing, _
                                                  cell.Data.ToString.Replace(",", ""), _
                                                  "")
                    strVal = If(IsNumeric(strVal), _
                             strVal, _
                             "")

                    If strVal <> "" AndAlso IsNumeric(strVal) Then
                        Dim dVal As Double = ConvertValue.ToDouble(strVal)

                        Dim dRound As Double = Math.Round(dVal, MidpointRounding.AwayFromZero)
                        If dRound > 99999999 Then
                            strVal = "99,999,999"
                        ElseIf dRound < 0 Then
                            strVal = ""
                        Else
                            strVal = dRound.ToString("#,##0")
                        End If
                    End If

                    cell.Data = strVal
                    _workBackgroundAdjustValue.HeightReal = strVal.Replace(",", "")

            End Select

            '背景図拡大率フォームに値を設定
            LoadBackgroundAdjustValue(_workBackgroundAdjustValue)
        End Sub

        ''' <summary>
        ''' For column 2 of the real-size rows, this works out the text as it will be after the key
        ''' and sends it through the CellChanged logic, so the values update while the user types.
        ''' </summary>
        Private Sub _backgroundAdjustGrid_KeyPressEdit(sender As Object, e As KeyPressEditEventArgs) Handles _backgroundAdjustGrid.KeyPressEdit
            Dim checkrow As Integer = CType(e.Row, BackgroundAdjustSheetRows)
            Select Case checkrow
                Case BackgroundAdjustSheetRows.実寸値_横, BackgroundAdjustSheetRows.実寸値_縦
                    If e.Col = 2 Then
                        ' Fallback when the editor is not a TextBoxBase: the character is simply
                        ' added at the end of the text.
                        Dim data As String = _backgroundAdjustGrid.Editor.Text & e.KeyChar.ToString()
                        Dim editBox = TryCast(_backgroundAdjustGrid.Editor, TextBoxBase)
                        If editBox IsNot Nothing Then data = GetTextAfterKeyPress(editBox, e.KeyChar)
                        _backgroundAdjustGrid.SetData(e.Row, e.Col, data)
                        _backgroundAdjustGrid_CellChanged(_backgroundAdjustGrid, New RowColEventArgs(e.Row, e.Col))
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Predicts the text box content after a key press. The selection is first clamped into the
        ''' text. Backspace removes the selection, or the character before the caret when nothing is
        ''' selected. Other control keys change nothing. A printable key replaces the selection.
        ''' Example: "123" with "2" selected and '9' pressed gives "193"; caret at 3 with Backspace
        ''' gives "12".
        ''' </summary>
        Private Shared Function GetTextAfterKeyPress(box As TextBoxBase, keyChar As Char) As String
            Dim text As String = box.Text
            Dim start As Integer = Math.Min(Math.Max(box.SelectionStart, 0), text.Length)
            Dim length As Integer = Math.Min(Math.Max(box.SelectionLength, 0), text.Length - start)
            If keyChar = ControlChars.Back Then
                If length = 0 AndAlso start > 0 Then
                    start -= 1
                    length = 1
                End If
                Return text.Remove(start, length)
            End If
            If Char.IsControl(keyChar) Then
                Return text
            End If
            Return text.Remove(start, length).Insert(start, keyChar.ToString())
        End Function

        Private Sub _backgroundAdjustHistoryMenuItem_Click(sender As Object, e As EventArgs)
            Dim toolmenu = TryCast(sender, ToolStripMenuItem)
            If toolmenu Is Nothing Then
                Exit Sub
            End If
            ' The history item's Tag holds an earlier BackgroundAdjustValue. Items without one are
            ' ignored.
            Dim bval = TryCast(toolmenu.Tag, BackgroundAdjustValue)
            If bval Is Nothing Then
                Exit Sub
            End If
            ' The work value is rebuilt from the history entry with FromItem, and the adjustment
            ' restarts with those values.
            _workBackgroundAdjustValue = BackgroundAdjustValue.FromItem(bval)
            Dim undoBuffer = _sdoActivePage.UndoBuffers.Create
            StartBackgroundAdjust(_workBackgroundAdjustValue, undoBuffer)

            If undoBuffer.Count <> 0 Then
                _sdoActivePage.UndoBuffers.Add(undoBuffer)
            End If

            _sdoActivePage.Selection.Clear()
            _sdoActivePage.Draw()
            LoadBackgroundAdjustValue(_workBackgroundAdjustValue)
            RefreshUI()

        End Sub

#End Region

#Region "公開メソッド"


        ''' <summary>
        ''' The designer size is recorded as _saveSize, which this_Load later uses as the minimum
        ''' size. Only sizable forms take their size and position from the configuration.
        ''' </summary>
        Public Sub InitializeForm()
            If Me.DesignMode Then
                Exit Sub
            End If

            _saveSize = New Size(Me.Size.Width, Me.Size.Height)
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
               Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If

        End Sub

        Private Sub this_Load(ByVal sender As Object, ByVal e As EventArgs)

            If Me.DesignMode Then
                Exit Sub
            End If

            ' The main window's cursor is reset here once the dialog has loaded, after
            ' InitializeOfDialog turned the wait cursor on.
            Me.MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' Bounds are saved only for sizable forms, the same condition InitializeForm uses to
        ''' restore them.
        ''' </summary>
        Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
               Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                _root.AppConfig.SetFormBounds(Me)
            End If
        End Sub

        Public Function InitializeOfDialog() As Boolean
            If Me.DesignMode Then
                Return False
            End If

            ' Passing Nothing makes the other overload use the application's active document.
            Return InitializeOfDialog(Nothing)
        End Function

        ''' <summary>
        ''' Returns False in design mode or when there is no main window. Otherwise it turns on the
        ''' wait cursor, picks the given document or the active one, and fixes the current size as
        ''' the minimum.
        ''' </summary>
        Public Function InitializeOfDialog(ByVal document As Lorvolin.DocumentObjects.Document) As Boolean
            Dim bReturn As Boolean = False

            If Me.DesignMode Then
                Return False
            End If

            If _root.MainWindow IsNot Nothing Then
                _root.BeginWaitCursor()
                _document = document
                If _document Is Nothing Then
                    _document = _root.ActiveDocument
                End If
                Me.MinimumSize = Me.Size
                bReturn = True
            End If
            Return bReturn
        End Function

#End Region

        ''' <summary>
        ''' Maps the sender to an adjust mode; any sender other than the both and horizontal buttons
        ''' gives vertical. Each change resets the work value to a new BackgroundAdjustValue for
        ''' that mode, which drops any values already entered.
        ''' </summary>
        Private Sub _adjustBothRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
                Handles _adjustVerticalRadioButton.CheckedChanged, _adjustHorizontalRadioButton.CheckedChanged, _adjustBothRadioButton.CheckedChanged

            If sender Is _adjustBothRadioButton Then
                _backGroundAdjustMode = BackgroundAdjustModeKeys.両方
            ElseIf sender Is _adjustHorizontalRadioButton Then
                _backGroundAdjustMode = BackgroundAdjustModeKeys.横
            Else
                _backGroundAdjustMode = BackgroundAdjustModeKeys.縦
            End If
            _workBackgroundAdjustValue = New BackgroundAdjustValue(_backGroundAdjustMode)

        End Sub

        Private Sub _sdoActivePage_PaperInfoChanged(sender As Object, e As EventArgs) Handles _sdoActivePage.PaperInfoChanged
            ' The paper-size button caption is taken from the DrawingPaperSizeCommand held in its
            ' Tag.
            _drawingPaperSizeToolButton.Text = CType(_drawingPaperSizeToolButton.Tag, DrawingPaperSizeCommand).ButtonText
        End Sub

        ''' <summary>
        ''' Enter in a real-size row clicks OK only when the values the mode needs are present and
        ''' positive: row 3 for horizontal, row 4 for vertical, both rows for both. Example: in 横
        ''' mode, row 3 holding "1,200" passes, so OK is clicked.
        ''' </summary>
        Private Sub _backgroundAdjustGrid_KeyDownEdit(sender As Object, e As KeyEditEventArgs) Handles _backgroundAdjustGrid.KeyDownEdit
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Return Then
                If e.Row = 3 OrElse e.Row = 4 Then
                    Dim bCheck As Boolean = True
                    If _backGroundAdjustMode = BackgroundAdjustModeKeys.横 OrElse _backGroundAdjustMode = BackgroundAdjustModeKeys.両方 Then
                        If _backgroundAdjustGrid.GetData(3, 2).ToString = "" OrElse CDbl(_backgroundAdjustGrid.GetData(3, 2)) <= 0 Then bCheck = False
                    End If
                    If bCheck = True Then
                        If _backGroundAdjustMode = BackgroundAdjustModeKeys.縦 OrElse _backGroundAdjustMode = BackgroundAdjustModeKeys.両方 Then
                            If _backgroundAdjustGrid.GetData(4, 2).ToString = "" OrElse CDbl(_backgroundAdjustGrid.GetData(4, 2)) <= 0 Then bCheck = False
                        End If
                    End If
                    If bCheck = True Then
                        _backgroundAdjustOkButton.PerformClick()
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Applies the chosen percentage to every shape in the page's shape list, from Last back
        ''' through Previous until Nothing is returned. A value that cannot be parsed does nothing,
        ''' and a value outside 0 to 100 keeps full opacity.
        ''' </summary>
        Private Sub _opacityComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _opacityComboBox.SelectedIndexChanged
            '透過率設定処理
            Dim opacity As Integer = 100
            If Integer.TryParse(_opacityComboBox.SelectedItem.ToString.Replace("%", ""), opacity) = True Then
                Dim opacityDouble As Single = 1.0
                If opacity >= 0 AndAlso opacity <= 100 Then opacityDouble = CType(opacity / 100, Single)
                '背景図レイヤー全体に対して透過設定を行う
                Dim shapes As New SdoShapeList
                Dim base As SdoShape = _sdoActivePage.Shapes.Last
                Dim sibling As SdoShape = base

                While sibling IsNot Nothing
                    ' Images get AlphaRatio, text gets the alpha of its text color, and other
                    ' shapes get the alpha of their line color; CADページ shapes are not changed
                    ' here. Example: "40%" gives 0.4, so the color alpha is 255 × 0.4 = 102.
                    Select Case sibling.ShapeType
                        Case SdoShapeTypes.CADページ
                            Dim cadShape As CadPageShape = CType(sibling, CadPageShape)
                        Case SdoShapeTypes.イメージ
                            Dim cadShape = CType(sibling, SdoImageShape)
                            cadShape.AlphaRatio = opacityDouble
                        Case SdoShapeTypes.テキスト
                            Dim cadShape = CType(sibling, SdoTextShape)
                            cadShape.TextColor = Color.FromArgb(CType(255 * opacityDouble, Integer), cadShape.TextColor)
                        Case Else
                            sibling.LineColor = Color.FromArgb(CType(255 * opacityDouble, Integer), sibling.LineColor)
                    End Select
                    sibling.Refresh()
                    sibling = _sdoActivePage.Shapes.Previous(sibling)
                End While
                _sdoActivePage.Draw()
            End If

        End Sub
    End Class

End Namespace
