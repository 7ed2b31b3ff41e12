' Handles the main window's File actions from menu items, toolbar buttons and the start-page list
' view: creating a document or editing its basic settings, opening from a path or the recent-file
' history, closing, saving, text and DXF exchange, printing and exit. Toolbar buttons forward to
' the matching menu item with PerformClick, so each action has a single handler. Opening and
' creating both pass through OpenDocument, which uses DocumentCloseValidation to settle unsaved
' changes before the active document is replaced. The _documentCloseValidationCancel field is
' raised around a programmatic close so that the unsaved-changes prompt already answered is not
' shown again. Printing first checks every tubing system, and RefreshDocumentFileAccessHistrys
' rebuilds the menu history and the list view's recent group from one history list.
Option Strict On

Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Imports System.IO
Imports System.Drawing

Imports Belnedex.DrawingObjects
Imports Lorvolin.DialogObjects

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 新規作成処理
    ''' </summary>
    Private Sub fileNewMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileNewMenuItem.Click, filePropertyMenuItem.Click
        ' One handler serves both the New and the Property menu items, and the sender tells them
        ' apart.
        MenuClickPreRoutine()
        ' True means the existing active document's settings are edited and no new document is
        ' created. False means the current document is closed and a new one is added after the
        ' dialog returns OK.
        Dim 基本設定ダイアログからの呼び出し As Boolean = (sender Is filePropertyMenuItem)

        If (基本設定ダイアログからの呼び出し = False) Then
            ' The unsaved-changes question is asked once here. If the user cancels or a save
            ' fails, nothing else happens.
            If (Me.DocumentCloseValidation = False) Then
                Return
            End If
            ' The flag makes DocumentCloseValidation return True without prompting while the Close
            ' handler runs, because the user has just answered the same question. It is cleared
            ' right after so later closes prompt again.
            Me._documentCloseValidationCancel = True
            Me.fileCloseMenuItem.PerformClick()
            Me._documentCloseValidationCancel = False
        End If

        '⇒ 作成済ドキュメントが無い場合は基本設定時にデフォルト値をセットする
        If (Me._root.ActiveDocument IsNot Nothing) Then
            Dim tmpCount As Integer = Me._root.ActiveDocument.Properties.DefaultBlockCount
        End If

        '新規プロジェクト作成
        Dim dlg As New filePropertyDialog(Me._root, 基本設定ダイアログからの呼び出し)
        ' All document changes happen only when the dialog returns OK. On Cancel, control falls
        ' through to disposing the dialog.
        If (dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then

            If (基本設定ダイアログからの呼び出し = False) Then
                ' The close validation was already done above, so the flag argument is True. The
                ' starting drawing mode comes from the schematic radio button: checked gives the
                ' schematic mode, otherwise the plan mode.
                Me.OpenDocument("", True, True, If(dlg.schematicRadioButton.Checked = True, DrawingModeKeys.系統図, DrawingModeKeys.平面図))
            End If

            If (dlg.drawingCaptureRadioButton.Checked = True) Then
                ' With the drawing-capture option, floors prepared in the dialog's own document
                ' are imported into the active document.
                Me._root.ActiveDocument.Floors.Import(dlg.Document.Floors)
            End If

            Me._root.ActiveDocument.Properties.SubjectName = dlg.projectNameTextBox.Text
            Me._root.ActiveDocument.Properties.DesignerName = dlg.designerTextBox.Text

            Select Case Me._root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' In domestic mode the frequency combo decides the cycle: index 0 gives 50 Hz
                    ' and any other index gives 60 Hz.
                    Me._root.ActiveDocument.Properties.Cycle = If(dlg.frequencyComboBox.SelectedIndex = 0, CycleKeys.Hz50, CycleKeys.Hz60)
                Case Root.ApplicationModeKeys.海外版
                    ' In overseas mode cycle and region are set only for a new document, from the
                    ' application configuration. Editing settings later leaves them as they are.
                    If (基本設定ダイアログからの呼び出し = False) Then
                        ' A configured default frequency of 0 maps to 50 Hz, and any other value
                        ' maps to 60 Hz.
                        Me._root.ActiveDocument.Properties.Cycle = If(CInt(Me._root.AppConfig.DefaultFrequency) = 0, CycleKeys.Hz50, CycleKeys.Hz60)
                        Me._root.ActiveDocument.Properties.RegionKey = CType(Me._root.AppConfig.DefaultRegionForNewProjects, RegionKeys)
                    End If
            End Select

            Me._root.ActiveDocument.Properties.GasTypeName = dlg.gasTypeComboBox.Text
            Me._root.ActiveDocument.Properties.SubjectNote = dlg.notesTextBox.Text
            ' The numeric control's Decimal value is converted to Integer. CInt rounds a
            ' fractional value to the nearest integer.
            Me._root.ActiveDocument.Properties.DefaultBlockCount = CInt(dlg.blockSizeNumericUpDown.Value)
            Me._root.ActiveDocument.Properties.Disclaimer = dlg.disclaimerTextBox.Text
            Me._root.ActiveDocument.Properties.Clauses = dlg.clausesTextBox.Text

            If (基本設定ダイアログからの呼び出し = False) Then
                ' Rebuilds the system tabs and drawing pages for the new document. The
                ' property-edit path skips this because the systems are unchanged.
                Me.RefreshSystemTabAndSdoPages(True)

                ' A plan-view system with no floors cannot be drawn on usefully, so the system
                ' property dialog opens straight at its floor settings tab.
                If (Me._activeSystem IsNot Nothing AndAlso Me._activeSystem.DrawingMode = DrawingModeKeys.平面図 AndAlso Me._activeSystem.FloorList.Count = 0) Then
                    Me._activeSystem.ShowFloorSettingTab = True
                    Me.systemPropertyMenuItem.PerformClick()
                    Me.SelectSdoWrapper(Me._activeSystem.DrawingMode, True)
                    '←フロア設定タブに切り替え
                End If
            End If

            Me.RefreshTitle()
            Me.RefreshMenuItems()
            Me.RefreshToolButtons()
            If (Me._sdoActivePage Is Nothing = False) Then
                Me._sdoActivePage.Draw()
            End If

            '↑注意　システムタブ再生成時にシステムタブ　Active　イベントから描画実行されます。現在描画されていないSdoPages を描画実行します。(ズーム率を保存しなくなった為、　状態のズーム率が有る場合Sdopages　に反映されません。かならず描画してください。)

            If (基本設定ダイアログからの呼び出し = False) Then
                If (Me._activeSystem.DrawingMode = DrawingModeKeys.平面図) Then
                    ' For a plan-view start the user is asked a yes/no question from text resource
                    ' 27443. Yes saves the active document immediately.
                    Dim res As DialogResult = MessageBox.Show(Me._root.TextManager.GetText(27443), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    If (res = Windows.Forms.DialogResult.Yes) Then
                        Me._documents.ActiveItem.Save()
                        '上書き保存
                    End If
                End If
            End If

            If (基本設定ダイアログからの呼び出し = False AndAlso Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
                ' Only for a new overseas schematic document is the user offered the setup wizard.
                ' The question is asked only when the drawing mode is schematic, because AndAlso
                ' short-circuits.
                If ((Me._activeSystem.DrawingMode = DrawingModeKeys.系統図) AndAlso (MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 44), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes)) Then
                    Dim wizSetup As WizardMainDialog = New WizardMainDialog(Me._root, Nothing)
                    If (wizSetup.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        Dim nowSystem As DocumentObjects.TubingSystem = Me._root.ActiveDocument.ActiveSystem
                        ' The wizard's system is merged into the document's active system rather
                        ' than added as a new one.
                        nowSystem.Import(wizSetup.TubingSystem, False, True, False, False)
                        ' The imported system is renamed so that its text is unique among the
                        ' document's systems, starting from the configured base name.
                        nowSystem.Text = Me._root.ActiveDocument.TubingSystems.GetUniqueText(Me._root.RootRunArgs.NewSystemBaseName)
                        ' Runs the wrapper's post-edit step after the import. The canvas block
                        ' count is then copied from the wizard system and the page zoom is set
                        ' before routes are computed.
                        Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
                        nowSystem.CanvasBlockCount = wizSetup.TubingSystem.CanvasBlockCount
                        nowSystem.SdoPage.SetZoom(1, New Point(0, 0))
                        nowSystem.SdoPage.SetZoom(100, New Point(0, 0))

                        AutoTubing()
                        'ルート計算
                    End If
                    ' The wizard is disposed whether it returned OK or not.
                    wizSetup.Dispose()
                End If
            End If
        End If
        ' Reached after both OK and Cancel, so the settings dialog is always disposed once it has
        ' been shown.
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Asks, in Japanese for domestic mode and in English otherwise, whether print ranges should
    ''' follow a changed floor page setting. Yes resets the print range of every plan-view system in
    ''' the active document.
    ''' </summary>
    Private Sub PageSettingChangedProcedure()
        Dim buf As String = ""
        If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
            buf = "フロアのページ設定が変更されました。" & vbNewLine &
                    "各フロアの印刷範囲をページサイズに合わせて更新しますか?"
        Else
            buf = "The floor page settings have been changed." & vbNewLine &
        "Would you like to update the print area for each floor to fit the page size?"
        End If
        '■確認メッセージ表示
        Dim res As DialogResult = MessageBox.Show(buf, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)
        If (res = Windows.Forms.DialogResult.Yes) Then        '←Yesを押すと実行してくれる

            For Each system As TubingSystem In Me._root.ActiveDocument.TubingSystems
                If (system.DrawingMode = DrawingModeKeys.平面図) Then
                    Me.ResetPrintRange(system)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' ファイル読み込み処理
    ''' </summary>
    Private Sub fileOpenMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileOpenMenuItem.Click
        MenuClickPreRoutine()
        ' Opens an existing document with an empty path and with validation enabled. OpenDocument
        ' then asks about unsaved changes itself.
        Me.OpenDocument("", False, False, DrawingModeKeys.系統図)
        ' Tabs are rebuilt only when a document ended up active. A cancelled or failed open leaves
        ' the window unchanged.
        If (Me._root.ActiveDocument IsNot Nothing) Then
            Me.RefreshSystemTabAndSdoPages(False)
        End If
    End Sub


    Private Sub fileOpenToolButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileOpenToolButton.Click
        Me.fileOpenMenuItem.PerformClick()
    End Sub

    Private Sub fileCloseMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileCloseMenuItem.Click
        MenuClickPreRoutine()
        ' Cancel, or a failed save, keeps the document open. When the New handler has raised the
        ' validation flag, this check passes silently.
        If (Me.DocumentCloseValidation = False) Then
            Return
        End If
        ' The document is closed before the references to it, the active system and the drawing
        ' wrapper are cleared. The refresh calls below then see an empty state and update the
        ' title, menus and tools to match.
        Me._documents.ActiveItem.Close(False, Me)
        Me._documents.ActiveItem = Nothing
        Me._activeSystem = Nothing
        Me._sdoWrapper.Dispose()
        Me._sdoWrapper = Nothing
        Me.RefreshTitle()
        Me.RefreshMenuItems()
        Me.RefreshToolButtons()
        Me.RefreshDrawingModeIndicator()
    End Sub

    Private Sub fileSaveMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileSaveMenuItem.Click
        MenuClickPreRoutine()
        ' The title is refreshed after saving, because it reflects the document's name and saved
        ' state.
        Me._documents.ActiveItem.Save()
        Me.RefreshTitle()
    End Sub


    Private Sub fileSaveToolButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileSaveToolButton.Click
        Me.fileSaveMenuItem.PerformClick()
    End Sub

    Private Sub fileSaveAsMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileSaveAsMenuItem.Click
        MenuClickPreRoutine()
        ' Save As may change the file name, so the title is refreshed afterwards.
        Me._documents.ActiveItem.SaveAs()

        Me.RefreshTitle()
    End Sub

    Private Sub fileExportTextFileMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileExportTextFileMenuItem.Click
        MenuClickPreRoutine()
        Me._root.Dialogs.ShowTextExportDialog()
    End Sub


    Private Sub fileImportTextFileMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileImportTextFileMenuItem.Click
        MenuClickPreRoutine()
        Me._root.Dialogs.ShowTextImportDialog()
    End Sub

    Private Sub fileExportDXFFileMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileExportDXFFileMenuItem.Click
        ' Unlike the other menu actions, this handler does not call MenuClickPreRoutine.
        Dim dlg As New DXFExportDialog(Me._root)
        dlg.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' 印刷処理
    ''' </summary>
    Private Sub filePrintMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles filePrintMenuItem.Click
        MenuClickPreRoutine()
        ' Without an active document there is nothing to check or print.
        If (Me._root.ActiveDocument Is Nothing) Then
            Return
        End If

        '--------------------------------------------------------------------------
        '---配管が存在しなければ印刷できないようにする
        CheckExistSchematicMode()

        '-----------------------------------------------------------------------------
        '---エラーリストにエラー項目が存在するときは印刷できないようにする
        Dim isAbort As Boolean = False
        ' Looks for the first system whose error list holds a Critical or Exclamation item. That
        ' system is brought to front and the user is asked whether to continue. The default button
        ' is No, and No aborts printing.
        For Each sys As TubingSystem In Me._root.ActiveDocument.TubingSystems
            If (sys.ErrorLists.Count > 0) Then
                Dim isEx As Boolean = False
                For Each errListItem As ErrorListItem In sys.ErrorLists
                    If (errListItem.ErrorLevel = ErrorLevelKeys.Critical OrElse
                        errListItem.ErrorLevel = ErrorLevelKeys.Exclamation) Then
                        isEx = True
                    End If
                Next
                If (isEx) Then
                    ' When the failing system is not the active one, its tab is selected by
                    ' matching the tab's Tag and the page is drawn, so the user sees it behind the
                    ' message box.
                    If (sys Is Me._activeSystem = False) Then
                        For Each page As C1.Win.C1Command.C1DockingTabPage In Me.systemC1DockingTab.TabPages
                            If (page.Tag Is sys) Then
                                Me.systemC1DockingTab.SelectedTab = page
                                Me._sdoActivePage.Draw()
                                Exit For
                            End If
                        Next
                    End If

                    '■メッセージ表示と結果確認
                    isAbort = (MessageBox.Show(Me._root.TextManager.GetFormattedText(27431, New String() {sys.Text}) & vbNewLine &
                        Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 32),
                      Application.ProductName,
                      MessageBoxButtons.YesNo,
                      MessageBoxIcon.Exclamation,
                      MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No)
                    ' Only the first failing system is reported. Other systems with errors are not
                    ' asked about.
                    Exit For
                End If
            End If
        Next

        If (isAbort) Then
            Return
        End If

        '-----------------------------------------------------------------------------
        '---管径が"0m/m"で表示された配管が存在する場合の処理（国内仕様）
        If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
            For Each sys As TubingSystem In Me._root.ActiveDocument.TubingSystems
                Dim totalLength As Double = 0.0
                For Each tubeItem As Tube In sys.Tubes
                    totalLength += tubeItem.Length
                Next

                ' An exact comparison with 0.0 is used, so any positive length in the system
                ' suppresses the warning.
                If totalLength = 0.0 Then
                    If (sys Is Me._activeSystem = False) Then
                        For Each page As C1.Win.C1Command.C1DockingTabPage In Me.systemC1DockingTab.TabPages
                            If (page.Tag Is sys) Then
                                Me.systemC1DockingTab.SelectedTab = page
                                Me._sdoActivePage.Draw()
                                Exit For
                            End If
                        Next
                    End If

                    '■メッセージ表示と結果確認
                    Dim title As String = ""
                    Dim msg As String = ""
                    ' The warning text comes from the master data's Message table, record Key 1. A
                    ' pipe character in the Comment field becomes a line break.
                    Dim tableMsg As ExcelMasterDatabase.Table = Me._root.MasterData.Tables("Message")
                    For Each dr As ExcelMasterDatabase.Record In tableMsg.RecordSet
                        If CInt(dr.Item("Key")) = 1 Then
                            title = dr.Item("Title").ToString
                            msg = dr.Item("Comment").ToString.Replace("|", vbNewLine)
                            Exit For
                        End If
                    Next
                    isAbort = (MessageBox.Show(msg, title, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No)
                    ' As with the error check, only the first matching system is reported.
                    Exit For
                End If
            Next
        End If

        ''▼印刷設定処理
        If (isAbort = False) Then
            Me._root.Dialogs.ShowPrintDialog()
        End If

    End Sub

    Private Sub filePrintToolButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles filePrintToolButton.Click
        Me.filePrintMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Attached with AddHandler while the history menu is rebuilt. The menu item's Tag holds the
    ''' full file path.
    ''' </summary>
    Private Sub fileAccessHistryMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MenuClickPreRoutine()
        Me.OpenDocument(DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, String), False, False, DrawingModeKeys.系統図)
        If (Me._root.ActiveDocument IsNot Nothing) Then
            Me.RefreshSystemTabAndSdoPages(False)
        End If
    End Sub

    Private Sub fileExitMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileExitMenuItem.Click
        MenuClickPreRoutine()
        Me.Close()
    End Sub

    Private Sub fileNewToolButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileNewToolButton.Click
        Me.fileNewMenuItem.PerformClick()
    End Sub

    Private Sub nonActiveDocumentListView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nonActiveDocumentListView.MouseClick
        ' Only the first selected item is used. The list's selection decides which entry was
        ' clicked.
        If (Me.nonActiveDocumentListView.SelectedItems.Count = 0) Then Exit Sub
        Dim lvItem As ListViewItem = Me.nonActiveDocumentListView.SelectedItems(0)
        ' Items in the file group are told apart by image key, compared case-insensitively. They
        ' forward to the New or Open menu items, which call MenuClickPreRoutine themselves.
        If (Object.ReferenceEquals(lvItem.Group, Me.nonActiveDocumentListView.Groups(_nonActiveDocumentListViewFileGroupKey)) = True) Then
            Dim key As String = lvItem.ImageKey.ToLower

            If (key = _nonActiveDocumentNewFileImageKey.ToLower) Then
                Me.fileNewMenuItem.PerformClick()
            ElseIf (key = _nonActiveDocumentOpenFileImageKey.ToLower) Then
                Me.fileOpenMenuItem.PerformClick()
            End If
        ElseIf (Object.ReferenceEquals(lvItem.Group, Me.nonActiveDocumentListView.Groups(_nonActiveDocumentListViewRecentGroupKey)) = True) Then
            MenuClickPreRoutine()
            ' Recent-file entries open only on a left click. Once the document is active, its page
            ' is activated and drawn.
            If (e.Button = Windows.Forms.MouseButtons.Left) Then
                Me.OpenDocument(CStr(lvItem.Tag), False, False, DrawingModeKeys.系統図)
                If (Me._root.ActiveDocument IsNot Nothing) Then
                    Me.RefreshSystemTabAndSdoPages(False)
                    Me._sdoActivePage.Activate()
                    Me._sdoActivePage.Draw()
                End If
            End If
        End If
    End Sub
    Public Sub RefreshDocumentFileAccessHistrys()
        Dim items As System.Windows.Forms.ToolStripItemCollection = DirectCast(Me.fileAccessHistryStartSeparator.OwnerItem, System.Windows.Forms.ToolStripMenuItem).DropDownItems

        '既存のファイルアクセス履歴メニュー項目を全て削除
        Dim i As Integer
        ' Removes the old history entries between the two separators, walking backwards so the
        ' remaining indexes stay valid. For example, with the start separator at index 3 and the
        ' end separator at 7, the loop removes items 6, 5 and 4.
        Dim lastIndex As Integer = items.IndexOf(Me.fileAccessHistryEndSeparator) - 1
        For i = lastIndex To items.IndexOf(Me.fileAccessHistryStartSeparator) + 1 Step -1
            items.RemoveAt(i)
        Next

        '新しいファイルアクセス履歴メニュー項目を追加
        Dim num As Integer = 1
        For Each s In Me._documents.FileAccessHistrys
            ' The leading ampersand makes the entry's number its keyboard mnemonic. The menu shows
            ' only the file name, and the full path goes in the Tag and tooltip.
            Dim m As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&" & num.ToString & " " & System.IO.Path.GetFileName(s))
            m.Tag = s
            m.ToolTipText = s
            AddHandler m.Click, AddressOf Me.fileAccessHistryMenuItem_Click
            m.Visible = True
            ' Each item is inserted just before the end separator, so the entries appear in
            ' history order.
            items.Insert(items.IndexOf(Me.fileAccessHistryEndSeparator), m)
            num += 1
        Next
        ' num starts at 1, so a value of 2 or more means at least one entry was added and the
        ' closing separator is needed.
        If (num >= 2) Then
            Me.fileAccessHistryEndSeparator.Visible = True
        Else
            Me.fileAccessHistryEndSeparator.Visible = False
        End If

        i = 0
        ' The index advances only when nothing was removed, because RemoveAt shifts the next item
        ' into position i.
        Do While i <= Me.nonActiveDocumentListView.Items.Count - 1
            If (Object.ReferenceEquals(Me.nonActiveDocumentListView.Items(i).Group, Me.nonActiveDocumentListView.Groups(_nonActiveDocumentListViewRecentGroupKey))) Then
                Me.nonActiveDocumentListView.Items.RemoveAt(i)
            Else
                i += 1
            End If
        Loop

        num = 1
        For Each s In Me._documents.FileAccessHistrys
            ' The list view gets the same numbering without the mnemonic ampersand, and its items
            ' also keep the full path in the Tag.
            Dim lvItem As ListViewItem = Me.nonActiveDocumentListView.Items.Add(num.ToString & " " & System.IO.Path.GetFileName(s))
            lvItem.Tag = s
            lvItem.ToolTipText = s
            lvItem.Group = Me.nonActiveDocumentListView.Groups(_nonActiveDocumentListViewRecentGroupKey)
            lvItem.ImageKey = _nonActiveDocumentRecentFileImageKey
            num += 1
        Next

    End Sub

    ''' <summary>
    ''' Returns True only when a new or opened document became active. A False result leaves the
    ''' current document in place. Validation is skipped when the caller has already done it.
    ''' </summary>
    Protected Function OpenDocument(ByVal filePath As String, ByVal newFile As Boolean, Optional ByVal documentCloseValidationCancel As Boolean = False, Optional ByVal startingDrawingMode As DrawingModeKeys = DrawingModeKeys.系統図) As Boolean
        Dim success As Boolean = False
        If (documentCloseValidationCancel = True OrElse Me.DocumentCloseValidation = True) Then
            Dim newDoc As Document = Nothing
            ' The clipboard and the current drawing mode are reset before the add or open, even
            ' when that step then yields no document.
            Me._root.ResetClipboard()
            Me._currentDrawingMode = DrawingModeKeys.None

            If (newFile = True) Then
                newDoc = Me._documents.Add()
            Else
                newDoc = Me._documents.Open(filePath)
            End If

            If (newDoc Is Nothing = False) Then
                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                newDoc.CancelMessage = True
                newDoc.StartingDrawingMode = startingDrawingMode
                ' The previous document is closed only after the new one has been obtained, so a
                ' failed open keeps it.
                If (Me._documents.ActiveItem Is Nothing = False) Then
                    Me._documents.ActiveItem.Close(False, Me)
                End If

                Me._documents.ActiveItem = newDoc
                ' When the document has systems, the first one is activated. Otherwise the window
                ' clears its active system, tube information and joint list and repaints.
                If (Me._documents.ActiveItem.TubingSystems.Count > 0) Then
                    Me._documents.ActiveItem.TubingSystems.ItemAt(0).Activate()
                Else
                    Me._activeSystem = Nothing
                    Me.UpdateTubeInfo()
                    Me.UpdateJointList()
                    If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                        Me.RefreshVisibleTubeInfoTabpage2()
                    End If
                    Me.Refresh()
                End If
                Me.RefreshComponentTreeView()

                Me.RefreshTitle()
                Me.RefreshMenuItems()
                Me.RefreshToolButtons()
                ' The drawing wrapper is chosen from the active system's drawing mode. Without a
                ' system, no wrapper is selected.
                If (Me._activeSystem Is Nothing = False) Then
                    Me.SelectSdoWrapper(Me._activeSystem.DrawingMode, False)
                End If

                ' When a wrapper exists, the refrigerant tubing view button is clicked to set the
                ' initial view.
                If (Me.SdoWrapper Is Nothing = False) Then
                    Me.viewRefrigerantTubingToolButton.PerformClick()
                End If

                success = True

                Me.Cursor = Windows.Forms.Cursors.Default
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' ドキュメントを閉じようとしたときや新規作成・ファイルを開く処理をするときに呼ばれる処理
    ''' </summary>
    ''' <returns>ユーザー操作がCancel(何も操作せず元に戻る)場合、Falseを返す</returns>
    Protected Function DocumentCloseValidation() As Boolean
        Dim result As Boolean = True

        ' The prompt appears only when the flag is clear, a document is active and that document
        ' has unsaved changes. In every other case the function returns True.
        If (Me._documentCloseValidationCancel = False AndAlso Me._documents.ActiveItem IsNot Nothing AndAlso Me._documents.ActiveItem.Saved = False) Then
            Dim dr As DialogResult = MessageBox.Show(Me._root.TextManager.GetFormattedText(27400, New String() {Me._documents.ActiveItem.Text}) + System.Environment.NewLine + System.Environment.NewLine + Me._root.TextManager.GetText(27401), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
            ' Cancel returns False. Yes saves and returns False only if the save fails. No
            ' discards the changes and returns True.
            If (dr = Windows.Forms.DialogResult.Cancel) Then
                result = False
            ElseIf (dr = Windows.Forms.DialogResult.Yes) Then
                If (Me._documents.ActiveItem.Save() = False) Then
                    result = False
                End If
            End If
        End If

        Return result
    End Function

    Private Sub _documents_ItemAdded(ByVal sender As Object, ByVal e As DocumentEventArgs)
        Dim da As Document = e.Document
    End Sub
    Private Sub _documents_FileAccessHistryChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Keeps the menu and the start-page list in step with the documents collection's history.
        Me.RefreshDocumentFileAccessHistrys()
    End Sub

    ''' <summary>
    ''' 既定地域の選択ボックスを表示
    ''' </summary>
    Private Sub selectDefaultRegionForNewProjects()
        ' Runs only in overseas mode. The region dialog opens while the configured default region
        ' is still None.
        If (Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
            '設定時に必ず一度選ばすために、起動時毎回下で照会をかける
            If (CInt(Me._root.AppConfig.DefaultRegionForNewProjects) = CInt(RegionKeys.None)) Then
                Dim setting As RegionSetting = New RegionSetting(Me._root)
                setting.ShowDialog(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 配管モードがあるかどうかのチェック
    ''' </summary>
    Private Sub CheckExistSchematicMode()
        ' Despite the name, this flag becomes True as soon as a schematic system is found.
        Dim 配管モードのシステムが存在しない As Boolean = False
        Dim schematicTubingSystem As New List(Of TubingSystem)
        ' Systems are collected until the first schematic one. If none is found, the list ends up
        ' holding every system in the document.
        For Each tmpSystem As TubingSystem In Me._root.ActiveDocument.TubingSystems
            If (tmpSystem.DrawingMode = DrawingModeKeys.系統図) Then
                配管モードのシステムが存在しない = True
                Exit For
            End If
            schematicTubingSystem.Add(tmpSystem)
        Next

        ' Without any schematic system, the user is informed and every collected system is
        ' converted. For example, with two plan-view systems both are converted. With a plan-view
        ' system followed by a schematic one, nothing is converted.
        If (配管モードのシステムが存在しない = False) Then
            MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 91), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            For Each ts As TubingSystem In schematicTubingSystem
                Dim convertSytem As New ConvertTubing(Me._root, ts)
                convertSytem.ConvertSchematicSystem()
            Next
        End If


    End Sub

End Class
