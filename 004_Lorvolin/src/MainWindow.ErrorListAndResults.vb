' Drives the main window's error list and its results panel. Double-clicking an error row brings
' the related system, input mode, floor and shape into view. The other members read the list back
' as text, arrange the tubing-size and renewal list views with their judgement panels, and refresh
' the labels for oil-return size errors, additional oil, and refrigerant totals and limits. Every
' member reads the shared fields _activeSystem and _root, so the panel reflects whichever system
' is active at call time. The 1600 refrigerant refresh runs either directly or through
' AddFreezeGazRefresh.
Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "private member"
#End Region

#Region "Event"

#Region "エラーリスト"
    ''' <summary>
    ''' エラーリストのダブルクリック処理
    ''' </summary>
    Private Sub errorListView_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles errorListView.MouseDoubleClick
        ' Only the first selected row is used; with nothing selected the double-click does
        ' nothing.
        If errorListView.SelectedItems.Count > 0 Then
            Dim lvi As ListViewItem = errorListView.SelectedItems(0)
            ' A row whose Tag is the string "CentralController" opens the central controller
            ' manager through its menu item and returns at once, so none of the tab, mode or shape
            ' steps below run for it.
            If Not lvi.Tag Is Nothing AndAlso lvi.Tag.ToString = "CentralController" Then
                ' 250行 (2020/05/19) 互換性対応案件対応 中型スタンダード併設時のシステムの解列
                centralizedControlEquipmentManagerToolStripMenuItem.PerformClick()
                Return
            End If

            ' A row tagged with a tubing system, such as a system title row, only switches tabs;
            ' if that system is already active nothing is changed.
            If Not lvi.Tag Is Nothing AndAlso TypeOf (lvi.Tag) Is Lorvolin.DocumentObjects.TubingSystem Then
                Dim tubingSystem As Lorvolin.DocumentObjects.TubingSystem = lvi.Tag
                If tubingSystem IsNot _activeSystem Then
                    systemC1DockingTab.SelectedTab = tubingSystem.TabPage
                End If
            Else

                ' Any other Tag is cast straight to ErrorListItem; a Nothing Tag gives Nothing,
                ' and the next test then ends the handler.
                Dim errorItem As DocumentObjects.ErrorListItem = CType(lvi.Tag, Lorvolin.DocumentObjects.ErrorListItem)
                If errorItem IsNot Nothing AndAlso errorItem.TubingSystem IsNot Nothing Then
                    If errorItem.TubingSystem IsNot _activeSystem Then
                        ' The tab is switched before the mode, floor and selection steps below,
                        ' which act on the active page.
                        systemC1DockingTab.SelectedTab = errorItem.TubingSystem.TabPage
                    End If

                    ' The wiring error keys 単線結線未入力, 単線結線間違い and 分離設定漏れ need the control wiring
                    ' view, and every other key needs the refrigerant tubing view. Each menu item
                    ' is checked and clicked so that its own handler performs the switch. When the
                    ' mode already matches, nothing is clicked.
                    Select Case errorItem.ErrorTypeKey
                        Case DocumentObjects.ErrorListTypeKeys.単線結線未入力, DocumentObjects.ErrorListTypeKeys.単線結線間違い, DocumentObjects.ErrorListTypeKeys.分離設定漏れ
                            If _sdoWrapper.InputMode <> InputModeTypes.操作配線 Then
                                Me.viewControlWiringMenuItem.Checked = True
                                Me.viewControlWiringMenuItem.PerformClick()
                            End If
                        Case Else
                            ' The free mode 冷媒配管_フリー also counts as a mismatch, so it too is
                            ' switched to the tubing view.
                            If _sdoWrapper.InputMode <> InputModeTypes.冷媒配管 OrElse _
                                _sdoWrapper.InputMode = InputModeTypes.冷媒配管_フリー Then
                                Me.viewRefrigerantTubingMenuItem.Checked = True
                                Me.viewRefrigerantTubingMenuItem.PerformClick()
                            End If
                    End Select

                    ' Floors only apply in 平面図 drawing mode. The Floor property is read by
                    ' reflection, so each related object type other than TubingSystem must expose
                    ' a public Floor property, or InvokeMember throws.
                    If errorItem.TubingSystem IsNot Nothing AndAlso _
                            errorItem.TubingSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 AndAlso _
                            errorItem.RelatedObject IsNot Nothing Then
                        If TypeOf (errorItem.RelatedObject) IsNot DocumentObjects.TubingSystem Then
                            Dim floor As DocumentObjects.Floor = CType(errorItem.RelatedObject.GetType.InvokeMember("Floor", Reflection.BindingFlags.GetProperty, Nothing, errorItem.RelatedObject, Nothing), Lorvolin.DocumentObjects.Floor)
                            ' Both the active floor and its tab are changed, and only when the
                            ' floor differs, so the shape selected below lies on the shown floor.
                            If floor IsNot errorItem.TubingSystem.ActiveFloor Then
                                errorItem.TubingSystem.ActiveFloor = floor
                                errorItem.TubingSystem.SetActiveFloorTab(floor)
                            End If
                        End If
                    End If

                    ' The selection is cleared first so that only the related shape ends up
                    ' selected. If no case matches, sdoShape stays Nothing and the page is just
                    ' redrawn with an empty selection.
                    Dim sdoShape As Belnedex.DrawingObjects.SdoShape = Nothing
                    Me._sdoActivePage.Selection.Clear()
                    ' GetObjectType maps the related object to a key, and each case casts to the
                    ' matching document class to reach its Shape; the key and the cast must agree,
                    ' or CType throws.
                    Select Case PpgGlobalModule.GetObjectType(errorItem.RelatedObject)
                        Case PpgGlobalModule.ObjectTypeKeys.室外機
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.OutdoorUnit).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.室内機
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.IndoorUnit).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.IceThermalStorageUnit).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.配管
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.Tube).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.ボールバルブ
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.BallValve).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.ガス管弁キット
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.RAPValve).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.SolenoidValve).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.SafetyShutoffValveKit).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.CompoundSolenoidValve).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.HeaderJoint).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.Branch).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.ライザー
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.Riser).Shape
                        Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                            sdoShape = CType(errorItem.RelatedObject, Lorvolin.DocumentObjects.UpDown).Shape
                    End Select

                    ' Because the selection was just cleared, the Contains test normally passes;
                    ' CenterVisible then scrolls the page so that the shape's rectangle is in
                    ' view.
                    If sdoShape IsNot Nothing AndAlso Not (Me._sdoActivePage.Selection.Contains(sdoShape)) Then
                        Me._sdoActivePage.Selection.Add(sdoShape)
                        Me._sdoActivePage.CenterVisible(sdoShape.RectRegion)
                    End If

                    ' The redraw runs even when no shape was found, so the cleared selection shows
                    ' on screen.
                    Me._sdoActivePage.Draw()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' エラーリストから表示に必要なデータを取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGeneralErrorList() As List(Of String)
        ' Collects the second column of every error row in list-view order; an empty list view
        ' gives an empty list.
        Dim errorlistItems As New List(Of String)

        Dim lvi As ListViewItem
        For Each lvi In errorListView.Items
            ' A row with text in its first column is a system title row and is skipped. Error rows
            ' must have at least two sub-items, or SubItems(1) throws.
            If lvi.Text = "" Then  ''システムタイトル行は入れない
                errorlistItems.Add(lvi.SubItems(1).Text)
            End If
        Next

        Return errorlistItems
    End Function
#End Region

    ''' <summary>
    ''' 44行 Key:572 ※ 立上・立下り管表示によるサイズ変更の対応 2015-10-01
    ''' 配管サイズ一覧の位置を更新する。
    ''' </summary>
    Private Sub RefreshTubingSizeListViewPosition()
        ' Two layouts. When _isLowWorkingAreaHeight is set, the lists keep their current Top and
        ' Height and only visibility and the judgement panels change. Otherwise each shown list is
        ' also placed just under its length-check picture box and given a height.
        If (_isLowWorkingAreaHeight) Then
            ' The checks run in priority order: the PAC_2WAY_MS3 group first, then the renewal
            ' operation mode, then the plain tubing list. An MS3 system in renewal mode therefore
            ' still gets the tube list with DiamJudgePanel3.
            If (_activeSystem IsNot Nothing AndAlso _
                _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso
                _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3) Then
                ' セパレートビル用MS3型の場合
                Me.tubeListView.Show()
                Me.RenewalListView.Hide()
                Me.DiamJudgePanel.Hide()

                Me.DiamJudgePanel3.Show()
                ' The panel is stacked under the list with its own top margin as the gap and made
                ' as wide as the list. For example, a list with Top 40 and Height 200 and a margin
                ' of 3 puts the panel's Top at 243.
                Me.DiamJudgePanel3.Top = Me.tubeListView.Top + Me.tubeListView.Height + Me.DiamJudgePanel3.Margin.Top
                Me.DiamJudgePanel3.Width = Me.tubeListView.Width
            ElseIf (_activeSystem IsNot Nothing AndAlso _activeSystem.OperationMode = OperationModeKeys.リニューアル) Then
                Me.tubeListView.Hide()
                Me.RenewalListView.Show()
                Me.DiamJudgePanel.Show()

                Me.DiamJudgePanel.Top = Me.RenewalListView.Top + Me.RenewalListView.Height + Me.DiamJudgePanel.Margin.Top
                Me.DiamJudgePanel.Width = Me.RenewalListView.Width
                Me.DiamJudgePanel3.Hide()

                ' The second set of controls, those ending in 2, is changed only in 国内 mode; in
                ' other modes, and in the MS3 branch, they keep their previous state.
                If _root IsNot Nothing AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    Me.tubeListView2.Hide()
                    Me.RenewalListView2.Show()
                    Me.DiamJudgePanel2.Show()

                    Me.DiamJudgePanel2.Top = Me.RenewalListView2.Top + Me.RenewalListView2.Height + Me.DiamJudgePanel2.Margin.Top
                    Me.DiamJudgePanel2.Width = Me.RenewalListView2.Width
                End If
            Else
                Me.tubeListView.Show()
                Me.RenewalListView.Hide()
                Me.DiamJudgePanel.Hide()
                Me.DiamJudgePanel3.Hide()
                If _root IsNot Nothing AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    Me.tubeListView2.Show()
                    Me.RenewalListView2.Hide()
                    Me.DiamJudgePanel2.Hide()
                End If
            End If
        Else
            If (_activeSystem IsNot Nothing AndAlso _
                _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso
                _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3) Then
                ' セパレートビル用MS3型の場合
                Me.tubeListView.Show()
                Me.RenewalListView.Hide()
                Me.DiamJudgePanel.Hide()
                ' The MS3 list gets the fixed height _renewalListHeight rather than the rest of
                ' the page, which leaves room for DiamJudgePanel3 below it.
                Me.tubeListView.Top = Me.tubingLengthCheckPictureBox.Top + Me.tubingLengthCheckPictureBox.Height
                Me.tubeListView.Height = _renewalListHeight

                Me.DiamJudgePanel3.Show()
                Me.DiamJudgePanel3.Top = Me.tubeListView.Top + Me.tubeListView.Height + Me.DiamJudgePanel3.Margin.Top
                Me.DiamJudgePanel3.Width = Me.tubeListView.Width
            ElseIf (_activeSystem IsNot Nothing AndAlso _activeSystem.OperationMode = OperationModeKeys.リニューアル) Then
                Me.tubeListView.Hide()
                Me.RenewalListView.Show()
                ' Renewal lists start right under the length-check picture box and use
                ' _renewalListHeight, so the judgement panel placed below them stays inside the
                ' page.
                Me.RenewalListView.Top = Me.tubingLengthCheckPictureBox.Top + Me.tubingLengthCheckPictureBox.Height
                Me.RenewalListView.Height = _renewalListHeight
                Me.DiamJudgePanel.Show()

                Me.DiamJudgePanel.Top = Me.RenewalListView.Top + Me.RenewalListView.Height + Me.DiamJudgePanel.Margin.Top
                Me.DiamJudgePanel.Width = Me.RenewalListView.Width
                Me.DiamJudgePanel3.Hide()

                If _root IsNot Nothing AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    Me.tubeListView2.Hide()
                    Me.RenewalListView2.Show()
                    Me.RenewalListView2.Top = Me.tubingLengthCheckPictureBox2.Top + Me.tubingLengthCheckPictureBox2.Height
                    Me.RenewalListView2.Height = _renewalListHeight
                    Me.DiamJudgePanel2.Show()

                    Me.DiamJudgePanel2.Top = Me.RenewalListView2.Top + Me.RenewalListView2.Height + Me.DiamJudgePanel2.Margin.Top
                    Me.DiamJudgePanel2.Width = Me.RenewalListView2.Width
                End If
            Else
                Me.tubeListView.Show()
                Me.RenewalListView.Hide()
                Me.DiamJudgePanel.Hide()

                Me.tubeListView.Top = Me.tubingLengthCheckPictureBox.Top + Me.tubingLengthCheckPictureBox.Height
                ' The plain list fills the rest of the tab page, reusing its Left offset as the
                ' bottom margin. For example, a page height of 600 with Top 120 and Left 6 gives a
                ' height of 474.
                Me.tubeListView.Height = Me.resultC1TabPage.Height - Me.tubeListView.Top - Me.tubeListView.Left
                Me.DiamJudgePanel3.Hide()
                If _root IsNot Nothing AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    Me.tubeListView2.Show()
                    Me.RenewalListView2.Hide()
                    Me.DiamJudgePanel2.Hide()

                    ' The second plain list is sized the same way against resultC1TabPage2 and
                    ' tubingLengthCheckPictureBox2.
                    Me.tubeListView2.Top = Me.tubingLengthCheckPictureBox2.Top + Me.tubingLengthCheckPictureBox2.Height
                    Me.tubeListView2.Height = Me.resultC1TabPage2.Height - Me.tubeListView2.Top - Me.tubeListView2.Left
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 油戻し配管サイズ異常数更新
    ''' </summary>
    Public Sub PipseDiamJudgeCountRefresh(ErrCount As Integer)
        ' A count of zero or less shows black regular text and hides the warning picture. A
        ' positive count turns the label red and bold and shows the picture 5 px to the right of
        ' the label and 3 px above its top.
        With Me.JudgeOutPipeCountLabel
            .Text = ErrCount.ToString
            If ErrCount > 0 Then
                .ForeColor = Color.Red
                ' A new Font is built from the current name and size so that only the style
                ' changes.
                .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold)
                OutJudgePictureBox.Show()
                OutJudgePictureBox.Location = New Point(.Location.X + .Width + 5, .Location.Y - 3)
            Else
                .ForeColor = Color.Black
                .Font = New Font(.Font.Name, .Font.Size, FontStyle.Regular)
                OutJudgePictureBox.Hide()
            End If
        End With

        '' 1600号機用に対応
        ''2021-12-07
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _
                            _activeSystem IsNot Nothing AndAlso _
                            _activeSystem.IsUXEquipment1600 = True Then
            ' For a 1600 system in 国内 mode, the text just set from ErrCount is overwritten with
            ' the system's first count, and the second label shows its second count. _root is read
            ' here without a Nothing check.
            With Me.JudgeOutPipeCountLabel
                .Text = _activeSystem.Eq1600TubingSizeErrorCount1.ToString
                If _activeSystem.Eq1600TubingSizeErrorCount1 > 0 Then
                    .ForeColor = Color.Red
                    .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold)
                    OutJudgePictureBox.Show()
                    OutJudgePictureBox.Location = New Point(.Location.X + .Width + 5, .Location.Y - 3)
                Else
                    .ForeColor = Color.Black
                    .Font = New Font(.Font.Name, .Font.Size, FontStyle.Regular)
                    OutJudgePictureBox.Hide()
                End If
            End With

            With Me.JudgeOutPipeCountLabel2
                .Text = _activeSystem.Eq1600TubingSizeErrorCount2.ToString
                If _activeSystem.Eq1600TubingSizeErrorCount2 > 0 Then
                    .ForeColor = Color.Red
                    .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold)
                    OutJudgePictureBox2.Show()
                    OutJudgePictureBox2.Location = New Point(.Location.X + .Width + 5, .Location.Y - 3)
                Else
                    .ForeColor = Color.Black
                    .Font = New Font(.Font.Name, .Font.Size, FontStyle.Regular)
                    OutJudgePictureBox2.Hide()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' 追加油量更新
    ''' </summary>
    Public Sub AddOilsRefresh()
        ' With no active system only AddOilCountLabel is reset to "- cc"; the other oil labels are
        ' left as they are.
        If (Me._activeSystem IsNot Nothing) Then     ' 182行 (2019/07/02) LGWAC気流式大容量室内機対応
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ''1600号機対応
                    If _activeSystem IsNot Nothing AndAlso _
                            _activeSystem.IsUXEquipment1600 = True Then
                        ' 1600 systems show two amounts, parts 1 and 2 from GetAddOilQuty. Zero
                        ' shows as "- cc", and other values are rounded to whole cc by "#0", so
                        ' 123.6 becomes "124 cc".
                        Dim adoil1, adoil2 As Double
                        adoil1 = FixedDataObjects.FixedDatas.TubingSizePossibleRange.GetAddOilQuty(_activeSystem, 1)
                        If adoil1 = 0.0 Then
                            Me.AddOilCountLabel.Text = "- cc"
                        Else
                            Me.AddOilCountLabel.Text = adoil1.ToString("#0") + " cc"
                        End If

                        adoil2 = FixedDataObjects.FixedDatas.TubingSizePossibleRange.GetAddOilQuty(_activeSystem, 2)
                        If adoil2 = 0.0 Then
                            Me.AddOilCountLabel2.Text = "- cc"
                        Else
                            Me.AddOilCountLabel2.Text = adoil2.ToString("#0") + " cc"
                        End If
                    Else
                        Dim adoil As Double
                        adoil = FixedDataObjects.FixedDatas.TubingSizePossibleRange.GetAddOilQuty(_activeSystem, 1)
                        If adoil = 0.0 Then
                            Me.AddOilCountLabel.Text = "- cc"
                            ' Leaving here has the same effect as falling through, because nothing
                            ' follows in this branch.
                            Exit Sub
                        End If
                        Me.AddOilCountLabel.Text = adoil.ToString("#0") + " cc"
                    End If
                ' Overseas mode fills only AddOilCountLabel3, and only for MS3 systems, using the
                ' system's own GetAddOilQuty_MS3 with a thousands separator, so 1234.4 becomes
                ' "1,234 cc". Other groups and other application modes change no oil label.
                Case Root.ApplicationModeKeys.海外版
                    If _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                        Dim adoil As Double
                        adoil = _activeSystem.GetAddOilQuty_MS3(_activeSystem, 1)
                        If adoil = 0.0 Then
                            Me.AddOilCountLabel3.Text = "- cc"
                        Else
                            Me.AddOilCountLabel3.Text = adoil.ToString("#,0") + " cc"
                        End If
                    End If
            End Select

        Else
            Me.AddOilCountLabel.Text = "- cc"
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' 追加冷媒量・上限更新
    ''' </summary>
    Public Sub AddFreezeGazRefresh()
        ''1600号機対応
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _activeSystem IsNot Nothing AndAlso _
                            _activeSystem.IsUXEquipment1600 = True Then
            ' 1600 systems in 国内 mode are handed over entirely, so none of the single-system
            ' labelling below runs for them.
            Call Eq1600SysAddFreezeGazRefresh()
            Exit Sub
        End If

        ' The alignment is set before the guard below, so it applies even when there is no active
        ' system.
        Me.totalFrzCountLabel.TextAlign = ContentAlignment.MiddleRight      ' 一般用・国内、一発用で呼ばれる
        Me.totalFrzUpCountLabel.TextAlign = ContentAlignment.MiddleRight

        Dim flag As Boolean = False
        Dim strCount As String = ""

        ' With no active system or no outdoor units every label keeps its old text. This guard
        ' also ensures Count is at least 1 for the Count - 1 index below.
        If (Me._activeSystem IsNot Nothing) AndAlso (Me._activeSystem.OutdoorUnits.Count > 0) Then
            ' リニューアル時は冷媒総流量に変わる(ただしビル用MS3型を除く） Refrigerant total flow for renewal system
            Select Case Me._activeSystem.OutdoorUnitDivision.GroupKey
                ' These renewal groups relabel the captions as total refrigerant and set flag to
                ' True. The same group list appears again in the upper-limit Select, and the two
                ' lists must be kept in step.
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    Me.totalFreezeLabel.Text = "総冷媒量の合計"
                    Me.totalFreezeUpperLabel.Text = "総冷媒量の上限"
                    ''2021-10-13 流量のテスト値を利用するかどうかのフラグ
                    flag = True
                Case Else
                    Me.totalFreezeLabel.Text = "追加冷媒量の合計"
                    Me.totalFreezeUpperLabel.Text = "追加冷媒量の上限"
            End Select

            ' 追加冷媒量
            Dim gasAmount As Double = _activeSystem.GetRefrigerantAmount(Not flag, 0)
            strCount = If(gasAmount > 0.0, gasAmount.ToString("0.000"), "-")
            Me.totalFrzCountLabel.Text = strCount & " kg"

            ' 上限
            Dim gasUpper As Double = 0.0
            Select Case Me._activeSystem.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    gasUpper = 0.0
                    ' Renewal limits are indexed by unit count minus one, so two units read
                    ' element 1. When there are more units than entries, the limit stays 0 and
                    ' shows as "-".
                    If (Me._activeSystem.OutdoorUnits.Count <= Me._activeSystem.OutdoorUnitDivision.MaxRefrigerantAmount.Length) Then
                        gasUpper = Me._activeSystem.OutdoorUnitDivision.MaxRefrigerantAmount(Me._activeSystem.OutdoorUnits.Count - 1)
                    End If
                Case Else
                    ' Other groups use fixed limits by unit count: one unit with UnitSize up to
                    ' 160 gives 11, a larger single unit gives 28, two units give 50, three give
                    ' 60, and more give 0, which shows as "-".
                    Select Case Me._activeSystem.OutdoorUnits.Count
                        Case 1
                            If (Me._activeSystem.OutdoorUnits.ItemAt(0).Master.UnitSize <= 160) Then
                                gasUpper = 11
                            Else
                                gasUpper = 28
                            End If
                        Case 2
                            gasUpper = 50
                        Case 3
                            gasUpper = 60
                        Case Else
                            gasUpper = 0
                    End Select
            End Select
            strCount = If(gasUpper > 0.0, gasUpper.ToString("0.000"), "-")

            ' In 国内 mode, a GHP system outside the hybrid renewal group always shows "-" for the
            ' limit, replacing the computed value.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                                _activeSystem.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP AndAlso
                                   _activeSystem.OutdoorUnitDivision.GroupKey <> PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                strCount = "-"
            End If

            Me.totalFrzUpCountLabel.Text = strCount & " kg"
        End If
    End Sub

    ''' <summary>
    ''' 追加冷媒量・上限更新(for 1600号機)
    ''' </summary>
    Public Sub Eq1600SysAddFreezeGazRefresh()
        ' Does nothing for systems that are not 1600 systems. It does not check the application
        ' mode, so direct calls work outside 国内 as well.
        If _activeSystem IsNot Nothing AndAlso _
                            _activeSystem.IsUXEquipment1600 = True Then
            ' With flag True, both halves call GetRefrigerantAmount with False, as renewal groups
            ' do, and the second argument selects part 1 or part 2.
            Dim flag As Boolean = True
            Dim strCount As String = ""

            Me.totalFrzCountLabel.TextAlign = ContentAlignment.MiddleRight
            Me.totalFrzUpCountLabel.TextAlign = ContentAlignment.MiddleRight

            Me.totalFreezeLabel.Text = "総冷媒量の合計"
            Me.totalFreezeUpperLabel.Text = "総冷媒量の上限"

            ' 追加冷媒量
            Dim gasAmount1_1 As Double = _activeSystem.GetRefrigerantAmount(Not flag, 1)
            strCount = If(gasAmount1_1 > 0.0, gasAmount1_1.ToString("0.000"), "-")
            Me.totalFrzCountLabel.Text = strCount & " kg"

            ' 上限
            Dim gasUpper1_1 As Double = 0.0
            gasUpper1_1 = 0  ''暫定で　'保留中 2021-08-18
            ' Each half's limit is the fourth element of MaxRefrigerantAmount divided by two, so
            ' both labels show the same limit; an element of 80 shows "40.000 kg" on each. The
            ' array needs at least four entries.
            gasUpper1_1 = _activeSystem.OutdoorUnitDivision.MaxRefrigerantAmount(3) / 2
            strCount = If(gasUpper1_1 > 0.0, gasUpper1_1.ToString("0.000"), "-")
            Me.totalFrzUpCountLabel.Text = strCount & " kg"

            ' The second set of labels repeats the first half's steps for part 2.
            Me.totalFrzCountLabel2.TextAlign = ContentAlignment.MiddleRight
            Me.totalFrzUpCountLabel2.TextAlign = ContentAlignment.MiddleRight

            Me.totalFreezeLabel2.Text = "総冷媒量の合計"
            Me.totalFreezeUpperLabel2.Text = "総冷媒量の上限"
            flag = True
            ' 追加冷媒量
            Dim gasAmount1_2 As Double = _activeSystem.GetRefrigerantAmount(Not flag, 2)
            strCount = If(gasAmount1_2 > 0.0, gasAmount1_2.ToString("0.000"), "-")
            Me.totalFrzCountLabel2.Text = strCount & " kg"

            ' 上限
            Dim gasUpper1_2 As Double = 0.0
            gasUpper1_2 = 0  ''暫定で　'保留中 2021-08-18
            gasUpper1_2 = _activeSystem.OutdoorUnitDivision.MaxRefrigerantAmount(3) / 2
            strCount = If(gasUpper1_2 > 0.0, gasUpper1_2.ToString("0.000"), "-")
            Me.totalFrzUpCountLabel2.Text = strCount & " kg"

        End If
    End Sub
#End Region

End Class
