Imports System.Drawing.Printing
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
