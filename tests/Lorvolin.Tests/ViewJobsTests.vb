Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports CoreBaseClassesTests

Namespace ViewJobsTests

    ''' <summary>The core test root with the program's main window, which pages and dialogs reach through the root.</summary>
    Friend Class WindowTestRoot
        Inherits CoreTestRoot

        Public Sub New()
            ' The main window reads its texts, some of them numbers, from the shipped text master.
            Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until Directory.Exists(Path.Combine(folder, "004_Lorvolin"))
                folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            _textManager = New TextManager(Me, Path.Combine(folder, "003_Lorvolin", "src", "Data", "MasterData", "PPGDSTextMaster.txt"))
            _commands = New Commands(Me)
            _temporaryFiles = New Utilitys.TemporaryFiles
            _dialogs = New Dialogs(Me)
            _mainWindow = New MainWindow(Me, "")
            DrawingJobsTests.StopTimers(_mainWindow)
        End Sub
    End Class

    Public Class ZoomTests

        <Fact>
        Public Sub ZoomInEnlargesThePageAndZoomAllFitsThePaperInTheView()
            Dim root As New CoreTestRoot()
            Using panel As New Panel With {.Size = New Size(800, 600)}
                Dim page As New SdoPage(BackgroundImportDialogEx.CreateSdoRoot(root.ActiveDocument))
                page.OwnerContainer = panel
                TubingSystem.InitializeSdoPage(page)
                Dim before As Double = page.Zoom

                Dim zoomIn As New ZoomInCommand(root, page, Nothing)
                Assert.True(zoomIn.Enabled)
                zoomIn.Click()
                Assert.Equal(before * 1.6, page.Zoom, 6)

                Call New ZoomAllCommand(root, page, Nothing).Click()
                Dim view As SdoDevice = page.ScreenDevice
                Dim paper As SdoSize = page.PaperWorldSize
                ' The whole paper is in view (to a screen pixel), and it fills the view in at least one direction.
                Dim px As Double = view.ViewWorldWidth / view.ViewDeviceWidth
                Assert.True(view.ViewWorldLeft <= px AndAlso view.ViewWorldLeft + view.ViewWorldWidth >= paper.Width - px)
                Assert.True(view.ViewWorldTop >= paper.Height - px AndAlso view.ViewWorldTop - view.ViewWorldHeight <= px)
                Assert.True(paper.Width / view.ViewWorldWidth > 0.9 OrElse paper.Height / view.ViewWorldHeight > 0.9)
                Assert.Equal(view.ViewDeviceWidth * 100 / view.ViewWorldWidth, page.Zoom, 6)
            End Using
        End Sub

    End Class

    Public Class FloorBackgroundTests

        <Fact>
        Public Sub AnImageImportedIntoAFloorIsSavedWithTheProjectAndOpenedAgain()
            Dim root As New WindowTestRoot()
            Dim imageFile As String = Path.Combine(root.Folder, "floor.png")
            Using bmp As New Bitmap(120, 80)
                bmp.SetResolution(96, 96)
                bmp.Save(imageFile, Imaging.ImageFormat.Png)
            End Using
            Dim document As Document = root.ActiveDocument
            Dim floor As Floor = document.Floors.Add(1)
            floor.FloorName = "1F"

            ' What the background dialog's image button and its save-and-close button run.
            Using dialog As New BackgroundImportDialogEx("", floor.Page, root, document)
                dialog.Show()
                Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                Dim dialogType As Type = GetType(BackgroundImportDialogEx)
                Assert.True(CBool(dialogType.GetMethod("UpdateBackgroundFile", flags).Invoke(dialog, {imageFile})))
                CType(dialogType.GetProperty("_sdoActivePage", flags).GetValue(dialog), SdoPage).Saved = False
                dialogType.GetMethod("UpdatePage", flags).Invoke(dialog, Nothing)
            End Using
            Dim saved As SdoImageShape = BackgroundOf(floor.Page)
            Assert.NotNull(saved)

            document.FilePath = Path.Combine(root.Folder, "plan" & root.RootRunArgs.DefaultFileExtension)
            Assert.True(document.Save())
            Dim reopened As Document = root.Documents.Open(document.FilePath)

            Dim image As SdoImageShape = BackgroundOf(reopened.Floors.Item(1).Page)
            Assert.NotNull(image)
            Assert.Equal(saved.Width, image.Width, 3)
            Assert.Equal(saved.Height, image.Height, 3)
        End Sub

        ''' <summary>
        ''' Undo after the dialog writes a CAD drawing to a floor takes it away again, and undo after
        ''' a second write-back of the same drawing brings back the first.
        ''' </summary>
        <Fact>
        Public Sub UndoOnAFloorTakesAWrittenCadDrawingAwayAgain()
            Dim root As New WindowTestRoot()
            Dim document As Document = root.ActiveDocument
            Dim floor As Floor = document.Floors.Add(1)
            Dim cad As Integer = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD
            Dim writeBack As Action(Of Boolean) =
                Sub(addLine)
                    Using dialog As New BackgroundImportDialogEx("", floor.Page, root, document)
                        dialog.Show()
                        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                        Dim page As SdoPage = CType(GetType(BackgroundImportDialogEx).GetProperty("_sdoActivePage", flags).GetValue(dialog), SdoPage)
                        ' What a CAD file leaves on the working page: a drawing on the CAD capture layer.
                        If Not page.Layers.Contains(cad) Then page.Layers.Add(cad, cad.ToString())
                        If addLine Then page.Shapes.AddLine(0, 0, 1000, 0, cad)
                        page.Saved = False
                        GetType(BackgroundImportDialogEx).GetMethod("UpdatePage", flags).Invoke(dialog, Nothing)
                    End Using
                End Sub
            Dim drawn As Func(Of Integer) = Function() floor.Page.Shapes.Cast(Of SdoShape)().Count(Function(shape) shape.LayerKey = cad)

            writeBack(True)
            Dim first As Integer = drawn()
            writeBack(False)
            floor.Page.Undo()
            Dim afterSecondUndo As Integer = drawn()
            floor.Page.Undo()

            Assert.NotEqual(0, first)
            Assert.Equal({first, 0}, {afterSecondUndo, drawn()})
        End Sub

        Friend Shared Function BackgroundOf(ByVal page As SdoPage) As SdoImageShape
            For Each shape As SdoShape In page.Shapes
                If shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture AndAlso TypeOf shape Is SdoImageShape Then Return CType(shape, SdoImageShape)
            Next
            Return Nothing
        End Function

    End Class

    Public Class OptionTests

        <Fact>
        Public Sub AnOptionSetInTheDialogsSettingsIsWrittenToProgramConfigAndReadBack()
            Dim root As New CoreTestRoot()
            ' The options dialog's OK copies its fields into these AppConfig settings.
            root.AppConfig.CompanyName = "View Jobs Co."
            root.AppConfig.DefaultFrequency = FrequencyKeys.Hz60
            root.AppConfig.Dispose()

            Assert.Contains("View Jobs Co.", File.ReadAllText(Path.Combine(root.Folder, "Program.config")))
            Dim reread As New AppConfig(root.Folder, Root.ApplicationModeKeys.国内)
            Assert.Equal("View Jobs Co.", reread.CompanyName)
            Assert.Equal(FrequencyKeys.Hz60, reread.DefaultFrequency)
        End Sub

    End Class

    ''' <summary>View and option jobs of the Japanese edition, run from its main window.</summary>
    <Collection("FixedDatas")>
    Public Class WindowViewTests

        <Fact>
        Public Sub ATubesLengthShowsInItsLabelOnlyWhileTheTotalLengthIsShown()
            Dim labels As New List(Of Boolean)
            DrawingJobsTests.JapaneseSession.Run(
                Sub(s)
                    s.PlaceSystem(1)
                    s.Menu("toolAutoTubingMenuItem")
                    s.System.Tubes.ItemAt(0).Length = 12
                    For Each item As String In {"viewShowTotalLengthMenuItem1", "viewHideLengthMenuItem"}
                        s.Menu(item)
                        labels.Add(s.Page.Shapes.OfType(Of SdoTextShape)().Any(Function(shape) shape.Text.Contains("[12.0]")))
                    Next
                End Sub)

            Assert.Equal({True, False}, labels)
        End Sub

        <Fact>
        Public Sub ACommentDraggedInThePositionSettingsIsWrittenAsItsOffset()
            Dim offsets As New List(Of SdoPoint)
            DrawingJobsTests.JapaneseSession.Run(
                Sub(s)
                    offsets.Add(s.Root.AppConfig(AppConfig.TextOffsetKeys.OutdoorUnit_Comment))
                    Using dialog As New CommentSettingsDialog(s.Root)
                        dialog.Show()
                        Dim page As SdoPage = CType(GetType(CommentSettingsDialog).GetProperty("_sdoPage", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(dialog), SdoPage)
                        Dim comment As SdoShape = page.Shapes.Cast(Of SdoShape)().Single(Function(shape) AppConfig.TextOffsetKeys.OutdoorUnit_Comment.Equals(shape.Tag))
                        ' The comment is dragged 60 units left and 100 down, as the mouse does it, then OK.
                        Drag(page, comment.Pin, New SdoPoint(comment.Pin.X - 60, comment.Pin.Y - 100))
                        CType(dialog.Controls.Find("okButton", True)(0), Button).PerformClick()
                    End Using
                    offsets.Add(s.Root.AppConfig(AppConfig.TextOffsetKeys.OutdoorUnit_Comment))
                End Sub)

            ' The offset from the unit moves with the drag, to the nearest 10 units it snaps to.
            Assert.InRange(offsets(1).X, offsets(0).X - 70, offsets(0).X - 50)
            Assert.InRange(offsets(1).Y, offsets(0).Y - 110, offsets(0).Y - 90)
        End Sub

        ''' <summary>
        ''' The adjustment of a floor's imported picture: Start Adjustment lays the measure bar of the shipped
        ''' stencil data on the page; its ends are dragged onto the picture's edges, the real width of 20 m is
        ''' entered, OK scales the picture by it, and Save and Close hands the picture to the floor.
        ''' </summary>
        <Fact>
        Public Sub APictureMeasuredByTheBarAcrossItIsScaledToTheRealWidthEntered()
            Dim widths As New List(Of Double)
            Dim imageFile As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N") & ".png")
            Using bmp As New Bitmap(400, 300)
                bmp.Save(imageFile, Imaging.ImageFormat.Png)
            End Using
            ' A message over the dialog (the adjustment's "no measure bar") is closed; the test then fails on the bar.
            DrawingJobsTests.JapaneseSession.Answer = Function(form)
                                                          Dim last As Form = Application.OpenForms.Cast(Of Form)().Last()
                                                          If last IsNot form Then last.Close()
                                                          Return last IsNot form
                                                      End Function
            DrawingJobsTests.JapaneseSession.Run(
                Sub(s)
                    Dim floor As Floor = s.Root.ActiveDocument.Floors.Add(1)
                    Using dialog As New BackgroundImportDialogEx("", floor.Page, s.Root, s.Root.ActiveDocument)
                        dialog.Show()
                        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                        Assert.True(CBool(GetType(BackgroundImportDialogEx).GetMethod("UpdateBackgroundFile", flags).Invoke(dialog, {imageFile})))
                        Dim page As SdoPage = CType(GetType(BackgroundImportDialogEx).GetProperty("_sdoActivePage", flags).GetValue(dialog), SdoPage)
                        Dim picture As SdoRectRegion = FloorBackgroundTests.BackgroundOf(page).RectRegion
                        Dim button As Func(Of String, Button) = Function(name) CType(dialog.Controls.Find(name, True)(0), Button)
                        button("backgroundAdjustStartButton").PerformClick()
                        Dim bar As SdoShape = page.Shapes.Cast(Of SdoShape)().Single(Function(shape) shape.Tag IsNot Nothing AndAlso shape.Tag.GetType().Name = "MeasureShapeTag")
                        ' A click selects the bar; its ends are then dragged onto the picture's left and right edges.
                        Dim y As Double = bar.RectRegion.Center.Y
                        Drag(page, bar.RectRegion.Center, bar.RectRegion.Center)
                        Drag(page, New SdoPoint(bar.RectRegion.X1, y), New SdoPoint(picture.X1, y))
                        Drag(page, New SdoPoint(bar.RectRegion.X2, y), New SdoPoint(picture.X2, y))
                        widths.AddRange({picture.Width, bar.Width})
                        CType(dialog.Controls.Find("_backgroundAdjustGrid", True)(0), C1.Win.C1FlexGrid.C1FlexGrid).SetData(3, 2, "20000")
                        button("_backgroundAdjustOkButton").PerformClick()
                        button("_saveCloseButton").PerformClick()
                    End Using
                    widths.Add(FloorBackgroundTests.BackgroundOf(floor.Page).Width)
                End Sub)
            File.Delete(imageFile)

            ' The bar measured the picture, and the floor's picture is as wide as the measure is to 20 m.
            Assert.InRange(widths(1), widths(0) * 0.99, widths(0) * 1.01)
            Assert.Equal(widths(0) * 20000 / widths(1), widths(2), 3)
        End Sub

        ''' <summary>A second picture imported while the measure bar lies on the page replaces the first, and the bar goes with it.</summary>
        <Fact>
        Public Sub APictureImportedAgainWhileTheMeasureBarLiesOnThePageReplacesTheFirst()
            Dim counts As New List(Of Integer)
            Dim imageFile As String = Path.Combine(Path.GetTempPath(), "Lorvolin.Tests." & Guid.NewGuid().ToString("N") & ".png")
            Using bmp As New Bitmap(400, 300)
                bmp.Save(imageFile, Imaging.ImageFormat.Png)
            End Using
            DrawingJobsTests.JapaneseSession.Run(
                Sub(s)
                    Using dialog As New BackgroundImportDialogEx("", s.Root.ActiveDocument.Floors.Add(1).Page, s.Root, s.Root.ActiveDocument)
                        dialog.Show()
                        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                        Dim import As Reflection.MethodInfo = GetType(BackgroundImportDialogEx).GetMethod("UpdateBackgroundFile", flags)
                        Assert.True(CBool(import.Invoke(dialog, {imageFile})))
                        CType(dialog.Controls.Find("backgroundAdjustStartButton", True)(0), Button).PerformClick()
                        Assert.True(CBool(import.Invoke(dialog, {imageFile})))
                        Dim page As SdoPage = CType(GetType(BackgroundImportDialogEx).GetProperty("_sdoActivePage", flags).GetValue(dialog), SdoPage)
                        counts.Add(page.Shapes.OfType(Of SdoImageShape)().Count())
                        counts.Add(page.Shapes.Cast(Of SdoShape)().Count(Function(shape) shape.Tag IsNot Nothing AndAlso shape.Tag.GetType().Name = "MeasureShapeTag"))
                    End Using
                End Sub)
            File.Delete(imageFile)

            Assert.Equal({1, 0}, counts)
        End Sub

        ''' <summary>A left-button drag on a page from one point to another as the mouse gives it; from a point to itself, a click.</summary>
        Friend Shared Sub Drag(ByVal page As SdoPage, ByVal from As SdoPoint, ByVal [to] As SdoPoint)
            Dim a As Point = page.ScreenDevice.GetDevicePoint(from)
            Dim b As Point = page.ScreenDevice.GetDevicePoint([to])
            page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.None, 0, a.X, a.Y, 0))
            page._windowPictureBox_MouseDown(Nothing, New MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0))
            page._windowPictureBox_MouseMove(Nothing, New MouseEventArgs(MouseButtons.Left, 0, b.X, b.Y, 0))
            page._windowPictureBox_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 1, b.X, b.Y, 0))
        End Sub

        <Fact>
        Public Sub AnUndoResetPostedToTheMainWindowClearsTheSystemsUndoOnceTheLoopRunsIt()
            Dim canUndo As New List(Of Boolean)
            DrawingJobsTests.JapaneseSession.Run(
                Sub(s)
                    s.PlaceSystem(1)
                    canUndo.Add(s.Page.UndoBuffers.CanUndo())
                    ' The reset is posted to the window's message loop, which runs it after this step.
                    s.Window.ResetUndoBuffers()
                    canUndo.Add(s.Page.UndoBuffers.CanUndo())
                    Application.DoEvents()
                    canUndo.Add(s.Page.UndoBuffers.CanUndo())
                End Sub)

            Assert.Equal({True, True, False}, canUndo)
        End Sub

    End Class

End Namespace
