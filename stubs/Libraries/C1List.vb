' Stand-in for ComponentOne's C1Combo (C1.Win.C1List), an outside library that cannot be had here.
' A Windows Forms ComboBox whose items are rows of ";"-separated fields: the box shows field 0 and
' the list draws the visible display columns side by side. Only the members the project calls.
Namespace C1.Win.C1List

    Public Enum ComboStyleEnum
        DropdownList
    End Enum
    Public Enum DataModeEnum
        AddItem
    End Enum
    Public Enum DropdownPositionEnum
        LeftDown
    End Enum
    Public Enum VisualStyle
        System
    End Enum
    Public Enum CellTipEnum
        Floating
    End Enum

    Public Class Style
        Public Property Font As Font
        Public Property Trimming As StringTrimming
    End Class

    Public Class C1DataColumn
        Public Property Caption As String
    End Class

    Public Class C1DisplayColumn
        Public Property Width As Integer = 100
        Public Property Visible As Boolean = True
        Public ReadOnly Property Style As New Style
        Public ReadOnly Property DataColumn As New C1DataColumn
    End Class

    Public Class Split
        Private ReadOnly _columns As New List(Of C1DisplayColumn)
        ''' <summary>The display column at the index, made on first use.</summary>
        Public ReadOnly Property DisplayColumns(ByVal index As Integer) As C1DisplayColumn
            Get
                While _columns.Count <= index
                    _columns.Add(New C1DisplayColumn)
                End While
                Return _columns(index)
            End Get
        End Property
        Friend ReadOnly Property Count As Integer
            Get
                Return _columns.Count
            End Get
        End Property
    End Class

    ''' <summary>One row of the list; it shows as its first field.</summary>
    Friend Class ComboRow
        Public Fields As String()
        Public Overrides Function ToString() As String
            Return Fields(0)
        End Function
    End Class

    Public Class C1Combo
        Inherits ComboBox
        Implements System.ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private ReadOnly _splits As New List(Of Split) From {New Split}
        ''' <summary>
        ''' These settings are only stored: nothing in this stub reads them, so sorting, column
        ''' moving, casing, cell tips, images, styles and the other options change neither the list
        ''' nor its drawing, unlike the library, which applies them.
        ''' </summary>
        Public Property AllowColMove As Boolean
        Public Property AllowColSelect As Boolean
        Public Property AllowSort As Boolean
        Public Property Caption As String
        Public Property CharacterCasing As CharacterCasing
        Public Property ComboStyle As ComboStyleEnum
        Public Property DataMode As DataModeEnum
        Public Property DeadAreaBackColor As Color
        Public Property DropdownPosition As DropdownPositionEnum
        Public Property EmptyRows As Boolean
        Public Property MatchEntryTimeout As Long
        Public Property MouseCursor As Cursor
        Public Property RowSubDividerColor As Color
        Public Property VisualStyle As VisualStyle
        Public Property PropBag As String
        Public Property CellTips As CellTipEnum
        Public Property ColumnWidth As Integer
        Public ReadOnly Property Images As New List(Of Image)
        Public ReadOnly Property Styles As New List(Of Style) From {New Style}

        ''' <summary>
        ''' The box is always a drop-down list drawn by OnDrawItem, whatever ComboStyle is set to
        ''' later, since this stub never reads ComboStyle.
        ''' </summary>
        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            DrawMode = DrawMode.OwnerDrawFixed
        End Sub

        Public ReadOnly Property Splits(ByVal index As Integer) As Split
            Get
                Return _splits(index)
            End Get
        End Property

        Public Sub AddItem(ByVal row As String)
            Items.Add(New ComboRow With {.Fields = row.Split(";"c)})
        End Sub
        Public Sub ClearItems()
            Items.Clear()
        End Sub
        ''' <summary>The field of a row, or Nothing where the row or field is missing.</summary>
        Public Overloads Function GetItemText(ByVal row As Integer, ByVal col As Integer) As String
            If row < 0 OrElse row >= Items.Count Then Return Nothing
            Dim fields As String() = CType(Items(row), ComboRow).Fields
            Return If(col < fields.Length, fields(col), Nothing)
        End Function
        ''' <summary>Keeps the column layout as set; nothing to do here.</summary>
        Public Sub HoldFields()
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index < 0 Then Return
            Dim fields As String() = CType(Items(e.Index), ComboRow).Fields
            Dim inBox As Boolean = (e.State And DrawItemState.ComboBoxEdit) <> 0
            Dim x As Integer = e.Bounds.X
            Using b As New SolidBrush(e.ForeColor)
                For i As Integer = 0 To If(inBox, 0, fields.Length - 1)
                    Dim dc As C1DisplayColumn = If(i < _splits(0).Count, _splits(0).DisplayColumns(i), Nothing)
                    If dc IsNot Nothing AndAlso Not dc.Visible Then Continue For
                    Dim w As Integer = If(inBox OrElse dc Is Nothing, e.Bounds.Width, dc.Width)
                    Using f As New StringFormat With {.Trimming = If(dc Is Nothing, StringTrimming.None, dc.Style.Trimming), .FormatFlags = StringFormatFlags.NoWrap}
                        e.Graphics.DrawString(fields(i), If(dc Is Nothing OrElse dc.Style.Font Is Nothing, e.Font, dc.Style.Font), b, New RectangleF(x, e.Bounds.Y, w, e.Bounds.Height), f)
                    End Using
                    x += w
                Next
            End Using
        End Sub
    End Class

End Namespace
