Imports C1.C1Excel
Imports C1.C1Pdf

Namespace StubsTests

    ''' <summary>
    ''' Round-trips two kinds of output: a workbook made by ClosedXML is filled with C1XLBook and
    ''' read back, and a drawn bitmap is saved by C1PdfDocument and opened again with PdfSharp.
    ''' </summary>
    Public Class ServedPackageStandInTests

        <Fact>
        Public Sub EquipmentListSheetIsFilledBelowItsMarkerRowAndReadBack()
            ' A new Guid name keeps runs apart, and the Finally deletes the file even when an
            ' assert fails.
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
            Try
                Using template As New ClosedXML.Excel.XLWorkbook()
                    Dim ws = template.AddWorksheet("System")
                    ws.Cell(1, 1).Value = "Equipment list"
                    ' ClosedXML counts from 1, so these markers in row 3, columns 1 to 4, are row
                    ' 2, columns 0 to 3, for C1XLBook.
                    For c As Integer = 1 To 4
                        ws.Cell(3, c).Value = "#" & c
                    Next
                    template.SaveAs(path)
                End Using

                Using book As New C1XLBook
                    book.Load(path)
                    Dim sheet As XLSheet = book.Sheets("System")
                    Dim row As Integer = 0
                    ' Stops at the first row whose column 0 reads "#1", which is row 2 here.
                    Do Until sheet(row, 0).Text = "#1"
                        row += 1
                    Loop
                    Dim qtyStyle As New XLStyle(book)
                    ' Two decimals plus a trailing space for the underscore, so 12.5 reads back as
                    ' "12.50 ".
                    qtyStyle.Format = "0.00_ "
                    qtyStyle.BorderBottom = XLLineStyleEnum.Thin
                    For Each item In {New With {.Model = "PUHY-P450", .Qty = 1.0}, New With {.Model = "Pipe 9.52", .Qty = 12.5}}
                        ' Copies each cell's style one row down before this row is filled, so the
                        ' next item's row keeps the template's look.
                        For c As Integer = 0 To sheet.Columns.Count - 1
                            sheet(row + 1, c).Style = sheet(row, c).Style
                        Next
                        ' The marker row itself is overwritten: the first item goes on row 2 and
                        ' the second on row 3.
                        sheet(row, 0).Value = "System 1"
                        sheet(row, 1).Value = item.Model
                        sheet(row, 3).Style = qtyStyle
                        sheet(row, 3).Value = item.Qty
                        row += 1
                    Next
                    sheet.PrintSettings.AutoScale = False
                    book.Save(path)
                End Using

                Using book As New C1XLBook
                    book.Load(path)
                    Dim sheet As XLSheet = book.Sheets("System")
                    Assert.Equal("Equipment list", sheet(0, 0).Text)
                    Assert.Equal("PUHY-P450", sheet(2, 1).Value)
                    Assert.Equal("Pipe 9.52", sheet(3, 1).Value)
                    Assert.Equal(12.5, CDbl(sheet(3, 3).Value))
                    Assert.Equal("12.50 ", sheet(3, 3).Text)
                    ' The template wrote only four columns, and no sheet named "Summary" exists,
                    ' so that lookup gives Nothing.
                    Assert.Equal(4, sheet.Columns.Count)
                    Assert.Null(book.Sheets("Summary"))
                End Using
            Finally
                IO.File.Delete(path)
            End Try
        End Sub

        <Fact>
        Public Sub PrintedPageImageBecomesTheOnePageOfAPdf()
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".pdf")
            Try
                Using pdf As New C1PdfDocument(Printing.PaperKind.A4)
                    pdf.FontType = FontTypeEnum.Embedded
                    ' Clearing the first page and adding one leaves exactly one page.
                    pdf.Pages.Clear()
                    pdf.NewPage()
                    Using page As New Bitmap(200, 280), g As Graphics = Graphics.FromImage(page)
                        g.Clear(Color.White)
                        g.DrawRectangle(Pens.Black, 10, 10, 180, 260)
                        ' The bitmap is stretched over the whole A4 page.
                        pdf.DrawImage(page, pdf.PageRectangle)
                    End Using
                    pdf.Save(path)
                End Using
                Assert.Equal("%PDF", IO.File.ReadAllText(path).Substring(0, 4))
                Using read = PdfSharp.Pdf.IO.PdfReader.Open(path, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                    Assert.Equal(1, read.PageCount)
                    ' A4 is 210 mm wide, about 595.3 points, which CInt rounds to 595.
                    Assert.Equal(595, CInt(read.Pages(0).Width.Point))
                End Using
            Finally
                IO.File.Delete(path)
            End Try
        End Sub

    End Class

End Namespace
