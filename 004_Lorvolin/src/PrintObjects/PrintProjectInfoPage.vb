Imports System.Drawing.Printing

Namespace PrintObjects
    ''' <summary>
    ''' プロジェクト情報: the project's disclaimer and clauses, wrapped to the page width. A text
    ''' that does not fit continues on the next page from the first character not printed.
    ''' </summary>
    Friend Class PrintProjectInfoPage
        Inherits PrintDocumentBase

        ''' <summary>
        ''' Holds the disclaimer, then the clauses; empty or missing ones are left out, so the list
        ''' may be empty.
        ''' </summary>
        Private _texts As New List(Of String)
        Private _textIndex As Integer = 0
        ''' <summary>
        ''' Offset into the current text where the next page continues; together with _textIndex it
        ''' persists across pages until Reset.
        ''' </summary>
        Private _charIndex As Integer = 0

        Public Sub New(ByVal root As Root)
            MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_プロジェクト情報))
            For Each text As String In New String() {_document.Properties.Disclaimer, _document.Properties.Clauses}
                If Not String.IsNullOrEmpty(text) Then _texts.Add(text)
            Next
        End Sub

        Public Overrides Sub Reset()
            MyBase.Reset()
            _textIndex = 0
            _charIndex = 0
        End Sub

        Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            Dim area As RectangleF = Me.GetDrawArea(e)
            Dim g As Graphics = e.Graphics
            _pageNumber += 1

            g.DrawString(Me.ToString(), _titleFont, Brushes.Black, area.Left, area.Top)
            ' The body starts 1.5 title-line heights below the top.
            Dim y As Single = area.Top + _titleFont.GetHeight(g) * 1.5F
            Me.SetVersionInfo(e)

            Dim printedOnPage As Boolean = False
            While _textIndex < _texts.Count
                Dim text As String = _texts(_textIndex).Substring(_charIndex)
                Dim box As New RectangleF(area.Left, y, area.Width, area.Bottom - y)
                Dim chars As Integer = 0
                Dim lines As Integer = 0
                ' Fills chars with how many characters fit in the remaining box, wrapped to the
                ' page width.
                Dim size As SizeF = g.MeasureString(text, _normalFont, box.Size, StringFormat.GenericDefault, chars, lines)
                ' A page too short for a single line still prints what it can.
                If chars = 0 AndAlso Not printedOnPage Then chars = text.Length
                g.DrawString(text.Substring(0, chars), _normalFont, Brushes.Black, box)
                printedOnPage = True
                ' Part of the text is left over, so it is saved for the next page and nothing more
                ' goes on this one.
                If chars < text.Length Then
                    _charIndex += chars
                    e.HasMorePages = True
                    Return
                End If
                ' Each finished text is followed by a blank line's gap before the next.
                y += size.Height + _normalFont.GetHeight(g)
                _textIndex += 1
                _charIndex = 0
            End While

            e.HasMorePages = False
            If _outputMode = OutputModes.Preview Then
                Me.PerformPageCountRefresh()
            End If
        End Sub

    End Class
End Namespace
