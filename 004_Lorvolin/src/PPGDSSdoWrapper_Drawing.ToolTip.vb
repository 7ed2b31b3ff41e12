' Shows a hover tooltip describing the drawing object under the mouse on the active page, and
' hides it when nothing tagged is under the cursor. SetToolTipText converts the mouse position to
' world coordinates and hit-tests the page, skipping shapes on background layers. An image or
' filled rectangle whose TopMost shape carries a Riser or UpDown tag is swapped for that TopMost
' shape. The shape's Tag then selects a title and body built from the text manager, the object's
' master record, the active system's settings or the "For Printing Diagram" master table. One
' ToolTip is created lazily and reused, and its Tag records the shape last shown, so mouse moves
' within the same shape do not rebuild or re-show it. The last text and icon are also kept in
' _toolTipText and _toolTipIconImage beside the owner-drawn tooltip.
Option Strict Off
Option Explicit On

Imports Belnedex.DrawingObjects
Imports System.Windows.Forms
Imports Belnedex.Utilities
Imports System.Drawing
Imports Lorvolin.Properties
Imports Lorvolin.FixedDataObjects


Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

    ''' <summary>
    ''' Runs for a mouse event on the drawing, where e.Location is in the page window's device
    ''' pixels. Both guards below are needed because later steps read _activeSystem.Document,
    ''' DrawingMode and OperationMode, and _sdoActivePage.Shapes and Window.
    ''' </summary>
    Protected Overrides Sub SetToolTipText(ByVal sender As Object, ByVal e As SdoMouseEventArgs)

        If _activeSystem Is Nothing Then
            Exit Sub
        End If
        If _sdoActivePage Is Nothing Then
            Exit Sub
        End If


        ' Label for the height line that several object types append in 平面図 drawing mode. 国内
        ' application mode keeps the Japanese label, and every other mode gets the English one.
        Dim strLabel As String = "FLからの高さ : "
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            strLabel = "FLからの高さ : "
        Else
            strLabel = "Height Above Floor : "
        End If

        Dim targetShape As SdoShape = Nothing
        ' Hit-testing is done against shape geometry in world units, so the pixel position is
        ' converted first.
        Dim ptWorld = _sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location)

        'Select Shape that mouse is on.
        Do
            ' The first pass searches from scratch. Later passes give the previous hit as the
            ' second argument so the search moves on from it. The loop stops at the first hit not
            ' on a background layer, or at Nothing. For example, when a background-layer shape and
            ' a unit both lie under the point, the background hit is passed over and the unit is
            ' kept.
            If targetShape Is Nothing Then
                targetShape = _sdoActivePage.Shapes.Search(ptWorld)
            Else
                targetShape = _sdoActivePage.Shapes.Search(ptWorld, targetShape)
            End If
        Loop While (Not targetShape Is Nothing) AndAlso targetShape.Layer.Background
        If Not targetShape Is Nothing Then
            ' Images and filled rectangles can sit under a riser or rise/fall marker. When the
            ' TopMost shape is tagged with a Riser or UpDown, that shape is used so the tooltip
            ' describes the marker. TopMost is null-checked because it may be absent.
            If targetShape.ShapeType = SdoShapeTypes.イメージ OrElse (targetShape.ShapeType = SdoShapeTypes.長方形 AndAlso targetShape.FillDraw) Then
                If Not targetShape.TopMost Is Nothing Then
                    If TypeOf targetShape.TopMost.Tag Is DocumentObjects.Riser OrElse TypeOf targetShape.TopMost.Tag Is DocumentObjects.UpDown Then
                        targetShape = targetShape.TopMost
                    End If
                End If
            End If
        End If

        ' Only a shape with a Tag gets a tooltip. Every other case falls to the Else branch, which
        ' hides any shown tooltip.
        If Not targetShape Is Nothing AndAlso Not targetShape.Tag Is Nothing Then
            If _toolTip Is Nothing Then
                ' Created once and then reused for later calls. OwnerDraw makes the ToolTip raise
                ' Draw events instead of painting itself.
                _toolTip = New ToolTip
                _toolTip.UseFading = True
                _toolTip.ToolTipIcon = ToolTipIcon.Info
                _toolTip.UseAnimation = True
                _toolTip.OwnerDraw = True
            End If

            Dim ObjectType As PpgGlobalModule.ObjectTypeKeys
            ' Set only for a ガス管弁キット tag item whose tube has a connected RAP valve master. It is
            ' used only in the re-show test below.
            Dim RAPValveMaster As FixedRAPValve = Nothing
            ' Becomes True when the refrigerant-information branch has already filled title and
            ' text, so the per-type Select is skipped.
            Dim flagToolTip As Boolean = False

            'Get type of Tag object. A tag item (a valve drawn on its tube) is read as TagItem below.
            ObjectType = If(TypeOf targetShape.Tag Is PpgGlobalModule.ShapeTagItem, PpgGlobalModule.ObjectTypeKeys.TagItem, PpgGlobalModule.GetObjectType(targetShape.Tag))
            ' Tag items wrap a sub item, such as a tube, together with their own ItemType.
            ' Print-area items (印刷範囲指定) leave without showing or hiding anything, so any tooltip
            ' already up stays as it is.
            If ObjectType = PpgGlobalModule.ObjectTypeKeys.TagItem Then
                Dim wTagItem As PpgGlobalModule.ShapeTagItem = CType(targetShape.Tag, PpgGlobalModule.ShapeTagItem)
                If wTagItem.ItemType = PpgGlobalModule.ObjectTypeKeys.ガス管弁キット Then
                    Dim wTube As DocumentObjects.Tube = CType(wTagItem.SubItem, DocumentObjects.Tube)
                    If wTube.RAPValveConnected = True AndAlso wTube.RAPValveMaster IsNot Nothing Then
                        RAPValveMaster = wTube.RAPValveMaster
                    End If
                End If
                If wTagItem.ItemType = PpgGlobalModule.ObjectTypeKeys.印刷範囲指定 Then
                    Exit Sub
                End If
            End If

            ' A shape whose own Tag classifies as 印刷範囲指定 is treated like the tag item above: an
            ' early exit with no change to the tooltip.
            If ObjectType = PpgGlobalModule.ObjectTypeKeys.印刷範囲指定 Then
                Exit Sub
            End If

            'Do show tooltip.
            If _toolTip.Tag Is Nothing Or (_toolTip.Tag IsNot targetShape AndAlso _
                                           Not _toolTip.Tag Is RAPValveMaster) Then

                ' Reached when no shape has been recorded yet, or when the hovered shape differs
                ' from the recorded one and the recorded Tag is not RAPValveMaster. Repeated moves
                ' over the same shape skip all of this. The icon is reset to the information image
                ' each time and may be replaced below.
                _toolTipIconImage = Resources.icon_information
                ' Recorded before the text is built, so even a case that exits early, such as
                ' テキスト, counts as already shown for later moves over the same shape.
                _toolTip.Tag = targetShape
                ' Stays "unknown" whenever no branch assigns text. Examples are Case Else, an
                ' unsupported HRBox, or power items when power wiring is unsupported.
                Dim wText As String = "unknown"
                Dim wPt As Point

                ' Anchors the tooltip at the horizontal centre of the shape's bounding rectangle
                ' on its Y1 edge, converted to device pixels and moved 15 pixels right and down.
                ' For example, X1 = 100 and X2 = 300 give a world X of 200 before conversion. The
                ' 配管 case replaces this with the cursor position.
                wPt = _sdo.ActivePage.ScreenDevice.GetDevicePoint((targetShape.RectRegion.X1 + targetShape.RectRegion.X2) / 2, targetShape.RectRegion.Y1)
                wPt.X = wPt.X + 15
                wPt.Y = wPt.Y + 15

                ' Set only by the controller and adapter cases. The check after the Select
                ' compares it with 0, and a match there replaces wText with the ModelName from the
                ' master table.
                Dim bufID2 As PpgGlobalModule.ForPrintingDiagramKeys = PpgGlobalModule.ForPrintingDiagramKeys.None

                ' Refrigerant-information text shapes carry a String Tag of the form "title|body".
                ' It is split on '|': the first part becomes the title, and the second becomes the
                ' body with the exclamation icon. For example, "A|B" gives title "A" and body "B".
                ' The tag must contain a '|' because values(1) is read.
                If Not targetShape Is Nothing AndAlso _
                    targetShape.LayerKey = PpgGlobalModule.ReservedLayerKeys.RefrigerantInformation AndAlso _
                    targetShape.ShapeType = SdoShapeTypes.テキスト AndAlso _
                    Not targetShape.Tag Is Nothing AndAlso TypeOf (targetShape.Tag) Is String Then
                    Dim values As String() = targetShape.Tag.ToString.Split(New Char() {"|"c})
                    _toolTip.ToolTipTitle = values(0)
                    _toolTipIconImage = Resources.exclamation
                    wText = values(1)
                    flagToolTip = True
                End If

                If flagToolTip = False Then

                    ' Each case sets the title from the text manager and usually takes the body
                    ' from Master.ModelName when a master is attached. Without a master, the body
                    ' stays "unknown" apart from any height or length lines that are appended.
                    Select Case ObjectType
                        Case PpgGlobalModule.ObjectTypeKeys.テキスト
                            ' Plain text objects get no tooltip. The shape is still recorded in
                            ' _toolTip.Tag from above.
                            Exit Sub
                        Case PpgGlobalModule.ObjectTypeKeys.TagItem
                            ' Tag items here are fittings drawn on a tube. The text comes from the
                            ' matching master on the SubItem tube, and only when the tube reports
                            ' that fitting as connected. Otherwise the text stays "unknown".
                            Dim wTagItem As PpgGlobalModule.ShapeTagItem = CType(targetShape.Tag, PpgGlobalModule.ShapeTagItem)
                            Select Case wTagItem.ItemType
                                Case PpgGlobalModule.ObjectTypeKeys.ボールバルブ
                                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)
                                    Dim wTube As DocumentObjects.Tube = CType(wTagItem.SubItem, DocumentObjects.Tube)
                                    If wTube.BallValveConnected = True AndAlso wTube.BallValveMaster IsNot Nothing Then
                                        wText = wTube.BallValveMaster.ModelName
                                    End If
                                Case (PpgGlobalModule.ObjectTypeKeys.ガス管弁キット)
                                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)
                                    Dim wTube As DocumentObjects.Tube = CType(wTagItem.SubItem, DocumentObjects.Tube)
                                    If wTube.RAPValveConnected = True AndAlso wTube.RAPValveMaster IsNot Nothing Then
                                        wText = wTube.RAPValveMaster.ModelName
                                    End If
                                Case (PpgGlobalModule.ObjectTypeKeys.EEEバルブ)        'v2.01
                                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ)
                                    Dim wTube As DocumentObjects.Tube = CType(wTagItem.SubItem, DocumentObjects.Tube)
                                    If wTube.EEEValveConnected = True AndAlso wTube.EEEValveMaster IsNot Nothing Then
                                        wText = wTube.EEEValveMaster.ModelName
                                    End If
                                Case PpgGlobalModule.ObjectTypeKeys.洗浄レス配管キット
                                    _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.洗浄レス配管キット)
                                    Dim wTube As DocumentObjects.Tube = CType(wTagItem.SubItem, DocumentObjects.Tube)
                                    If wTube.CleanlessPipingKitConnected = True AndAlso wTube.CleanlessPipingKitMaster IsNot Nothing Then
                                        wText = wTube.CleanlessPipingKitMaster.ModelName
                                    End If
                                Case Else

                            End Select
                        Case PpgGlobalModule.ObjectTypeKeys.室外機
                            ' In 国内 mode the first line is the active system's set outdoor unit
                            ' model when one exists. Other modes start empty. Then follow the
                            ' division text, model name, a blank line, horsepower with a label,
                            ' and cooling and heating capacities in kW. The capacities use the 50
                            ' Hz or 60 Hz master values according to the document's Cycle: Hz50
                            ' picks Cool50Hz and Hot50Hz, any other cycle picks the 60 Hz pair.
                            Dim o As DocumentObjects.OutdoorUnit = CType(targetShape.Tag, DocumentObjects.OutdoorUnit)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機)
                            If Not o.Master Is Nothing Then

                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    If Not _activeSystem.SetOutdoorUnit Is Nothing Then
                                        wText = "セット品番 : " & _activeSystem.SetOutdoorUnit.ModelName & vbCrLf
                                    Else
                                        wText = ""
                                    End If
                                Else
                                    wText = ""
                                End If
                                wText = wText & o.Master.Division.Text

                                wText = wText & vbCrLf & o.Master.ModelName
                                wText = wText + vbCrLf
                                wText = wText & vbCrLf & o.Master.HorsePower.ToString & " " & _root.TextManager.GetText(TextResourceKeys.画面_室外機設定, TestResourceOffsetKeys.Label, 6)
                                wText = wText & vbCrLf & _root.TextManager.GetText(TextResourceKeys.冷房) & ": " & vbTab & If(_activeSystem.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, o.Master.Cool50Hz, o.Master.Cool60Hz).ToString & " kW"
                                wText = wText & vbCrLf & _root.TextManager.GetText(TextResourceKeys.暖房) & ": " & vbTab & If(_activeSystem.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, o.Master.Hot50Hz, o.Master.Hot60Hz).ToString & " kW"
                            End If
                            ' The height above floor is added only in 平面図 drawing mode. It is
                            ' formatted through ConvertFormat("0.00") with the metre unit text.
                            ' This line is appended even when Master is missing, so the body can
                            ' read "unknown" followed by the height.
                            If Not _activeSystem Is Nothing AndAlso _
                                _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                wText = wText & vbCrLf & strLabel & _
                                o.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.00")) & _
                                " " & _root.TextManager.GetText(TextResourceKeys.m)
                            End If

                        Case PpgGlobalModule.ObjectTypeKeys.室内機
                            ' Same layout as the outdoor unit, without the set model and
                            ' horsepower lines.
                            Dim o As DocumentObjects.IndoorUnit = CType(targetShape.Tag, DocumentObjects.IndoorUnit)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室内機)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.Division.Text
                                wText = wText & vbCrLf & o.Master.ModelName
                                wText = wText + vbCrLf
                                wText = wText & vbCrLf & _root.TextManager.GetText(TextResourceKeys.冷房) & ": " & vbTab & If(_activeSystem.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, o.Master.Cool50Hz, o.Master.Cool60Hz).ToString & " kW"
                                wText = wText & vbCrLf & _root.TextManager.GetText(TextResourceKeys.暖房) & ": " & vbTab & If(_activeSystem.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, o.Master.Hot50Hz, o.Master.Hot60Hz).ToString & " kW"
                            End If
                            If Not _activeSystem Is Nothing AndAlso _
                                _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                wText = wText & vbCrLf & strLabel & _
                                o.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.00")) & _
                                " " & _root.TextManager.GetText(TextResourceKeys.m)
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                            ' Branch tooltips show the master model name plus the height line in
                            ' 平面図 mode.
                            Dim O As DocumentObjects.Branch = CType(targetShape.Tag, DocumentObjects.Branch)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管)
                            If Not O.Master Is Nothing Then
                                wText = O.Master.ModelName
                            End If
                            If Not _activeSystem Is Nothing AndAlso _
                                _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                wText = wText & vbCrLf & strLabel & _
                                O.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.00")) & _
                                " " & _root.TextManager.GetText(TextResourceKeys.m)
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.配管
                            Dim O As DocumentObjects.Tube = CType(targetShape.Tag, DocumentObjects.Tube)
                            ' Tubes are anchored 15 pixels right and below the cursor, not at the
                            ' top centre of their bounding box.
                            wPt = New Point(e.Location.X + 15, e.Location.Y + 15)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_配管)
                            If Not O.Master Is Nothing Then

                                ' In リニューアル operation mode the renewal pipe sizes are shown, with
                                ' "---" for any empty size. 3-way tubes list gas, discharge and
                                ' liquid. For example, gas "A" with an empty liquid size gives
                                ' "Renewal : A x ---". Other modes show the master text and the
                                ' merged tubing sizes joined by " x ".
                                If _activeSystem.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                                    Dim gas As String, liquid As String
                                    gas = If(O.RenewalGazPipe = "", "---", O.RenewalGazPipe)
                                    liquid = If(O.RenewalLiquidPipe = "", "---", O.RenewalLiquidPipe)

                                    If CType(targetShape.Tag, DocumentObjects.Tube).Type = PpgGlobalModule.TubeTypes._3Way Then
                                        Dim discharge As String = If(O.RenewalDischargePipe = "", "---", O.RenewalDischargePipe)
                                        wText = "Renewal : " + gas + " x " + discharge + " x " + liquid
                                    Else
                                        wText = "Renewal : " + gas + " x " + liquid
                                    End If
                                Else
                                    wText = O.Master.Text & " : " & O.GetTubingSizeMergedText(" x ")
                                End If
                            End If
                            ' The length line is always added, even without a master. Its label
                            ' switches between Japanese for 国内 and English for other modes, and
                            ' the value is formatted through ConvertFormat("0.00").
                            wText = wText + vbCrLf
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                wText = wText & "長さ : " & O.Length.ToString(PpgGlobalModule.ConvertFormat("0.00")) & " " & _
                                _root.TextManager.GetText(TextResourceKeys.m)
                            Else
                                wText = wText & "Length : " & O.Length.ToString(PpgGlobalModule.ConvertFormat("0.00")) & " " & _
                                _root.TextManager.GetText(TextResourceKeys.m)
                            End If
                            If Not _activeSystem Is Nothing AndAlso _
                                _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                wText = wText & vbCrLf & strLabel & _
                                O.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.00")) & _
                                " " & _root.TextManager.GetText(TextResourceKeys.m)
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.ボールバルブ
                            ' The standalone valve, kit, branch, header and storage cases below
                            ' all show only the master model name when a master exists.
                            Dim o As DocumentObjects.BallValve = CType(targetShape.Tag, DocumentObjects.BallValve)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.ガス管弁キット
                            Dim o As DocumentObjects.RAPValve = CType(targetShape.Tag, DocumentObjects.RAPValve)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.トリプル
                            Dim o As DocumentObjects.TripleBranch = CType(targetShape.Tag, DocumentObjects.TripleBranch)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_分岐管)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.ヘッダー
                            Dim o As DocumentObjects.HeaderJoint = CType(targetShape.Tag, DocumentObjects.HeaderJoint)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ヘッダー)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                            Dim o As DocumentObjects.IceThermalStorageUnit = CType(targetShape.Tag, DocumentObjects.IceThermalStorageUnit)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                            ' Solenoid valves additionally get the height line in 平面図 mode.
                            Dim o As DocumentObjects.SolenoidValve = CType(targetShape.Tag, DocumentObjects.SolenoidValve)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_電磁弁)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                            If Not _activeSystem Is Nothing AndAlso _
                                _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                wText = wText & vbCrLf & strLabel & _
                                o.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.00")) & _
                                " " & _root.TextManager.GetText(TextResourceKeys.m)
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                            Dim o As DocumentObjects.CompoundSolenoidValve = CType(targetShape.Tag, DocumentObjects.CompoundSolenoidValve)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_集合電磁弁)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                            ' Safety shut-off valve kits likewise add the height line in 平面図 mode.
                            Dim o As DocumentObjects.SafetyShutoffValveKit = CType(targetShape.Tag, DocumentObjects.SafetyShutoffValveKit)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_安全しゃ遮断弁キット)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                            If Not _activeSystem Is Nothing AndAlso _
                                _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                wText = wText & vbCrLf & strLabel & _
                                o.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.00")) & _
                                " " & _root.TextManager.GetText(TextResourceKeys.m)
                            End If
#If NotSupportBox = False Then
                        ' Compiled only when NotSupportBox is False. At run time, HRBoxSupported =
                        ' False leaves the Select with the title unchanged and the text "unknown".
                        Case PpgGlobalModule.ObjectTypeKeys.HRBox
                            If _root.HRBoxSupported = False Then
                                Exit Select
                            End If

                            Dim o As DocumentObjects.HRBox = CType(targetShape.Tag, DocumentObjects.HRBox)
                            _toolTip.ToolTipTitle = "HRBox"
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
#End If
                        Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                            ' Reducers carry no master here. The body is the fixed 現地手配 text from
                            ' the text manager.
                            Dim o As DocumentObjects.Reducer = CType(targetShape.Tag, DocumentObjects.Reducer)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー)
                            wText = _root.TextManager.GetText(TextResourceKeys.現地手配)
                        Case PpgGlobalModule.ObjectTypeKeys.操作配線
                            ' Wires show a title with an empty body.
                            Dim o As DocumentObjects.ControlWire = CType(targetShape.Tag, DocumentObjects.ControlWire)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_操作配線)
                            wText = ""
                        Case PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ
                            ' Controllers and adapters set no body here. The bufID2 key chosen in
                            ' each case is resolved against the "For Printing Diagram" table after
                            ' the Select.
                            Dim o As DocumentObjects.IntelligentController = CType(targetShape.Tag, DocumentObjects.IntelligentController)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_インテリジェントコントローラ)
                            bufID2 = PpgGlobalModule.ForPrintingDiagramKeys.インテリジェントコントローラ
                        Case PpgGlobalModule.ObjectTypeKeys.マルチコントローラ
                            Dim o As DocumentObjects.MultiController = CType(targetShape.Tag, DocumentObjects.MultiController)
                            ' Only the MultiController type uses the text-manager title. Any other
                            ' type gets a literal title and a different print-diagram key.
                            If o.Type = DocumentObjects.MultiControllerKeys.MultiController Then
                                _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_マルチコントローラ)
                                bufID2 = PpgGlobalModule.ForPrintingDiagramKeys.マルチコントローラ
                            Else
                                _toolTip.ToolTipTitle = "ON/OFF集中コントローラー"
                                bufID2 = PpgGlobalModule.ForPrintingDiagramKeys.ONOFF集中コントローラ
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.システムコントローラ
                            Dim o As DocumentObjects.SystemController = CType(targetShape.Tag, DocumentObjects.SystemController)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_システムコントローラ)
                            bufID2 = PpgGlobalModule.ForPrintingDiagramKeys.システムコントローラ
                        Case PpgGlobalModule.ObjectTypeKeys.ゲートウェイ
                            Dim o As DocumentObjects.GateWay = CType(targetShape.Tag, DocumentObjects.GateWay)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ゲートウェイ)
                            bufID2 = PpgGlobalModule.ForPrintingDiagramKeys.ＡＭＹアダプター_ゲートウェイ
                        Case PpgGlobalModule.ObjectTypeKeys.スケジュールタイマー
                            Dim o As DocumentObjects.ScheduleTimer = CType(targetShape.Tag, DocumentObjects.ScheduleTimer)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_スケジュールタイマー)
                            bufID2 = PpgGlobalModule.ForPrintingDiagramKeys.スケジュールタイマー
                        Case PpgGlobalModule.ObjectTypeKeys.通信アダプタ
                            Dim o As DocumentObjects.ComunicationAdapter = CType(targetShape.Tag, DocumentObjects.ComunicationAdapter)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_通信アダプタ)
                            bufID2 = PpgGlobalModule.ForPrintingDiagramKeys.通信アダプタ
                        Case PpgGlobalModule.ObjectTypeKeys.リンク配線
                            Dim o As DocumentObjects.LinkSystem = CType(targetShape.Tag, DocumentObjects.LinkSystem)
                            _toolTip.ToolTipTitle = "System Link Wire"
                            wText = ""
                        Case PpgGlobalModule.ObjectTypeKeys.電源配線
                            ' Power wiring items are skipped entirely when PowerWiringSupported is
                            ' False, leaving the text "unknown".
                            If _root.PowerWiringSupported = False Then Exit Select
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_電源配線)
                            wText = ""
                        Case PpgGlobalModule.ObjectTypeKeys.電源開閉器
                            If _root.PowerWiringSupported = False Then Exit Select
                            Dim o As DocumentObjects.PowerSwitch = CType(targetShape.Tag, DocumentObjects.PowerSwitch)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_電源開閉器)
                            wText = ""
                        Case PpgGlobalModule.ObjectTypeKeys.内蔵式洗浄レス配管キット
                            Dim o As DocumentObjects.CleanlessPipingKit = CType(targetShape.Tag, DocumentObjects.CleanlessPipingKit)
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.内蔵式洗浄レス配管キット)
                            If Not o.Master Is Nothing Then
                                wText = o.Master.ModelName
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.ライザー
                            Dim o As DocumentObjects.Riser = CType(targetShape.Tag, DocumentObjects.Riser)
                            ' Starts as the name of the None state. It is replaced by screen text
                            ' for the 上階, 下階 and 中間階 states, so any other state shows the enum
                            ' name.
                            Dim str As String = DocumentObjects.RiserStateKeys.None.ToString
                            Select Case o.State
                                Case DocumentObjects.RiserStateKeys.上階
                                    str = _root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, 8)
                                Case DocumentObjects.RiserStateKeys.下階
                                    str = _root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, 9)
                                Case DocumentObjects.RiserStateKeys.中間階
                                    str = _root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, 10)
                            End Select
                            ' Three lines, each "label=value", using labels from the 画面_ライザー管理
                            ' screen text: the connected floor name, the state text, and a fixed
                            ' "0.00". The title is assigned after the body.
                            wText = _root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, 1) & "=" & o.ConnectedFloor.FloorName & vbCrLf & _
                                        _root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, 3) & "=" & str & vbCrLf & _
                                        _root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, 4) & "=" & "0.00"

                            If Not _activeSystem Is Nothing AndAlso _
                              _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                wText = wText & vbCrLf & strLabel & _
                                o.HeightAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.00")) & _
                                " " & _root.TextManager.GetText(TextResourceKeys.m)
                            End If
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_ライザー)
                        Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                            Dim o As DocumentObjects.UpDown = CType(targetShape.Tag, DocumentObjects.UpDown)
                            ' Starts as the None name and is replaced for 立上り and 立下がり.
                            Dim str As String = PpgGlobalModule.UpDownTypeKeys.None.ToString
                            Select Case o.UpDownType
                                Case PpgGlobalModule.UpDownTypeKeys.立上り
                                    str = _root.TextManager.GetText(TextResourceKeys.画面_立上り立下り管理, 2)
                                Case PpgGlobalModule.UpDownTypeKeys.立下がり
                                    str = _root.TextManager.GetText(TextResourceKeys.画面_立上り立下り管理, 3)
                            End Select

                            ' The rise/fall height is formatted with "0.00" directly, not through
                            ' ConvertFormat like the other height values.
                            wText = _root.TextManager.GetText(TextResourceKeys.画面_立上り立下り管理, 5) & _
                                           "=" & str & vbCrLf & _
                                           _root.TextManager.GetText(TextResourceKeys.画面_立上り立下り管理, 6) & "=" & _
                                           o.UpDownHeight.ToString("0.00")
                            _toolTip.ToolTipTitle = _root.TextManager.GetText(TextResourceKeys.オブジェクト_立上り立下り)
                        Case Else
                    End Select
                End If

                ' Linear scan of the "For Printing Diagram" master table. The first record whose
                ' Key converts to an integer equal to bufID2 supplies ModelName. If no record
                ' matches, the text stays "unknown".
                If bufID2 <> 0 Then
                    Dim T = _root.MasterData.Tables("For Printing Diagram")
                    For Each R In T.RecordSet
                        If CInt(R.Item("Key")) = bufID2 Then
                            wText = R.Item("ModelName").ToString
                            Exit For
                        End If
                    Next
                End If

                ' Keeps the shown text in a field alongside the tooltip and its icon.
                _toolTipText = wText

                ' Shows the tooltip at wPt relative to the page window, for _toolTipShowTime.
                _toolTip.Show(wText, _sdoActivePage.Window, wPt, _toolTipShowTime)
            End If
        Else
            ' Hiding also clears the recorded shape, so the next hit on any shape, including the
            ' same one, passes the re-show test and rebuilds the tooltip.
            If Not _toolTip Is Nothing Then
                _toolTip.Hide(_sdoActivePage.Window)
                _toolTip.Tag = Nothing
            End If
        End If

    End Sub


End Class
