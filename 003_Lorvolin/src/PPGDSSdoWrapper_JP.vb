' Extends the schematic wrapper with its own handling of three editing-surface hooks: committing
' in-place text edits, building and sizing hover tooltips, and rejecting an HR box whose tube
' feeds straight into an indoor unit. RefrectionText writes the edited text box content back into
' a text shape, a tube length, an indoor unit elevation or a new Comment. After a numeric change
' it recalculates the system, applies pipe size-up rules and raises refresh flags before
' AfterEditProcedure runs. SetToolTipText picks a title and body for the shape under the mouse and
' stores the body in _toolTipText. _toolTip_Popup then reads that text to size the popup, so the
' text must be stored before Show is called.
Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports Lorvolin.DocumentObjects


''' <summary>
''' Inherits all drawing and editing behaviour from PPGDSSdoWrapper_Schematic and replaces only the
''' overridden hooks below.
''' </summary>
Public Class PPGDSSdoWrapper_JP

    Inherits PPGDSSdoWrapper_Schematic

    ''' <summary>
    ''' Takes a Root_JP and hands it to the base constructor, which keeps it as _root for the hooks
    ''' below.
    ''' </summary>
    Public Sub New(ByVal root As Root_JP)

        ' この呼び出しは、派生クラス内で必要です。
        MyBase.New(root)

    End Sub


    ''' <summary>
    ''' Runs when in-place text editing ends, and branches on what _textBox.Tag holds: an existing
    ''' text shape, another shape carrying a numeric value, or nothing, which means a new free text.
    ''' </summary>
    Protected Overrides Sub RefrectionText()

        If _textBox.Tag IsNot Nothing Then
            ' Text shapes are tested before the general SdoShape case, so a text shape is never
            ' sent into the numeric branch below.
            If TypeOf _textBox.Tag Is SdoTextShape Then

                ' Leaving a text shape empty removes it from the page instead of keeping an empty
                ' label.
                If _textBox.Text.Length > 0 Then
                    Dim ts As SdoTextShape
                    ts = CType(_textBox.Tag, SdoTextShape)
                    ts.Text = _textBox.Text

                    ' Refresh runs after the new text is assigned so the shape is rebuilt before
                    ' the page is redrawn.
                    ts.Refresh()

                Else
                    _sdoActivePage.Shapes.Remove(CType(_textBox.Tag, SdoShape), True)
                End If

                ' A single redraw covers both the update and the removal path.
                _sdoActivePage.Draw()

            ElseIf TypeOf _textBox.Tag Is SdoShape Then
                Dim Numeric As Double
                If Double.TryParse(_textBox.Text, System.Globalization.NumberStyles.Any, Nothing, Numeric) = True Then
                    Dim sp As SdoShape

                    sp = CType(_textBox.Tag, SdoShape)

                    ' ChangedLength becomes True only when the new tube length or indoor unit
                    ' elevation differs from the stored one. Typing the same value again skips
                    ' recalculation and the size-up rules, but the refresh flags further down are
                    ' still raised.
                    Dim ChangedLength As Boolean = False
                    If TypeOf sp.Tag Is Tube Then
                        Dim newLength As Double = ConvertValue.ToDouble(_textBox.Text)
                        Dim tb As Tube

                        tb = CType(sp.Tag, Tube)
                        ' The comparison has to happen before the assignment on the next line, or
                        ' it would always compare the value with itself.
                        ChangedLength = newLength <> tb.Length
                        tb.Length = newLength

                    ElseIf TypeOf sp.Tag Is IndoorUnit Then
                        Dim newElevation As Double = ConvertValue.ToDouble(_textBox.Text)
                        Dim iu As IndoorUnit

                        iu = CType(sp.Tag, IndoorUnit)
                        ChangedLength = newElevation <> iu.Elevation
                        iu.Elevation = newElevation

                    End If

                    ' RefreshResult runs before the size-up checks, so the checks below see
                    ' results that already include the new value.
                    If ChangedLength = True Then
                        _activeSystem.RefreshResult()

                        ' In リニューアル mode, the main-tube size-up refresh is requested only for the
                        ' outdoor unit groups listed below, but for edits to either a tube or an
                        ' indoor unit. Otherwise the request is made for every changed tube.
                        If _activeSystem.OperationMode = OperationModeKeys.リニューアル Then
                            Dim custumFlag As Boolean = False
                            If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                            ' Ten group keys set custumFlag. When OutdoorUnitDivision is Nothing,
                            ' the flag stays False and no main-tube refresh is requested.
                            Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                                Case OutdoorUnitGroupKeys.CoolandHeatHideSuper140 _
                                    , OutdoorUnitGroupKeys.CoolandHeatHideSuper280 _
                                    , OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper120 _
                                    , OutdoorUnitGroupKeys.CoolandHeatHideSuper80 _
                                    , OutdoorUnitGroupKeys.CoolandHeatPremiumHybridECO50 _
                                    , OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper200 _
                                    , OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper100 _
                                    , OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper200GC2 _
                                    , OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper100GC2 _
                                    , OutdoorUnitGroupKeys.CoolandHeatECOHybridSuperPATAC960

                                    custumFlag = True

                            End Select
                            End If
                            If custumFlag = True Then
                                _refreshMainTubeSizeUp = True
                            End If
                            If TypeOf sp.Tag Is Tube Then
                                Dim tb As Tube

                                tb = CType(sp.Tag, Tube)
                                If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                                    ' Nine of the ten keys above are tested here;
                                    ' CoolandHeatECOHybridSuperPATAC960 is left out. That group
                                    ' therefore gets the main-tube refresh but not the per-tube
                                    ' rule that follows.
                                    If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper120 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridECO50 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHideSuper140 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHideSuper80 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHideSuper280 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper200 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper100 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper200GC2 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridSuper100GC2 Then
                                        ' The rule covers only a tube whose first incoming item is
                                        ' a 分岐菅 and whose first outgoing item is a 室内機. The Count
                                        ' checks keep the index 0 lookups from failing on an
                                        ' unconnected tube.
                                        If tb.InItems.Count > 0 AndAlso GetObjectType(tb.InItems(0)) = ObjectTypeKeys.分岐菅 _
                                        AndAlso tb.OutItems.Count > 0 AndAlso GetObjectType(tb.OutItems(0)) = ObjectTypeKeys.室内機 Then
                                            ' The limit is strictly greater than 30. A length of
                                            ' 30.5 triggers the warning and the size-up, while
                                            ' exactly 30 falls into the else branch and undoes any
                                            ' existing size-up.
                                            If tb.Length > 30 Then
                                                ' The warning and size-up happen when the tube is
                                                ' not yet size-upped, or when its current index
                                                ' equals a manual index of at least 1. For example,
                                                ' SizeUpIndex 1 with ManualSizeUpIndex 1 warns
                                                ' again, but SizeUpIndex 2 with ManualSizeUpIndex 1
                                                ' does nothing.
                                                If tb.SizeUpped = False OrElse (tb.SizeUpIndex = tb.ManualSizeUpIndex AndAlso tb.ManualSizeUpIndex >= 1) Then
                                                    Dim s1 As String = _root.TextManager.GetText(23703)
                                                    Dim s2 As String = _root.TextManager.GetText(23701)
                                                    ' The message joins two text resources with a line
                                                    ' break and is modal, so the size-up runs only after
                                                    ' the user closes it.
                                                    MessageBox.Show(s1 & vbCrLf & s2, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                    tb.ChangeSizeUpIndex(True, False)
                                                End If
                                            Else
                                                ' When the length is 30 or less, any size-up on this
                                                ' tube is reverted, whether or not it was set
                                                ' manually.
                                                If tb.SizeUpped = True Then
                                                    tb.ChangeSizeUpIndex(False, False)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Outside リニューアル mode, only tube edits matter, and each changed tube
                            ' requests the main-tube size-up refresh.
                            If TypeOf sp.Tag Is Tube Then
                                _refreshMainTubeSizeUp = True

                                Dim tb As Tube

                                tb = CType(sp.Tag, Tube)
                                If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                                    ' This applies the same over-30 rule as the リニューアル branch, but
                                    ' to the Half group keys. The two blocks are separate copies,
                                    ' so a change to the rule must be made in both.
                                    If _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHalf140 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridHalf120 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatPremiumHybridHalf50 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHideHalf80 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHideHalf280 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHalf200 _
                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.CoolandHeatHalf100 Then
                                        If tb.InItems.Count > 0 AndAlso GetObjectType(tb.InItems(0)) = ObjectTypeKeys.分岐菅 _
                                        AndAlso tb.OutItems.Count > 0 AndAlso GetObjectType(tb.OutItems(0)) = ObjectTypeKeys.室内機 Then
                                            If tb.Length > 30 Then
                                                If tb.SizeUpped = False OrElse (tb.SizeUpIndex = tb.ManualSizeUpIndex AndAlso tb.ManualSizeUpIndex >= 1) Then
                                                    Dim s1 As String = _root.TextManager.GetText(23703)
                                                    Dim s2 As String = _root.TextManager.GetText(23701)
                                                    MessageBox.Show(s1 & vbCrLf & s2, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                    tb.ChangeSizeUpIndex(True, False)
                                                End If
                                            Else
                                                If tb.SizeUpped = True Then
                                                    tb.ChangeSizeUpIndex(False, False)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' When the two connection checks report 分岐菅 and HRBox for this
                                ' tube, the tube's first outgoing item is treated as a Branch. If
                                ' that Branch has exactly two incoming tubes, the partner tube
                                ' receives the same length. For example, editing tube A to 12.0
                                ' also sets its partner B to 12.0.
                                If _root.HRBoxSupported = True Then
                                    If _activeSystem.HRBoxes.Count > 0 Then
                                        If _activeSystem.Connection.CheckTubeConnectObject(tb, True) = ObjectTypeKeys.分岐菅 _
                                        AndAlso _activeSystem.Connection.CheckTubeConnectObject(tb, False) = ObjectTypeKeys.HRBox Then
                                            Dim br As Branch = CType(tb.OutItems(0), Branch)

                                            ' A branch with any other number of incoming items
                                            ' mirrors nothing; Equals identifies which of the two
                                            ' entries is the edited tube.
                                            If br.InItems.Count = 2 Then
                                                If br.InItems(0).Equals(tb) Then
                                                    CType(br.InItems(1), Tube).Length = tb.Length
                                                ElseIf br.InItems(1).Equals(tb) Then
                                                    CType(br.InItems(0), Tube).Length = tb.Length
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If


                    ' These steps run after any successful parse, even for an unchanged value or a
                    ' tag that is neither a tube nor an indoor unit. Piping polygons are collected
                    ' again, and the shared refresh flags are raised before AfterEditProcedure
                    ' runs so that step starts with them set.
                    Me.CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.Pipings, Nothing, Nothing, False)
                    _refreshConnection = True
                    _refreshModelName = True
                    _refreshErrorList = True
                    _refreshResult = True
                    _refreshGenerateAccessories = True
                    AfterEditProcedure(False, Nothing, Nothing)


                    ' The page is redrawn last, after AfterEditProcedure, so the drawing shows the
                    ' state that step leaves behind.
                    _sdoActivePage.Draw()

                End If
            End If
        Else
            ' With no tag, the text box was opened on empty space. Non-empty text becomes a new
            ' text shape, and empty text creates nothing.
            If _textBox.Text.Length > 0 Then
                Dim dev = _sdoActivePage.ScreenDevice
                ' The text box location is in screen device coordinates and is converted to world
                ' coordinates, so the shape lands where the user typed.
                Dim tp = dev.GetWorldPoint(_textBox.Location)

                Dim st As SdoTextShape
                Dim cmt As Comment
                st = _sdoActivePage.Shapes.AddText(tp.X, tp.Y, _textBox.Text)
                ' The new Comment and the shape point at each other, through the shape's Tag and
                ' the comment's Shape property.
                cmt = _activeSystem.Comments.Add
                st.Tag = cmt
                cmt.Shape = st
                ' The font height comes from the run arguments. The left-bottom pin at the
                ' converted point anchors the text's lower-left corner at the typing position.
                st.TextFontHeight = _root.RootRunArgs.NormalTextBaseHeight
                st.Pin = tp
                st.PinType = SdoShapePinTypes.LeftBottom
                st.Refresh()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Sizes the owner-drawn tooltip before it appears. The size either follows the line count of
    ''' _toolTipText, or is a fixed larger box when the hovered item's master holds more than one
    ''' entry.
    ''' </summary>
    Protected Overrides Sub _toolTip_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs)
        ' These starting values matter only in the multi-entry branch. The other branch recomputes
        ' both width and height.
        Dim hi As Integer = 100
        Dim wi As Integer = e.ToolTipSize.Width
        Dim slFlag As Boolean = False


        ' The height of "f" in the main window font serves as one line's height. The Graphics
        ' object is released right after measuring.
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(_root.MainWindow.Handle)
        Dim sz As SizeF
        sz = g.MeasureString("f", _root.MainWindow.Font)
        g.Dispose()

        ' slFlag is set for a 電磁弁 or 安全しゃ断弁キット whose master Count exceeds 1, which also sets the
        ' width to 160. It is also set for a TagItem tube whose RAP valve master Count exceeds 1,
        ' or a FixedRAPValve tag with Count above 1; those two keep the event's width.
        If TypeOf _toolTip.Tag Is SdoShape Then
            Dim sp As SdoShape = CType(_toolTip.Tag, SdoShape)
            Select Case GetObjectType(sp.Tag)
                Case ObjectTypeKeys.電磁弁
                    Dim sv As SolenoidValve = CType(sp.Tag, SolenoidValve)
                    If sv.Master IsNot Nothing Then
                        If sv.Master.Count > 1 Then
                            slFlag = True
                            wi = 160
                        End If
                    End If
                Case ObjectTypeKeys.安全しゃ断弁キット
                    Dim svk As SafetyShutoffValveKit = CType(sp.Tag, SafetyShutoffValveKit)
                    If svk.Master IsNot Nothing Then
                        If svk.Master.Count > 1 Then
                            slFlag = True
                            wi = 160
                        End If
                    End If
                Case ObjectTypeKeys.HRBox
                    If _root.HRBoxSupported = True Then

                    End If

                Case ObjectTypeKeys.TagItem
                    Dim stgs As ShapeTagItem = CType(sp.Tag, ShapeTagItem)
                    If TypeOf stgs.SubItem Is Tube Then
                        Dim tb As Tube = CType(stgs.SubItem, Tube)
                        If tb IsNot Nothing Then
                            If tb.RAPValveConnected = True Then
                                If tb.RAPValveMaster IsNot Nothing AndAlso tb.RAPValveMaster.Count > 1 Then
                                    slFlag = True
                                End If
                            End If
                        End If
                    End If
            End Select
        ElseIf TypeOf _toolTip.Tag Is FixedRAPValve Then
            If CType(_toolTip.Tag, FixedRAPValve).Count > 1 Then
                slFlag = True
            End If
        End If

        ' The line count starts at 1 and grows by one for each vbCrLf. The search resumes at p + 2
        ' to step past the two-character break.
        If slFlag = False Then
            Dim ic As Integer = 1
            Dim p As Integer = 0
            p = _toolTipText.IndexOf(vbCrLf)
            While p >= 0
                ic += 1
                p = _toolTipText.IndexOf(vbCrLf, p + 2)
            End While
            ' Example: four breaks give 5 lines, so with a line height of 15 the height is CInt(15
            ' × 1.1 × 6) + 5 = 104. Scaled by 0.9, that becomes 94, and a starting width of 200
            ' becomes 189. The final size after padding is 239 × 108.
            hi = CInt(sz.Height * 1.1 * (ic + 1)) + 5
            wi = e.ToolTipSize.Width + 10
            hi = CInt(hi * 0.9)
            wi = CInt(wi * 0.9)
        Else
            ' In the multi-entry case, the height is one line × 1.2 plus 100. With a line height
            ' of 15 and a width of 160, this gives 118 and 190, or 240 × 132 after the padding
            ' below.
            hi = CInt(sz.Height * 1.2 + 100)
            wi = CInt(wi + 30)
        End If

        ' The same padding of 50 in width and 14 in height applies to both branches.
        e.ToolTipSize = New Size(wi + 50, hi + 14)
    End Sub

    ''' <summary>
    ''' Called with the mouse position. It hit-tests the active page in world coordinates and fills
    ''' the tooltip for the shape found, or hides it when no tagged shape is under the cursor.
    ''' </summary>
    Protected Overrides Sub SetToolTipText(ByVal sender As Object, ByVal e As SdoMouseEventArgs)
        ' Both the active system and the active page must exist. Otherwise nothing is shown or
        ' hidden.
        If _activeSystem IsNot Nothing Then
            If _sdoActivePage IsNot Nothing Then
                Dim sp As SdoShape = _sdoActivePage.Shapes.Search(_sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location))
                If sp IsNot Nothing AndAlso sp.Tag IsNot Nothing Then

                    ' The tooltip is created once, on first use, with owner drawing turned on, so
                    ' sizing goes through _toolTip_Popup.
                    If _toolTip Is Nothing Then
                        _toolTip = New ToolTip
                        _toolTip.UseFading = True
                        _toolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
                        _toolTip.UseAnimation = True
                        _toolTip.OwnerDraw = True
                    End If
                    Dim tp = GetObjectType(sp.Tag)
                    ' slm holds the RAP valve master only for a ガス管弁キット tag item on a tube with a
                    ' RAP valve connected. It takes part in the test that decides whether to
                    ' rebuild.
                    Dim slm As FixedRAPValve = Nothing
                    If tp = ObjectTypeKeys.TagItem Then
                        Dim stgs As ShapeTagItem = CType(sp.Tag, ShapeTagItem)
                        Select Case stgs.ItemType
                            Case ObjectTypeKeys.ガス管弁キット
                                Dim tb As Tube = CType(stgs.SubItem, Tube)
                                If tb.RAPValveConnected = True Then
                                    If tb.RAPValveMaster IsNot Nothing Then
                                        slm = tb.RAPValveMaster
                                    End If
                                End If
                        End Select
                    End If
                    ' A rebuild happens only when the tag is empty, or when it is neither this
                    ' shape nor slm. Moving the mouse within the same shape therefore does not
                    ' show the tip again on every move.
                    If _toolTip.Tag Is Nothing Or (_toolTip.Tag IsNot sp AndAlso _toolTip.Tag IsNot slm) Then
                        _toolTip.Tag = sp
                        ' "unknown" stays as the body whenever no case below sets Modelname, for
                        ' example a branch whose Master is Nothing.
                        Dim Modelname As String = "unknown"
                        ' The tip is anchored at the horizontal centre of the shape's top edge,
                        ' converted to device coordinates and shifted 15 pixels. For 配管, the
                        ' anchor is replaced by the mouse position, because a pipe can span far
                        ' from its centre.
                        Dim tipPoint As Point = _sdo.ActivePage.ScreenDevice.GetDevicePoint(((sp.RectRegion.X1 + sp.RectRegion.X2) / 2), (sp.RectRegion.Y1))
                        tipPoint.X += 15
                        tipPoint.Y += 15

                        Dim sft As ForPrintingDiagramKeys = Nothing

                        ' A テキスト shape gets no tooltip, but the tag has already been set to it, so
                        ' it is not processed again while the mouse stays on it.
                        Select Case tp
                            Case ObjectTypeKeys.テキスト

                            Case Else

                                Select Case tp
                                    Case ObjectTypeKeys.TagItem
                                        Dim stgs As ShapeTagItem = CType(sp.Tag, ShapeTagItem)
                                        Select Case stgs.ItemType
                                            Case ObjectTypeKeys.ボールバルブ
                                                _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)
                                                Dim tb As Tube = CType(stgs.SubItem, Tube)
                                                If tb.BallValveConnected = True Then
                                                    If tb.BallValveMaster IsNot Nothing Then
                                                        Modelname = tb.BallValveMaster.ModelName
                                                    End If
                                                End If
                                            Case ObjectTypeKeys.ガス管弁キット
                                                _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)
                                                Dim tb As Tube = CType(stgs.SubItem, Tube)
                                                If tb.RAPValveConnected = True Then
                                                    If tb.RAPValveMaster IsNot Nothing Then
                                                        Modelname = tb.RAPValveMaster.ModelName
                                                    End If
                                                End If
                                            Case ObjectTypeKeys.EEEバルブ
                                                _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ)
                                                Dim tb As Tube = CType(stgs.SubItem, Tube)
                                                If tb.EEEValveConnected = True Then
                                                    If tb.EEEValveMaster IsNot Nothing Then
                                                        Modelname = tb.EEEValveMaster.ModelName
                                                    End If
                                                End If
                                            Case ObjectTypeKeys.洗浄レス配管キット
                                                _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.洗浄レス配管キット)
                                                Dim tb As Tube = CType(stgs.SubItem, Tube)
                                                If tb.CleanlessPipingKitConnected = True Then
                                                    If tb.CleanlessPipingKitMaster IsNot Nothing Then
                                                        Modelname = tb.CleanlessPipingKitMaster.ModelName
                                                    End If
                                                End If
                                        End Select
                                    Case ObjectTypeKeys.室外機
                                        Dim ou As OutdoorUnit = CType(sp.Tag, OutdoorUnit)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機)
                                        If ou.Master IsNot Nothing Then
                                            ' In 国内 mode with a set outdoor unit, the set model
                                            ' line is shown first. Otherwise the body starts
                                            ' directly with the division text.
                                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                                If _activeSystem.SetOutdoorUnit IsNot Nothing Then
                                                    Modelname = "セット品番 : " & _activeSystem.SetOutdoorUnit.ModelName & vbCrLf
                                                Else
                                                    Modelname = ""
                                                End If
                                            Else
                                                Modelname = ""
                                            End If
                                            Modelname = Modelname & ou.Master.Division.Text
                                            Modelname = Modelname & vbCrLf & ou.Master.ModelName
                                            Modelname = Modelname & vbCrLf
                                            ' The horsepower is followed by a label taken from the
                                            ' screen resource at offset 6. The cooling and heating
                                            ' capacities use the 50 Hz or 60 Hz master values
                                            ' depending on the document cycle, so Hz50 shows
                                            ' Cool50Hz and Hot50Hz.
                                            Modelname = Modelname & vbCrLf & ou.Master.HorsePower.ToString & " "
                                            Modelname = Modelname & _root.TextManager.GetText(TextResourceKeys.画面_室外機設定, TestResourceOffsetKeys.Label, 6)
                                            Modelname = Modelname & vbCrLf & _root.TextManager.GetText(TextResourceKeys.冷房) & ": " & vbTab
                                            Modelname = Modelname & If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Cool50Hz, ou.Master.Cool60Hz).ToString & " kW"
                                            Modelname = Modelname & vbCrLf & _root.TextManager.GetText(TextResourceKeys.暖房) & ": " & vbTab

                                            Modelname = Modelname & If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, ou.Master.Hot50Hz, ou.Master.Hot60Hz).ToString & " kW"
                                        End If
                                    Case ObjectTypeKeys.室内機
                                        Dim iu As IndoorUnit = CType(sp.Tag, IndoorUnit)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室内機)
                                        If iu.Master IsNot Nothing Then
                                            Modelname = iu.Master.Division.Text
                                            Modelname = Modelname & vbCrLf & iu.Master.ModelName
                                            Modelname = Modelname & vbCrLf
                                            Modelname = Modelname & vbCrLf & _root.TextManager.GetText(TextResourceKeys.冷房) & ": " & vbTab
                                            ' Indoor units use the same cycle choice as outdoor
                                            ' units, but have no horsepower or set model line.
                                            Modelname = Modelname & If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, iu.Master.Cool50Hz, iu.Master.Cool60Hz).ToString & " kW"
                                            Modelname = Modelname & vbCrLf & _root.TextManager.GetText(TextResourceKeys.暖房) & ": " & vbTab
                                            Modelname = Modelname & If(_activeSystem.Document.Properties.Cycle = CycleKeys.Hz50, iu.Master.Hot50Hz, iu.Master.Hot60Hz).ToString & " kW"
                                        End If
                                    Case ObjectTypeKeys.分岐菅
                                        Dim br As Branch = CType(sp.Tag, Branch)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管)
                                        If br.Master IsNot Nothing Then
                                            Modelname = br.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.配管
                                        Dim tb As Tube = CType(sp.Tag, Tube)
                                        tipPoint = New Point(e.Location.X + 15, e.Location.Y + 15)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_配管)
                                        If tb.Master IsNot Nothing Then
                                            If _activeSystem.OperationMode = OperationModeKeys.リニューアル Then
                                                ' In リニューアル mode, empty renewal sizes are shown as
                                                ' "---". A _3Way tube lists gas, discharge and
                                                ' liquid in that order, and any other tube lists gas
                                                ' and liquid.
                                                Dim renewal_mg As String = If(tb.RenewalGazPipe = "", "---", tb.RenewalGazPipe)
                                                Dim renewal_ml As String = If(tb.RenewalLiquidPipe = "", "---", tb.RenewalLiquidPipe)
                                                If CType(sp.Tag, Tube).Type = TubeTypes._3Way Then
                                                    Dim renewal_d As String = If(tb.RenewalDischargePipe = "", "---", tb.RenewalDischargePipe)
                                                    Modelname = "Renewal : " & renewal_mg & " x " & renewal_d & " x " & renewal_ml
                                                Else
                                                    Modelname = "Renewal : " & renewal_mg & " x " & renewal_ml
                                                End If

                                            Else
                                                ' In other modes, the master text is followed by the
                                                ' merged tubing sizes joined with " x ".
                                                Modelname = tb.Master.Text & " : " & tb.GetTubingSizeMergedText(" x ")
                                            End If
                                        End If
                                        ' The length line is always added with one decimal place,
                                        ' even when Master is Nothing and the first line is still
                                        ' "unknown".
                                        Modelname = Modelname & vbCrLf & tb.Length.ToString(ConvertFormat("0.0")) & " " & _root.TextManager.GetText(TextResourceKeys.m)
                                    Case ObjectTypeKeys.ボールバルブ
                                        Dim bv As FixedBallValve = CType(CType(sp.Tag, ShapeTagItem).SubItem, Tube).BallValveMaster
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)
                                        If bv IsNot Nothing Then
                                            Modelname = bv.ModelName
                                        End If
                                    Case ObjectTypeKeys.ガス管弁キット
                                        Dim rap As FixedRAPValve = CType(CType(sp.Tag, ShapeTagItem).SubItem, Tube).RAPValveMaster
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)
                                        If rap IsNot Nothing Then
                                            Modelname = rap.ModelName
                                        End If
                                    Case ObjectTypeKeys.トリプル
                                        Dim lj As TripleBranch = CType(sp.Tag, TripleBranch)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管)
                                        If lj.Master IsNot Nothing Then
                                            Modelname = lj.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.ヘッダー
                                        Dim hj As HeaderJoint = CType(sp.Tag, HeaderJoint)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー)
                                        If hj.Master IsNot Nothing Then
                                            Modelname = hj.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.氷蓄熱ユニット
                                        Dim its As IceThermalStorageUnit = CType(sp.Tag, IceThermalStorageUnit)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽)
                                        If its.Master IsNot Nothing Then
                                            Modelname = its.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.電磁弁
                                        Dim sv As SolenoidValve = CType(sp.Tag, SolenoidValve)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁)
                                        If sv.Master IsNot Nothing Then
                                            Modelname = sv.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.安全しゃ断弁キット
                                        Dim os As SafetyShutoffValveKit = CType(sp.Tag, SafetyShutoffValveKit)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_安全しゃ遮断弁キット)
                                        If os.Master IsNot Nothing Then
                                            Modelname = os.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.集合電磁弁
                                        Dim csv As CompoundSolenoidValve = CType(sp.Tag, CompoundSolenoidValve)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁)
                                        If csv.Master IsNot Nothing Then
                                            Modelname = csv.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.HRBox

                                        If _root.HRBoxSupported = True Then
                                            _toolTip.ToolTipTitle = "HRBox"

                                            Dim hb As HRBox = CType(sp.Tag, HRBox)
                                            Modelname = hb.Master.ModelName
                                        End If
                                    Case ObjectTypeKeys.レデューサー
                                        Dim rd As Reducer = CType(sp.Tag, Reducer)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー)
                                        Modelname = _root.TextManager.GetText(TextResourceKeys.現地手配)
                                    Case ObjectTypeKeys.操作配線
                                        Dim cn As ControlWire = CType(sp.Tag, ControlWire)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_操作配線)
                                        Modelname = ""
                                    ' Controllers, timers and adapters set only sft. Their body
                                    ' text is looked up afterwards in the master data table by
                                    ' that key.
                                    Case ObjectTypeKeys.インテリジェントコントローラ
                                        Dim tcc As IntelligentController = CType(sp.Tag, IntelligentController)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_インテリジェントコントローラ)
                                        sft = ForPrintingDiagramKeys.StdTouchController
                                    Case ObjectTypeKeys.マルチコントローラ
                                        Dim mcc As MultiController = CType(sp.Tag, MultiController)
                                        If mcc.Type = MultiControllerKeys.MultiController Then
                                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_マルチコントローラ)
                                            sft = ForPrintingDiagramKeys.マルチコントローラ
                                        Else
                                            ' MultiController types other than
                                            ' MultiControllerKeys.MultiController get a fixed
                                            ' title and their own lookup key.
                                            _toolTip.ToolTipTitle = "ON/OFF集中コントローラー"
                                            sft = ForPrintingDiagramKeys.ONOFF集中コントローラ

                                        End If
                                    Case ObjectTypeKeys.システムコントローラ
                                        Dim ctr As SystemController = CType(sp.Tag, SystemController)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_システムコントローラ)
                                        sft = ForPrintingDiagramKeys.システムコントローラ
                                    Case ObjectTypeKeys.ゲートウェイ
                                        Dim gw As GateWay = CType(sp.Tag, GateWay)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ゲートウェイ)
                                        sft = ForPrintingDiagramKeys.ＡＭＹアダプター_ゲートウェイ
                                    Case ObjectTypeKeys.スケジュールタイマー
                                        Dim st As ScheduleTimer = CType(sp.Tag, ScheduleTimer)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_スケジュールタイマー)
                                        sft = ForPrintingDiagramKeys.スケジュールタイマー
                                    Case ObjectTypeKeys.通信アダプタ
                                        Dim ca As ComunicationAdapter = CType(sp.Tag, ComunicationAdapter)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_通信アダプタ)
                                        sft = ForPrintingDiagramKeys.通信アダプタ
                                    Case ObjectTypeKeys.リンク配線
                                        Dim ls As LinkSystem = CType(sp.Tag, LinkSystem)
                                        _toolTip.ToolTipTitle = "System Link Wire"
                                        Modelname = ""
                                    Case ObjectTypeKeys.電源配線
                                        If _root.PowerWiringSupported = True Then
                                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_電源配線)
                                            Modelname = ""
                                        End If
                                    Case ObjectTypeKeys.電源開閉器
                                        If _root.PowerWiringSupported = True Then
                                            Dim ps As PowerSwitch = CType(sp.Tag, PowerSwitch)
                                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_電源開閉器)
                                            Modelname = ""
                                        End If

                                    Case ObjectTypeKeys.内蔵式洗浄レス配管キット
                                        Dim cpk As CleanlessPipingKit = CType(sp.Tag, CleanlessPipingKit)
                                        _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.内蔵式洗浄レス配管キット)
                                        If cpk.Master IsNot Nothing Then
                                            Modelname = cpk.Master.ModelName
                                        End If
                                End Select

                                ' The first record whose integer Key matches sft supplies
                                ' ModelName. If no record matches, the body stays as it was,
                                ' normally "unknown".
                                If sft <> ForPrintingDiagramKeys.None Then
                                    With _root.MasterData.Tables("For Printing Diagram")
                                        For Each ft_db In .RecordSet
                                            If CType(ft_db.Fields.Item("Key"), Integer) = sft Then
                                                Modelname = ft_db.Fields.Item("ModelName").ToString
                                                Exit For
                                            End If
                                        Next
                                        Dim mv As String = _root.MasterData.Tables("For Printing Diagram").RecordSet(0).Fields.Item("MasterVersion").ToString
                                    End With
                                End If

                                ' The body is stored before Show, so _toolTip_Popup counts the
                                ' lines of this text while sizing. The tip is shown relative to
                                ' the page window for 4000 ms.
                                _toolTipText = Modelname
                                _toolTip.Show(Modelname, _sdoActivePage.Window, tipPoint, 4000)

                        End Select
                    End If
                Else
                    ' Clearing the tag after hiding means the next shape hovered, even the same
                    ' one again, passes the rebuild test.
                    If _toolTip IsNot Nothing Then
                        _toolTip.Hide(_sdoActivePage.Window)
                        _toolTip.Tag = Nothing
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 2013.10.16
    ''' HRBoxの直後に室内機が接続されることを制限するルーチン
    ''' </summary>
    Protected Overrides Sub CheckFraudConnect()

        ' Each HR box is checked for its incoming tube. With no incoming items, the first
        ' Tube-tagged right-angle polyline found on the piping layer at any function point up to
        ' Function_Point_Output is used. With exactly one item, that item is used. With more
        ' items, the box is skipped.
        With _activeSystem
            If .HRBoxes.Count > 0 Then
                For Each hb As HRBox In .HRBoxes
                    Dim tb As Tube = Nothing

                    If hb.InItems.Count = 0 Then
                        Dim sp As SdoShape = Nothing
                        ' The loop covers every function point value from 0 through
                        ' Function_Point_Output inclusive, and stops at the first tube it finds.
                        For i As HRBoxFunctionPointKeys = 0 To HRBoxFunctionPointKeys.Function_Point_Output
                            sp = MyBase.SearchSdoShapeEx(_sdoActivePage, hb.Shape.FunctionPoints(i).Location, ReservedLayerKeys.Pipings, SdoShapeTypes.直角ポリライン, Nothing)
                            If sp IsNot Nothing AndAlso sp.Tag IsNot Nothing AndAlso TypeOf sp.Tag Is Tube Then
                                tb = CType(sp.Tag, Tube)
                                Exit For
                            End If
                        Next


                    ElseIf hb.InItems.Count = 1 Then
                        tb = CType(hb.InItems(0), Tube)

                    End If


                    ' If the connection check reports an indoor unit below the tube, a warning is
                    ' shown and the tube is deleted.
                    If tb IsNot Nothing AndAlso .Connection.GetBottomConnectedObjectType(tb, ObjectTypeKeys.室内機) Then
                        MessageBox.Show("Direct connection of indoor unit just after the HR-BOX is disapproved.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' Page deletion works on the current selection, so the selection is
                        ' cleared and set to just this tube's shape first. Otherwise other
                        ' selected shapes would be deleted too.
                        _sdoActivePage.Selection.Clear()
                        _sdoActivePage.Selection.Add(tb.Shape)

                        _sdoActivePage.Delete()
                        ' The loop ends after the first deletion, so at most one tube is removed
                        ' per call, and any remaining boxes are not checked in this call.
                        Exit For

                    End If

                Next
            End If
        End With
    End Sub

End Class
