Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PrintObjects

Namespace LabelLayersTests

    ''' <summary>
    ''' The Japanese schematic labels of units, tubes and branches (comments owned by their object),
    ''' as the edition draws them on a system of one outdoor unit auto-tubed to two indoor units.
    ''' </summary>
    Public Class LabelLayersTests

        ''' <summary>
        ''' Reflection reaches private instance members: the print document's _sdoPage field and the
        ''' DXF dialog's PerformDXFExport method.
        ''' </summary>
        Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

        <Fact>
        Public Sub ASchematicSystemsUnitAndPipeLabelsArePrintedAndExported()
            ' The three lists are filled inside the session callback and checked only after Run
            ' returns.
            Dim labels As New List(Of String), printed As New List(Of String), exported As New List(Of String)
            ' A GUID-named temporary folder for each run, so the Single() over its .dxf files can
            ' only see this run's export.
            Dim folder As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N"))
            Dim exportDatas As String = Path.Combine(Application.StartupPath, "ExportDatas")
            ' ExportDatas is copied next to the executable, overwriting leftovers (True), and is
            ' removed again in the Finally block.
            FileIO.FileSystem.CopyDirectory(Path.Combine(MasterDataTests.ShippedData.RepositoryFolder(), "003_Lorvolin", "src", "Data", "ExportDatas"), exportDatas, True)
            Try
                DrawingJobsTests.JapaneseSession.Run(
                    Sub(s)
                        s.PlaceSystem(2)
                        ' Labels are read only after auto-tubing, so the tubes it adds are among
                        ' them, and the "D" assertion depends on that order.
                        s.Menu("toolAutoTubingMenuItem")
                        labels = ObjectLabels(s.Page).Select(Function(t) t.Text).ToList()
                        ' The system diagram previewed as the print dialog makes it.
                        Dim document As PrintDocumentBase
                        Using dialog As New DialogObjects.printDialog(s.Root)
                            ' The document comes from the first system-diagram print item, created
                            ' while the print dialog is open, and it outlives the dialog.
                            document = s.Root.ObjectCreator.CreatePrintSystemDiagram(s.Root, s.Root.ActiveDocument.SystemDiagramPrintItems.ItemAt(0))
                        End Using
                        ' PreviewPrintController renders the pages to images, so Print() needs no
                        ' printer.
                        document.PrintDocument.PrintController = New PreviewPrintController()
                        document.OutputMode = PrintDocumentBase.OutputModes.Preview
                        document.Print()
                        ' After Print(), the private _sdoPage holds the page the diagram was drawn
                        ' on, and its text shapes are the printed labels.
                        Dim page As SdoPage = CType(GetType(PrintSystemDiagram).GetField("_sdoPage", Flags).GetValue(document), SdoPage)
                        printed = page.Shapes.Cast(Of SdoShape)().OfType(Of SdoTextShape)().Select(Function(t) t.Text).ToList()
                        ' The schematic DXF export of the system.
                        Directory.CreateDirectory(folder)
                        Using dialog As New DialogObjects.DXFExportDialog(s.Root)
                            ' Find searches nested containers (True); [0] takes the first match,
                            ' and a missing control throws.
                            CType(dialog.Controls.Find("SchematicModeRadioButton", True)(0), RadioButton).Checked = True
                            ' Only the first child of the first tree node is ticked, so the export
                            ' writes one item.
                            CType(dialog.Controls.Find("exportItemTreeView", True)(0), TreeView).Nodes(0).Nodes(0).Checked = True
                            dialog.Controls.Find("exportFolderTextBox", True)(0).Text = folder
                            ' PerformDXFExport is private, so it is called by reflection, and its
                            ' Boolean result must be True.
                            Assert.True(CBool(GetType(DialogObjects.DXFExportDialog).GetMethod("PerformDXFExport", Flags).Invoke(dialog, Nothing)))
                        End Using
                        Dim stream As New DirectDXFStream()
                        Assert.True(stream.LoadFile(Directory.GetFiles(folder, "*.dxf").Single()))
                        ' Group code 1 of TEXT and MTEXT holds the string; MTEXT's "\P" paragraph
                        ' break becomes vbCrLf so multi-line labels compare with the screen texts.
                        exported = stream.Items.GetItemListOfName("TEXT").Concat(stream.Items.GetItemListOfName("MTEXT")).Select(Function(item) CStr(item.Values.GetData(1)).Replace("\P", vbCrLf)).ToList()
                        stream.Dispose()
                    End Sub)
            Finally
                ' Runs even when the session throws, so neither the copied data nor the export
                ' folder is left behind.
                MasterDataTests.ShippedData.Remove({exportDatas, folder})
            End Try

            ' The outdoor unit's number and model, the tubes' codes, each label once on the screen.
            Assert.Contains("(1) AX-224M", labels)
            Assert.Contains("D", labels)
            ' Contains alone would pass on a duplicate; filtering and requiring Single catches a
            ' unit label drawn twice.
            Assert.Single(labels.Where(Function(t) t = "(1) AX-224M"))
            ' Every screen label must appear in print and in the DXF, while extra texts there are
            ' allowed.
            For Each label As String In labels
                Assert.Contains(label, printed)
                Assert.Contains(label, exported)
            Next
        End Sub

        <Fact>
        Public Sub TheLabelsOfTheTubingShowOnlyInTheRefrigerantInputMode()
            ' One visibility list per menu item, in the order the items are chosen: control wiring
            ' first, then refrigerant tubing.
            Dim shown As New List(Of List(Of Boolean))
            DrawingJobsTests.JapaneseSession.Run(
                Sub(s)
                    s.PlaceSystem(2)
                    s.Menu("toolAutoTubingMenuItem")
                    For Each item As String In {"viewControlWiringMenuItem", "viewRefrigerantTubingMenuItem"}
                        s.Menu(item)
                        shown.Add(ObjectLabels(s.Page).Select(Function(t) t.Layer.Visible).ToList())
                    Next
                End Sub)

            ' Hidden while control wiring is drawn, shown again with the refrigerant tubing.
            Assert.NotEmpty(shown(0))
            ' Not containing True means every label's layer is hidden, and the NotEmpty check
            ' above keeps this from passing on no labels.
            Assert.DoesNotContain(True, shown(0))
            Assert.DoesNotContain(False, shown(1))
        End Sub

        <Fact>
        Public Sub TheOverseasOutdoorUnitsModelLabelStandsClearOfTheSystemName()
            Dim model As SdoRectRegion = Nothing, name As SdoRectRegion = Nothing
            OverseasJobsTests.OverseasSession.Run(
                Sub(s)
                    s.Place("OX-224M", New SdoPoint(300, 700))
                    ' Single fails if the model label is missing or drawn twice.
                    model = ObjectLabels(s.Page).Single(Function(t) t.Text = "(1) OX-224M").RectRegion
                    name = s.System.NameComment.Shape.RectRegion
                End Sub)

            ' Each text's box is measured in millimetres: the model above the unit, the name at the border's top left.
            Assert.InRange(model.Height, 10, 25)
            ' IsContact False means the two boxes neither touch nor overlap.
            Assert.False(model.IsContact(name))
        End Sub

        ''' <summary>The texts of a page that label an object of its system.</summary>
        Private Shared Function ObjectLabels(ByVal page As SdoPage) As List(Of SdoTextShape)
            ' TypeOf is tested first and AndAlso short-circuits, so CType only ever sees a Comment
            ' tag; comments with no owner object are left out.
            Return page.Shapes.Cast(Of SdoShape)().OfType(Of SdoTextShape)().Where(Function(t) TypeOf t.Tag Is Comment AndAlso CType(t.Tag, Comment).OwnerObject IsNot Nothing).ToList()
        End Function

    End Class

End Namespace
