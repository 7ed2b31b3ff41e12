' Fills the joint list views from the active system's unit list and handles several drawing-page
' menu commands: tube size-up, controller address settings, automatic header and HR box routing,
' opening the manual and the view toggles. UpdateJointList builds a UnitListManager per list and
' groups each joint row by object type. For the domestic 1600 equipment mode it rebuilds
' jointListView from Eq1600JointList1 and also fills jointListView2 from Eq1600JointList2. Editing
' handlers change tubes or routing first, then set the wrapper's refresh flags, run
' AfterEditProcedure and only then redraw the active page. The view handlers store display modes
' on the active document's properties, or set layer visibility, and redraw only the active
' system's page.
Option Strict On

Imports Lorvolin.DefaultValues
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing
Imports Belnedex.Utilities
Imports Belnedex.BaseCollections
Imports System.IO
Imports System.IO.Compression
Imports System.Xml.XPath
Imports System.Text.RegularExpressions
Imports Talvato.CalculationObjects
Imports C1.C1Excel
Imports C1.C1Pdf
Imports C1.Win.C1FlexGrid
Imports System.Security

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ジョイント一覧を更新する。
    ''' </summary>
    Public Sub UpdateJointList()

        ' Items are cleared but groups are only added as needed below. BeginUpdate/EndUpdate
        ' suspend repainting while rows are rebuilt, so the list redraws once at EndUpdate.
        With Me.jointListView

            .BeginUpdate()
            .Items.Clear()

            ' With no active system the list is simply left empty.
            If Not _activeSystem Is Nothing Then
                ' A fresh manager is built for each refresh and given only the active system, so
                ' JointList below reflects that one system as of this call.
                Dim unitListManager As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)
                unitListManager.TubingSystems.Add(_activeSystem.Key, _activeSystem)
                unitListManager.UpdateUnitList()

                ' Each group variable starts as Nothing and is created the first time a row of its
                ' type appears. A type with no rows therefore gets no group, and groups are added
                ' in the order their first row is met.
                Dim dCitLV As ListViewGroup = Nothing
                Dim dHeaderLV As ListViewGroup = Nothing
                Dim dBallvarveLV As ListViewGroup = Nothing
                Dim dGasLV As ListViewGroup = Nothing
                Dim dAnzenBLV As ListViewGroup = Nothing
                Dim dIGOLV As ListViewGroup = Nothing
                Dim dCAssyLV As ListViewGroup = Nothing
                Dim dReducerLV As ListViewGroup = Nothing
                Dim dLVBelow As ListViewGroup = Nothing
                Dim dHRBoxLV As ListViewGroup = Nothing
                Dim dWashLesPipeWoBalveLV As ListViewGroup = Nothing
                Dim dWashLesPipeWBalveLV As ListViewGroup = Nothing
                ' Adds a row whose count is the outdoor unit count minus two, e.g. 5 outdoor units
                ' give a count of 3. It is only added when there are three or more units and the
                ' system is not 1600 equipment. The row joins the same group object that 分岐菅 rows
                ' use, which is created here if needed.
                If (_activeSystem.OutdoorUnits.Count > 2) AndAlso (Not _activeSystem.IsUXEquipment1600) Then
                    Dim lvi As ListViewItem = .Items.Add(_root.TextManager.GetText(2210) & _root.TextManager.GetText(2100))
                    If dCitLV Is Nothing Then
                        dCitLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管))
                        .Groups.Add(dCitLV)
                    End If
                    lvi.Group = dCitLV
                    lvi.SubItems.Add((_activeSystem.OutdoorUnits.Count - 2).ToString)
                End If

                ' Each key in JointList packs an object type and a division number. SeparateKey is
                ' relied on to write both back into ObjKey and mainDiv.
                For Each tliObjKey As KeyValuePair(Of Integer, UnitListItem) In unitListManager.JointList

                    Dim ObjKey As ObjectTypeKeys = Nothing
                    Dim mainDiv As Integer = Nothing
                    unitListManager.SeparateKey(tliObjKey.Key, ObjKey, mainDiv)

                    Dim lvi As ListViewItem = Nothing
                    ' Reducer rows are labelled with their mainDiv number. Every other row shows
                    ' its zero-based Index plus one, so Index 0 is shown as "[1] model".
                    If ObjKey = ObjectTypeKeys.レデューサー Then

                        lvi = .Items.Add("[" & mainDiv.ToString & "] " & tliObjKey.Value.ModelName)

                    Else

                        lvi = .Items.Add("[" & (tliObjKey.Value.Index + 1).ToString & "] " & tliObjKey.Value.ModelName)

                    End If

                    ' Every case assigns the row to its type's group, creating that group on first
                    ' use. Types not listed here leave the row outside any group.
                    Select Case ObjKey

                        Case ObjectTypeKeys.分岐菅

                            If dCitLV Is Nothing Then
                                dCitLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管))
                                .Groups.Add(dCitLV)
                            End If
                            lvi.Group = dCitLV

                        Case ObjectTypeKeys.ヘッダー

                            If dHeaderLV Is Nothing Then
                                dHeaderLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー))
                                .Groups.Add(dHeaderLV)
                            End If
                            lvi.Group = dHeaderLV

                        Case ObjectTypeKeys.ボールバルブ

                            If dBallvarveLV Is Nothing Then
                                dBallvarveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ))
                                .Groups.Add(dBallvarveLV)
                            End If
                            lvi.Group = dBallvarveLV

                        Case ObjectTypeKeys.ガス管弁キット

                            If dGasLV Is Nothing Then
                                dGasLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット))
                                .Groups.Add(dGasLV)
                            End If
                            lvi.Group = dGasLV

                        Case ObjectTypeKeys.EEEバルブ

                            If dLVBelow Is Nothing Then
                                dLVBelow = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ))
                                .Groups.Add(dLVBelow)
                            End If
                            lvi.Group = dLVBelow

                        Case ObjectTypeKeys.電磁弁

                            If dAnzenBLV Is Nothing Then
                                dAnzenBLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁))
                                .Groups.Add(dAnzenBLV)
                            End If
                            lvi.Group = dAnzenBLV

                        Case ObjectTypeKeys.安全しゃ断弁キット

                            If dIGOLV Is Nothing Then
                                dIGOLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_安全しゃ遮断弁キット))
                                .Groups.Add(dIGOLV)
                            End If
                            lvi.Group = dIGOLV

                        Case ObjectTypeKeys.集合電磁弁

                            If dCAssyLV Is Nothing Then
                                dCAssyLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁))
                                .Groups.Add(dCAssyLV)
                            End If
                            lvi.Group = dCAssyLV

                        Case ObjectTypeKeys.HRBox

                            ' HR Box rows are grouped only when HR boxes are supported. Otherwise
                            ' the row is still added, just without a group. This group's header is
                            ' a fixed string rather than a text resource.
                            If _root.HRBoxSupported = True Then
                                If dHRBoxLV Is Nothing Then
                                    dHRBoxLV = New ListViewGroup("HR Box")
                                    .Groups.Add(dHRBoxLV)
                                End If
                                lvi.Group = dHRBoxLV
                            End If

                        Case ObjectTypeKeys.レデューサー

                            If dReducerLV Is Nothing Then
                                dReducerLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー))
                                .Groups.Add(dReducerLV)
                            End If
                            lvi.Group = dReducerLV

                        Case ObjectTypeKeys.内蔵式洗浄レス配管キット

                            If dWashLesPipeWoBalveLV Is Nothing Then
                                dWashLesPipeWoBalveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_内蔵式洗浄レス配管))
                                .Groups.Add(dWashLesPipeWoBalveLV)
                            End If
                            lvi.Group = dWashLesPipeWoBalveLV

                        Case ObjectTypeKeys.洗浄レス配管キット

                            If dWashLesPipeWBalveLV Is Nothing Then
                                dWashLesPipeWBalveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_洗浄レス配管))
                                .Groups.Add(dWashLesPipeWBalveLV)
                            End If
                            lvi.Group = dWashLesPipeWBalveLV

                    End Select

                    ' Reducer rows get no count column. Other rows show the item's value indexed
                    ' by the active system's key, which is that system's count.
                    If ObjKey <> ObjectTypeKeys.レデューサー Then

                        lvi.SubItems.Add(tliObjKey.Value(_activeSystem.Key).ToString)

                    End If

                Next

            End If

            .EndUpdate()

        End With

        ' 個数計算での展開表示分も構築
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso Not Me._activeSystem Is Nothing AndAlso Me._activeSystem.IsUXEquipment1600 = True Then
            ' Runs only in domestic mode for 1600 equipment. The refresh happens before new
            ' managers are built, so the lists read below come from the refreshed tubes and
            ' branches.
            Me._activeSystem.RefreshEq1600TubesAndBranches()
            ' Clears jointListView again and refills it from Eq1600JointList1, so in this mode the
            ' listing built above is replaced. The outdoor-unit row from the first pass is never
            ' present, because that row requires IsUXEquipment1600 to be False.
            Dim lv As ListView = jointListView
            With lv
                .BeginUpdate()
                .Items.Clear()

                If Not _activeSystem Is Nothing Then
                    ' Each view gets its own manager instance with only the active system, so the
                    ' two views never share list state.
                    Dim unitListManager As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)
                    unitListManager.TubingSystems.Add(_activeSystem.Key, _activeSystem)
                    unitListManager.UpdateUnitList()

                    Dim dCitLV As ListViewGroup = Nothing
                    Dim dHeaderLV As ListViewGroup = Nothing
                    Dim dBallvarveLV As ListViewGroup = Nothing
                    Dim dGasLV As ListViewGroup = Nothing
                    Dim dAnzenBLV As ListViewGroup = Nothing
                    Dim dIGOLV As ListViewGroup = Nothing
                    Dim dCAssyLV As ListViewGroup = Nothing
                    Dim dReducerLV As ListViewGroup = Nothing
                    Dim dLVBelow As ListViewGroup = Nothing
                    Dim dHRBoxLV As ListViewGroup = Nothing
                    Dim dWashLesPipeWoBalveLV As ListViewGroup = Nothing
                    Dim dWashLesPipeWBalveLV As ListViewGroup = Nothing

                    ' Rows here follow the same labelling, grouping and count rules as the first
                    ' pass; only the source list differs.
                    For Each tliObjKey As KeyValuePair(Of Integer, UnitListItem) In unitListManager.Eq1600JointList1

                        Dim ObjKey As ObjectTypeKeys = Nothing
                        Dim mainDiv As Integer = Nothing
                        unitListManager.SeparateKey(tliObjKey.Key, ObjKey, mainDiv)

                        Dim lvi As ListViewItem = Nothing
                        If ObjKey = ObjectTypeKeys.レデューサー Then

                            lvi = .Items.Add("[" & mainDiv.ToString & "] " & tliObjKey.Value.ModelName)

                        Else

                            lvi = .Items.Add("[" & (tliObjKey.Value.Index + 1).ToString & "] " & tliObjKey.Value.ModelName)

                        End If

                        Select Case ObjKey

                            Case ObjectTypeKeys.分岐菅

                                If dCitLV Is Nothing Then
                                    dCitLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管))
                                    .Groups.Add(dCitLV)
                                End If
                                lvi.Group = dCitLV

                            Case ObjectTypeKeys.ヘッダー

                                If dHeaderLV Is Nothing Then
                                    dHeaderLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー))
                                    .Groups.Add(dHeaderLV)
                                End If
                                lvi.Group = dHeaderLV

                            Case ObjectTypeKeys.ボールバルブ

                                If dBallvarveLV Is Nothing Then
                                    dBallvarveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ))
                                    .Groups.Add(dBallvarveLV)
                                End If
                                lvi.Group = dBallvarveLV

                            Case ObjectTypeKeys.ガス管弁キット

                                If dGasLV Is Nothing Then
                                    dGasLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット))
                                    .Groups.Add(dGasLV)
                                End If
                                lvi.Group = dGasLV

                            Case ObjectTypeKeys.EEEバルブ

                                If dLVBelow Is Nothing Then
                                    dLVBelow = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ))
                                    .Groups.Add(dLVBelow)
                                End If
                                lvi.Group = dLVBelow

                            Case ObjectTypeKeys.電磁弁

                                If dAnzenBLV Is Nothing Then
                                    dAnzenBLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁))
                                    .Groups.Add(dAnzenBLV)
                                End If
                                lvi.Group = dAnzenBLV

                            Case ObjectTypeKeys.安全しゃ断弁キット

                                If dIGOLV Is Nothing Then
                                    dIGOLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_安全しゃ遮断弁キット))
                                    .Groups.Add(dIGOLV)
                                End If
                                lvi.Group = dIGOLV

                            Case ObjectTypeKeys.集合電磁弁

                                If dCAssyLV Is Nothing Then
                                    dCAssyLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁))
                                    .Groups.Add(dCAssyLV)
                                End If
                                lvi.Group = dCAssyLV

                            Case ObjectTypeKeys.HRBox

                                If _root.HRBoxSupported = True Then
                                    If dHRBoxLV Is Nothing Then
                                        dHRBoxLV = New ListViewGroup("HR Box")
                                        .Groups.Add(dHRBoxLV)
                                    End If
                                    lvi.Group = dHRBoxLV
                                End If

                            Case ObjectTypeKeys.レデューサー

                                If dReducerLV Is Nothing Then
                                    dReducerLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー))
                                    .Groups.Add(dReducerLV)
                                End If
                                lvi.Group = dReducerLV

                            Case ObjectTypeKeys.内蔵式洗浄レス配管キット

                                If dWashLesPipeWoBalveLV Is Nothing Then
                                    dWashLesPipeWoBalveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_内蔵式洗浄レス配管))
                                    .Groups.Add(dWashLesPipeWoBalveLV)
                                End If
                                lvi.Group = dWashLesPipeWoBalveLV

                            Case ObjectTypeKeys.洗浄レス配管キット

                                If dWashLesPipeWBalveLV Is Nothing Then
                                    dWashLesPipeWBalveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_洗浄レス配管))
                                    .Groups.Add(dWashLesPipeWBalveLV)
                                End If
                                lvi.Group = dWashLesPipeWBalveLV

                        End Select

                        If ObjKey <> ObjectTypeKeys.レデューサー Then

                            lvi.SubItems.Add(tliObjKey.Value(_activeSystem.Key).ToString)

                        End If

                    Next

                End If

                .EndUpdate()
            End With

            ' jointListView2 is only filled in this mode. Outside it, this method does not touch
            ' jointListView2.
            lv = Me.jointListView2
            With lv
                .BeginUpdate()
                .Items.Clear()

                If Not _activeSystem Is Nothing Then
                    Dim unitListManager As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)
                    unitListManager.TubingSystems.Add(_activeSystem.Key, _activeSystem)
                    unitListManager.UpdateUnitList()

                    Dim dCitLV As ListViewGroup = Nothing
                    Dim dHeaderLV As ListViewGroup = Nothing
                    Dim dBallvarveLV As ListViewGroup = Nothing
                    Dim dGasLV As ListViewGroup = Nothing
                    Dim dAnzenBLV As ListViewGroup = Nothing
                    Dim dIGOLV As ListViewGroup = Nothing
                    Dim dCAssyLV As ListViewGroup = Nothing
                    Dim dReducerLV As ListViewGroup = Nothing
                    Dim dLVBelow As ListViewGroup = Nothing
                    Dim dHRBoxLV As ListViewGroup = Nothing
                    Dim dWashLesPipeWoBalveLV As ListViewGroup = Nothing
                    Dim dWashLesPipeWBalveLV As ListViewGroup = Nothing

                    ' Second expanded list for the 1600 equipment. Its row and group rules match
                    ' those used for jointListView.
                    For Each tliObjKey As KeyValuePair(Of Integer, UnitListItem) In unitListManager.Eq1600JointList2

                        Dim ObjKey As ObjectTypeKeys = Nothing
                        Dim mainDiv As Integer = Nothing
                        unitListManager.SeparateKey(tliObjKey.Key, ObjKey, mainDiv)

                        Dim lvi As ListViewItem = Nothing
                        If ObjKey = ObjectTypeKeys.レデューサー Then

                            lvi = .Items.Add("[" & mainDiv.ToString & "] " & tliObjKey.Value.ModelName)

                        Else

                            lvi = .Items.Add("[" & (tliObjKey.Value.Index + 1).ToString & "] " & tliObjKey.Value.ModelName)

                        End If

                        Select Case ObjKey

                            Case ObjectTypeKeys.分岐菅

                                If dCitLV Is Nothing Then
                                    dCitLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管))
                                    .Groups.Add(dCitLV)
                                End If
                                lvi.Group = dCitLV

                            Case ObjectTypeKeys.ヘッダー

                                If dHeaderLV Is Nothing Then
                                    dHeaderLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー))
                                    .Groups.Add(dHeaderLV)
                                End If
                                lvi.Group = dHeaderLV

                            Case ObjectTypeKeys.ボールバルブ

                                If dBallvarveLV Is Nothing Then
                                    dBallvarveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ))
                                    .Groups.Add(dBallvarveLV)
                                End If
                                lvi.Group = dBallvarveLV

                            Case ObjectTypeKeys.ガス管弁キット

                                If dGasLV Is Nothing Then
                                    dGasLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット))
                                    .Groups.Add(dGasLV)
                                End If
                                lvi.Group = dGasLV

                            Case ObjectTypeKeys.EEEバルブ

                                If dLVBelow Is Nothing Then
                                    dLVBelow = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ))
                                    .Groups.Add(dLVBelow)
                                End If
                                lvi.Group = dLVBelow

                            Case ObjectTypeKeys.電磁弁

                                If dAnzenBLV Is Nothing Then
                                    dAnzenBLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁))
                                    .Groups.Add(dAnzenBLV)
                                End If
                                lvi.Group = dAnzenBLV

                            Case ObjectTypeKeys.安全しゃ断弁キット

                                If dIGOLV Is Nothing Then
                                    dIGOLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_安全しゃ遮断弁キット))
                                    .Groups.Add(dIGOLV)
                                End If
                                lvi.Group = dIGOLV

                            Case ObjectTypeKeys.集合電磁弁

                                If dCAssyLV Is Nothing Then
                                    dCAssyLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁))
                                    .Groups.Add(dCAssyLV)
                                End If
                                lvi.Group = dCAssyLV

                            Case ObjectTypeKeys.HRBox

                                If _root.HRBoxSupported = True Then
                                    If dHRBoxLV Is Nothing Then
                                        dHRBoxLV = New ListViewGroup("HR Box")
                                        .Groups.Add(dHRBoxLV)
                                    End If
                                    lvi.Group = dHRBoxLV
                                End If

                            Case ObjectTypeKeys.レデューサー

                                If dReducerLV Is Nothing Then
                                    dReducerLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー))
                                    .Groups.Add(dReducerLV)
                                End If
                                lvi.Group = dReducerLV

                            Case ObjectTypeKeys.内蔵式洗浄レス配管キット

                                If dWashLesPipeWoBalveLV Is Nothing Then
                                    dWashLesPipeWoBalveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_内蔵式洗浄レス配管))
                                    .Groups.Add(dWashLesPipeWoBalveLV)
                                End If
                                lvi.Group = dWashLesPipeWoBalveLV

                            Case ObjectTypeKeys.洗浄レス配管キット

                                If dWashLesPipeWBalveLV Is Nothing Then
                                    dWashLesPipeWBalveLV = New ListViewGroup(_root.TextManager.GetText(TextResourceKeys.オブジェクト_洗浄レス配管))
                                    .Groups.Add(dWashLesPipeWBalveLV)
                                End If
                                lvi.Group = dWashLesPipeWBalveLV

                        End Select

                        If ObjKey <> ObjectTypeKeys.レデューサー Then

                            lvi.SubItems.Add(tliObjKey.Value(_activeSystem.Key).ToString)

                        End If

                    Next

                End If

                .EndUpdate()
            End With
        End If

    End Sub

    ''' <summary>
    ''' Raises the size-up step of each selected polyline or right-angle polyline whose Tag is a
    ''' Tube. After the loop, the page refreshes once if any tube actually changed.
    ''' </summary>
    Private Sub popupTubeSizeUpMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupTubeSizeUpMenuItem.Click

        ' Becomes True as soon as one tube's index really changes, so the refresh after the loop
        ' runs once for the whole selection rather than per tube.
        Dim resetFlg As Boolean = False

        For Each sdoShape As SdoShape In Me._sdoActivePage.Selection
            If sdoShape.ShapeType = SdoShapeTypes.直角ポリライン OrElse sdoShape.ShapeType = SdoShapeTypes.ポリライン Then
                If TypeOf sdoShape.Tag Is Tube Then

                    Dim tube As Tube = CType(sdoShape.Tag, Tube)

                    ' Only tubes whose current index equals their manual index are processed. A
                    ' tube whose SizeUpIndex differs from ManualSizeUpIndex is skipped entirely,
                    ' including the line width and the warning below.
                    If tube.SizeUpIndex = tube.ManualSizeUpIndex Then
                        ' The old index is kept so that a call which leaves the index unchanged
                        ' does not count as an edit.
                        Dim before As Integer = tube.SizeUpIndex
                        tube.ChangeSizeUpIndex(False, False)
                        If tube.SizeUpIndex <> before Then
                            resetFlg = True
                            ' The new index is stored as the manual one, so the tube still passes
                            ' the equality check above on the next click. It is also flagged for a
                            ' size text reset before its base master is redrawn.
                            tube.ManualSizeUpIndex = tube.SizeUpIndex
                            tube.SizeTextResetFlg = True

                            ' 新しいサイズアップ情報で再描画
                            Me._activeSystem.Drawing.SetUpDownTubeBaseMaster(tube)
                        End If

                        ' Line width reflects whether the tube is sized up: 5 versus 3 in the
                        ' system diagram and 150 versus 100 in the plan. It is set for every
                        ' processed tube, even when its index did not change.
                        Select Case Me._activeSystem.DrawingMode
                            Case DrawingModeKeys.系統図
                                CType(tube.Shape, SdoShape).LineWidth = CSng(If(tube.SizeUpIndex > 0, 5, 3))
                            Case DrawingModeKeys.平面図
                                CType(tube.Shape, SdoShape).LineWidth = CSng(If(tube.SizeUpIndex > 0, 150, 100))
                        End Select

                        ' The warning is shown per tube, so selecting several such tubes shows the
                        ' message several times.
                        If tube.SizeUpped = True Then '管径が自動サイズアップされたのならば
                            MessageBox.Show(Me._root.TextManager.GetText(7270).Replace("|", vbNewLine), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)        '7270 サイズアップできない配管を指定されました。　
                        End If
                    End If
                End If
            End If
        Next

        ' The model number, result and error list flags must be set before AfterEditProcedure so
        ' that it rebuilds those views. The page is drawn last.
        If resetFlg = True Then
            '再描画
            Me._sdoWrapper.SetRefreshFlg_ModelNumber(True)
            Me._sdoWrapper.SetRefreshFlg_Result(True)
            Me._sdoWrapper.SetRefreshFlg_ErrorList(True)

            Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
            Me._sdoActivePage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Opens the manual path from the run arguments with the shell's default handler for that file.
    ''' If the file does not exist, nothing is shown and only the cursor flickers.
    ''' </summary>
    Private Sub helpHelpMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles helpHelpMenuItem.Click
        MenuClickPreRoutine()
        Me.Cursor = Cursors.WaitCursor
        Dim fn As String = _root.RootRunArgs.ManualFilePath
        If File.Exists(fn) = True Then
            System.Diagnostics.Process.Start(fn)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub toolLinkSystemListMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLinkSystemListMenuItem.Click

        ' The modal dialog is disposed explicitly once it closes, since ShowDialog does not
        ' dispose the form.
        Dim dig As New DialogObjects.LinkSystemListDialog(_root)
        dig.ShowDialog(Me)
        dig.Dispose()

    End Sub

    ''' <summary>
    ''' Opens the address settings dialog for the first selected image shape whose Tag is one of the
    ''' four controller or adapter types. If no such shape is selected, nothing happens.
    ''' </summary>
    Private Sub popUpControllerAddressSettingsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popUpControllerAddressSettingsMenuItem.Click

        Dim tgt As Object = Nothing
        For Each sdoShape As SdoShape In Me._sdoActivePage.Selection
            ' Or evaluates all four TypeOf tests. The result is the same as with OrElse, because
            ' each test only reads the Tag.
            If sdoShape.ShapeType = SdoShapeTypes.イメージ AndAlso
                (TypeOf sdoShape.Tag Is IntelligentController Or
                TypeOf sdoShape.Tag Is MultiController Or
                TypeOf sdoShape.Tag Is SystemController Or
                TypeOf sdoShape.Tag Is ComunicationAdapter) Then
                tgt = sdoShape.Tag
                ' Only the first match is used; later selected controllers are ignored.
                Exit For
            End If
        Next

        If Not tgt Is Nothing Then

            Dim dig As New DialogObjects.AddressSettingsDialog(_root, tgt)
            dig.ShowDialog(Me)
            dig.Dispose()

        End If

    End Sub

    Private Sub popupAutoHeaderJointTubingMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupAutoHeaderJointTubingMenuItem.Click

        ' Routing works on the active system, a plan through its own routing. The screen is
        ' refreshed only when HeaderJointAutoTubing returns True.
        Dim at As AutoTubing = If(Me._activeSystem.DrawingMode = DrawingModeKeys.平面図, New AutoTubing_Drawing(Me._root, Me._activeSystem), New AutoTubing(Me._root, Me._activeSystem))
        ' The wait cursor covers the routing call, which can take noticeable time, and is reset
        ' whether or not routing succeeded.
        Me.Cursor = Cursors.WaitCursor
        If at.HeaderJointAutoTubing = True Then
            ' Everything is flagged for refresh because automatic routing can add or change many
            ' shapes at once.
            Me._sdoWrapper.SetRefreshFlg_All(True)
            Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
            ' Undo history is dropped after automatic routing, so neither the routing nor earlier
            ' edits can be undone step by step. The selection is cleared before the redraw.
            Me._sdoActivePage.UndoBuffers.Clear()
            Me._sdoActivePage.Selection.Clear()
            Me._sdoActivePage.Draw()
            Me.RefreshEditMenuEnabled()
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Routes HR box joints automatically. Unlike header routing, this always uses the base
    ''' AutoTubing class whatever the drawing mode. On success it runs the same refresh, undo clear
    ''' and redraw steps.
    ''' </summary>
    Private Sub popupAutoHRBoxTubingMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupAutoHRBoxTubingMenuItem.Click

        Dim at As New AutoTubing(Me._root, Me._activeSystem)
        Me.Cursor = Cursors.WaitCursor
        If at.HRBoxJointAutoTubing = True Then
            Me._sdoWrapper.SetRefreshFlg_All(True)
            Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
            Me._sdoActivePage.UndoBuffers.Clear()
            Me._sdoActivePage.Selection.Clear()
            Me._sdoActivePage.Draw()
            Me.RefreshEditMenuEnabled()
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub hideUnitToolButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hideUnitToolButton.Click
    End Sub

    ''' <summary>
    ''' Flips the menu check first, then applies it to the tubing length layer of the active system.
    ''' With no active system, only the checkmark changes.
    ''' </summary>
    Private Sub viewTubingLengthMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewTubingLengthMenuItem.Click
        Me.viewTubingLengthMenuItem.Checked = Not Me.viewTubingLengthMenuItem.Checked
        If Not Me._activeSystem Is Nothing Then
            Me._activeSystem.SdoPage.Layers(ReservedLayerKeys.TubingLength).Visible = Me.viewTubingLengthMenuItem.Checked
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the tubing length toggle, applied to the branch information layer.
    ''' </summary>
    Private Sub viewJointInformationMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewJointInformationMenuItem.Click
        Me.viewJointInformationMenuItem.Checked = Not Me.viewJointInformationMenuItem.Checked
        If Not Me._activeSystem Is Nothing Then
            Me._activeSystem.SdoPage.Layers(ReservedLayerKeys.BranchInfomation).Visible = Me.viewJointInformationMenuItem.Checked
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' This item and viewShowTotalLengthMenuItem1 act as a pair with exactly one checked. The
    ''' chosen mode is stored on the active document's properties, and only the active system's
    ''' information layer is rebuilt and redrawn here.
    ''' </summary>
    Private Sub viewHideLengthMenuItem_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles viewHideLengthMenuItem.Click
        viewHideLengthMenuItem.Checked = True
        viewShowTotalLengthMenuItem1.Checked = False
        ' Stored on the document rather than on the system, so the choice is kept even when no
        ' system is active.
        Me._root.ActiveDocument.Properties.PipeLengthDisplayMode = TextDisplayModes.Hide
        If Not Me._activeSystem Is Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' The counterpart of the hide item: it stores TextDisplayModes.Code for pipe lengths. It then
    ''' rebuilds the information layer so the length texts are redrawn in that mode.
    ''' </summary>
    Private Sub viewShowTotalLengthMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowTotalLengthMenuItem1.Click
        viewHideLengthMenuItem.Checked = False
        viewShowTotalLengthMenuItem1.Checked = True
        Me._root.ActiveDocument.Properties.PipeLengthDisplayMode = TextDisplayModes.Code
        If Not Me._activeSystem Is Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' The three pipe information items form a radio group: Hide, Code and Size. Each handler
    ''' checks its own item and unchecks the other two before storing the mode.
    ''' </summary>
    Private Sub HidePipeInformationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewHidePipeInformationMenuItem.Click
        viewHidePipeInformationMenuItem.Checked = True
        viewShowPipeCodeMenuItem1.Checked = False
        viewShowPipeSizesMenuItem.Checked = False
        Me._root.ActiveDocument.Properties.PipeDisplayMode = TextDisplayModes.Hide
        If Not Me._activeSystem Is Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Selects pipe code display. The mode is stored on the document first, and the information
    ''' layer rebuild then reads it.
    ''' </summary>
    Private Sub ShowPipeCodeToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowPipeCodeMenuItem1.Click
        viewHidePipeInformationMenuItem.Checked = False
        viewShowPipeCodeMenuItem1.Checked = True
        viewShowPipeSizesMenuItem.Checked = False
        Me._root.ActiveDocument.Properties.PipeDisplayMode = TextDisplayModes.Code
        If Not Me._activeSystem Is Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Selects pipe size display, with the same store-then-refresh order as the other two pipe
    ''' handlers.
    ''' </summary>
    Private Sub ShowPipeSizesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowPipeSizesMenuItem.Click
        viewShowPipeCodeMenuItem1.Checked = False
        viewHidePipeInformationMenuItem.Checked = False
        viewShowPipeSizesMenuItem.Checked = True
        Me._root.ActiveDocument.Properties.PipeDisplayMode = TextDisplayModes.Size
        If Not Me._activeSystem Is Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

End Class
