Imports System.Drawing.Printing
Imports Lorvolin
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.TextExportObjects

Namespace CoreBaseClassesTests

    ''' <summary>
    ''' A Root put together as Root.Run does, without the main window: a text master holding only
    ''' the print font rows, settings in a scratch folder and one active document.
    ''' </summary>
    Friend Class CoreTestRoot
        Inherits Root

        ''' <summary>
        ''' Each instance gets its own folder under the temp path, named with a GUID in "N" form (32
        ''' hex digits, no hyphens), so the text master and the settings of one test root never meet
        ''' another's.
        ''' </summary>
        Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N"))

        Public Sub New()
            ' The mode passed here, 国内, is the same one given to AppConfig below, so the base
            ' class and the settings agree on the edition.
            MyBase.New(New String() {}, ApplicationModeKeys.国内)
            Directory.CreateDirectory(Folder)
            Dim textMaster As String = Path.Combine(Folder, "PPGDSTextMaster.txt")
            ' The header row has three tab-separated columns; each data row repeats its value in
            ' the JP and EN columns, so either language column gives the same font and sizes.
            Dim rows As New List(Of String) From {"[ID]" & vbTab & "JP" & vbTab & "EN"}
            For Each row As KeyValuePair(Of TextResourceKeys, String) In New Dictionary(Of TextResourceKeys, String) From {
                    {TextResourceKeys.DefaultPrintFont, "DejaVu Sans"}, {TextResourceKeys.DefaultPrintFontSize, "9"}, {TextResourceKeys.DefaultPrintTitleFontSize, "14"}}
                ' The key is written as its integer value. For example, the title size row is the
                ' integer of DefaultPrintTitleFontSize, then 14, then 14.
                rows.Add(CInt(row.Key).ToString() & vbTab & row.Value & vbTab & row.Value)
            Next
            File.WriteAllLines(textMaster, rows, System.Text.Encoding.GetEncoding("Shift_JIS"))

            ' The CAD data folder and the master database path both point at the scratch folder.
            _rootRunArgs = New RootRunArgs() With {.CADDataTopFolder = Folder, .MasterDataBasePath = Folder}
            _objectCreator = New ObjectCreator(Me)
            ' The run args must exist before the creator is stored in them, and the creator is
            ' made before the managers that follow.
            _rootRunArgs.ObjectCreator = _objectCreator
            ' TextManager is handed the file written above, so the file must be written before
            ' this line runs.
            _textManager = New TextManager(Me, textMaster)
            _appConfig = New AppConfig(Folder, ApplicationModeKeys.国内)
            _documents = New Documents(Me)
            ' The shipped data of the 003_Lorvolin set is loaded into this root, after the text
            ' manager, the settings and the documents exist.
            MasterDataTests.ShippedData.Load(Me, "003_Lorvolin")
            ' The document made active here is the one that AddSystem adds its systems to.
            _documents.ActiveItem = New Document(_documents, 1, Nothing)
        End Sub

        ''' <summary>
        ''' A schematic system: one outdoor unit (piping limit 100 m, 10 kW) piped through one tube
        ''' of the given length to one indoor unit of 10 kW.
        ''' </summary>
        Public Function AddSystem(ByVal name As String, ByVal tubeLength As Double) As TubingSystem
            Dim ts As TubingSystem = ActiveDocument.TubingSystems.Add(name, DrawingModeKeys.系統図)
            Dim ou As OutdoorUnit = ts.OutdoorUnits.Add()
            ' The masters are built in memory rather than taken from shipped data. Indoor 10 kW
            ' against outdoor 10 kW is a 100 % ratio, inside the 50 to 130 range, so only the tube
            ' length decides whether the length error is listed.
            ou.Master = New FixedOutdoorUnit(Nothing, 1) With {.MaxOutdoorUnits = 1, .MaxIndoorUnits = 8, .MaxTubeLength = 100,
                                                              .MinCapacityRatio = 50, .MaxCapacityRatio = 130, .Cool50Hz = 10D, .Cool60Hz = 10D}
            ou.MasterDivision = New FixedOutdoorUnitDivision(Nothing, 1)
            Dim iu As IndoorUnit = ts.IndoorUnits.Add()
            iu.Master = New FixedIndoorUnit(Nothing, 1) With {.Cool50Hz = 10D, .Cool60Hz = 10D}
            iu.MasterDivision = New FixedIndoorUnitDivision(Nothing, 1)
            Dim tb As Tube = ts.Tubes.Add()
            tb.Length = tubeLength
            ' Each link is entered on both sides (the outdoor unit's OutItems and the tube's
            ' InItems, then the tube's OutItems and the indoor unit's InItems), so the system can
            ' be walked downstream or upstream.
            ou.OutItems.Add(tb)
            tb.InItems.Add(ou)
            tb.OutItems.Add(iu)
            iu.InItems.Add(tb)
            Return ts
        End Function
    End Class

    Public Class TubingSystemErrorCheckTests

        <Fact>
        Public Sub OverLongPipingToAnIndoorUnitIsReportedAndACorrectSystemHasNoErrors()
            Dim root As New CoreTestRoot()
            Dim tooLong As TubingSystem = root.AddSystem("A-1", 120)
            Dim correct As TubingSystem = root.AddSystem("A-2", 30)

            ' 120 m is over the outdoor unit's MaxTubeLength of 100, while 30 m is within it.
            tooLong.ErrorCheck(ErrorCheckRangeKeys.All)
            correct.ErrorCheck(ErrorCheckRangeKeys.All)

            Assert.IsType(Of TubingSystemErrorCheck)(tooLong.ErrorCheckClass)
            ' This only requires a 最大配管長 item to be among those listed; other items may sit beside
            ' it.
            Assert.Contains(tooLong.ErrorLists.Cast(Of ErrorListItem)(), Function(item) item.ErrorTypeKey = ErrorListTypeKeys.最大配管長)
            ' The correct system, with the same masters and a 30 m tube, must list nothing at all.
            Assert.Empty(correct.ErrorLists.Cast(Of ErrorListItem)())
        End Sub

    End Class

    Public Class TextExportTests

        <Fact>
        Public Sub ASystemIsWrittenToTheCsvFileAndReadBack()
            Dim root As New CoreTestRoot()
            ' The comma in the name makes the export quote that field.
            root.AddSystem("A-1, east", 30)
            Dim fileName As String = Path.Combine(root.Folder, "systems.csv")

            Assert.True(New TextExportTubingSystems(root, fileName).Export())

            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(fileName)
                parser.SetDelimiters(",")
                ' With quoted fields enabled, "A-1, east" is read back as one field rather than
                ' two.
                parser.HasFieldsEnclosedInQuotes = True
                ' The first record is a header row of five fields.
                Assert.Equal(5, parser.ReadFields().Length)
                Assert.Equal({"[01]", "A-1, east", "1", "1", "100"}, parser.ReadFields())
                ' One system gives exactly one data row after the header.
                Assert.True(parser.EndOfData)
            End Using
        End Sub

    End Class

    Public Class PrintDocumentBaseTests

        <Fact>
        Public Sub TheReportedPageCountIsTheNumberOfPagesDrawn()
            Dim root As New CoreTestRoot()
            ' A hundred systems are enough that the equipment list runs past one page, which the
            ' assertion below requires.
            For i As Integer = 1 To 100
                root.AddSystem("A-" & i.ToString(), 10)
            Next
            Dim report As PrintObjects.PrintDocumentBase = root.ObjectCreator.CreatePrintEquipmentList(root)
            Dim reported As New List(Of Integer)
            ' Every page count the report raises is recorded, so the test can check both how many
            ' times it was raised and the value.
            AddHandler report.RefreshPageCount, Sub(count) reported.Add(count)
            Dim controller As New PreviewPrintController()
            ' A PreviewPrintController keeps the drawn pages in memory, and GetPreviewPageInfo
            ' returns them after printing.
            report.PrintDocument.PrintController = controller
            report.OutputMode = PrintObjects.PrintDocumentBase.OutputModes.Preview

            report.Print()

            Dim pages As PreviewPageInfo() = controller.GetPreviewPageInfo()
            Assert.True(pages.Length > 1)
            ' The count must be raised exactly once, and it must equal the number of pages
            ' actually drawn.
            Assert.Equal({pages.Length}, reported.ToArray())
        End Sub

    End Class

End Namespace
