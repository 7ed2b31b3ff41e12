' Stand-in for ComponentOne's C1XLBook (C1.C1Excel), an outside library that cannot be had here.
' The work is handed on to ClosedXML: a workbook is loaded from and saved to .xlsx, cells are
' addressed from 0 as the callers do. Only the members the project calls.
Imports ClosedXML.Excel

Namespace C1.C1Excel

    Public Enum XLLineStyleEnum
        Thin
    End Enum

    Public Class C1XLBook
        Implements IDisposable
        Private _workbook As New XLWorkbook

        Public Sub Load(ByVal fileName As String)
            _workbook.Dispose()
            _workbook = New XLWorkbook(fileName)
        End Sub
        Public Sub Save(ByVal fileName As String)
            _workbook.SaveAs(fileName)
        End Sub

        ''' <summary>The sheet of that name, or Nothing.</summary>
        Public ReadOnly Property Sheets(ByVal name As String) As XLSheet
            Get
                Dim ws As IXLWorksheet = Nothing
                Return If(_workbook.TryGetWorksheet(name, ws), New XLSheet(ws), Nothing)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            _workbook.Dispose()
        End Sub
    End Class

    Public Class XLSheet
        Private ReadOnly _sheet As IXLWorksheet
        Friend Sub New(ByVal sheet As IXLWorksheet)
            _sheet = sheet
        End Sub
        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As XLCell
            Get
                Return New XLCell(_sheet.Cell(row + 1, col + 1))
            End Get
        End Property
        ''' <summary>The columns up to the last one in use.</summary>
        Public ReadOnly Property Columns As XLColumnCollection
            Get
                ' This stub's collection carries only Count, the number of the last column in use,
                ' with 0 for a sheet with nothing in it. C1's column collection also holds the
                ' column objects themselves.
                Dim last As IXLColumn = _sheet.LastColumnUsed(XLCellsUsedOptions.All)
                Return New XLColumnCollection With {.Count = If(last Is Nothing, 0, last.ColumnNumber())}
            End Get
        End Property
        Public ReadOnly Property PrintSettings As XLPrintSettings
            Get
                Return New XLPrintSettings(_sheet.PageSetup)
            End Get
        End Property
    End Class

    Public Class XLColumnCollection
        Public Property Count As Integer
    End Class

    Public Class XLPrintSettings
        Private ReadOnly _setup As IXLPageSetup
        Friend Sub New(ByVal setup As IXLPageSetup)
            _setup = setup
        End Sub
        ''' <summary>False prints at 100 %.</summary>
        Public WriteOnly Property AutoScale As Boolean
            Set(value As Boolean)
                If Not value Then _setup.Scale = 100
            End Set
        End Property
    End Class

    Public Class XLCell
        Private ReadOnly _cell As IXLCell
        Friend Sub New(ByVal cell As IXLCell)
            _cell = cell
        End Sub
        Public Property Value As Object
            Get
                Dim v As XLCellValue = _cell.Value
                If v.IsBlank Then Return Nothing
                If v.IsNumber Then Return v.GetNumber()
                If v.IsBoolean Then Return v.GetBoolean()
                If v.IsDateTime Then Return v.GetDateTime()
                Return v.ToString()
            End Get
            Set(value As Object)
                _cell.Value = XLCellValue.FromObject(value)
            End Set
        End Property
        Public ReadOnly Property Text As String
            Get
                Return _cell.GetFormattedString()
            End Get
        End Property
        ''' <summary>Reading gives the cell's style; setting copies a style onto the cell.</summary>
        Public Property Style As XLStyle
            Get
                Return New XLStyle(_cell.Style)
            End Get
            Set(value As XLStyle)
                If value IsNot Nothing Then value.ApplyTo(_cell)
            End Set
        End Property
    End Class

    ''' <summary>Cell formatting: a cell's whole style, or the settings given here.</summary>
    Public Class XLStyle
        Private ReadOnly _source As IXLStyle
        Private _borderBottom As XLLineStyleEnum?
        Private _borderColorBottom As Color?
        Public Property Format As String
        Public Property Font As Font

        Public Sub New(ByVal book As C1XLBook)
        End Sub
        Friend Sub New(ByVal source As IXLStyle)
            _source = source
        End Sub

        Public WriteOnly Property BorderBottom As XLLineStyleEnum
            Set(value As XLLineStyleEnum)
                _borderBottom = value
            End Set
        End Property
        Public WriteOnly Property BorderColorBottom As Color
            Set(value As Color)
                _borderColorBottom = value
            End Set
        End Property

        Friend Sub ApplyTo(ByVal cell As IXLCell)
            If _source IsNot Nothing Then cell.Style = _source
            If Format IsNot Nothing Then cell.Style.NumberFormat.Format = Format
            If _borderBottom.HasValue Then cell.Style.Border.BottomBorder = XLBorderStyleValues.Thin
            If _borderColorBottom.HasValue Then cell.Style.Border.BottomBorderColor = XLColor.FromColor(_borderColorBottom.Value)
            If Font IsNot Nothing Then
                cell.Style.Font.FontName = Font.Name
                cell.Style.Font.FontSize = Font.SizeInPoints
            End If
        End Sub
    End Class

End Namespace
