Imports System.Drawing.Printing

Namespace PrintObjects
    ''' <summary>
    ''' Base of every print item. It owns one PrintDocument and hands each page to
    ''' PrintPageEventHandler; the same pages go to the preview, the printer or, through a
    ''' preview controller, into the PDF document.
    ''' </summary>
    Public MustInherit Class PrintDocumentBase

        ''' <summary>出力先</summary>
        Public Enum OutputModes
            Preview
            Print
            PDF
        End Enum

        ''' <summary>文字揃え</summary>
        Public Enum TextAlignKeys
            Left
            Center
            Right
        End Enum

        ''' <summary>
        ''' One table column: Right and Center follow from Left and Width.
        ''' </summary>
        Public Class ColumnInfo
            Private _left As Single
            Private _width As Single

            Public Sub New(ByVal left As Single, ByVal width As Single)
                _left = left
                _width = width
            End Sub

            Public ReadOnly Property Left As Single
                Get
                    Return _left
                End Get
            End Property

            Public ReadOnly Property Width As Single
                Get
                    Return _width
                End Get
            End Property

            Public ReadOnly Property Right As Single
                Get
                    Return _left + _width
                End Get
            End Property

            Public ReadOnly Property Center As Single
                Get
                    Return _left + _width / 2.0F
                End Get
            End Property
        End Class

        ''' <summary>Raised with the number of pages rendered so far (preview page list).</summary>
        Public Event RefreshPageCount(ByVal pageCount As Integer)

        Protected _root As Root = Nothing
        Protected _document As DocumentObjects.Document = Nothing
        Protected _pd As PrintDocument = Nothing
        Protected _title As String = ""
        Protected _normalFont As Font = Nothing
        Protected _titleFont As Font = Nothing
        Protected _linePen As Pen = Nothing
        Protected _pageNumber As Integer = 0
        Protected _outputMode As OutputModes = OutputModes.Preview
        Protected _margins As Margins = Nothing
        Protected _pdfDocument As C1.C1Pdf.C1PdfDocument = Nothing

        Public Sub New(ByVal root As Root, ByVal title As String)
            _root = root
            _document = root.ActiveDocument
            _title = title
            _pd = New PrintDocument()
            _pd.DocumentName = title
            ' The sizes are stored with "." as the decimal mark, which Val reads in any culture.
            Dim fontName As String = root.TextManager.GetText(TextResourceKeys.DefaultPrintFont)
            _titleFont = New Font(fontName, CSng(Val(root.TextManager.GetText(TextResourceKeys.DefaultPrintTitleFontSize))) * GetFontRate())
            _normalFont = New Font(fontName, CSng(Val(root.TextManager.GetText(TextResourceKeys.DefaultPrintFontSize))) * GetFontRate())
            _linePen = New Pen(Color.Black, 1.0F)
            ' Margins are millimetres, as in PrintSetting; 10 mm each until the dialog sets them.
            _margins = New Margins(10, 10, 10, 10)
            AddHandler _pd.PrintPage, AddressOf Me.PrintPageOnPrinterEventHandler
            AddHandler _pd.QueryPageSettings, AddressOf Me.QueryPageSettingsEventHandler
        End Sub

        ''' <summary>
        ''' Mono draws, previews and prints every page upright whatever Landscape says: there a
        ''' landscape page is handed on as an upright page of the turned paper.
        ''' </summary>
        Private Sub QueryPageSettingsEventHandler(ByVal sender As Object, ByVal e As QueryPageSettingsEventArgs)
            If Type.GetType("Mono.Runtime") Is Nothing OrElse Not e.PageSettings.Landscape Then Return
            Dim paper As PaperSize = e.PageSettings.PaperSize
            e.PageSettings.PaperSize = New PaperSize(paper.PaperName, paper.Height, paper.Width)
            e.PageSettings.Landscape = False
        End Sub

        ''' <summary>
        ''' Hands each page to PrintPageEventHandler. Mono's printer graphics (libgdiplus) place
        ''' text in points whatever the page unit, lines in 1/100 inch: there the page is drawn on
        ''' a bitmap of 1/100 inch pixels, as the preview draws it, and printed as that image.
        ''' </summary>
        Private Sub PrintPageOnPrinterEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            If Type.GetType("Mono.Runtime") Is Nothing OrElse _pd.PrintController.IsPreview Then
                Me.PrintPageEventHandler(sender, e)
                Return
            End If
            Using page As New Bitmap(e.PageBounds.Width, e.PageBounds.Height)
                Using g As Graphics = Graphics.FromImage(page)
                    g.Clear(Color.White)
                    Dim pageArgs As New PrintPageEventArgs(g, e.MarginBounds, e.PageBounds, e.PageSettings)
                    Me.PrintPageEventHandler(sender, pageArgs)
                    e.HasMorePages = pageArgs.HasMorePages
                    e.Cancel = pageArgs.Cancel
                End Using
                e.Graphics.DrawImage(page, e.PageBounds)
            End Using
        End Sub

        ''' <summary>Draws one page; e.HasMorePages asks for the next one.</summary>
        Protected Overridable Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            _pageNumber += 1
            e.HasMorePages = False
        End Sub

        ''' <summary>Starts the document again from its first page.</summary>
        Public Overridable Sub Reset()
            _pageNumber = 0
        End Sub

        Public Overrides Function ToString() As String
            Return _title
        End Function

        ''' <summary>
        ''' The page inside the margins, in the page units of e (1/100 inch). A printer's
        ''' graphics start at the printable area, so its hard margins are taken off.
        ''' </summary>
        Protected Function GetDrawArea(ByVal e As PrintPageEventArgs) As RectangleF
            Dim k As Single = 100.0F / 25.4F
            Dim page As RectangleF = e.PageBounds
            Dim area As New RectangleF(page.Left + _margins.Left * k, page.Top + _margins.Top * k, _
                                       page.Width - (_margins.Left + _margins.Right) * k, _
                                       page.Height - (_margins.Top + _margins.Bottom) * k)
            If _outputMode = OutputModes.Print Then
                area.Offset(-e.PageSettings.HardMarginX, -e.PageSettings.HardMarginY)
            End If
            Return area
        End Function

        ''' <summary>
        ''' Font scale for the chosen paper: 1.0 on A4, larger sheets scale up by their side ratio.
        ''' </summary>
        Protected Function GetFontRate() As Single
            Select Case _root.ActiveDocument.PrintSetting.PaperSize
                Case PaperKind.A3
                    Return 1.41F
                Case PaperKind.B4
                    Return 1.22F
                Case PaperKind.A5
                    Return 0.71F
                Case Else
                    Return 1.0F
            End Select
        End Function

        ''' <summary>Prints the product name and version at the lower right of the page.</summary>
        Protected Sub SetVersionInfo(ByVal e As PrintPageEventArgs)
            Dim area As RectangleF = Me.GetDrawArea(e)
            Dim text As String = Application.ProductName & " Ver." & _root.MajorAndMinorVersion
            Using f As New Font(_normalFont.FontFamily, _normalFont.Size * 0.8F)
                Dim size As SizeF = e.Graphics.MeasureString(text, f)
                e.Graphics.DrawString(text, f, Brushes.Black, area.Right - size.Width, area.Bottom)
            End Using
        End Sub

        ''' <summary>Reports the pages rendered so far.</summary>
        Protected Sub PerformPageCountRefresh()
            RaiseEvent RefreshPageCount(_pageNumber)
        End Sub

        ''' <summary>Reports the pages rendered so far and starts counting again.</summary>
        Public Sub ResetPageCount()
            RaiseEvent RefreshPageCount(_pageNumber)
            _pageNumber = 0
        End Sub

        ''' <summary>
        ''' Prints every page. In PDF mode the pages come back from the preview controller and
        ''' are placed, one per PDF page, on the PDF document.
        ''' </summary>
        Public Sub Print()
            Me.Reset()
            _pd.Print()
            If _outputMode = OutputModes.PDF AndAlso _pdfDocument IsNot Nothing Then
                Dim controller As PreviewPrintController = TryCast(_pd.PrintController, PreviewPrintController)
                If controller IsNot Nothing Then
                    For Each info As PreviewPageInfo In controller.GetPreviewPageInfo()
                        _pdfDocument.Landscape = _pd.DefaultPageSettings.Landscape
                        _pdfDocument.NewPage()
                        _pdfDocument.DrawImage(info.Image, _pdfDocument.PageRectangle)
                    Next
                End If
            End If
        End Sub

        Public ReadOnly Property PrintDocument As PrintDocument
            Get
                Return _pd
            End Get
        End Property

        Public Property Margins As Margins
            Get
                Return _margins
            End Get
            Set(ByVal value As Margins)
                _margins = value
            End Set
        End Property

        Public Property OutputMode As OutputModes
            Get
                Return _outputMode
            End Get
            Set(ByVal value As OutputModes)
                _outputMode = value
            End Set
        End Property

        Public Property PdfDocument As C1.C1Pdf.C1PdfDocument
            Get
                Return _pdfDocument
            End Get
            Set(ByVal value As C1.C1Pdf.C1PdfDocument)
                _pdfDocument = value
            End Set
        End Property

    End Class
End Namespace
