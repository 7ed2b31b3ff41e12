Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports DrawingJobsTests

Namespace RenewalJobsTests

    ''' <summary>
    ''' The renewal jobs (reuse of existing piping) and the branch models of the Japanese edition,
    ''' from its start: a system of the shipped renewal division, its existing pipe sizes entered
    ''' through the canvas menu and judged, and the branch pipes a drawn system gets and switches.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class RenewalJobsTests

        ''' <summary>The outdoor unit of the given model and three AI-056C placed from their masters, then tubed automatically.</summary>
        Friend Shared Sub PlaceTubedSystem(ByVal s As JapaneseSession, ByVal outdoorModel As String)
            s.Wrapper.StartUserShapeMode(FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = outdoorModel))
            s.Click(New SdoPoint(300, 700))
            For Each info As RenewalInfoDialog In Application.OpenForms.OfType(Of RenewalInfoDialog)().ToList()
                info.Close()
            Next
            Dim indoor As FixedIndoorUnit = FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.ModelName = "AI-056C")
            For Each x As Double In {300, 700, 900}
                s.Wrapper.StartUserShapeMode(indoor)
                s.Click(New SdoPoint(x, 300))
            Next
            s.Menu("toolAutoTubingMenuItem")
        End Sub

        Private Shared Function JointList(ByVal s As JapaneseSession) As String
            Return String.Join(",", s.Window.jointListView.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text.Substring(i.Text.IndexOf(" ") + 1)))
        End Function

        <Fact>
        Public Sub TheCanvasMenuEntersARenewalSystemsExistingPipeSizesWhichAreJudgedListedAndCharged()
            Dim offered As Boolean = False
            Dim judged As New List(Of String)
            Dim counts As New List(Of Integer)
            Dim charges As New List(Of Double)
            Dim listed As String = Nothing
            Dim oil As String = Nothing
            Dim inside As Boolean = False
            JapaneseSession.Run(Sub(s)
                                    PlaceTubedSystem(s, "AX-224MR")
                                    Dim main As Tube = s.System.Tubes.Cast(Of Tube)().First(Function(t) TypeOf t.InItems(0) Is OutdoorUnit)
                                    main.Length = 10
                                    s.Wrapper.SetRefreshFlg_All(True)
                                    s.Wrapper.AfterEditProcedure(False, Nothing, Nothing)
                                    counts.Add(s.System.TubingSizeErrorCount)
                                    charges.Add(s.System.GetRefrigerantAmount())
                                    s.Page.Selection.Clear()
                                    s.Page.Selection.Add(main.Shape)
                                    s.Window.RefreshEditMenuEnabled()
                                    offered = s.Window.popupInputDiameterMenuItem.Available
                                    s.Window.popupInputDiameterMenuItem.PerformClick()
                                    ' The editor floats over the tube: the gas combo left, the liquid combo right.
                                    Dim combos As List(Of ComboBox) = s.Page.WindowClient.Controls.OfType(Of PictureBox)().SelectMany(Function(p) p.Controls.OfType(Of ComboBox)()).OrderBy(Function(c) c.Left).ToList()
                                    inside = combos.All(Function(c) c.Left >= 0 AndAlso c.Right <= c.Parent.Width)
                                    combos(0).SelectedItem = "22.22"
                                    combos(1).SelectedItem = "12.70"
                                    judged.AddRange({main.textG, main.textL})
                                    charges.Add(s.System.GetRefrigerantAmount())
                                    oil = s.Window.AddOilCountLabel.Text
                                    listed = s.Window.RenewalListView.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(1).Text = "12.70").SubItems(2).Text
                                    combos(1).SelectedItem = "9.52"
                                    judged.AddRange({main.textG, main.textL})
                                    counts.Add(s.System.TubingSizeErrorCount)
                                End Sub)

            Assert.True(offered)
            Assert.True(inside)
            ' The main tube of AX-224MR (22.4 kW) may be 15.88 to 22.22 on the gas side and only 9.52 on the liquid side.
            Assert.Equal({"o 22.22", "x 12.70", "o 22.22", "o  9.52"}, judged)
            ' Five tubes have no existing size at first; the main tube then fits, four stay outside.
            Assert.Equal({5, 4}, counts)
            ' A renewal system is charged by the existing liquid pipe: 10 m of 12.70 at 0.128 kg/m.
            Assert.Equal(1.28, charges(1) - charges(0), 6)
            Assert.Equal("10.0", listed)
            ' A reused gas pipe at the top of its range takes added oil: 30 cc a metre for this group.
            Assert.Equal("300 cc", oil)
        End Sub

        <Fact>
        Public Sub TheRenewalBasicsShowWhenARenewalOutdoorUnitIsPlacedAndModelessFromTheViewMenu()
            Dim shownOnPlacing As Integer = 0
            Dim modal As Boolean = True
            Dim text As String = Nothing
            JapaneseSession.Run(Sub(s)
                                    s.Wrapper.StartUserShapeMode(FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = "AX-224MR"))
                                    s.Click(New SdoPoint(300, 700))
                                    shownOnPlacing = Application.OpenForms.OfType(Of RenewalInfoDialog)().Count()
                                    Application.OpenForms.OfType(Of RenewalInfoDialog)().First().Close()
                                    s.Menu("RenewalInfoMenuItem")
                                    Dim info As RenewalInfoDialog = Application.OpenForms.OfType(Of RenewalInfoDialog)().Single()
                                    modal = info.Modal
                                    text = info.InfoLabel1.Text
                                    info.Close()
                                End Sub)

            Assert.Equal(1, shownOnPlacing)
            Assert.False(modal)
            Assert.StartsWith("■既設配管", text)
        End Sub

        <Fact>
        Public Sub ADrawnSystemsBranchesTakeTheMasterModelsAndBranchSwitchTogglesThemAndTheJointList()
            Dim models As New List(Of String)
            Dim joints As New List(Of String)
            Dim renewalOffered As Boolean = True
            JapaneseSession.Run(Sub(s)
                                    PlaceTubedSystem(s, "AX-224M")
                                    ' A system of a division without the renewal flag is an ordinary one.
                                    renewalOffered = s.Window.RenewalInfoMenuItem.Available
                                    s.Answers = {"OK"}
                                    For i As Integer = 0 To 2
                                        models.Add(String.Join(",", s.System.Branches.Cast(Of Branch)().Select(Function(b) b.Master.ModelName)))
                                        joints.Add(JointList(s))
                                        If i < 2 Then s.Menu("toolSwichBranch")
                                    Next
                                End Sub)

            Assert.False(renewalOffered)
            ' The division takes the new branch pipes (generation 2) first; the switch turns to the old ones (generation 1) and back.
            Assert.Equal({"BJN-22,BJN-22", "BJ-22,BJ-22", "BJN-22,BJN-22"}, models)
            Assert.Equal({"BJN-22", "BJ-22", "BJN-22"}, joints)
        End Sub

        ''' <summary>
        ''' A renewal system of a UX 1600 unit prints in two columns of the renewal pipe table, ① with
        ''' the existing pipes of its first half on every size row and ② with those of its second half.
        ''' </summary>
        <Fact>
        Public Sub ARenewalUx1600SystemPrintsEachHalfsExistingPipesInItsOwnColumn()
            Dim ink As New Dictionary(Of String, Integer)
            JapaneseSession.Run(Sub(s)
                                    PlaceTubedSystem(s, "AX-224MR")
                                    Dim division As FixedOutdoorUnitDivision = s.System.OutdoorUnitDivision
                                    Dim groupKey As OutdoorUnitGroupKeys = division.GroupKey
                                    division.GroupKey = OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                                    s.System.SetOutdoorUnit = New FixedOutdoorUnit(Nothing, 1) With {.UnitSize = 1600}
                                    Try
                                        ' The first half has 10 m of 9.52 existing liquid pipe, the second 5 m of 12.70.
                                        For Each half As Tuple(Of Tubes, String, Double) In {Tuple.Create(s.System.Eq1600Tubes1, "9.52", 10.0), Tuple.Create(s.System.Eq1600Tubes2, "12.70", 5.0)}
                                            half.Item1.Add(1)
                                            half.Item1(1).Length = half.Item3
                                            half.Item1(1).RenewalLiquidPipe = half.Item2
                                            half.Item1(1).RenewalGazPipe = "15.88"
                                        Next
                                        Dim document As PrintObjects.PrintSystemDiagram
                                        Using dialog As New DialogObjects.printDialog(s.Root)
                                            document = CType(s.Root.ObjectCreator.CreatePrintSystemDiagram(s.Root, s.Root.ActiveDocument.SystemDiagramPrintItems.ItemAt(0)), PrintObjects.PrintSystemDiagram)
                                        End Using
                                        ' The table drawn as the page handler lays it out, in an info area of 800 at the top left.
                                        Dim field As Func(Of String, Reflection.FieldInfo) = Function(name) GetType(PrintObjects.PrintSystemDiagram).GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                                        Using sheet As New Bitmap(820, 1200), g As Graphics = Graphics.FromImage(sheet)
                                            g.Clear(Color.White)
                                            Dim m As SizeF = g.MeasureString("M", CType(field("_normalFont").GetValue(document), Font))
                                            Dim h As Single = m.Height * 1.2F
                                            field("_normalFontWidth").SetValue(document, m.Width)
                                            field("_normalFontHeight").SetValue(document, h)
                                            field("_normalFontMarginTop").SetValue(document, m.Height * 0.15F)
                                            field("_infoArea").SetValue(document, New RectangleF(0, 0, 800, 1180))
                                            field("_currentTableUnderLine").SetValue(document, 0.0F)
                                            Dim bounds As New Rectangle(0, 0, 820, 1200)
                                            GetType(PrintObjects.PrintSystemDiagram).GetMethod("SetRenewalTubingSize", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(document, {New Drawing.Printing.PrintPageEventArgs(g, bounds, bounds, New Drawing.Printing.PageSettings()), False})
                                            ' The length half of column ① or ② on the 9.52 or 12.70 row (rows 2 and 3 below the two header lines).
                                            For Each cell As String In {"1-9.52", "2-9.52", "1-12.70", "2-12.70"}
                                                Dim left As Integer = CInt(800 * (0.36 + 0.16 * (Val(cell) - 1)))
                                                Dim top As Integer = CInt(h / 2 + h * (If(cell.EndsWith("9.52"), 3, 4)))
                                                ink(cell) = Enumerable.Range(left + 3, 58).Sum(Function(x) Enumerable.Range(top + 2, CInt(h) - 4).Count(Function(y) sheet.GetPixel(x, y).GetBrightness() < 0.5F))
                                            Next
                                        End Using
                                    Finally
                                        division.GroupKey = groupKey
                                    End Try
                                End Sub)

            ' 10.0 stands under ① on the 9.52 row and 5.0 under ② on the 12.70 row; the other cells hold a dash.
            Assert.True(ink("1-9.52") > 2 * ink("2-9.52"), String.Join(",", ink))
            Assert.True(ink("2-12.70") > 2 * ink("1-12.70"), String.Join(",", ink))
        End Sub

    End Class

End Namespace
