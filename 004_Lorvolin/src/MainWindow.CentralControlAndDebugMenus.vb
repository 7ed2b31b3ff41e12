' Menu and toolbar handlers for the main window: the centralized-control equipment dialog,
' capture-mode zoom selection, debug tools that fill or clear tube lengths, and indoor-unit
' capacity-error actions. After each edit, the handlers refresh the shared active system's drawing
' and redraw its SDO page so that the screen matches the changed document objects. The
' capacity-error handlers rely on the context menu's Tag holding the IndoorUnit under the cursor.
' The tube-length handler applies its edits through _sdoWrapper.AfterEditProcedure before
' redrawing the active page.
Option Explicit On


Imports Belnedex.DrawingObjects
Imports Belnedex.Utilities

Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Combo box entry that pairs display text with an SdoActionModes key; ToString returns the
    ''' text, so the combo box shows the label while code reads Key.
    ''' </summary>
    Private Class SdoModeComboItem
        Public Key As SdoActionModes
        Public Text As String
        Public Sub New(itemText As String, itemKey As SdoActionModes)
            Key = itemKey
            Text = itemText
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Runs only when the dialog returns OK. The equipment change can affect every tubing system,
    ''' so each system is activated in turn to refresh its wiring decoration and redraw its page.
    ''' </summary>
    Private Sub centralizedControlEquipmentManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles centralizedControlEquipmentManagerToolStripMenuItem.Click
        Dim dlg As New DialogObjects.CentralizedControlEquipmentDialog(_root, _root.ActiveDocument)
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            ReloadErrorList()

            ' The index is saved before the loop because Activate changes ActiveSystem; the saved
            ' index restores the user's system afterwards.
            Dim tmpIndex As Integer = _documents.ActiveItem.ActiveSystem.IndexOf

            ' With no tubing systems there is nothing to redraw and no system to restore, so the
            ' restore step is also skipped.
            If _documents.ActiveItem.TubingSystems.Count > 0 Then
                For i As Integer = 0 To _documents.ActiveItem.TubingSystems.Count - 1
                    _documents.ActiveItem.TubingSystems.ItemAt(i).Activate()
                    _documents.ActiveItem.TubingSystems.ItemAt(i).Drawing.RefreshControlWiringDecoration()
                    If _documents.ActiveItem.TubingSystems.ItemAt(i).SdoPage IsNot Nothing Then
                        _documents.ActiveItem.TubingSystems.ItemAt(i).SdoPage.Draw()
                    End If
                Next
                _documents.ActiveItem.TubingSystems.ItemAt(tmpIndex).Activate()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The toolbar button reuses the menu item's handler, so both take the same path.
    ''' </summary>
    Private Sub centralyzedControllermanagerToolStripButton_Click(sender As Object, e As EventArgs) Handles centralyzedControllermanagerToolStripButton.Click
        centralizedControlEquipmentManagerToolStripMenuItem.PerformClick()
    End Sub

    Private Sub _handScrollToolStripButton_Click(sender As Object, e As EventArgs) Handles _handScrollToolStripButton.Click

    End Sub

    Private Sub DrawMemoryInfo(label As ToolStripStatusLabel)
        Dim total As Long = 0

    End Sub
    ''' <summary>
    ''' Forces a full generation-2 collection before each label update, so the figure reflects
    ''' memory after collection.
    ''' </summary>
    Private Sub _memoryInfoUpdateTimer_Tick(sender As Object, e As EventArgs) Handles _memoryInfoUpdateTimer.Tick
        GC.Collect(2)
        DrawMemoryInfo(_memoryInfoToolStripStatusLabel)
    End Sub


    ''' <summary>
    ''' Maps the combo selection to the matching menu item by reference equality of its Tag and
    ''' clicks it, so the menu handler stays the single path that applies zoom. Stops at the first
    ''' match; nothing happens if no item matches.
    ''' </summary>
    Private Sub _captureModeTextZoomRatioToolStripComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _captureModeTextZoomRatioToolStripComboBox.SelectedIndexChanged
        If _captureModeTextZoomRatioToolStripComboBox.SelectedItem IsNot Nothing Then
            Dim selectZoom As ZoomRatio = DirectCast(_captureModeTextZoomRatioToolStripComboBox.SelectedItem, ZoomRatio)
            For Each zmi As ToolStripMenuItem In viewCaptureModeTextZoomRatioToolStripMenuItem.DropDownItems
                If zmi.Tag Is selectZoom Then
                    zmi.PerformClick()
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both menu items; the sender decides whether lengths are cleared or
    ''' randomized.
    ''' </summary>
    Private Sub _debugRandomTubingLengthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _
        _debugRandomTubingLengthToolStripMenuItem.Click,
        _debugClearTubingLengthToolStripMenuItem.Click
        Dim bClear As Boolean = sender Is _debugClearTubingLengthToolStripMenuItem
        If _activeSystem IsNot Nothing Then
            Dim len As String = ""

            If bClear Then
                Dim message As String = ""
                If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    message = "系統内の配管長を全て0にします。"
                Else
                    message = "系統内の配管長の直接入力を全て解除します。"
                End If
                MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' InputBox returns an empty string on Cancel, which the check below rejects.
                len = InputBox("アクティブ系統の配管長を自動設定します。" + vbCrLf + "最大の配管長(m)を指定してください。", "最大配管長入力", "10")
            End If

            ' The clear path always proceeds; the random path needs non-blank numeric input, e.g.
            ' "10".
            If bClear OrElse (len.Trim.Length > 0 AndAlso IsNumeric(len)) Then
                Dim maxLength As Decimal = Decimal.Zero
                If Not bClear Then maxLength = CDec(len)

                ' In 系統図 mode the length is set directly: cleared to 0, or randomized to one
                ' decimal.
                If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    For Each t As Tube In _activeSystem.Tubes
                        If bClear Then
                            t.Length = 0
                        Else
                            ' Example: maxLength 10, Rnd 0.37 gives 3.7; Rnd 0.003 gives 0.03,
                            ' which rounds to 0.0 and is then raised to 1, so a randomized tube
                            ' never ends up at length 0.
                            t.Length = CDec(Math.Round(Rnd() * CSng(maxLength), 1, System.MidpointRounding.AwayFromZero))
                            If t.Length = 0 Then
                                t.Length += 1
                            End If
                        End If
                    Next t
                Else
                    ' Clearing here turns off direct input so that RefreshLength recalculates the
                    ' length instead of zeroing it.
                    For Each t As Tube In _activeSystem.Tubes
                        If bClear Then
                            t.IsDirectInput = False
                            t.RefreshLength()
                        Else
                            t.IsDirectInput = True
                            ' Outside 系統図 mode, lengths are entered directly with two
                            ' decimals, and IsDirectInput stops RefreshLength from recalculating
                            ' them.
                            t.Length = CDec(Math.Round(Rnd() * CSng(maxLength), 2, System.MidpointRounding.AwayFromZero))
                            If t.Length = 0 Then
                                t.Length += 1
                            End If
                        End If
                    Next t


                End If

                ' Edits go through the wrapper's after-edit step before the active page is
                ' redrawn.
                _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

                Dim sp = _sdoWrapper.ActivePage
                sp.Draw()

            End If
        End If

    End Sub

    Private Sub _debugWizardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _debugWizardToolStripMenuItem.Click
        Dim wizard As New WizardMainDialog(_root, Nothing)
        wizard.ShowDialog(Me)
    End Sub


    ''' <summary>
    ''' Clears the capacity error of the indoor unit stored in the context menu's Tag, then rebuilds
    ''' the information layer in Normal mode so the error mark disappears.
    ''' </summary>
    Private Sub CLearTheRequirementForSensibleCapacityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CLearTheRequirementForSensibleCapacityToolStripMenuItem.Click
        Dim iu = DirectCast(_capacityErrorContext.Tag, IndoorUnit)
        iu.IsCapacityError = False
        _activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
        _activeSystem.SdoPage.Draw()
    End Sub

    ''' <summary>
    ''' Replaces the unit's product with the first entry in FixedDatas.IndoorUnits that has the same
    ''' division and meets all three requirements. The comparison uses the 50 Hz or 60 Hz figures,
    ''' according to the document cycle. Example: at Hz50, requirements of 5.6 rated, 4.0 sensible
    ''' and 6.3 heating match a product with Cool50Hz 5.6, Cool50Hz_SH 4.2 and Hot50Hz 6.3, because
    ''' each test is &lt;=.
    ''' </summary>
    Private Sub SelectIndoorUnitDueToRequiredSensibleCapacityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectIndoorUnitDueToRequiredSensibleCapacityToolStripMenuItem.Click
        Dim iu = DirectCast(_capacityErrorContext.Tag, IndoorUnit)
        Dim availableIU As FixedIndoorUnit = Nothing

        '必要冷房顯熱能力を満たしていた室内機商品を選択する
        For Each fIU As FixedIndoorUnit In FixedDatas.IndoorUnits
            Dim c As Double = CDbl(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, fIU.Cool50Hz, fIU.Cool60Hz))
            Dim s As Double = CDbl(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, fIU.Cool50Hz_SH, fIU.Cool60Hz_SH))
            Dim h As Double = CDbl(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, fIU.Hot50Hz, fIU.Hot60Hz))

            If iu.MasterDivision.Key = fIU.DivisionKey AndAlso
                    iu.RequirementRated <= c AndAlso iu.RequirementSensible <= s AndAlso iu.RequirementHeating <= h Then
                '商品を見つけた
                availableIU = fIU
                Exit For
            End If
        Next

        If availableIU IsNot Nothing Then
            '見つけた商品像に置き換える
            iu.Master = availableIU
            ' The shape image follows the new master's ImageKey, so the drawing shows the
            ' replacement product.
            iu.Shape.Image = _root.ImageManager.GetImage(iu.Master.ImageKey)
            iu.IsCapacityError = False

            _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

            '画面を更新する
            iu.Shape.Refresh()
            _activeSystem.SdoPage.Draw()
        Else
            ' When no product qualifies, the unit is left unchanged and text 92 of the main-window
            ' message resources is shown.
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 92), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
