Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PrintObjects
Imports Lorvolin.TextExportObjects

Namespace OutputTests

    ''' <summary>
    ''' An edition's root set up as Program_*.Main and Root.Run do, from the edition's shipped data
    ''' folder, without the main window: one document of two schematic systems, each an outdoor unit
    ''' piped to one indoor unit of a division it takes.
    ''' </summary>
    Friend Module EditionRoots
        Public Function Setup(root As Root, edition As String, model As String, ByRef args As RootRunArgs, ByRef textManager As TextManager,
                              ByRef appConfig As AppConfig, ByRef documents As Documents) As String
            Dim data As String = Path.Combine(MasterDataTests.ShippedData.RepositoryFolder(), edition, "src", "Data")
            Dim folder As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            args.PictureTopFolder = Path.Combine(data, "Pictures")
            args.CADDataTopFolder = Path.Combine(data, "DxfData")
            args.EquipmentListTemplatePath = Path.Combine(data, "Template", "EquipmentList.xlsx")
            textManager = New TextManager(root, Path.Combine(data, "MasterData", "PPGDSTextMaster.txt"))
            appConfig = New AppConfig(folder, root.ApplicationMode)
            documents = New Documents(root)
            MasterDataTests.ShippedData.Load(root, edition)
            ' The overseas image manager reads the pictures next to the executable only.
            If root.ApplicationMode = Root.ApplicationModeKeys.国内 Then root.InitializeImageManager()
            documents.ActiveItem = New Document(documents, 1, Nothing)
            documents.ActiveItem.Properties.SubjectName = "Tower"
            AddSystem(root, "A-1", model, 30)
            AddSystem(root, "A-2", model, 20)
            Return folder
        End Function

        Private Sub AddSystem(root As Root, name As String, model As String, length As Double)
            Dim ts As TubingSystem = root.ActiveDocument.TubingSystems.Add(name, DrawingModeKeys.系統図)
            Dim ou As OutdoorUnit = ts.OutdoorUnits.Add()
            ou.Master = FixedDatas.OutdoorUnits.Cast(Of FixedOutdoorUnit)().First(Function(u) u.ModelName = model)
            ou.MasterDivision = ou.Master.Division
            Dim tb As Tube = ts.Tubes.Add()
            tb.Length = length
            ou.OutItems.Add(tb)
            tb.InItems.Add(ou)
            Dim iu As IndoorUnit = ts.IndoorUnits.Add()
            iu.Master = FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(Function(u) u.Division.OutdoorUnitDivisions.ContainsKey(ou.Master.DivisionKey))
            iu.MasterDivision = iu.Master.Division
            tb.OutItems.Add(iu)
            iu.InItems.Add(tb)
        End Sub
    End Module

    Friend Class JapaneseRoot
        Inherits Root_JP
        Public ReadOnly Folder As String
        Public Sub New()
            MyBase.New({""})
            _objectCreator = New ObjectCreator_JP(Me)
            _rootRunArgs = New RootRunArgs With {.ObjectCreator = _objectCreator, .MaxAddChargeCount = 6, .MaxSizeUpIndex = 6, .HRBoxSizeUpIndex = 6}
            Folder = Setup(Me, "003_Lorvolin", "AX-224M", _rootRunArgs, _textManager, _appConfig, _documents)
        End Sub
    End Class

    Friend Class OverseasRoot
        Inherits Root_OS
        Public ReadOnly Folder As String
        Public Sub New()
            MyBase.New({""})
            _objectCreator = New ObjectCreator_OS(Me)
            _rootRunArgs = New RootRunArgs With {.ObjectCreator = _objectCreator, .MaxAddChargeCount = 7, .MaxSizeUpIndex = 9, .HRBoxSizeUpIndex = 7}
            Folder = Setup(Me, "005_Lorvolin", "OX-224M", _rootRunArgs, _textManager, _appConfig, _documents)
        End Sub
    End Class

    Public Class ReportTests

        ''' <summary>
        ''' Each report the print dialog offers, previewed as the dialog does: its page count, its
        ''' title (the heading of its first page) and its paper turned as the report asks.
        ''' </summary>
        <Theory>
        <InlineData("JP", "cover", 1)>
        <InlineData("JP", "equipment", 1)>
        <InlineData("OS", "equipment", 1)>
        <InlineData("JP", "total", 1)>
        <InlineData("OS", "total", 1)>
        <InlineData("JP", "totalDetails", 1)>
        <InlineData("JP", "controllers", 1)>
        <InlineData("JP", "calculation", 2)>
        <InlineData("JP", "projectInfo", 1)>
        Public Sub AReportIsPreviewedOnItsPagesUnderItsTitle(edition As String, report As String, pages As Integer)
            Dim root As Root = If(edition = "JP", CType(New JapaneseRoot(), Root), New OverseasRoot())
            root.ActiveDocument.Properties.Disclaimer = "No warranty."
            Dim titles As New Dictionary(Of String, TextResourceKeys) From {
                {"cover", TextResourceKeys.印刷_表紙}, {"equipment", TextResourceKeys.印刷_機器一覧表},
                {"total", TextResourceKeys.印刷_冷媒配管系統図集計表}, {"controllers", TextResourceKeys.印刷_コントローラ施工計画書},
                {"calculation", TextResourceKeys.印刷_実能力計算表_新}, {"projectInfo", TextResourceKeys.印刷_プロジェクト情報}}
            Dim document As PrintDocumentBase
            Select Case report
                Case "cover" : document = New PrintCoverSheet(root)
                Case "equipment" : document = root.ObjectCreator.CreatePrintEquipmentList(root)
                Case "total" : document = root.ObjectCreator.CreatePrintTotalTable(root)
                Case "totalDetails" : document = New PrintTotalTableDetails(root)
                Case "controllers" : document = New PrintControllerTable(root)
                Case "calculation" : document = New PrintCalculationTable(root)
                Case Else : document = New PrintProjectInfoPage(root)
            End Select
            Dim controller As New PreviewPrintController()
            document.PrintDocument.PrintController = controller
            document.OutputMode = PrintDocumentBase.OutputModes.Preview

            document.Print()

            Dim previewed As PreviewPageInfo() = controller.GetPreviewPageInfo()
            Assert.Equal(pages, previewed.Length)
            If titles.ContainsKey(report) Then Assert.Equal(root.TextManager.GetText(titles(report)), document.ToString())
            Assert.NotEqual("", document.ToString())
            Assert.Equal(document.PrintDocument.DefaultPageSettings.Landscape, previewed(0).Image.Width > previewed(0).Image.Height)
        End Sub

        ''' <summary>
        ''' A unit placed by its division alone has no model yet: the overseas equipment list still
        ''' prints its system, with the model cells left blank.
        ''' </summary>
        <Fact>
        Public Sub AnEquipmentListPrintsUnitsPlacedWithoutAModel()
            Dim root As New OverseasRoot()
            Dim ts As TubingSystem = root.ActiveDocument.TubingSystems.ItemAt(0)
            ts.OutdoorUnits.ItemAt(0).Master = Nothing
            ts.IndoorUnits.ItemAt(0).Master = Nothing
            Dim document As PrintDocumentBase = root.ObjectCreator.CreatePrintEquipmentList(root)
            Dim controller As New PreviewPrintController()
            document.PrintDocument.PrintController = controller
            document.OutputMode = PrintDocumentBase.OutputModes.Preview

            document.Print()

            Assert.Single(controller.GetPreviewPageInfo())
        End Sub

        ''' <summary>
        ''' A total table previewed, then output again from the same instance as the print dialog
        ''' does after its preview, draws its lists again: they started past their last row.
        ''' </summary>
        <Theory>
        <InlineData("OS", "total")>
        <InlineData("JP", "totalDetails")>
        Public Sub ATotalTableOutputTwiceFromOneInstanceDrawsItsListsAgain(edition As String, report As String)
            Dim root As Root = If(edition = "JP", CType(New JapaneseRoot(), Root), New OverseasRoot())
            Dim document As PrintDocumentBase = If(report = "total", root.ObjectCreator.CreatePrintTotalTable(root), New PrintTotalTableDetails(root))
            Dim ink As Func(Of Bitmap, Integer) = Function(page) Enumerable.Range(0, page.Height \ 2).Sum(
                Function(y) Enumerable.Range(0, page.Width \ 2).Count(Function(x) page.GetPixel(x * 2, y * 2).GetBrightness() < 0.5F))

            Dim first As Integer = ink(WindowOutputTests.Preview(document))

            Assert.Equal(first, ink(WindowOutputTests.Preview(document)))
        End Sub

        ''' <summary>
        ''' A report printed on the printer (to its PostScript file, read back at the preview's 100
        ''' dpi by Ghostscript, which cups-pdf uses) ends where its preview ends: Mono's printer
        ''' graphics placed its text 100/72 further out than its lines, past the table's right edge.
        ''' </summary>
        <Fact>
        Public Sub APrintedReportKeepsItsTextInsideItsTable()
            Dim root As New OverseasRoot()
            Dim document As PrintDocumentBase = root.ObjectCreator.CreatePrintEquipmentList(root)
            Dim previewed As Bitmap = WindowOutputTests.Preview(document)
            Dim file As String = Path.GetTempFileName()
            document.PrintDocument.PrinterSettings.PrintToFile = True
            document.PrintDocument.PrinterSettings.PrintFileName = file
            document.PrintDocument.PrintController = New StandardPrintController()
            document.OutputMode = PrintDocumentBase.OutputModes.Print

            document.Print()

            Using gs As Diagnostics.Process = Diagnostics.Process.Start("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=pnggray -r100 -sOutputFile=" & file & ".png " & file)
                gs.WaitForExit()
            End Using
            Dim rightEdge As Func(Of Bitmap, Integer) = Function(page) Enumerable.Range(0, page.Width).Reverse().First(
                Function(x) Enumerable.Range(0, page.Height \ 2).Any(Function(y) page.GetPixel(x, y * 2).GetBrightness() < 0.5F))
            Using printed As New Bitmap(file & ".png")
                Assert.InRange(rightEdge(printed), rightEdge(previewed) - 3, rightEdge(previewed) + 3)
            End Using
        End Sub

        ''' <summary>
        ''' A system diagram of three systems, the first two UX 1600 units of two columns each, takes two
        ''' blocks in each of its tables: the height measured before a table is drawn, as the page
        ''' measures it, is the height drawn. The third system's rows (a third outdoor unit, a second
        ''' indoor model, a length check) stand only in the second block.
        ''' </summary>
        <Theory>
        <InlineData("SetTubingSize")>
        <InlineData("SetRefrigerantTubingLength")>
        <InlineData("SetJointType")>
        <InlineData("SetUnitList")>
        Public Sub ATableOfUx1600SystemsIsMeasuredAsHighAsItIsDrawn(table As String)
            Dim root As New JapaneseRoot()
            Dim systems As TubingSystems = root.ActiveDocument.TubingSystems
            Dim third As TubingSystem = systems.Add("A-3", DrawingModeKeys.系統図)
            third.OutdoorUnits.Add().Master = systems.ItemAt(0).OutdoorUnits.ItemAt(0).Master
            third.OutdoorUnits.ItemAt(0).MasterDivision = third.OutdoorUnits.ItemAt(0).Master.Division
            third.IndoorUnits.Add().Master = systems.ItemAt(0).IndoorUnits.ItemAt(0).Master
            third.IndoorUnits.ItemAt(0).MasterDivision = third.IndoorUnits.ItemAt(0).Master.Division
            For k As Integer = 1 To 2
                third.OutdoorUnits.Add().Master = third.OutdoorUnits.ItemAt(0).Master
            Next
            third.IndoorUnits.Add().Master = FixedDatas.IndoorUnits.Cast(Of FixedIndoorUnit)().First(
                Function(u) u IsNot third.IndoorUnits.ItemAt(0).Master AndAlso u.Division.OutdoorUnitDivisions.ContainsKey(third.OutdoorUnits.ItemAt(0).Master.DivisionKey))
            third.IndoorUnits.ItemAt(1).MasterDivision = third.IndoorUnits.ItemAt(1).Master.Division
            third.LengthCheckItems.Add(TubingLengthCheckItemKeys.総和長, New PpgGlobalModule.TubingLengthCheckItem(TubingLengthCheckItemKeys.総和長))
            Dim division As FixedOutdoorUnitDivision = third.OutdoorUnitDivision
            Dim groupKey As OutdoorUnitGroupKeys = division.GroupKey
            division.GroupKey = OutdoorUnitGroupKeys.PAC_UX4_設備用
            Try
                ' Each half of the two UX 1600 systems has one tube of a master; the third system has none.
                For Each ts As TubingSystem In {systems.ItemAt(0), systems.ItemAt(1)}
                    ts.SetOutdoorUnit = New FixedOutdoorUnit(Nothing, 1) With {.UnitSize = 1600, .Division = division}
                    For Each half As Tubes In {ts.Eq1600Tubes1, ts.Eq1600Tubes2}
                        half.Add(1)
                        half(1).BaseMaster = FixedDatas.Tubes.Cast(Of FixedTube)().First()
                        half(1).Length = 10
                    Next
                Next
                Dim item As SystemDiaglamPrintItem = root.ActiveDocument.SystemDiagramPrintItems.Add()
                For Each ts As TubingSystem In systems
                    item.Details.Add(New PrintItemDetail(ts, InputModeTypes.冷媒配管, New SdoPoint(0, 0)))
                Next
                Dim document As PrintSystemDiagram = CType(root.ObjectCreator.CreatePrintSystemDiagram(root, item), PrintSystemDiagram)
                Dim field As Func(Of String, Reflection.FieldInfo) = Function(name) GetType(PrintSystemDiagram).GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Using sheet As New Bitmap(820, 1200), g As Graphics = Graphics.FromImage(sheet)
                    ' The fonts' sizes and the info area set as the page handler sets them.
                    Dim m As SizeF = g.MeasureString("M", CType(field("_normalFont").GetValue(document), Font))
                    field("_normalFontWidth").SetValue(document, m.Width)
                    field("_normalFontHeight").SetValue(document, m.Height * 1.2F)
                    field("_normalFontMarginTop").SetValue(document, m.Height * 0.15F)
                    field("_infoArea").SetValue(document, New RectangleF(0, 0, 800, 1180))
                    Dim bounds As New Rectangle(0, 0, 820, 1200)
                    Dim e As New PrintPageEventArgs(g, bounds, bounds, New PageSettings())

                    Dim method As Reflection.MethodInfo = GetType(PrintSystemDiagram).GetMethod(table, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

                    Dim measured As Single = CSng(method.Invoke(document, {e, True}))

                    Assert.Equal(measured, CSng(method.Invoke(document, {e, False})))
                End Using
            Finally
                division.GroupKey = groupKey
            End Try
        End Sub

        ''' <summary>
        ''' The calculation table of GHP systems (the shipped masters hold PAC divisions only, so the
        ''' division is made GHP): nine indoor units of the first system and the second system fill two
        ''' pages, each page's rows running down to its print area's bottom, not to its height, which
        ''' is the bottom less the top margin and broke the rows a unit early.
        ''' </summary>
        <Fact>
        Public Sub AGhpCalculationTableFillsItsPagesDownToTheBottomOfThePrintArea()
            Dim root As New JapaneseRoot()
            Dim ts As TubingSystem = root.ActiveDocument.TubingSystems.ItemAt(0)
            Dim ou As OutdoorUnit = ts.OutdoorUnits.ItemAt(0)
            ou.Master.Division.Type = PpgGlobalModule.EnergyTypes.GHP
            For k As Integer = 2 To 9
                Dim tb As Tube = ts.Tubes.Add()
                tb.Length = 5
                ou.OutItems.Add(tb)
                tb.InItems.Add(ou)
                Dim iu As IndoorUnit = ts.IndoorUnits.Add()
                iu.Master = ts.IndoorUnits.ItemAt(0).Master
                iu.MasterDivision = iu.Master.Division
                tb.OutItems.Add(iu)
                iu.InItems.Add(tb)
            Next
            Dim document As New PrintCalculationTable(root)
            Dim controller As New PreviewPrintController()
            document.PrintDocument.PrintController = controller
            document.OutputMode = PrintDocumentBase.OutputModes.Preview

            document.Print()

            Assert.Equal(2, controller.GetPreviewPageInfo().Length)
        End Sub

    End Class

    Public Class TextExportTests

        ''' <summary>Each text export writes its CSV file, which reads back with the project's systems and units.</summary>
        <Theory>
        <InlineData("systems", "A-2")>
        <InlineData("outdoor", "AX-224M")>
        <InlineData("indoor", "A-2")>
        <InlineData("total", "A-2")>
        <InlineData("totalDetails", "50Hz")>
        <InlineData("capacity", "[01] A-1")>
        Public Sub AnExportedFileReadsBackWithTheProject(export As String, expected As String)
            Dim root As New JapaneseRoot()
            Dim fileName As String = Path.Combine(root.Folder, export & ".csv")
            Dim exporter As TextExportObjectBase
            Select Case export
                Case "systems" : exporter = New TextExportTubingSystems(root, fileName)
                Case "outdoor" : exporter = New TextExportOutdoorUnits(root, fileName)
                Case "indoor" : exporter = New TextExportIndoorUnits(root, fileName)
                Case "total" : exporter = root.ObjectCreator.CreateTextExportTotalTable(root, fileName)
                Case "totalDetails" : exporter = root.ObjectCreator.CreateTextExportTotalTabledetails(root, fileName)
                Case Else : exporter = New TextExportActualCapacity(root, fileName)
            End Select

            Assert.True(exporter.Export())

            Dim fields As New List(Of String)
            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(fileName)
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                Do Until parser.EndOfData
                    fields.AddRange(parser.ReadFields())
                Loop
            End Using
            Assert.Contains(expected, fields.Select(Function(f) f.Trim()))
        End Sub

    End Class

    Public Class ExcelOutputTests

        ''' <summary>
        ''' The equipment list fills the template's by-system and summary sheets from their "#1"
        ''' rows: each system's units, then the units of all systems counted together.
        ''' </summary>
        <Fact>
        Public Sub TheEquipmentListFillsTheTemplateBySystemAndInTotal()
            Dim root As New JapaneseRoot()
            Dim fileName As String = Path.Combine(root.Folder, "list.xlsx")
            File.Copy(root.RootRunArgs.EquipmentListTemplatePath, fileName)

            Dim output As New ExcelOutput(root)
            output.OutputExcel(fileName)

            Using book As New C1.C1Excel.C1XLBook()
                book.Load(fileName)
                Dim bySystem As C1.C1Excel.XLSheet = book.Sheets(root.TextManager.GetText(TextResourceKeys.印刷_機器表エクセル出力, 23))
                Dim total As C1.C1Excel.XLSheet = book.Sheets(root.TextManager.GetText(TextResourceKeys.印刷_機器表エクセル出力, 24))
                Dim firstRow As Integer = Enumerable.Range(0, 10).First(Function(r) bySystem(r, 1).Text = "AX-224M")
                Assert.Equal({"A-1", "AX-224M"}, {bySystem(firstRow, 0).Text, bySystem(firstRow, 1).Text})
                Assert.Equal(1, CInt(bySystem(firstRow, 3).Value))
                Assert.Equal("AX-224M", total(firstRow, 1).Text)
                Assert.Equal(2, CInt(total(firstRow, 3).Value))
            End Using
        End Sub

    End Class

    Public Class PrintedDiagramTests

        ''' <summary>
        ''' A printed system diagram is drawn on a translated page: a unit picture must land where
        ''' the translation puts its world point (Mono's GDI+ drew pictures without it).
        ''' </summary>
        <Fact>
        Public Sub APictureIsDrawnThroughThePagesTranslation()
            Dim page As New SdoPage(New SdoRoot())
            Dim picture As New Bitmap(10, 10)
            Using g As Graphics = Graphics.FromImage(picture)
                g.Clear(Color.Red)
            End Using
            Dim shape As SdoImageShape = CType(page.Shapes.Add(SdoShapeTypes.イメージ, -1, -1), SdoImageShape)
            shape.Image = picture
            shape.Width = 10
            shape.Height = 10
            shape.Pin = New SdoPoint(5, 5)
            shape.Refresh()

            Using sheet As New Bitmap(200, 200), g As Graphics = Graphics.FromImage(sheet)
                g.Clear(Color.White)
                g.PageUnit = GraphicsUnit.Pixel
                Dim device As New SdoDevice(New SdoDeviceSurface(g, New SizeF(100, 100)), False)
                device.ViewWorldSize = New SdoSize(100, 100)
                device.ViewWorldLeftTop = New SdoPoint(0, 100)
                g.TranslateTransform(50, 50)
                page.Shapes.Draw(New SdoShapeDrawArgs(device))

                Assert.Equal(Color.Red.ToArgb(), sheet.GetPixel(57, 142).ToArgb())
                Assert.Equal(Color.White.ToArgb(), sheet.GetPixel(7, 92).ToArgb())
            End Using
        End Sub

    End Class

    Public Class DxfExportTests

        ''' <summary>
        ''' A plan unit drawn from its DxfData file is appended to the DXF template and saved; the
        ''' file reads back with the template's and the page's layers and the unit's entities.
        ''' </summary>
        <Fact>
        Public Sub AUnitFromItsDxfDataIsExportedAndReadBack()
            Dim root As New JapaneseRoot()
            Dim template As String = Path.Combine(MasterDataTests.ShippedData.RepositoryFolder(), "003_Lorvolin", "src", "Data", "MasterData", "ACLT2000.dxf")
            Dim fileName As String = Path.Combine(root.Folder, "unit.dxf")
            Using manager As New UnitDxfManager(root.RootRunArgs.CADDataTopFolder)
                Dim unit As SdoShape = manager.CreateUnitShape("ou_multi_*", UnitDxfManager.DataOrientationTypes.平面図)
                Dim stream As New DirectDXFStream()
                stream.LoadFile(template)

                Call New DirectDXFforPage().Append(unit.OwnerCollection.Page, stream, fileName)
                Assert.True(stream.SaveFile(fileName))
                stream.Dispose()
            End Using

            Dim readBack As New DirectDXFStream()
            Assert.True(readBack.LoadFile(fileName))
            Dim names As List(Of String) = readBack.Items.GetItemListOfName("LAYER").Select(Function(item) item.Values.GetData(2)).ToList()
            Assert.Contains("DETAIL", names)
            Assert.NotEmpty(readBack.Items.GetItemListOfName("LINE"))
            readBack.Dispose()
        End Sub

    End Class

End Namespace

Namespace OutputTests

    ''' <summary>
    ''' Output jobs of the Japanese edition that run from its main window: the central-controller
    ''' diagram, the print-item editor and the DXF export's scale.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class WindowOutputTests

        Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic

        <Fact>
        Public Sub AControllerTreeFromTheManagerIsPrintedAndExportedAsItsDiagram()
            Dim printed As Bitmap = Nothing
            Dim texts As New List(Of String)
            Run(Sub(s, folder)
                    ' An intelligent controller dropped into the manager's tree, the system onto its first link, then OK.
                    Using manager As New DialogObjects.CentralizedControlEquipmentDialog(s.Root, s.Root.ActiveDocument)
                        manager.Show()
                        Dim tree As Func(Of String, TreeView) = Function(name) CType(manager.Controls.Find(name, True)(0), TreeView)
                        Drop(tree("classC1TreeView").Nodes(0), tree("instanceC1TreeView"), Nothing)
                        Drop(tree("systemC1TreeView").Nodes(0), tree("instanceC1TreeView"), tree("instanceC1TreeView").Nodes(0).Nodes(0))
                        CType(manager.Controls.Find("_okButton", True)(0), Button).PerformClick()
                    End Using
                    ' The print dialog lists the top controller; its diagram is previewed as the dialog does.
                    Using dialog As New DialogObjects.printDialog(s.Root)
                        dialog.Show()
                        Dim items As TreeView = CType(dialog.Controls.Find("printItemTreeView", True)(0), TreeView)
                        Dim node As TreeNode = items.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).Single(Function(n) TypeOf n.Tag Is CentralizedControllerNode)
                        printed = Preview(New PrintCentralizedControlEquipmentDialog(s.Root, CType(node.Tag, CentralizedControllerNode)))
                    End Using
                    texts = ExportTexts(Export(s, folder, "CentralyzedControlModeRadioButton", 1))
                End Sub)

            ' Below the title the diagram's boxes and lines are drawn.
            Dim dark As Integer = 0
            For y As Integer = 90 To printed.Height - 60 Step 2
                For x As Integer = 0 To printed.Width - 1 Step 2
                    If printed.GetPixel(x, y).GetBrightness() < 0.5F Then dark += 1
                Next
            Next
            Assert.True(dark > 50, dark.ToString())
            Assert.Contains("CC-IC10", texts)
            Assert.Contains("Link1", texts)
        End Sub

        <Fact>
        Public Sub ASystemMovedInThePrintItemEditorMovesOnItsPrintedPage()
            Dim detail As PrintItemDetail = Nothing
            Dim pages As New List(Of Bitmap)
            Run(Sub(s, folder)
                    ' The print dialog makes one print item a system and mode; its editor shows them on its page.
                    Using dialog As New DialogObjects.printDialog(s.Root), editor As New DialogObjects.printItemEditDialog(s.Root)
                        Dim item As SystemDiaglamPrintItem = s.Root.ActiveDocument.SystemDiagramPrintItems.ItemAt(0)
                        pages.Add(Preview(s.Root.ObjectCreator.CreatePrintSystemDiagram(s.Root, item)))
                        editor.Show()
                        Dim page As SdoPage = CType(GetType(DialogObjects.printItemEditDialog).GetProperty("_sdoPage", Flags).GetValue(editor), SdoPage)
                        Dim group As SdoShape = page.Shapes.Cast(Of SdoShape)().Single(Function(shape) TypeOf shape.Tag Is PrintItemDetail)
                        detail = CType(group.Tag, PrintItemDetail)
                        ' The outdoor unit is dragged four blocks right and down, as the mouse does it.
                        Dim unit As SdoShape = group.ChildShapeKeys.Cast(Of Integer)().Select(Function(k) page.Shapes(k)).First(Function(shape) shape.ShapeType = SdoShapeTypes.イメージ)
                        Dim from As Drawing.Point = page.ScreenDevice.GetDevicePoint(unit.Pin)
                        Dim [to] As Drawing.Point = page.ScreenDevice.GetDevicePoint(New SdoPoint(unit.Pin.X + 800, unit.Pin.Y - 800))
                        page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.None, 0, from.X, from.Y, 0))
                        page._windowPictureBox_MouseDown(Nothing, New MouseEventArgs(MouseButtons.Left, 1, from.X, from.Y, 0))
                        page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.Left, 0, [to].X, [to].Y, 0))
                        page._windowPictureBox_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 1, [to].X, [to].Y, 0))
                        pages.Add(Preview(s.Root.ObjectCreator.CreatePrintSystemDiagram(s.Root, item)))
                    End Using
                End Sub)

            ' The detail keeps the block it was dropped on (measured from the page's top), and the printed diagram moves with it.
            Assert.Equal(800.0, detail.Point.X)
            Assert.Equal(800.0, detail.Point.Y)
            Assert.True(DarkCentre(pages(1)).X > DarkCentre(pages(0)).X)
            Assert.True(DarkCentre(pages(1)).Y > DarkCentre(pages(0)).Y)
        End Sub

        <Fact>
        Public Sub ASchematicDxfIsScaledByTheScaleSettingAndLeavesOutTheGrid()
            Dim extents As New List(Of Double)
            Run(Sub(s, folder)
                    For Each scale As Integer In {1, 3}
                        Dim file As String = Export(s, Path.Combine(folder, scale.ToString()), "SchematicModeRadioButton", scale)
                        Dim stream As New DirectDXFStream()
                        stream.LoadFile(file)
                        extents.Add(stream.Items.GetItemListOfName("VERTEX").Max(Function(item) CDbl(item.Values.GetData(10))))
                        ' The diagram's layers are written, the screen's grid is not.
                        Dim layers As List(Of String) = stream.Items.GetItemListOfName("LAYER").Select(Function(item) CStr(item.Values.GetData(2))).ToList()
                        Assert.Contains("REFRIGERANTTUBING", layers)
                        Assert.DoesNotContain("GRID", layers)
                        stream.Dispose()
                    Next
                End Sub)

            Assert.Equal(extents(0) * 3, extents(1), 3)
        End Sub

        ''' <summary>
        ''' Runs a job on a new Japanese project of one outdoor unit piped to two indoor units, with
        ''' the DXF export's picture data next to the program, as the edition ships it.
        ''' </summary>
        Private Shared Sub Run(ByVal job As Action(Of DrawingJobsTests.JapaneseSession, String))
            Dim folder As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N"))
            Dim exportDatas As String = Path.Combine(Application.StartupPath, "ExportDatas")
            FileIO.FileSystem.CopyDirectory(Path.Combine(MasterDataTests.ShippedData.RepositoryFolder(), "003_Lorvolin", "src", "Data", "ExportDatas"), exportDatas, True)
            Try
                DrawingJobsTests.JapaneseSession.Run(Sub(s)
                                                         s.PlaceSystem(2)
                                                         s.Menu("toolAutoTubingMenuItem")
                                                         job(s, folder)
                                                     End Sub)
            Finally
                MasterDataTests.ShippedData.Remove({exportDatas, folder})
            End Try
        End Sub

        ''' <summary>The DXF export dialog's first item of a mode, exported at a scale; returns the file written.</summary>
        Private Shared Function Export(ByVal s As DrawingJobsTests.JapaneseSession, ByVal folder As String, ByVal mode As String, ByVal scale As Integer) As String
            Directory.CreateDirectory(folder)
            Using dialog As New DialogObjects.DXFExportDialog(s.Root)
                CType(dialog.Controls.Find(mode, True)(0), RadioButton).Checked = True
                Dim node As TreeNode = CType(dialog.Controls.Find("exportItemTreeView", True)(0), TreeView).Nodes(0)
                If node.Nodes.Count > 0 Then node = node.Nodes(0)
                node.Checked = True
                dialog.Controls.Find("exportFolderTextBox", True)(0).Text = folder
                CType(dialog.Controls.Find("scaleUpDown", True)(0), NumericUpDown).Value = scale
                Assert.True(CBool(GetType(DialogObjects.DXFExportDialog).GetMethod("PerformDXFExport", Flags).Invoke(dialog, Nothing)))
            End Using
            Return Directory.GetFiles(folder, "*.dxf").Single()
        End Function

        Private Shared Function ExportTexts(ByVal file As String) As List(Of String)
            Dim stream As New DirectDXFStream()
            Assert.True(stream.LoadFile(file))
            Dim texts As List(Of String) = stream.Items.GetItemListOfName("TEXT").Select(Function(item) CStr(item.Values.GetData(1))).ToList()
            stream.Dispose()
            Return texts
        End Function

        Friend Shared Function Preview(ByVal document As PrintDocumentBase) As Bitmap
            Dim controller As New PreviewPrintController()
            document.PrintDocument.PrintController = controller
            document.OutputMode = PrintDocumentBase.OutputModes.Preview
            document.Print()
            Return CType(controller.GetPreviewPageInfo()(0).Image, Bitmap)
        End Function

        ''' <summary>The centre of the dark pixels in the left half of a page, where a system diagram is drawn.</summary>
        Private Shared Function DarkCentre(ByVal page As Bitmap) As PointF
            Dim xs As New List(Of Integer), ys As New List(Of Integer)
            For y As Integer = 0 To page.Height - 1 Step 2
                For x As Integer = 0 To page.Width \ 2 Step 2
                    If page.GetPixel(x, y).GetBrightness() < 0.5F Then xs.Add(x) : ys.Add(y)
                Next
            Next
            Return New PointF(CSng(xs.Average()), CSng(ys.Average()))
        End Function

        ''' <summary>
        ''' Drops a node of one of the manager's trees on its instance tree, on a node of it or below
        ''' its nodes: the tree must take it as it is dragged over, then it is dropped.
        ''' </summary>
        Friend Shared Sub Drop(ByVal node As TreeNode, ByVal tree As TreeView, ByVal target As TreeNode)
            Dim at As Drawing.Point = tree.PointToScreen(If(target Is Nothing, New Drawing.Point(5, tree.ClientSize.Height - 5), New Drawing.Point(target.Bounds.X + 2, target.Bounds.Y + 2)))
            Dim args As New DragEventArgs(New DataObject(node.Tag), 0, at.X, at.Y, DragDropEffects.All, DragDropEffects.None)
            GetType(Control).GetMethod("OnDragOver", Flags).Invoke(tree, {args})
            Assert.Equal(DragDropEffects.Move, args.Effect)
            GetType(Control).GetMethod("OnDragDrop", Flags).Invoke(tree, {args})
        End Sub

    End Class

End Namespace
