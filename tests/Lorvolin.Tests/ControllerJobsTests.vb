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

    End Class

End Namespace
