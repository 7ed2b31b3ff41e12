Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule
Imports DrawingJobsTests
Imports OverseasJobsTests

Namespace ControllerJobsTests

    ''' <summary>
    ''' The central-control devices, adaptors and links of the schematic toolbox's controller node,
    ''' each picked in the toolbox and placed on the page through the real main window of its
    ''' edition, with the dialogs they open answered as a user would.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class ControllerJobsTests

        ''' <summary>A click on the label of the first toolbox node whose tag passes the test, as the mouse gives it.</summary>
        Friend Shared Sub Pick(ByVal window As MainWindow, ByVal test As Func(Of Object, Boolean))
            Dim all As Func(Of TreeNodeCollection, IEnumerable(Of TreeNode)) = Nothing
            all = Function(nodes) nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(all(n.Nodes)))
            Dim tree As TreeView = CType(window.Controls.Find("equipmentTreeView", True)(0), TreeView)
            Dim node As TreeNode = all(tree.Nodes).First(Function(n) n.Tag IsNot Nothing AndAlso test(n.Tag))
            node.EnsureVisible()
            GetType(MainWindow).GetMethod("equipmentTreeView_NodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(window, {tree, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, node.Bounds.Left + 2, node.Bounds.Top + node.Bounds.Height \ 2)})
        End Sub

        Friend Shared Function Device(ByVal type As ObjectTypeKeys) As Func(Of Object, Boolean)
            Return Function(tag) TypeOf tag Is ShapeTagItem AndAlso CType(tag, ShapeTagItem).ItemType = type
        End Function

        <Fact>
        Public Sub AnIntelligentControllerFromTheJapaneseToolboxKeepsItsNumberAndTheAddressesSetInItsDialog()
            Dim system As TubingSystem = Nothing
            Dim controller As IntelligentController = Nothing
            JapaneseSession.Answer = Function(form)
                                         If TypeOf form Is ControllerProperty Then
                                             CType(form, ControllerProperty).numberUpDown.Value = 5
                                             CType(form, ControllerProperty).ok_Button.PerformClick()
                                         ElseIf TypeOf form Is AddressSettingsDialog Then
                                             ' The system's one indoor unit, in zone 2, group 3.
                                             Dim dialog As AddressSettingsDialog = CType(form, AddressSettingsDialog)
                                             dialog.addressFlexGrid.SetData(1, 5, "2")
                                             dialog.addressFlexGrid.SetData(1, 6, "3")
                                             dialog.okButton.PerformClick()
                                         Else
                                             Return False
                                         End If
                                         Return True
                                     End Function
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    ' The adaptor shares the schematic's controller node.
                                    Pick(s.Window, Function(tag) TypeOf tag Is FixedControllerAdaptor)
                                    s.Click(New SdoPoint(900, 700))
                                    ' Placing the controller opens its property dialog.
                                    Pick(s.Window, Device(ObjectTypeKeys.インテリジェントコントローラ))
                                    s.Click(New SdoPoint(700, 700))
                                    controller = s.Root.ActiveDocument.IntelligentControllers.ItemAt(0)
                                    s.Page.Selection.Clear()
                                    s.Page.Selection.Add(controller.Shape)
                                    s.Window.RefreshEditMenuEnabled()
                                    s.Window.popUpControllerAddressSettingsMenuItem.PerformClick()
                                    system = s.System
                                End Sub)

            Assert.Equal(1, system.ControllerAdaptors.Count)
            Assert.Same(system, controller.TubingSystem)
            Assert.Equal(5, controller.Number)
            Dim address As ControllerAddress = controller.Addresses.ItemAt(0)
            Assert.Same(system.IndoorUnits.ItemAt(0), address.IndoorUnit)
            Assert.Equal({2, 3}, {address.ZoneNumber, address.GroupNumber})
        End Sub

        <Fact>
        Public Sub AMultiControllerFromTheOverseasToolboxKeepsTheZoneOfItsDialog()
            Dim controllers As New List(Of MultiController)
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    s.Click(New SdoPoint(300, 700), MouseButtons.Right)
                    Pick(s.Window, Device(ObjectTypeKeys.マルチコントローラ))
                    s.Click(New SdoPoint(900, 700))
                    controllers.AddRange(s.Root.ActiveDocument.MultiControllers.Cast(Of MultiController)())
                End Sub,
                answer:=Function(form)
                            Dim dialog As ControllerProperty = TryCast(form, ControllerProperty)
                            If dialog Is Nothing Then Return False
                            dialog.numberUpDown.Value = 2
                            dialog.zoneUpDown.Value = 3
                            dialog.ok_Button.PerformClick()
                            Return True
                        End Function)

            Assert.Equal({2, 3}, {controllers.Single().Number, controllers.Single().ZoneNumber})
            Assert.Equal(MultiControllerKeys.MultiController, controllers.Single().Type)
        End Sub

        <Fact>
        Public Sub ALinkFromAnOutdoorUnitToAnotherSystemTakesTheSystemAndDirectionOfItsDialog()
            Dim links As New List(Of LinkSystem)
            Dim systems As New List(Of TubingSystem)
            Dim answered As Integer = 0
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    s.Click(New SdoPoint(300, 700), MouseButtons.Right)
                    ' The copy becomes the active system; its link goes to the first one.
                    s.Menu("editSystemCopyMenuItem")
                    Pick(s.Window, Function(tag) TypeOf tag Is InputModeTypes AndAlso CType(tag, InputModeTypes) = InputModeTypes.リンク)
                    s.Click(New SdoPoint(300, 700))
                    ' Its property dialog turns it to the other side.
                    s.Page.Selection.Clear()
                    s.Page.Selection.Add(s.System.LinkSystems.ItemAt(0).Shape)
                    s.Window.RefreshEditMenuEnabled()
                    s.Menu("editPropertyMenuItem")
                    links.AddRange(s.System.LinkSystems.Cast(Of LinkSystem)())
                    systems.AddRange(s.Root.ActiveDocument.TubingSystems.Cast(Of TubingSystem)())
                End Sub,
                answer:=Function(form)
                            Dim dialog As LinkSettingDialog = TryCast(form, LinkSettingDialog)
                            If dialog Is Nothing Then Return False
                            answered += 1
                            dialog.systemComboBox.SelectedIndex = 0
                            If answered = 1 Then dialog.dirRightRadioButton.Checked = True Else dialog.dirLeftRadioButton.Checked = True
                            dialog.OK_Button.PerformClick()
                            Return True
                        End Function)

            Assert.Equal(2, answered)
            Dim link As LinkSystem = links.Single()
            Assert.Same(systems(0), link.TubingSystem)
            Assert.Equal(CInt(LinkSystem.DirectionKeys.Left), link.Direction)
            ' Both systems get the link's number.
            Assert.All(systems, Sub(ts) Assert.Equal(1, ts.LinkSystemNumber))
        End Sub

        ''' <summary>
        ''' The canvas menu of the control wiring mode on an auto-tubed system (AX-224M, three AI-056C):
        ''' Set Group Control joins the two selected units by a wire numbered "*1" on the group-wire
        ''' layer (it was drawn on the system border's layer, whose refresh took it away again), and
        ''' Cancel takes it off. A unit put 20 m high, against the others' system elevation of 0 m,
        ''' passes the 15 m allowed between indoor units: the error list names it, as the results pane does.
        ''' </summary>
        <Fact>
        Public Sub GroupControlDrawsItsNumberedWireAndAnElevationPastItsLimitIsListed()
            Dim seen As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(3)
                                    s.Menu("toolAutoTubingMenuItem")
                                    s.Menu("viewControlWiringMenuItem")
                                    Dim units As List(Of SdoShape) = s.System.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) CType(iu.Shape, SdoShape)).ToList()
                                    Dim group As Func(Of String) = Function() String.Join(" ", s.Page.Shapes.Cast(Of SdoShape)().Where(Function(sh) sh.LayerKey = ReservedLayerKeys.GroupControlWire).
                                                                                          Select(Function(sh) If(TypeOf sh Is SdoTextShape, CType(sh, SdoTextShape).Text, "-")).Distinct())
                                    JapaneseEditingTests.SchematicEditingJobsTests.SelectShapes(s, units(0), units(1))
                                    s.Window.popupGroupingMenuItem.PerformClick()
                                    seen.Add(group())
                                    s.Window.popupUnGroupingMenuItem.PerformClick()
                                    seen.Add(group())
                                    JapaneseEditingTests.SchematicEditingJobsTests.SelectShapes(s, units(0))
                                    s.Window.popupInputHeightMenuItem.PerformClick()
                                    For Each key As Keys In {Keys.Return, Keys.Escape}
                                        Dim box As TextBox = s.Page.WindowClient.Controls.OfType(Of TextBox)().Single()
                                        If key = Keys.Return Then box.Text = "20"
                                        box.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(key)})
                                    Next
                                    seen.AddRange(s.Find(Of ListView)("errorListView").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).Where(Function(t) t.Contains("高低差")))
                                End Sub)

            Assert.Equal({"- *1", "", "室内機間最大高低差が20mで、上限の15mを超えています。"}, seen.ToArray())
        End Sub

        ''' <summary>
        ''' The centralized control manager: a P-AIMS dropped into its tree gets its basic software and a line
        ''' holding the master data's primary communication adaptor with two links; Add Line on it adds a second
        ''' such line, and OK keeps them all in the project.
        ''' </summary>
        <Fact>
        Public Sub AP_AIMSDroppedIntoTheManagerGetsALineWithItsAdaptorAndAddLineAddsAnother()
            Dim saved As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    Using manager As New CentralizedControlEquipmentDialog(s.Root, s.Root.ActiveDocument)
                                        manager.Show()
                                        Dim classes As TreeView = manager.classC1TreeView, instances As TreeView = manager.instanceC1TreeView
                                        Dim paims As TreeNode = classes.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "P-AIMS")
                                        ' The drop as the output tests drive it, then the P-AIMS clicked and Add Line of its menu.
                                        OutputTests.WindowOutputTests.Drop(paims, instances, Nothing)
                                        instances.SelectedNode = instances.Nodes(0)
                                        manager.addNewLineToolStripMenuItem.PerformClick()
                                        manager._okButton.PerformClick()
                                    End Using
                                    For Each node As CentralizedControllerNode In s.Root.ActiveDocument.Controllers
                                        Dim master As FixedCentralControllerBase = TryCast(node.RelatedObject, FixedCentralControllerBase)
                                        saved.Add(node.Type.ToString() & If(master Is Nothing, "", " " & master.ModelNumber))
                                    Next
                                End Sub)

            Assert.Equal({"PA CC-PA10", "PA_OP", "PA_Line", "CA CC-CA10", "Link", "Link", "PA_Line", "CA CC-CA10", "Link", "Link"}, saved.ToArray())
        End Sub

    End Class

End Namespace
