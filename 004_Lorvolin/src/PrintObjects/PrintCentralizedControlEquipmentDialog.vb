Imports System.Drawing.Printing
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
    ''' <summary>
    ''' 集中制御系統図 of one top controller, generated as in the preview dialog and drawn on one
    ''' page below its title.
    ''' </summary>
    Friend Class PrintCentralizedControlEquipmentDialog
        Inherits PrintDocumentBase

        ''' <summary>
        ''' Built once by the constructor and only drawn by PrintPageEventHandler, so each render of
        ''' the page reuses the same generated diagram.
        ''' </summary>
        Private _sdoWrapper As CentralControllerDiagramSdoWrapper = Nothing
        Private _sdoPage As SdoPage = Nothing

        Public Sub New(ByVal root As Root, ByVal controller As CentralizedControllerNode)
            MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_集中制御系統図) & " " & controller.NodeText)
            ' This is set on the default page settings, which Print also reads to turn each PDF
            ' page.
            _pd.DefaultPageSettings.Landscape = True

            _sdoWrapper = New CentralControllerDiagramSdoWrapper(root)
            _sdoWrapper.BlockCount = 20
            _sdoPage = _sdoWrapper.AddSdoPage(New Panel())
            _sdoPage.Activate()
            _sdoWrapper.RefreshDrawArea(_sdoPage)
            Dim generater As New DialogObjects.CentralControllerDiagramGenerater(root.ActiveDocument.Controllers, root.ImageManager, root)
            ' The generator fills the active page with the diagram of the given controller, using
            ' the document's controllers and images.
            generater.Generate(_sdoPage, controller)
            ' The grid shapes are removed and function points hidden, so neither appears on paper.
            _sdoWrapper.RemoveShapesByLayerKey(_sdoPage, PpgGlobalModule.ReservedLayerKeys.Grid)
            For Each layer As SdoLayer In _sdoPage.Layers
                layer.FunctionPointsVisible = False
            Next
        End Sub

        Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            Dim area As RectangleF = Me.GetDrawArea(e)
            Dim g As Graphics = e.Graphics
            _pageNumber += 1

            g.DrawString(Me.ToString(), _titleFont, Brushes.Black, area.Left, area.Top)
            Me.SetVersionInfo(e)
            ' The diagram starts 1.5 title lines below the top, and its square side is the shorter
            ' of the remaining width and height.
            Dim titleHeight As Single = _titleFont.GetHeight(g) * 1.5F
            Dim graphArea As New RectangleF(area.Left, area.Top + titleHeight, area.Width, area.Height - titleHeight)
            Dim side As Single = Math.Min(graphArea.Width, graphArea.Height)

            ' The square around the drawn diagram, at least the smallest print item (5 blocks), is
            ' drawn in pixels, scaled to the shorter side of the area.
            Dim pageUnit As GraphicsUnit = g.PageUnit
            g.SetClip(graphArea)
            g.PageUnit = GraphicsUnit.Pixel
            ' Page units are 1/100 inch, so in pixel units each size is scaled by Dpi/100: a side
            ' of 700 (7 inch) at 600 dpi gives 4200 pixels.
            Dim sdd As New SdoDevice(New SdoDeviceSurface(g, New SizeF(side * g.DpiX / 100.0F, side * g.DpiY / 100.0F)), False)
            Dim range As SdoRectRegion = _sdoPage.Shapes.GetAllRangeRect()
            range.Optimize()
            ' The widest extent plus 20 on each side, never under 1000: a 300 by 500 range gives
            ' 1000, and a 1200 by 800 range gives 1240.
            Dim worldSide As Double = Math.Max(Math.Max(range.Width, range.Height) + 40.0R, 1000.0R)
            sdd.ViewWorldSize = New SdoSize(worldSide, worldSide)
            ' The view starts 20 left of X1 and 20 past Y2, the margin counted in the 40 above.
            sdd.ViewWorldLeftTop = New SdoPoint(range.X1 - 20.0R, range.Y2 + 20.0R)
            g.TranslateTransform(graphArea.Left * g.DpiX / 100.0F, graphArea.Top * g.DpiY / 100.0F)
            Dim args As New SdoShapeDrawArgs(sdd)
            args.ShapeColor = Color.Empty
            args.LineWidthDraw = True
            args.PaperColorRightDarkMode = SdoColorRightDarkModes.OuterPrintMode
            _sdoPage.Shapes.Draw(args)
            ' The clip, unit and transform changes are undone before the handler returns.
            g.ResetClip()
            g.PageUnit = pageUnit
            g.ResetTransform()

            ' There is always one page; in preview the count goes to the preview page list.
            e.HasMorePages = False
            If _outputMode = OutputModes.Preview Then
                Me.PerformPageCountRefresh()
            End If
        End Sub

    End Class
End Namespace
