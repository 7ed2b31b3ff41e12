Imports System.IO
Imports System.Text

Namespace TextExportObjects

    ''' <summary>
    ''' Base of the text exporters. Cells are collected by row and column (both from 1) and Save
    ''' writes them as one CSV file, empty cells included, so every row has the same columns.
    ''' </summary>
    Public MustInherit Class TextExportObjectBase

        Protected _root As Root = Nothing
        Protected _fileName As String = ""
        Protected _row As Integer = 1
        Private _cells As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, String))

        Public Sub New(ByVal root As Root, ByVal fileName As String)
            _root = root
            _fileName = fileName
        End Sub

        ''' <summary>エクスポート処理: fills the cells and saves them.</summary>
        Public Overridable Function Export() As Boolean
            Return Me.Save()
        End Function

        ''' <summary>Sets one cell; a later value for the same cell replaces the earlier one.</summary>
        Public Sub SetData(ByVal row As Integer, ByVal col As Integer, ByVal value As String)
            If Not _cells.ContainsKey(row) Then
                _cells.Add(row, New SortedDictionary(Of Integer, String))
            End If
            _cells(row)(col) = value
        End Sub

        ''' <summary>Writes rows 1 to the last row set, as UTF-8 CSV with a byte order mark.</summary>
        Protected Function Save() As Boolean
            Dim lastCol As Integer = 0
            For Each cols As SortedDictionary(Of Integer, String) In _cells.Values
                lastCol = Math.Max(lastCol, cols.Keys.Max())
            Next
            Dim lastRow As Integer = If(_cells.Count = 0, 0, _cells.Keys.Max())
            Dim text As New StringBuilder()
            For row As Integer = 1 To lastRow
                Dim fields As New List(Of String)
                For col As Integer = 1 To lastCol
                    Dim value As String = ""
                    If _cells.ContainsKey(row) AndAlso _cells(row).ContainsKey(col) Then value = _cells(row)(col)
                    fields.Add(Quote(value))
                Next
                text.Append(String.Join(",", fields)).Append(vbCrLf)
            Next
            File.WriteAllText(_fileName, text.ToString(), New UTF8Encoding(True))
            Return True
        End Function

        ''' <summary>Quotes a field holding a comma, a quote or a line break; quotes are doubled.</summary>
        Private Shared Function Quote(ByVal value As String) As String
            If value Is Nothing Then Return ""
            If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
            Return """" & value.Replace("""", """""") & """"
        End Function

    End Class
End Namespace
