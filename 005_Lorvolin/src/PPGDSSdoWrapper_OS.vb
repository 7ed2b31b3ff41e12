' Commits in-place text edits to the OS schematic drawing, builds and sizes hover tooltips for
' drawn objects, and rejects an indoor unit placed straight after an HR box. RefrectionText reads
' _textBox.Tag to choose a case: a new comment, an edit to an existing comment, or a numeric
' length or elevation edit that can trigger recalculation and tube size-up. SetToolTipText fills
' _toolTip and stores the text in _toolTipText before calling Show. _toolTip_Popup then counts the
' lines of _toolTipText to size the tip, so the text must be set before Show.
Option Explicit On

Imports Lorvolin.BaseCollections
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentTree
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports PpgGlobalModule

Imports SDO = Belnedex.DrawingObjects


''' <summary>
''' OS用PPGDS表示クラス
''' </summary>
''' <remarks></remarks>
Public Class PPGDSSdoWrapper_OS
    Inherits PPGDSSdoWrapper_Schematic

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root"></param>
    ''' <remarks></remarks>
    Public Sub New(root As Root_OS)
        MyBase.New(root)
    End Sub

    ''' <summary>
    ''' 数値の反映
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub RefrectionText()

        'テキストボックスの内容を反映する
        If _sdoActivePage Is Nothing Then Return

        'タグがない場合
        If _textBox.Tag Is Nothing Then

            'テキストの入力
            If _textBox.Text.Length > 0 Then
                ' A text box with no Tag means a new comment: the box's screen location is
                ' converted to drawing coordinates so the text lands where it was typed.
                Dim device As SDO.SdoDevice = _sdoActivePage.ScreenDevice
                Dim pt As SDO.SdoPoint = device.GetWorldPoint(_textBox.Location)
                Dim sdotext As SDO.SdoTextShape
                Dim newComment As Comment

                ' The new text shape and a new Comment in the active system are linked both ways
                ' (shape Tag to Comment, Comment.Shape to shape), so code starting from either one
                ' can reach the other.
                sdotext = _sdoActivePage.Shapes.AddText(pt.X, pt.Y, _textBox.Text, 106)
                newComment = _activeSystem.Comments.Add

                sdotext.Tag = newComment
                newComment.Shape = sdotext

                '大きさ設定
                sdotext.TextFontHeight = _root.RootRunArgs.NormalTextBaseHeight

                '基準点
                sdotext.Pin = pt
                ' A left-bottom pin makes pt the lower-left corner of the text.
                sdotext.PinType = Belnedex.DrawingObjects.SdoShapePinTypes.LeftBottom
                sdotext.Refresh()
            End If

            ' An empty text box with no Tag creates nothing and returns before any redraw, flag
            ' setting or recalculation.
            Return
        End If
        '変更したテキストがコメントの場合
        If TypeOf _textBox.Tag Is SDO.SdoTextShape Then
            ' For an existing comment, non-empty text replaces the shape's text; emptied text
            ' removes the shape from the page.
            If _textBox.Text.Length > 0 Then
                Dim sdoTextBox As SDO.SdoTextShape = CType(_textBox.Tag, SDO.SdoTextShape)
                sdoTextBox.Text = _textBox.Text
                sdoTextBox.Refresh()
            Else
                _sdoActivePage.Shapes.Remove(CType(_textBox.Tag, SDO.SdoShape), True)
            End If

            ' Comment edits redraw and return here, so they never reach the system recalculation
            ' and refresh flags below.
            _sdoActivePage.Draw()

            Return
        End If

        'チューブ又は室内機の長さを変更したテキストの場合
        If TypeOf _textBox.Tag Is SDO.SdoShape = False Then Return

        Dim strLength As String = _textBox.Text
        Dim style As Integer = Globalization.NumberStyles.Any
        Dim result As Double = 0

        If Double.TryParse(strLength, style, Nothing, result) = False Then Return

        Dim editedShape As SDO.SdoShape = CType(_textBox.Tag, SDO.SdoShape)
        Dim change As Boolean = False

        ' The edited shape's Tag sets the meaning of the number: a Tube takes it as Length, an
        ' IndoorUnit as Elevation. Other tag types leave change False but still reach the polygon
        ' collection, flags and redraw at the end.
        If TypeOf editedShape.Tag Is Tube Then
            Dim editedTube As Tube = CType(editedShape.Tag, Tube)
            Dim length As Double = Utilitys.ConvertValue.ToDouble(_textBox.Text)

            ' change records whether the value really differs. Retyping 20 over a 20 m tube skips
            ' the recalculation and size-up, but the steps after the If still run.
            change = (length <> editedTube.Length)
            editedTube.Length = length
        ElseIf TypeOf editedShape.Tag Is IndoorUnit Then
            Dim id As IndoorUnit = CType(editedShape.Tag, IndoorUnit)
            Dim elevation As Double = Utilitys.ConvertValue.ToDouble(_textBox.Text)

            change = (elevation <> id.Elevation)
            id.Elevation = elevation

        End If

        If change = True Then

            ' Results are refreshed before the size-up checks, so those checks see the new length.
            _activeSystem.RefreshResult()

            ' Size-up handling applies only to tube edits, and only when the operation mode is not
            ' Cooling.
            If _activeSystem.OperationMode <> OperationModeKeys.Cooling AndAlso _
                TypeOf editedShape.Tag Is Tube Then

                ' This flag is raised for every such tube edit, whether or not a size changes
                ' below.
                _refreshMainTubeSizeUp = True

                Dim sizeTube As Tube = CType(editedShape.Tag, Tube)

                '冷暖房ヒートリカバリー方式でチューブの長さが 30m を超える際の室内機近くのチューブのサイズアップ処理
                If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                    ' Only these outdoor unit groups apply the 30 m rule. After the Select,
                    ' SizeUpBySinglePE2 runs on the tube for every group, provided a division
                    ' exists.
                    Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.WaterPoH40, OutdoorUnitGroupKeys.WaterPoH45, _
                            OutdoorUnitGroupKeys.WaterHpH60, OutdoorUnitGroupKeys.AirHpH8HighEfficiency, _
                            OutdoorUnitGroupKeys.GeoThermalHpH80, _
                            OutdoorUnitGroupKeys.AbsorptionHpH80

                            ' The rule covers only a tube whose first upstream item is a branch
                            ' and whose first downstream item is an indoor unit, that is, the last
                            ' leg from a branch to an indoor unit.
                            If sizeTube.InItems.Count > 0 AndAlso _
                                GetObjectType(sizeTube.InItems(0)) = ObjectTypeKeys.分岐菅 AndAlso _
                                sizeTube.OutItems.Count > 0 AndAlso _
                                GetObjectType(sizeTube.OutItems(0)) = ObjectTypeKeys.室内機 Then

                                ' The comparison is strict: 30.5 m triggers the rule and 30.0 m
                                ' does not. Inside it, the warning and size-up happen when the
                                ' tube is not yet sized up, or when its size-up index equals a
                                ' manual index of 1 or more.
                                If sizeTube.Length > 30 Then
                                    '30mを超える場合はサイズアップ処理をする
                                    If sizeTube.SizeUpped = False OrElse (sizeTube.SizeUpIndex = sizeTube.ManualSizeUpIndex AndAlso sizeTube.ManualSizeUpIndex >= 1) Then

                                        Dim fixedstrs As String = "The length of tubing connected to a indoor unit is over 30m."
                                        Dim str As String = _root.TextManager.GetText(23701)

                                        MessageBox.Show(fixedstrs & vbCrLf & str, _
                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                                        'サイズアップする(手動設定を除く)
                                        If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.WaterHpH60 AndAlso _
                                            sizeTube.Master.LiquidPipeSize = 6.35 Then
                                            sizeTube.ChangeSizeUpIndex(False, False)
                                        Else
                                            sizeTube.ChangeSizeUpIndex(True, False)
                                        End If

                                        If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.AirHpH8HighEfficiency OrElse _
                                            _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.WaterHpH60 Then

                                        End If
                                    End If
                                Else
                                    ' At 30 m or less, a tube that was sized up gets
                                    ' ChangeSizeUpIndex(False, False).
                                    If sizeTube.SizeUpped Then
                                        sizeTube.ChangeSizeUpIndex(False, False)
                                    End If
                                End If
                            End If
                    End Select

                    '一ヶ所連絡単管(片側)の処理
                    sizeTube.SizeUpBySinglePE2()

                End If

                'HRBox
                If _root.HRBoxSupported = True AndAlso _
                    _activeSystem.HRBoxes.Count > 0 Then
                    ' With HR boxes enabled and present, a tube running from an HR box down to a
                    ' branch is paired with the branch's other inlet. If the branch has exactly
                    ' two inlet items, the other one, cast to a Tube, gets the same length;
                    ' setting one to 12 m sets its sibling to 12 m.
                    If _activeSystem.Connection.GetTubeConnectObject(sizeTube, InOutKeys.下流) = ObjectTypeKeys.分岐菅 Then
                        If _activeSystem.Connection.GetTubeConnectObject(sizeTube, InOutKeys.上流) = ObjectTypeKeys.HRBox Then
                            Dim outBranch As Branch = CType(sizeTube.OutItems(0), Branch)
                            If outBranch.InItems.Count = 2 Then
                                '同一配管
                                If outBranch.InItems(0).Equals(sizeTube) Then
                                    CType(outBranch.InItems(1), Tube).Length = sizeTube.Length
                                ElseIf outBranch.InItems(1).Equals(sizeTube) Then
                                    CType(outBranch.InItems(0), Tube).Length = sizeTube.Length
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Polygon shapes on the Polygon layer are collected again after every numeric edit,
        ' whether or not a value changed.
        CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.Polygon, Nothing, Nothing, False)

        ' These flags are set before the shared after-edit step, so a numeric edit marks
        ' connections, model names, errors, results and accessories for rebuilding.
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True

        AfterEditProcedure(False, Nothing, Nothing)

        If _inputMode = InputModeTypes.冷媒配管 Then
        End If
        _sdoActivePage.Draw()
    End Sub

    ''' <summary>
    ''' ツールチップの表示サイズを設定する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub _toolTip_Popup(
        ByVal sender As Object,
        ByVal e As PopupEventArgs
        ) Handles _toolTip.Popup


        ' The default of 100 is overwritten in both branches below.
        Dim targetHeight As Integer = 100
        Dim targetWidth As Integer = e.ToolTipSize.Width

        Dim jointFlg As Boolean = False

        ' The height of one line is measured by drawing "f" in the main window's font on a
        ' Graphics made from that window's handle. The Graphics is disposed at once.
        Dim measureGraphics As Graphics = System.Drawing.Graphics.FromHwnd(_root.MainWindow.Handle)
        Dim height As SizeF = measureGraphics.MeasureString("f", _root.MainWindow.Font)

        measureGraphics.Dispose()

        ' jointFlg is set when the tip belongs to a master item with a Count above 1. This covers
        ' a solenoid valve shape, a Function shape whose tube has a RAP valve master, or a Tag
        ' that is itself a FixedRAPValve.
        If TypeOf _toolTip.Tag Is SDO.SdoShape Then
            Dim tipShape As SDO.SdoShape = CType(_toolTip.Tag, SDO.SdoShape)
            Dim objectKey As ObjectTypeKeys = GetObjectType(tipShape.Tag)

            Select Case objectKey
                Case ObjectTypeKeys.HRBox
                    If _root.HRBoxSupported = True Then
                    End If
                Case ObjectTypeKeys.電磁弁
                    Dim sv As SolenoidValve = CType(tipShape.Tag, SolenoidValve)

                    If sv.Master IsNot Nothing AndAlso sv.Master.Count > 1 Then jointFlg = True
                Case ObjectTypeKeys.Function
                    Dim subTube As Tube = CType(CType(tipShape.Tag, ShapeTagItem).SubItem, Tube)

                    If subTube.RAPValveConnected AndAlso subTube.RAPValveMaster IsNot Nothing AndAlso subTube.RAPValveMaster.Count > 1 Then jointFlg = True

            End Select

        ElseIf TypeOf _toolTip.Tag Is FixedRAPValve Then
            If CType(_toolTip.Tag, FixedRAPValve).Count > 1 Then jointFlg = True
        End If


        ' Lines are counted from 1 upward, adding one for each vbCrLf found. Each search restarts
        ' two characters past the last hit, which skips the pair just found.
        If jointFlg = False Then
            Dim cntID As Integer = 1
            Dim idx As Integer = 0

            'CrLfがあればカウント
            idx = _toolTipText.IndexOf(vbCrLf)
            While idx >= 0
                cntID += 1
                idx = _toolTipText.IndexOf(vbCrLf, idx + 2)
            End While

            ' One extra line is allowed for the title. With 6 lines and a line height of 15: 15 *
            ' 1.1 * 7 = 115.5, CInt gives 116, plus 5 makes 121, and the final padding brings it
            ' to 135.
            targetHeight = CInt(height.Height * 1.1 * (cntID + 1)) + 5
            targetWidth = e.ToolTipSize.Width + 10
        Else
            ' Joint tips get a fixed size: 1.2 line heights plus 100 for the height, and 30 extra
            ' for the width.
            targetHeight = CInt(height.Height * 1.2 + 100)
            targetWidth = targetWidth + 30
        End If

        ' Both branches get the same final padding of 50 in width and 14 in height. A normal tip
        ' therefore ends 60 wider than the measured size, and a joint tip 80 wider.
        e.ToolTipSize = New Size(CInt(targetWidth + 50), CInt(targetHeight + 14))

    End Sub

    ''' <summary>
    ''' ToolTip上の情報をセットする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub SetToolTipText(
        ByVal sender As Object,
        ByVal e As SDO.SdoMouseEventArgs
        )

        ' The shape under the mouse is found by converting the mouse position to drawing
        ' coordinates.
        Dim hitShape As SDO.SdoShape = _sdoActivePage.Shapes.Search(_sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location))

        ' When nothing tagged is under the mouse, the tip is hidden and its Tag cleared, so the
        ' next hover on any shape shows a tip again.
        If hitShape Is Nothing OrElse hitShape.Tag Is Nothing Then
            If _toolTip IsNot Nothing Then
                _toolTip.Hide(_sdoActivePage.Window)
                _toolTip.Tag = Nothing
            End If

            Return
        End If

        ' The ToolTip is created once on first use. OwnerDraw means its Draw event paints it,
        ' while the Popup handler above sets its size.
        If _toolTip Is Nothing Then
            _toolTip = New ToolTip
            _toolTip.UseFading = True
            _toolTip.ToolTipIcon = ToolTipIcon.Info
            _toolTip.UseAnimation = True
            _toolTip.OwnerDraw = True
        End If

        Dim objectType As ObjectTypeKeys = GetObjectType(hitShape.Tag)
        Dim rapValveMaster As FixedRAPValve = Nothing

        ' For a SieveTube function shape, the tube's RAP valve master is fetched so the comparison
        ' below can treat it as the item already shown.
        If objectType = ObjectTypeKeys.Function Then
            Dim sti As ShapeTagItem = CType(hitShape.Tag, ShapeTagItem)

            If sti.ItemType = ObjectTypeKeys.SieveTube Then
                Dim rapTube As Lorvolin.DocumentObjects.Tube = CType(sti.SubItem, Lorvolin.DocumentObjects.Tube)

                If rapTube.RAPValveConnected AndAlso rapTube.RAPValveMaster IsNot Nothing Then
                    rapValveMaster = rapTube.RAPValveMaster
                End If

            End If
        End If

        ' A tip is shown only when there is no current Tag, or the Tag is neither the hit shape
        ' nor that RAP master. Moving the mouse within the same shape therefore does not re-show
        ' the tip.
        If (_toolTip.Tag Is Nothing) Or ((Not _toolTip.Tag Is hitShape) AndAlso (_toolTip.Tag IsNot rapValveMaster)) Then

            _toolTip.Tag = hitShape

            ' "unknown" stays as the text when a case sets none, for example when the object has
            ' no master.
            Dim txt As String = "unknown"
            ' The default anchor is the horizontal centre of the shape's bounding rectangle at Y1,
            ' offset 15 device pixels right and down. Tubes, valves and triple branches anchor at
            ' the mouse position plus 15 instead.
            Dim pt As Point = _sdo.ActivePage.ScreenDevice.GetDevicePoint((hitShape.RectRegion.X1 + hitShape.RectRegion.X2) / 2, hitShape.RectRegion.Y1)
            pt.X += 15
            pt.Y += 15
            Dim fmt As ForPrintingDiagramKeys = Nothing

            Select Case objectType
                ' Text shapes show no tip, but Tag already holds the shape, so further moves over
                ' it return early at the check above.
                Case ObjectTypeKeys.テキスト
                    Return
                Case ObjectTypeKeys.Function
                    Dim sti As ShapeTagItem = CType(hitShape.Tag, ShapeTagItem)

                    Select Case sti.ItemType
                        Case ObjectTypeKeys.ボールバルブ

                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)

                            Dim subTube As DocumentObjects.Tube = CType(sti.SubItem, DocumentObjects.Tube)
                            If subTube.BallValveConnected AndAlso subTube.BallValveMaster IsNot Nothing Then txt = subTube.BallValveMaster.ModelName

                        Case ObjectTypeKeys.SieveTube

                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)

                            Dim subTube As DocumentObjects.Tube = CType(sti.SubItem, DocumentObjects.Tube)

                            If subTube.RAPValveConnected AndAlso subTube.RAPValveMaster IsNot Nothing Then txt = subTube.RAPValveMaster.ModelName

                        Case ObjectTypeKeys.EEEバルブ

                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ)

                            Dim subTube As DocumentObjects.Tube = CType(sti.SubItem, DocumentObjects.Tube)

                            If subTube.EEEValveConnected AndAlso subTube.EEEValveMaster IsNot Nothing Then txt = subTube.EEEValveMaster.ModelName

                    End Select

                Case ObjectTypeKeys.室外機

                    Dim ou As OutdoorUnit = CType(hitShape.Tag, OutdoorUnit)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機)

                    If ou.Master IsNot Nothing Then
                        ' Outdoor unit text gives the division, model name, a blank line,
                        ' horsepower with its label, then cooling and heating capacity in kW. The
                        ' 50 Hz or 60 Hz values are chosen by the document's cycle.
                        txt = ""
                        txt &= ou.Master.Division.Text
                        txt &= vbCrLf & ou.Master.ModelName

                        txt &= vbCrLf

                        txt &= vbCrLf & ou.Master.HorsePower.ToString & " " & _root.TextManager.GetText(TextResourceKeys.画面_室外機設定, TestResourceOffsetKeys.Label, 6)

                        txt &= vbCrLf & _root.TextManager.GetText(TextResourceKeys.冷房) & ": " & vbTab
                        txt &= (If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Cool50Hz, ou.Master.Cool60Hz)).ToString & " kW"

                        txt &= vbCrLf & _root.TextManager.GetText(TextResourceKeys.暖房) & ": " & vbTab
                        txt &= (If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Hot50Hz, ou.Master.Hot60Hz)).ToString & " kW"
                    End If

                Case ObjectTypeKeys.室内機

                    Dim iu As IndoorUnit = CType(hitShape.Tag, IndoorUnit)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室内機)

                    If iu.Master IsNot Nothing Then
                        txt = iu.Master.Division.Text
                        txt &= vbCrLf & iu.Master.ModelName

                        txt &= vbCrLf

                        txt &= vbCrLf & _root.TextManager.GetText(TextResourceKeys.冷房) & ": " & vbTab
                        txt &= (If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, iu.Master.Cool50Hz, iu.Master.Cool60Hz)).ToString & " kW"

                        txt &= vbCrLf & _root.TextManager.GetText(TextResourceKeys.暖房) & ": " & vbTab
                        txt &= (If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, iu.Master.Hot50Hz, iu.Master.Hot60Hz)).ToString & " kW"
                    End If

                Case ObjectTypeKeys.分岐菅

                    Dim b As Branch = CType(hitShape.Tag, Lorvolin.DocumentObjects.Branch)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管)

                    If b.Master IsNot Nothing Then
                        txt = b.Master.ModelName
                    End If

                Case ObjectTypeKeys.配管
                    Dim t As Tube = CType(hitShape.Tag, Lorvolin.DocumentObjects.Tube)

                    pt = New Point(e.Location.X + 15, e.Location.Y + 15)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_配管)

                    If t.Master IsNot Nothing Then
                        ' Cooling mode shows the renewal gas and liquid sizes, with "---" for an
                        ' empty one. Other modes show the master text and the merged tubing sizes.
                        If _activeSystem.OperationMode = OperationModeKeys.Cooling Then
                            Dim gasPipe As String = If(t.RenewalGazPipe = "", "---", t.RenewalGazPipe)
                            Dim liquidPipe As String = If(t.RenewalLiquidPipe = "", "---", t.RenewalLiquidPipe)
                            txt = "Renewal : " & gasPipe & " x " & liquidPipe
                        Else
                            txt = t.Master.Text & " : " & t.GetTubingSizeMergedText(" x ")
                        End If
                    End If

                    ' The length is always appended, rounded to one decimal: 12.345 gives "12.3"
                    ' followed by the m text resource. It is appended even when the master is
                    ' missing.
                    txt &= vbCrLf & (Math.Round(t.Length, 1)).ToString(ConvertFormat("0.0")) & " " & _root.TextManager.GetText(TextResourceKeys.m)

                Case ObjectTypeKeys.ボールバルブ

                    Dim bv As FixedBallValve = CType(CType(hitShape.Tag, ShapeTagItem).SubItem, Tube).BallValveMaster

                    pt = New Point(e.Location.X + 15, e.Location.Y + 15)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)

                    If bv IsNot Nothing Then txt = bv.ModelName

                Case ObjectTypeKeys.SieveTube

                    Dim rv As Lorvolin.DocumentObjects.RAPValve = CType(hitShape.Tag, Lorvolin.DocumentObjects.RAPValve)

                    pt = New Point(e.Location.X + 15, e.Location.Y + 15)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)

                    If rv.Master IsNot Nothing Then txt = rv.Master.ModelName
                Case ObjectTypeKeys.トリプル
                    Dim tb As TripleBranch = CType(hitShape.Tag, Lorvolin.DocumentObjects.TripleBranch)

                    pt = New Point(e.Location.X + 15, e.Location.Y + 15)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管)

                    If tb.Master IsNot Nothing Then txt = tb.Master.ModelName

                Case ObjectTypeKeys.ヘッダー

                    Dim hj As HeaderJoint = CType(hitShape.Tag, Lorvolin.DocumentObjects.HeaderJoint)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー)

                    If hj.Master IsNot Nothing Then txt = hj.Master.ModelName

                Case ObjectTypeKeys.氷蓄熱ユニット

                    Dim ts As IceThermalStorageUnit = CType(hitShape.Tag, Lorvolin.DocumentObjects.IceThermalStorageUnit)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽)

                    If ts.Master IsNot Nothing Then txt = ts.Master.ModelName

                Case ObjectTypeKeys.電磁弁

                    Dim sv As SolenoidValve = CType(hitShape.Tag, Lorvolin.DocumentObjects.SolenoidValve)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁)

                    If sv.Master IsNot Nothing Then txt = sv.Master.ModelName

                Case ObjectTypeKeys.集合電磁弁

                    Dim csv As CompoundSolenoidValve = CType(hitShape.Tag, CompoundSolenoidValve)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁)

                    If csv.Master IsNot Nothing Then txt = csv.Master.ModelName

                Case ObjectTypeKeys.HRBox
                    ' When HR boxes are unsupported, this case sets no title and the text stays
                    ' "unknown".
                    If _root.HRBoxSupported = True Then
                        _toolTip.ToolTipTitle = "HRBox"
                        Dim hb As HRBox = CType(hitShape.Tag, HRBox)
                        If hb.Master IsNot Nothing Then txt = hb.Master.ModelName
                    End If
                Case ObjectTypeKeys.レデューサー
                    Dim rd As Reducer = CType(hitShape.Tag, Lorvolin.DocumentObjects.Reducer)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー)

                    ' A reducer always shows the same text resource, whatever its master.
                    txt = _root.TextManager.GetText(TextResourceKeys.現地手配)
                Case ObjectTypeKeys.操作配線
                    Dim cw As ControlWire = CType(hitShape.Tag, ControlWire)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_操作配線)

                    ' Control wires and, below, link wires show a title with empty text.
                    txt = ""
                Case ObjectTypeKeys.インテリジェントコントローラ
                    Dim controller As IntelligentController = CType(hitShape.Tag, IntelligentController)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_インテリジェントコントローラ)

                    ' Controller-type cases do not set text directly. They pick a key, and the
                    ' model name is looked up by that key below.
                    fmt = ForPrintingDiagramKeys.インテリジェントコントローラ
                Case ObjectTypeKeys.マルチコントローラ
                    Dim mc As MultiController = CType(hitShape.Tag, MultiController)

                    If mc.Type = MultiControllerKeys.MultiController Then
                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_マルチコントローラ)

                        fmt = ForPrintingDiagramKeys.マルチコントローラ
                    Else
                        _toolTip.ToolTipTitle = "ON/OFF集中コントローラー"

                        fmt = ForPrintingDiagramKeys.TimerOnOffType
                    End If
                Case ObjectTypeKeys.システムコントローラ
                    Dim sc As SystemController = CType(hitShape.Tag, SystemController)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_システムコントローラ)

                    fmt = ForPrintingDiagramKeys.システムコントローラ
                Case ObjectTypeKeys.ゲートウェイ
                    Dim dm As GateWay = CType(hitShape.Tag, GateWay)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ゲートウェイ)

                    fmt = ForPrintingDiagramKeys.ＡＭＹアダプター_ゲートウェイ
                Case ObjectTypeKeys.スケジュールタイマー
                    Dim st As ScheduleTimer = CType(hitShape.Tag, ScheduleTimer)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_スケジュールタイマー)

                    fmt = ForPrintingDiagramKeys.スケジュールタイマー
                Case ObjectTypeKeys.通信アダプタ
                    Dim ca As ComunicationAdapter = CType(hitShape.Tag, ComunicationAdapter)

                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_通信アダプタ)

                    fmt = ForPrintingDiagramKeys.GtGbAdapter
                Case ObjectTypeKeys.リンク配線
                    Dim ls As LinkSystem = CType(hitShape.Tag, LinkSystem)

                    _toolTip.ToolTipTitle = "System Link Wire"

                    txt = ""
            End Select

            ' fmt starts as Nothing, the enum's zero value, so only cases that set a key do the
            ' lookup.
            If fmt <> Nothing Then
                Dim masterTable As ExcelMasterDatabase.Table = _root.MasterData.Tables("For Printing Diagram")

                ' Every record of the "For Printing Diagram" table is scanned with no early exit,
                ' so the last record whose Key matches supplies ModelName. If none matches, the
                ' text stays "unknown".
                For Each row As ExcelMasterDatabase.Record In masterTable.RecordSet
                    If CInt(row("Key")) = fmt Then
                        txt = row("ModelName").ToString
                    End If
                Next
            End If

            ' _toolTipText is kept for the Popup handler, which counts its lines to size the tip.
            _toolTipText = txt

            ' The tip is shown relative to the page window at pt for 4000 ms.
            _toolTip.Show(txt, _sdoActivePage.Window, pt, 4000)
        End If

    End Sub

    ''' <summary>
    ''' HR-BOXの直後に室内機が接続されているかを調べる
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CheckFraudConnect()

        ' For each HR box in the active system, the tube on its inlet is found, and it is rejected
        ' if an indoor unit sits on either end of it.
        Dim targetSystem As TubingSystem = _activeSystem

        ' A system with no HR boxes needs no check.
        If targetSystem.HRBoxes.Count <= 0 Then Return

        For Each box As HRBox In targetSystem.HRBoxes
            Dim targetTube As Tube = Nothing

            ' A box with no inlet items is matched by geometry: a tube counts when one of its
            ' vertices equals function point 0 or 1 of the box exactly. Coordinates that differ
            ' even slightly do not match.
            If box.InItems.Count = 0 Then
                For j As HRBoxFunctionPointKeys = 0 To 1
                    Dim pt As SDO.SdoPoint = box.Shape.FunctionPoints(j).Location

                    For Each cntChkChkTube As Tube In _activeSystem.Tubes
                        For i As Integer = 0 To cntChkChkTube.Shape.Vertexes.Count - 1
                            Dim targetPt As SDO.SdoPoint = cntChkChkTube.Shape.Vertexes.Item(i)

                            If targetPt.X = pt.X AndAlso targetPt.Y = pt.Y Then
                                targetTube = cntChkChkTube
                                Exit For
                            End If
                        Next

                        If targetTube IsNot Nothing Then Exit For
                    Next
                Next
            ElseIf box.InItems.Count = 1 Then
                ' With exactly one inlet item, that item is taken as the tube. With two or more,
                ' the box is not checked.
                targetTube = CType(box.InItems.Item(0), Tube)
            End If

            If targetTube IsNot Nothing Then
                'HR-BOXを考慮した追加処理

                Dim connected As Boolean = False

                ' An indoor unit found in either the tube's OutItems or its InItems counts as a
                ' direct connection.
                For Each o As Object In targetTube.OutItems
                    If GetObjectType(o) = ObjectTypeKeys.室内機 Then
                        connected = True
                        Exit For
                    End If
                Next
                If connected = False Then
                    For Each o As Object In targetTube.InItems
                        If GetObjectType(o) = ObjectTypeKeys.室内機 Then
                            connected = True
                            Exit For
                        End If
                    Next
                End If

                If connected = True Then
                    ' After the warning, only the offending tube is selected and deleted through
                    ' the page. Exit For stops the loop at the first offending box, so at most one
                    ' tube is deleted per call.
                    MessageBox.Show("Direct connection of indoor unit just after the HR-BOX is disapproved.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    'その前に削除する
                    _sdoActivePage.Selection.Clear()
                    _sdoActivePage.Selection.Add(targetTube.Shape)
                    _sdoActivePage.Delete()

                    Exit For
                End If
            End If
        Next

        targetSystem = Nothing

    End Sub

End Class
