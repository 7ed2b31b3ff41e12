' Stand-in for ComponentOne's C1PdfDocument (C1.C1Pdf), an outside library that cannot be had here.
' The work is handed on to PDFsharp: pages of the document's paper size are added, images (a
' printed page) are drawn on the current page, and the file is saved. Only the members the
' project calls, and those the print objects need to put a page into it.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace C1.C1Pdf

    Public Enum FontTypeEnum
        Embedded
    End Enum

    Public Class C1PdfDocument
        Implements IDisposable
        Private ReadOnly _document As New PdfDocument
        Private ReadOnly _paperKind As Drawing.Printing.PaperKind
        Public Property FontType As FontTypeEnum
        Public Property Landscape As Boolean

        ''' <summary>A document of one empty page of the given paper.</summary>
        Public Sub New(ByVal paperKind As Drawing.Printing.PaperKind)
            _paperKind = paperKind
            NewPage()
        End Sub

        Public ReadOnly Property Pages As New PageCollection(Me)

        ''' <summary>The document's pages.</summary>
        Public Class PageCollection
            Private ReadOnly _owner As C1PdfDocument
            Friend Sub New(ByVal owner As C1PdfDocument)
                _owner = owner
            End Sub
            Public ReadOnly Property Count As Integer
                Get
                    Return _owner._document.PageCount
                End Get
            End Property
            Public Sub Clear()
                While Count > 0
                    _owner._document.Pages.RemoveAt(0)
                End While
            End Sub
        End Class

        ''' <summary>The current (last) page's area in points.</summary>
        Public ReadOnly Property PageRectangle As RectangleF
            Get
                Dim p As PdfPage = _document.Pages(_document.Pages.Count - 1)
                Return New RectangleF(0, 0, CSng(p.Width.Point), CSng(p.Height.Point))
            End Get
        End Property

        ''' <summary>Adds a page of the document's paper, turned when Landscape is set; it becomes the current page.</summary>
        Public Sub NewPage()
            Dim p As PdfPage = _document.AddPage()
            Dim size As PdfSharp.PageSize
            If [Enum].TryParse(_paperKind.ToString(), size) Then p.Size = size
            If Landscape Then p.Orientation = PdfSharp.PageOrientation.Landscape
        End Sub

        ''' <summary>Draws the image into the rectangle (points) of the current page.</summary>
        Public Sub DrawImage(ByVal image As Image, ByVal rect As RectangleF)
            Using ms As New System.IO.MemoryStream
                image.Save(ms, Imaging.ImageFormat.Png)
                ms.Position = 0
                Using xi As XImage = XImage.FromStream(ms), g As XGraphics = XGraphics.FromPdfPage(_document.Pages(_document.Pages.Count - 1))
                    g.DrawImage(xi, rect.X, rect.Y, rect.Width, rect.Height)
                End Using
            End Using
        End Sub

        Public Sub Save(ByVal fileName As String)
            _document.Save(fileName)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _document.Dispose()
        End Sub
    End Class

End Namespace
