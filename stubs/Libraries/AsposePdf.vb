' Stand-in for Aspose.Pdf, an outside library that cannot be had here (a PDF renderer is not
' rebuilt). A Document reads its page count and page sizes through PDFsharp; PngDevice gives a
' blank white image of the page's size at the asked resolution. License.SetLicense always
' refuses, as a licence that cannot be checked here.
Imports PdfSharp.Pdf.IO

Namespace Aspose.Pdf

    Public Class License
        Public Property Embedded As Boolean
        Public Sub SetLicense(ByVal licenseName As String)
            If Not System.IO.File.Exists(licenseName) Then Throw New System.IO.FileNotFoundException("Licence file not found.", licenseName)
            Throw New InvalidOperationException("The licence cannot be checked here.")
        End Sub
    End Class

    Public Class Page
        Friend ReadOnly Width As Double
        Friend ReadOnly Height As Double
        Friend Sub New(ByVal width As Double, ByVal height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
    End Class

    ''' <summary>Pages numbered from 1.</summary>
    Public Class PageCollection
        Private ReadOnly _pages As New List(Of Page)
        Friend Sub New(ByVal pages As IEnumerable(Of Page))
            _pages.AddRange(pages)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _pages.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal number As Integer) As Page
            Get
                Return _pages(number - 1)
            End Get
        End Property
    End Class

    Public Class Document
        Implements IDisposable
        Public ReadOnly Property Pages As PageCollection
        Public Sub New(ByVal fileName As String)
            Using d As PdfSharp.Pdf.PdfDocument = PdfReader.Open(fileName, PdfDocumentOpenMode.Import)
                Pages = New PageCollection(d.Pages.Cast(Of PdfSharp.Pdf.PdfPage).Select(Function(p) New Page(p.Width.Point, p.Height.Point)))
            End Using
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace Aspose.Pdf.Devices

    Public Class Resolution
        Friend ReadOnly Dpi As Integer
        Public Sub New(ByVal dpi As Integer)
            Me.Dpi = dpi
        End Sub
    End Class

    Public Class PngDevice
        Private ReadOnly _resolution As Resolution
        Public Sub New(ByVal resolution As Resolution)
            _resolution = resolution
        End Sub
        ''' <summary>Writes a white PNG of the page's size and leaves the stream at its start.</summary>
        Public Sub Process(ByVal page As Page, ByVal output As System.IO.Stream)
            Dim w As Integer = Math.Max(1, CInt(page.Width * _resolution.Dpi / 72))
            Dim h As Integer = Math.Max(1, CInt(page.Height * _resolution.Dpi / 72))
            Dim start As Long = output.Position
            Using bmp As New Bitmap(w, h), g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                bmp.Save(output, Imaging.ImageFormat.Png)
            End Using
            output.Position = start
        End Sub
    End Class

End Namespace
