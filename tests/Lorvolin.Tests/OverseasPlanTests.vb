Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports OverseasJobsTests
Imports PlanModeTests

Namespace OverseasPlanTests

    ''' <summary>
    ''' The plan (drawing-capture) jobs of the overseas edition, from its start: a new plan project
    ''' with the floor manager's automatic floors, units placed on a floor page from the overseas
    ''' masters and their DxfData, then the jobs that rest on the plan system.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class OverseasPlanJobsTests

        <Fact>
        Public Sub AnOverseasPlanSystemTubedAutomaticallyGeneratesASchematicSystemWithTheSameUnits()
            Dim systems As New List(Of TubingSystem)
            Run(2, Sub(s)
                   PlaceUnits(s, 2)
                   s.Menu("toolAutoTubingMenuItem")
                   s.Menu("toolGenerateSchematicMenuItem")
                   systems.AddRange(s.Root.ActiveDocument.TubingSystems.Cast(Of TubingSystem)())
               End Sub)

            Assert.Equal(2, systems.Count)
            Assert.Equal(DrawingModeKeys.平面図, systems(0).DrawingMode)
            Dim schematic As TubingSystem = systems(1)
            Assert.Equal(DrawingModeKeys.系統図, schematic.DrawingMode)
            Assert.Equal("OX-224M", schematic.OutdoorUnits.ItemAt(0).Master.ModelName)
            Assert.Equal({"OI-022C", "OI-022C"}, schematic.IndoorUnits.Cast(Of IndoorUnit)().Select(Function(iu) iu.Master.ModelName))
            ' Two 2.2 kW units take the smallest branch joint whose capacity holds them, on both systems.
            Assert.Equal({"BJ-22", "BJ-22"}, systems.Select(Function(ts) CType(ts.Branches.ItemAt(0), Branch).Master.ModelName))
        End Sub

        <Fact>
        Public Sub AnOverseasPlanSystemPrintsItsCaptureModeDiagramWithTheOverseasPanel()
            Dim pages As Integer
            Run(2, Sub(s)
                   PlaceUnits(s, 2)
                   s.Menu("toolAutoTubingMenuItem")
                   Dim diagram As PrintObjects.PrintDocumentBase = s.Root.ObjectCreator.CreatePrintCaptureModeSystemDiagram(s.Root, s.System)
                   Dim controller As New Drawing.Printing.PreviewPrintController()
                   diagram.PrintDocument.PrintController = controller
                   diagram.OutputMode = PrintObjects.PrintDocumentBase.OutputModes.Preview
                   diagram.Print()
                   pages = controller.GetPreviewPageInfo().Length
               End Sub)

            ' By default all floors go on one page, the overseas panel (sizes, lengths, joints, units) beside them.
            Assert.Equal(1, pages)
        End Sub

        <Fact>
        Public Sub AShortOverseasPlanSystemHasNoEquivalentLengthErrorAndAnOverLongOneHasIt()
            Dim listed As New List(Of Boolean)
            Run(2, Sub(s)
                   PlaceUnits(s, 2)
                   s.Menu("toolAutoTubingMenuItem")
                   For Each length As Double In {0, 120}
                       ' The drawn tubes are a few metres; then the main tube alone passes 90 m.
                       If length > 0 Then s.System.MainTube.Length = length
                       s.Wrapper.SetRefreshFlg_All(True)
                       s.Wrapper.AfterEditProcedure(False, Nothing, Nothing)
                       listed.Add(s.System.ErrorLists.Cast(Of ErrorListItem)().Any(Function(item) item.ErrorTypeKey = ErrorListTypeKeys.相当長90m超))
                   Next
               End Sub)

            Assert.Equal({False, True}, listed)
        End Sub

        Private Shared ReadOnly OutdoorAt As New SdoPoint(5000, 9000)
        Private Shared ReadOnly IndoorAt As SdoPoint() = {New SdoPoint(3000, 4000), New SdoPoint(8000, 4000), New SdoPoint(12000, 4000)}

        ''' <summary>One outdoor unit (OX-224M) and the given number of indoor units (OI-022C) placed on the active floor page.</summary>
        Private Shared Sub PlaceUnits(ByVal s As OverseasSession, ByVal indoorUnits As Integer)
            s.Place("OX-224M", OutdoorAt)
            For Each at As SdoPoint In IndoorAt.Take(indoorUnits)
                s.Place("OI-022C", at)
            Next
        End Sub

        ''' <summary>
        ''' The overseas session on a new plan project: the drawing-capture radio of the new-project
        ''' dialog, its floors made by the floor manager's automatic floors, all of them taken by the
        ''' first system.
        ''' </summary>
        Private Shared Function Run(ByVal floors As Integer, ByVal job As Action(Of OverseasSession)) As OverseasSession
            Dim posted As New HashSet(Of Form)
            Return OverseasSession.Run(job, answer:=Function(form) PlanSession.Answer(form, floors, posted))
        End Function

    End Class

    ''' <summary>The overseas toolbox's controller node and the dialog of the adaptor it places.</summary>
    <Collection("FixedDatas")>
    Public Class OverseasControllerTests

        <Fact>
        Public Sub AControllerAdaptorPickedFromTheToolboxIsPlacedAndOpensItsDialog()
            Dim adaptors As New List(Of String)
            Dim session As OverseasSession = OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    s.Click(New SdoPoint(300, 700), MouseButtons.Right)
                    ' The adaptor under the toolbox's controller node, clicked on its label.
                    Dim tree As TreeView = OverseasSession.Find(Of TreeView)(s.Window, "equipmentTreeView")
                    Dim node As TreeNode = tree.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).First(Function(n) TypeOf n.Tag Is FixedControllerAdaptor)
                    node.EnsureVisible()
                    GetType(MainWindow).GetMethod("equipmentTreeView_NodeMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                        Invoke(s.Window, {tree, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, node.Bounds.Left + 2, node.Bounds.Top + node.Bounds.Height \ 2)})
                    s.Click(New SdoPoint(900, 700))
                    s.Click(New SdoPoint(900, 700), MouseButtons.Right)
                    adaptors.AddRange(s.System.ControllerAdaptors.Cast(Of ControllerAdaptor)().Select(Function(ca) ca.Master.Text))
                    Dim shape As SdoShape = s.System.ControllerAdaptors.Cast(Of ControllerAdaptor)().Single().Shape
                    s.Click(shape.Pin)
                    s.Page._windowPictureBox_MouseDoubleClick(Nothing, s.MouseAt(shape.Pin, MouseButtons.Left, 2))
                End Sub)

            Assert.Equal({"AD-10"}, adaptors)
            Assert.Equal({"ControllerAdaptorProperty"}, session.Seen)
        End Sub

    End Class

End Namespace
