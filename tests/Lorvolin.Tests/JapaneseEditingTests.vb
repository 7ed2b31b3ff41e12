Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports DrawingJobsTests

Namespace JapaneseEditingTests

    ''' <summary>
    ''' The editing jobs of the Japanese edition's schematic mode, from its start (JapaneseSession):
    ''' systems, property dialogs, wiring, clipboard and inline input, and the Tool menu's checks.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class SchematicEditingJobsTests

        ''' <summary>Runs the steps with each dialog they open (other than a Yes/No question) going to the answer.</summary>
        Private Shared Sub Answering(ByVal s As JapaneseSession, ByVal answer As Action(Of Form), ByVal steps As Action)
            ' The hook declines any form whose type is named MessageBoxForm by returning False, so
            ' Yes/No questions are not handled here. Every other form goes to answer, and the hook
            ' reports True once answer has run.
            s.Answer = Function(form)
                           If form.GetType().Name = "MessageBoxForm" Then Return False
                           answer(form)
                           Return True
                       End Function
            ' The Finally clears the hook even when a step throws. Otherwise dialogs opened by
            ' later steps or tests would still be routed to this answer.
            Try
                steps()
            Finally
                s.Answer = Nothing
            End Try
        End Sub

        ''' <summary>Drags the system tab at index from onto the tab at index to, through the tab control's own mouse handlers.</summary>
        Friend Shared Sub DragTab(ByVal tabs As TabControl, ByVal from As Integer, ByVal [to] As Integer)
            ' The tab control's protected mouse handlers are called through reflection. Each point
            ' sits 5 pixels inside the top-left corner of a tab's rectangle, so hit testing lands
            ' inside that tab.
            Dim mouse As Action(Of String, Rectangle) = Sub(name, r) tabs.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tabs, {New MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 5, 0)})
            ' Down on the source tab, a move onto the target tab, then up on the target tab. This
            ' is the order a real drag delivers, and the control sees nothing it can act on
            ' without the move in between.
            mouse("OnMouseDown", tabs.GetTabRect(from))
            mouse("OnMouseMove", tabs.GetTabRect([to]))
            mouse("OnMouseUp", tabs.GetTabRect([to]))
        End Sub

        ''' <summary>
        ''' Reads an instance property by name, public or not, and casts it to T. If no property has
        ''' that name, GetProperty returns Nothing and the GetValue call throws.
        ''' </summary>
        Friend Shared Function Member(Of T)(ByVal owner As Object, ByVal name As String) As T
            Return CType(owner.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(owner), T)
        End Function

        Friend Shared Sub SelectShapes(ByVal s As JapaneseSession, ParamArray ByVal shapes As SdoShape())
            ' Uses the session's own page and main window.
            SelectShapes(s.Page, s.Window, shapes)
        End Sub

        Friend Shared Sub SelectShapes(ByVal page As SdoPage, ByVal window As MainWindow, ParamArray ByVal shapes As SdoShape())
            ' The page gets an Escape key first, as a user would press it, before the selection is
            ' replaced. Called with no shapes, the routine just ends up with an empty selection.
            page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
            page.Selection.Clear()
            For Each shape As SdoShape In shapes
                page.Selection.Add(shape)
            Next
            ' What opening the Edit menu does before an item is clicked.
            window.RefreshEditMenuEnabled()
        End Sub

        ''' <summary>
        ''' Each step appends the combined system and tab order to names. The block resize records
        ''' the first outdoor unit's pin Y before and after, then the system's block count.
        ''' </summary>
        <Fact>
        Public Sub SystemsAreAddedCopiedReorderedByTabResizedAndDeleted()
            Dim names As New List(Of String)
            Dim pins As New List(Of Double)
            JapaneseSession.Run(Sub(s)
                                    Dim systems As TubingSystems = s.Root.ActiveDocument.TubingSystems
                                    Dim tabs As TabControl = s.Find(Of TabControl)("systemC1DockingTab")
                                    ' One string holds the model order, as text and indoor-unit
                                    ' count per system, then "|" and the tab captions. A mismatch
                                    ' between the document's systems and the tabs shows up in a
                                    ' single comparison.
                                    Dim order As Func(Of String) = Function() String.Join(",", systems.Cast(Of TubingSystem)().Select(Function(t) t.Text & ":" & t.IndoorUnits.Count)) & "|" & String.Join(",", tabs.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text))
                                    ' After this the first system holds one indoor unit and the
                                    ' added system holds none, as the first expected string shows.
                                    s.PlaceSystem(1)
                                    s.Menu("editSystemAddSchematicMenuItem")
                                    names.Add(order())
                                    ' The copy is made from the first tab. It is appended as the
                                    ' third system with the source's single indoor unit.
                                    tabs.SelectedIndex = 0
                                    s.Menu("editSystemCopyMenuItem")
                                    names.Add(order())
                                    ' The copy (third tab) is dragged onto the first tab.
                                    DragTab(tabs, 2, 0)
                                    ' After the drag the copy heads both the model list and the
                                    ' tab list. The active system is the one the next steps resize
                                    ' and delete.
                                    names.Add(order())
                                    ' Two blocks more move every shape of the copy up by 400.
                                    pins.Add(s.Root.ActiveDocument.ActiveSystem.OutdoorUnits.ItemAt(0).Shape.Pin.Y)
                                    Answering(s, Sub(dialog)
                                                  ' The block count is raised by 2 through the
                                                  ' dialog's own control, and the change is committed
                                                  ' with OK.
                                                  Dim blocks As NumericUpDown = Member(Of NumericUpDown)(dialog, "blockSizeNumericUpDown")
                                                  blocks.Value += 2
                                                  Member(Of Button)(dialog, "okButton").PerformClick()
                                              End Sub, Sub() s.Menu("editSystemPropertyMenuItem"))
                                    ' Worked numbers: Y goes from 700 to 1100, so each block adds
                                    ' 200. The count ends at 11, so it started at 9.
                                    pins.Add(s.Root.ActiveDocument.ActiveSystem.OutdoorUnits.ItemAt(0).Shape.Pin.Y)
                                    pins.Add(s.Root.ActiveDocument.ActiveSystem.CanvasBlockCount)
                                    ' Delete removes the active system, the copy. The expected
                                    ' list goes back to the first two systems only.
                                    s.Menu("editSystemDeleteMenuItem")
                                    names.Add(order())
                                End Sub)

            Assert.Equal({"系統1:1,系統2:0|系統1,系統2", "系統1:1,系統2:0,系統3:1|系統1,系統2,系統3",
                          "系統3:1,系統1:1,系統2:0|系統3,系統1,系統2", "系統1:1,系統2:0|系統1,系統2"}, names)
            ' Doubles are compared, so the block count is added to the same list as 11.0.
            Assert.Equal({700.0, 1100.0, 11.0}, pins)
        End Sub

        <Fact>
        Public Sub EachSystemsResultsPaneListsItsTubesAsARenewalSystemOrNot()
            Dim renewal As New List(Of Boolean)
            JapaneseSession.Run(Sub(s)
                                    ' Placing this outdoor model through the user-shape mode opens
                                    ' a RenewalInfoDialog. It is closed directly, before the
                                    ' pane's visibility is read.
                                    s.Wrapper.StartUserShapeMode(FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AX-224MR"))
                                    s.Click(New SdoPoint(300, 700))
                                    Application.OpenForms.OfType(Of RenewalInfoDialog)().First().Close()
                                    renewal.Add(s.Window.RenewalListView.Visible)
                                    s.Menu("editSystemAddSchematicMenuItem")
                                    ' The new empty system gets a plain unit. Its results show the
                                    ' tube list, and the renewal list is hidden.
                                    s.PlaceSystem(1)
                                    renewal.Add(s.Window.RenewalListView.Visible)
                                    renewal.Add(s.Window.tubeListView.Visible)
                                    ' Switching back to the first tab shows the renewal list
                                    ' again. The pane follows the active system.
                                    s.Find(Of TabControl)("systemC1DockingTab").SelectedIndex = 0
                                    renewal.Add(s.Window.RenewalListView.Visible)
                                End Sub)

            ' In order: renewal system, new plain system (renewal hidden, tube list shown), back
            ' on the renewal system.
            Assert.Equal({True, False, True, True}, renewal)
        End Sub

        <Fact>
        Public Sub UnitPropertyDialogsOpenFromTheEditMenuAndAUnitPlacedWithoutAModelIsRemovedOnCancel()
            Dim opened As New List(Of String)
            Dim counts As New List(Of Integer)
            ' Records each dialog type as it opens. It also counts indoor units in the model and
            ' indoor-unit shapes on the page after a placement that was cancelled.
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    Answering(s, Sub(dialog)
                                                  opened.Add(dialog.GetType().Name)
                                                  ' opened already holds the current name when this
                                                  ' runs. A count of 3 therefore marks the third
                                                  ' dialog, the one raised by placing the division
                                                  ' node, and only that dialog is cancelled.
                                                  Member(Of Button)(dialog, If(dialog.GetType().Name = "IndoorUnitProperty" AndAlso opened.Count = 3, "cancel_Button", "okButton")).PerformClick()
                                              End Sub,
                                              Sub()
                                                  SelectShapes(s, s.System.OutdoorUnits.ItemAt(0).Shape)
                                                  s.Menu("editPropertyMenuItem")
                                                  SelectShapes(s, s.System.IndoorUnits.ItemAt(0).Shape)
                                                  s.Menu("editPropertyMenuItem")
                                                  ' A division node of the toolbox has no model: its dialog opens on placing.
                                                  Dim division As FixedIndoorUnitDivision = s.System.IndoorUnits.ItemAt(0).MasterDivision
                                                  ' The division taken from the existing unit's master
                                                  ' starts placement mode with a node that has no
                                                  ' model.
                                                  s.Wrapper.StartUserShapeMode(division)
                                                  s.Click(New SdoPoint(1100, 300))
                                              End Sub)
                                    ' Cancelling the placement dialog removes the new unit. The
                                    ' model still has one indoor unit, and the page has one shape
                                    ' tagged IndoorUnit.
                                    counts.Add(s.System.IndoorUnits.Count)
                                    counts.Add(s.Page.Shapes.Cast(Of SdoShape)().Count(Function(shape) TypeOf shape.Tag Is IndoorUnit))
                                End Sub)

            Assert.Equal({"OutdoorUnitProperty", "IndoorUnitProperty", "IndoorUnitProperty"}, opened)
            Assert.Equal({1, 1}, counts)
        End Sub

        <Fact>
        Public Sub TheIndoorUnitDialogOnSeveralUnitsLeavesOnlyTheDifferingWinterTemperatureBlank()
            Dim shown As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    ' Only the winter dry-bulb values are made to differ, 20 and
                                    ' 22. Summer keeps whatever the placement gave both units.
                                    s.System.IndoorUnits.ItemAt(0).Temperature.DB.Winter = 20
                                    s.System.IndoorUnits.ItemAt(1).Temperature.DB.Winter = 22
                                    SelectShapes(s, s.System.IndoorUnits.ItemAt(0).Shape, s.System.IndoorUnits.ItemAt(1).Shape)
                                    ' The dialog is built on the current two-shape selection
                                    ' without being shown. Its text boxes are read as filled in by
                                    ' the constructor, and Using disposes it.
                                    Using dialog As New IndoorUnitProperty(s.Root, s.Page.Selection)
                                        shown.Add(dialog.dbSummerTextBox.Text)
                                        shown.Add(dialog.dbWinterTextBox.Text)
                                    End Using
                                End Sub)

            ' The summer temperatures are alike and shown; only the winter box is left blank.
            Assert.NotEqual("", shown(0))
            ' One value differs across the selection, so the box is left empty rather than picking
            ' either unit's value.
            Assert.Equal("", shown(1))
        End Sub

        ''' <summary>
        ''' counts holds, in order: control wires after auto-wiring; grouped units after grouping
        ''' and after ungrouping; power wires after auto-wiring and after the power clear; control
        ''' wires left after the power clear and after the control clear; then tubes and tube labels
        ''' after the tubing clear.
        ''' </summary>
        <Fact>
        Public Sub AutomaticWiringByModeGroupControlAndDeleteAllOfEachMode()
            Dim counts As New List(Of Integer)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    ' Auto-tubing runs once in the starting mode, then again after
                                    ' switching to control-wiring mode. The same menu item wires
                                    ' whichever mode is current.
                                    s.Menu("toolAutoTubingMenuItem")
                                    s.Menu("viewControlWiringMenuItem")
                                    s.Menu("toolAutoTubingMenuItem")
                                    counts.Add(s.System.ControlWires.Count)
                                    ' Both indoor units are selected, and the popup grouping item
                                    ' gives each a nonzero ControlWiringGroupKey.
                                    SelectShapes(s, s.System.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) iu.Shape).ToArray())
                                    s.Window.popupGroupingMenuItem.PerformClick()
                                    counts.Add(s.System.IndoorUnits.Cast(Of IndoorUnit)().Count(Function(iu) iu.ControlWiringGroupKey > 0))
                                    ' The Edit menu's enabled state is refreshed again after
                                    ' grouping changed the selection's state, before the ungroup
                                    ' item is clicked.
                                    s.Window.RefreshEditMenuEnabled()
                                    s.Window.popupUnGroupingMenuItem.PerformClick()
                                    counts.Add(s.System.IndoorUnits.Cast(Of IndoorUnit)().Count(Function(iu) iu.ControlWiringGroupKey > 0))
                                    s.Menu("viewPowerSupplyMenuItem")
                                    s.Menu("toolAutoTubingMenuItem")
                                    ' The power-wiring pass is checked only for at least two
                                    ' wires, as the control pass is.
                                    counts.Add(s.System.PowerWires.Count)
                                    ' Delete All clears only the wiring of the mode it runs in.
                                    s.Menu("toolClearMenuItem")
                                    counts.Add(s.System.PowerWires.Count)
                                    ' The control wires must still equal the count from the first
                                    ' pass, which shows the power clear left them alone.
                                    counts.Add(s.System.ControlWires.Count)
                                    s.Menu("viewControlWiringMenuItem")
                                    s.Menu("toolClearMenuItem")
                                    counts.Add(s.System.ControlWires.Count)
                                    ' The tubes go with their labels.
                                    s.Menu("viewRefrigerantTubingMenuItem")
                                    s.Menu("toolClearMenuItem")
                                    counts.Add(s.System.Tubes.Count)
                                    ' Counts text shapes whose tag is a Comment owned by a Tube.
                                    ' These are the tubes' labels, and they must be gone with the
                                    ' tubes.
                                    counts.Add(s.Page.Shapes.OfType(Of SdoTextShape)().Count(Function(t) TypeOf t.Tag Is Comment AndAlso TypeOf CType(t.Tag, Comment).OwnerObject Is Tube))
                                End Sub)

            ' The wire counts depend on the layout, so only a floor of two is checked. Later steps
            ' are compared against the recorded count rather than a fixed number.
            Assert.True(counts(0) >= 2)
            Assert.Equal({2, 0}, counts.Skip(1).Take(2))
            Assert.True(counts(3) >= 2)
            Assert.Equal({0, counts(0), 0, 0, 0}, counts.Skip(4))
        End Sub

        <Fact>
        Public Sub ACommentPlacedFromTheToolboxTakesItsTextFromTheDialogAndTheEditMenuChangesIt()
            Dim texts As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    ' The answer closure captures this variable. Changing it
                                    ' before the second dialog lets the same answer routine type a
                                    ' new text there.
                                    Dim typed As String = "配管スペース"
                                    Answering(s, Sub(dialog)
                                                     Member(Of TextBox)(dialog, "commentTextBox").Text = typed
                                                     Member(Of Button)(dialog, "okButton").PerformClick()
                                                 End Sub,
                                              Sub()
                                                  ' What the toolbox's comment node sets, then a click on the page.
                                                  s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                                  ' The page and the wrapper each get their own
                                                  ' text-input mode, and both are set before the
                                                  ' click.
                                                  s.Page.ActionMode = SdoActionModes.テキスト
                                                  s.Wrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.テキスト入力
                                                  s.Click(New SdoPoint(1300, 1300))
                                                  ' Single fails if no text shape, or more than one,
                                                  ' carries the typed text. That proves exactly one
                                                  ' comment was placed.
                                                  Dim comment As SdoTextShape = s.Page.Shapes.OfType(Of SdoTextShape)().Single(Function(t) t.Text = typed)
                                                  ' The layer key is recorded with the text to show
                                                  ' which layer the new comment joined.
                                                  texts.Add(comment.Text & "@" & comment.LayerKey)
                                                  ' The wrapper is set back to Normal before the
                                                  ' comment is selected and edited from the Edit menu.
                                                  s.Wrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal
                                                  typed = "天井内"
                                                  SelectShapes(s, comment)
                                                  s.Menu("editPropertyMenuItem")
                                                  texts.Add(comment.Text)
                                              End Sub)
                                End Sub)

            ' The comment is placed in the refrigerant-tubing mode, and its expected layer is that
            ' mode's free-text layer. The layer key is turned into an Integer so it matches the
            ' string form.
            Assert.Equal({"配管スペース@" & CInt(ReservedLayerKeys.FreeText_RefrigerantTubing), "天井内"}, texts)
        End Sub

        <Fact>
        Public Sub AMovedUnitLandsInTheCentreOfTheCellItWasDroppedIn()
            Dim pins As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                    Dim unit As SdoShape = s.System.IndoorUnits.ItemAt(1).Shape
                                    ' The drop of a drag: two cells and a little to the right, a little down.
                                    s.Page.MoveShapes(New SdoShapeList(unit), New SdoPoint(437, -30))
                                    ' Worked numbers: 700+437=1137 snaps to the cell centre 1100,
                                    ' and 300-30=270 snaps back to 300. The move is rounded to
                                    ' whole cells of 200.
                                    pins.Add(unit.Pin.X & "/" & unit.Pin.Y)
                                    s.Menu("toolAutoTubingMenuItem")
                                    ' Tubing is laid after the move. The tube entering the moved
                                    ' unit must end at the unit's new centre X, 1100.
                                    Dim tube As Tube = CType(s.System.IndoorUnits.ItemAt(1).InItems(0), Tube)
                                    pins.Add(tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1).X.ToString())
                                End Sub)

            Assert.Equal({"1100/300", "1100"}, pins)
        End Sub

        <Fact>
        Public Sub ACutIndoorUnitPastesBackThroughTheClipboardWithItsModel()
            Dim units As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    SelectShapes(s, s.System.IndoorUnits.ItemAt(0).Shape)
                                    ' After the cut, one indoor unit is left.
                                    s.Menu("editCutMenuItem")
                                    units.Add(s.System.IndoorUnits.Count.ToString())
                                    ' Paste arms placement, and the click at (1100, 300) drops the
                                    ' unit there.
                                    s.Menu("editPasteMenuItem")
                                    s.Click(New SdoPoint(1100, 300))
                                    ' Each unit is listed as pin X and model name. The remaining
                                    ' unit stays at 700, and the pasted one lands at 1100 with the
                                    ' same model.
                                    units.AddRange(s.System.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) iu.Shape.Pin.X & ":" & iu.Master.ModelName))
                                End Sub)

            Assert.Equal({"1", "700:AI-056C", "1100:AI-056C"}, units)
        End Sub

        <Fact>
        Public Sub IndoorUnitsCopiedWithTheirTubesPasteAsANewTubedPart()
            Dim counts As New List(Of Integer)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.Menu("toolAutoTubingMenuItem")
                                    ' Every shape tagged IndoorUnit or Tube is selected, but not
                                    ' the outdoor unit. The copy is the indoor part with its
                                    ' tubing only.
                                    SelectShapes(s, s.Page.Shapes.Cast(Of SdoShape)().Where(Function(shape) TypeOf shape.Tag Is IndoorUnit OrElse TypeOf shape.Tag Is Tube).ToArray())
                                    s.Menu("editCopyMenuItem")
                                    s.Menu("editPasteMenuItem")
                                    s.Click(New SdoPoint(1300, 900))
                                    counts.Add(s.System.IndoorUnits.Count)
                                    counts.Add(s.System.Tubes.Count)
                                End Sub)

            ' Units double from 2 to 4, and the tube count reaches 6 after the paste.
            Assert.Equal({4, 6}, counts)
        End Sub

        <Fact>
        Public Sub TheLengthCheckOpensTheFirstUnsetTubeAndCommentTubeDeleteAndElevationInputEditTheSystem()
            Dim found As New List(Of Object)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.Menu("toolAutoTubingMenuItem")
                                    ' Every tube is still unmeasured: the check opens the first one's inline input.
                                    s.Menu("ToolPipingLengthCheckMenuItem")
                                    ' Single asserts that the check opened exactly one inline text
                                    ' box on the page's client area.
                                    Dim box As TextBox = s.Page.WindowClient.Controls.OfType(Of TextBox)().Single()
                                    found.Add(s.Wrapper.SdoWrapperActionMode)
                                    ' The box's Tag ties it to the shape being edited. Here that
                                    ' is the first tube's shape.
                                    found.Add(box.Tag Is s.System.Tubes.ItemAt(0).Shape)
                                    ' Escape is sent through the box's protected OnKeyDown, as a
                                    ' key press would arrive, ending the length input without a
                                    ' value.
                                    box.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.Escape)})
                                    ' Elevation input on the first indoor unit, ended with Enter.
                                    SelectShapes(s, s.System.IndoorUnits.ItemAt(0).Shape)
                                    s.Window.popupInputHeightMenuItem.PerformClick()
                                    box = s.Page.WindowClient.Controls.OfType(Of TextBox)().Single()
                                    box.Text = "3.5"
                                    ' Enter commits 3.5 as the unit's elevation.
                                    box.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.Return)})
                                    found.Add(s.System.IndoorUnits.ItemAt(0).Elevation)
                                    ' After Enter an inline box is still open, exactly one. Escape
                                    ' ends it before the label step needs a plain selection.
                                    box = s.Page.WindowClient.Controls.OfType(Of TextBox)().Single()
                                    box.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.Escape)})
                                    ' The length label of a tube, selected, deletes that tube.
                                    Dim label As Comment = s.System.Comments.Cast(Of Comment)().First(Function(c) TypeOf c.OwnerObject Is Tube)
                                    Dim tubes As Integer = s.System.Tubes.Count
                                    SelectShapes(s, label.Shape)
                                    s.Window.popupDeleteTheCorrespondingPipeMenuItem.PerformClick()
                                    ' The difference is recorded, not the raw count. Exactly one
                                    ' tube must go, and it must be the label's owner, whose key is
                                    ' no longer in the collection.
                                    found.Add(tubes - s.System.Tubes.Count)
                                    found.Add(s.System.Tubes.Contains(CType(label.OwnerObject, Tube).Key))
                                End Sub)

            ' The mode is checked as an enum value and the elevation as a Double, because Object
            ' elements are compared with Equals.
            Assert.Equal(New Object() {PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管長入力, True, 3.5, 1, False}, found.ToArray())
        End Sub

    End Class

    ''' <summary>
    ''' The canvas jobs of the Japanese schematic that follow an edit: the error list's
    ''' double-click, wiring drawn by hand, moving units with their tubes, and the popup's
    ''' length input and size-up.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class SchematicCanvasJobsTests

        ''' <summary>
        ''' These are where the placed outdoor unit and first indoor unit sit. DrawLine between them
        ''' lays a tube joining the two.
        ''' </summary>
        Private Shared ReadOnly OutdoorAt As New SdoPoint(300, 700)
        Private Shared ReadOnly IndoorAt As New SdoPoint(300, 300)

        ''' <summary>A drag of the left button on the page, from one world point to another.</summary>
        Private Shared Sub Drag(ByVal s As JapaneseSession, ByVal from As SdoPoint, ByVal [to] As SdoPoint)
            ' World points are converted to device pixels, because the picture box's mouse
            ' handlers take screen coordinates.
            Dim a As Drawing.Point = s.Page.ScreenDevice.GetDevicePoint(from)
            Dim b As Drawing.Point = s.Page.ScreenDevice.GetDevicePoint([to])
            ' A hover with no button comes first, then a press and a move to the midpoint (integer
            ' division). The final move and the release complete the drag, so the page sees
            ' movement before the drop.
            s.Page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.None, 0, a.X, a.Y, 0))
            s.Page._windowPictureBox_MouseDown(Nothing, New MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0))
            s.Page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.Left, 0, (a.X + b.X) \ 2, (a.Y + b.Y) \ 2, 0))
            s.Page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.Left, 0, b.X, b.Y, 0))
            s.Page._windowPictureBox_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 1, b.X, b.Y, 0))
        End Sub

        Private Shared Function Errors(ByVal s As JapaneseSession) As List(Of String)
            ' Each row's second column holds the message text, which the tests match against.
            Return s.Find(Of ListView)("errorListView").Items.Cast(Of ListViewItem)().Select(Function(item) item.SubItems(1).Text).ToList()
        End Function

        <Fact>
        Public Sub TheCanvasMenuTakesATubesLengthAndSizesItUpOneStep()
            Dim found As New List(Of Object)
            Dim warned As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    ' The hook is set on the JapaneseSession type for this test.
                                    ' It handles only forms named MessageBoxForm: it records their
                                    ' caption, closes them, and declines every other form.
                                    JapaneseSession.Answer = Function(form)
                                                   If form.GetType().Name <> "MessageBoxForm" Then Return False
                                                   warned.Add(form.Text)
                                                   form.Close()
                                                   Return True
                                               End Function
                                    s.PlaceSystem(1)
                                    ' With one system placed, the line from outdoor to indoor unit
                                    ' becomes the system's only tube.
                                    s.DrawLine(OutdoorAt, IndoorAt)
                                    Dim tube As Tube = s.System.Tubes.ItemAt(0)
                                    SchematicEditingJobsTests.SelectShapes(s, tube.Shape)
                                    s.Window.popupInputLengthMenuItem.PerformClick()
                                    Dim box As TextBox = s.Page.WindowClient.Controls.OfType(Of TextBox)().Single()
                                    box.Text = "200"
                                    box.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.Return)})
                                    ' ToList takes a snapshot first, because Escape can remove a
                                    ' box from the controls collection while the loop runs.
                                    For Each left As TextBox In s.Page.WindowClient.Controls.OfType(Of TextBox)().ToList()
                                        left.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(left, {New KeyEventArgs(Keys.Escape)})
                                    Next
                                    found.Add(tube.Length)
                                    ' A length of 200 exceeds the 150 limit, so the error list
                                    ' carries the maximum-length message.
                                    found.Add(Errors(s).Contains("最大配管長が200mで、上限の150mを超えています。"))
                                    ' Size-up: AX-224M's 19.05 / 9.52 takes the next gas size of the master's size-up row.
                                    SchematicEditingJobsTests.SelectShapes(s, tube.Shape)
                                    s.Window.popupTubeSizeUpMenuItem.PerformClick()
                                    ' One size-up step sets SizeUpIndex to 1. The gas size goes
                                    ' from 19.05 to 22.22, the liquid size stays 9.52, and the
                                    ' line width becomes 5.
                                    found.Add(tube.SizeUpIndex)
                                    found.Add(tube.Master.GasPipeSize)
                                    found.Add(tube.Master.LiquidPipeSize)
                                    found.Add(tube.Shape.LineWidth)
                                End Sub)

            ' Each expected value has the exact type of its property (Double, Boolean, Integer,
            ' Decimal, Single), because Equals on boxed values fails across types.
            Assert.Equal(New Object() {200.0, True, 1, 22.22D, 9.52D, 5.0F}, found.ToArray())
            ' The program then warns of the sized-up tube (text 7270), once.
            Assert.Single(warned)
        End Sub

        <Fact>
        Public Sub ADoubleClickOnAnErrorRowGoesBackToTheTubingModeAndSelectsItsUnit()
            Dim found As New List(Of Object)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    s.DrawLine(OutdoorAt, IndoorAt)
                                    ' The length is set directly, so the refresh flags and
                                    ' AfterEditProcedure are run by hand to rebuild the error
                                    ' list.
                                    s.System.Tubes.ItemAt(0).Length = 200
                                    s.Wrapper.SetRefreshFlg_All(True)
                                    s.Wrapper.AfterEditProcedure(False, Nothing, Nothing)
                                    ' Switching to power wiring makes the double-click's mode
                                    ' change visible: the mode goes from 電源配線 back to 冷媒配管.
                                    s.Menu("viewPowerSupplyMenuItem")
                                    found.Add(s.Wrapper.InputMode)
                                    Dim list As ListView = s.Find(Of ListView)("errorListView")
                                    ' The row is picked by its ErrorListItem tag and error type,
                                    ' not by position or text.
                                    list.Items.Cast(Of ListViewItem)().First(Function(item) TypeOf item.Tag Is ErrorListItem AndAlso CType(item.Tag, ErrorListItem).ErrorTypeKey = ErrorListTypeKeys.最大配管長).Selected = True
                                    ' The protected double-click handler is called with a click
                                    ' count of 2 on the selected row.
                                    list.GetType().GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
                                    found.Add(s.Wrapper.InputMode)
                                    ' Single asserts that exactly one shape is selected and that
                                    ' it belongs to the first indoor unit.
                                    found.Add(s.Page.Selection.Cast(Of SdoShape)().Single().Tag Is s.System.IndoorUnits.ItemAt(0))
                                End Sub)

            Assert.Equal(New Object() {InputModeTypes.電源配線, InputModeTypes.冷媒配管, True}, found.ToArray())
        End Sub

        <Fact>
        Public Sub AMovedUnitLeavesItsTubeUntilTheTubeEndIsDraggedOntoIt()
            Dim found As New List(Of Object)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    s.DrawLine(OutdoorAt, IndoorAt)
                                    Dim tube As Tube = s.System.Tubes.ItemAt(0)
                                    Dim unit As IndoorUnit = s.System.IndoorUnits.ItemAt(0)
                                    ' Called with no shapes, it only sends Escape and clears the
                                    ' selection, so the drag starts on whatever lies under
                                    ' IndoorAt.
                                    SchematicEditingJobsTests.SelectShapes(s)
                                    Drag(s, IndoorAt, New SdoPoint(700, 300))
                                    found.Add(unit.Shape.Pin.X)
                                    ' The unit moves to X 700 alone. Its tube no longer enters it,
                                    ' and the list reports an indoor unit with no refrigerant
                                    ' tube.
                                    found.Add(unit.InItems.Count)
                                    found.Add(Errors(s).Contains("冷媒配管が接続されていない室内機があります。"))
                                    ' The tube's end handle dragged onto the unit: the tube bends to it and connects.
                                    SchematicEditingJobsTests.SelectShapes(s, tube.Shape)
                                    ' With the tube selected, a drag from its old end point at
                                    ' IndoorAt moves that end onto the unit's new place.
                                    Drag(s, IndoorAt, New SdoPoint(700, 300))
                                    Dim last As SdoPoint = tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1)
                                    found.Add(last.X & "," & last.Y)
                                    found.Add(unit.InItems.Contains(tube))
                                    ' Any message containing 接続されていない would mean some unit or tube
                                    ' is still reported unconnected.
                                    found.Add(Errors(s).Any(Function(text) text.Contains("接続されていない")))
                                End Sub)

            Assert.Equal(New Object() {700.0, 0, True, "700,300", True, False}, found.ToArray())
        End Sub

        <Fact>
        Public Sub AMovedUnitsModelLabelComesBackWithItOnUndoAndGoesWithItOnRedo()
            Dim found As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    Dim unit As IndoorUnit = s.System.IndoorUnits.ItemAt(1)
                                    Dim label As Func(Of String) = Function()
                                                                       ' Single finds the one model-number comment owned by
                                                                       ' this unit. The string gives the unit's X and the
                                                                       ' label's offset from the unit's pin.
                                                                       Dim model As SdoShape = s.System.Comments.Cast(Of Comment)().Single(Function(c) c.Status = CommentStatusKeys.IU_ModelNumber AndAlso c.OwnerObject Is unit).Shape
                                                                       Return unit.Shape.Pin.X & ":" & (model.Pin.X - unit.Shape.Pin.X) & "," & (model.Pin.Y - unit.Shape.Pin.Y)
                                                                   End Function
                                    found.Add(label())
                                    SchematicEditingJobsTests.SelectShapes(s)
                                    ' The selection is cleared first, and the unit is then moved
                                    ' by 400, from 700 to 1100.
                                    s.Page.MoveShapes(New SdoShapeList(unit.Shape), New SdoPoint(400, 0))
                                    found.Add(label())
                                    s.Menu("editUndoMenuItem")
                                    found.Add(label())
                                    s.Menu("editRedoMenuItem")
                                    found.Add(label())
                                End Sub)

            ' The offset is taken from the first reading, so the exact placement isn't fixed. Only
            ' the label keeping the same offset is checked.
            Dim offset As String = found(0).Substring(found(0).IndexOf(":"c))
            Assert.Equal({"700" & offset, "1100" & offset, "700" & offset, "1100" & offset}, found)
        End Sub

        <Fact>
        Public Sub InAReopenedProjectABranchLineMovedAlongTheMainTakesItsBranchAndItsEndSnapsBackOntoTheUnit()
            Dim found As New List(Of String)
            ' A fresh temporary path built from a Guid in "N" format, with no hyphens, keeps runs
            ' from sharing a file.
            Dim filePath As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N") & ".ppg40jp")
            JapaneseSession.Run(Sub(s)
                                    ' Three units are placed, then lines are drawn. The trunk runs
                                    ' from the outdoor unit to (300, 450) and branches to the
                                    ' first unit. The main continues to (700, 450), drops to the
                                    ' second unit at (700, 300), and ends by bending through (900,
                                    ' 450) to (900, 300).
                                    s.PlaceSystem(3)
                                    s.DrawLine(OutdoorAt, New SdoPoint(300, 450))
                                    s.DrawLine(New SdoPoint(300, 450), IndoorAt)
                                    s.DrawLine(New SdoPoint(300, 450), New SdoPoint(700, 450))
                                    s.DrawLine(New SdoPoint(700, 450), New SdoPoint(700, 300))
                                    s.DrawLine(New SdoPoint(700, 450), New SdoPoint(900, 450), New SdoPoint(900, 300))
                                    ' Setting FilePath first lets File > Save write to that path.
                                    s.Root.ActiveDocument.FilePath = filePath
                                    s.Menu("fileSaveMenuItem")
                                    s.Menu("fileCloseMenuItem")
                                    ' The project is reopened through the File menu item whose Tag
                                    ' equals the saved path, so the rest runs on the reloaded
                                    ' document.
                                    s.Find(Of MenuStrip)("mainMenuStrip").Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Name = "fileMenuItem").DropDownItems.Cast(Of ToolStripItem)().First(Function(i) filePath.Equals(i.Tag)).PerformClick()
                                    ' state gives the sorted branch pins; then tubes with one item
                                    ' in, one out and a master; then the error count; then shapes
                                    ' on the system-border layer, each part separated by "|".
                                    Dim state As Func(Of String) = Function() String.Join(" ", s.System.Branches.Cast(Of Branch)().Select(Function(b) b.Shape.Pin.X & "," & b.Shape.Pin.Y).OrderBy(Function(p) p)) & "|" & s.System.Tubes.Cast(Of Tube)().Count(Function(t) t.InItems.Count = 1 AndAlso t.OutItems.Count = 1 AndAlso t.Master IsNot Nothing) & "|" & Errors(s).Count & "|" & s.Page.Shapes.Cast(Of SdoShape)().Count(Function(shape) shape.LayerKey = ReservedLayerKeys.SystemBorder)
                                    ' The second unit's tube, moved one cell to the right: its branch goes with it and the unit is left.
                                    Dim branchLine As Tube = CType(s.System.IndoorUnits.ItemAt(1).InItems(0), Tube)
                                    SchematicEditingJobsTests.SelectShapes(s)
                                    ' Moving it 100 to the right carries the branch from (700,
                                    ' 450) to (800, 450). The unit stays behind, the count of
                                    ' fully connected tubes drops to 0 and two errors appear.
                                    s.Page.MoveShapes(New SdoShapeList(branchLine.Shape), New SdoPoint(100, 0))
                                    found.Add(state())
                                    ' Its end handle dropped a little off the unit: it snaps onto it and the tube bends to it.
                                    SchematicEditingJobsTests.SelectShapes(s, branchLine.Shape)
                                    ' The end now at (800, 300) is dropped at (704, 303), 4 and 3
                                    ' units off the unit's pin, and it snaps onto the unit.
                                    Drag(s, New SdoPoint(800, 300), New SdoPoint(704, 303))
                                    found.Add(state())
                                    ' Worked path: from the unit at (700, 300) up to Y 375,
                                    ' halfway to 450, across to X 800, then to the branch at (800,
                                    ' 450).
                                    found.Add(String.Join(";", Enumerable.Range(0, branchLine.Shape.Vertexes.Count).Select(Function(k) branchLine.Shape.Vertexes.Item(k).X & "," & branchLine.Shape.Vertexes.Item(k).Y)))
                                End Sub)
            File.Delete(filePath)

            ' After the snap, all five tubes are fully connected, no errors remain, and the
            ' branches stay where the move put them.
            Assert.Equal({"300,450 800,450|0|2|1", "300,450 800,450|5|0|1", "700,300;700,375;800,375;800,450"}, found)
        End Sub

        <Fact>
        Public Sub WiresDrawnByHandInTheWiringModesJoinTheSystemsControlAndPowerWiring()
            Dim found As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.Menu("viewControlWiringMenuItem")
                                    ' The first control line ends at (500, 500), and the second
                                    ' starts there. The two join into a single wire of five
                                    ' vertices.
                                    s.DrawLine(OutdoorAt, New SdoPoint(300, 500), New SdoPoint(500, 500))
                                    s.DrawLine(New SdoPoint(500, 500), New SdoPoint(500, 300), IndoorAt)
                                    s.Menu("viewPowerSupplyMenuItem")
                                    ' In power mode the line runs from the outdoor unit through
                                    ' (700, 500) to (700, 300). It becomes the only power wire.
                                    s.DrawLine(OutdoorAt, New SdoPoint(700, 500), New SdoPoint(700, 300))
                                    ' Control wire shapes come first, then power wire shapes,
                                    ' matching the order of the expected strings.
                                    For Each wire As SdoShape In s.System.ControlWires.Cast(Of ControlWire)().Select(Function(w) CType(w.Shape, SdoShape)).Concat(s.System.PowerWires.Cast(Of PowerWire)().Select(Function(w) CType(w.Shape, SdoShape)))
                                        found.Add(wire.LayerKey & ":" & String.Join(";", Enumerable.Range(0, wire.Vertexes.Count).Select(Function(k) wire.Vertexes.Item(k).X & "," & wire.Vertexes.Item(k).Y)))
                                    Next
                                    ' No tubes exist, because lines drawn in the wiring modes
                                    ' become wires only.
                                    found.Add(s.System.Tubes.Count.ToString())
                                End Sub)

            ' The layer keys are turned into Integers so their text matches the LayerKey values
            ' joined into each string.
            Dim control As Integer = ReservedLayerKeys.ControlWiring
            Dim power As Integer = ReservedLayerKeys.PowerWiring
            ' The second control wire starts where the first ended: the two join into one.
            Assert.Equal({control & ":300,700;300,500;500,500;500,300;300,300", power & ":300,700;700,500;700,300", "0"}, found)
        End Sub

    End Class

End Namespace
