' Stand-in for ComponentOne's C1FlexGrid, an outside library that cannot be had here.
' A painted Windows Forms grid written from the dialogs' calls: rows and columns (fixed ones
' first), cell data, styles, merged ranges, check boxes, an editor over the cell, and the events
' the dialogs handle. Only the members the project calls.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        None
        FixedSingle
        Fixed3D
        Light3D
    End Enum
End Namespace

Namespace C1.Win.C1FlexGrid

    Public Enum TextAlignEnum
        LeftTop
        LeftCenter
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
    End Enum
    Public Enum AllowMergingEnum
        None
        Free
        FixedOnly
        Custom
    End Enum
    Public Enum BorderStyleEnum
        Flat
        None
    End Enum
    Public Enum BorderDirEnum
        Both
        Horizontal
    End Enum
    Public Enum SelectionModeEnum
        Cell
        CellRange
        Row
    End Enum
    Public Enum KeyActionEnum
        None
        MoveAcross
    End Enum
    <Flags()> Public Enum ClearFlags
        Content = 1
        Style = 2
        UserData = 4
        All = 7
        Everything = 15
    End Enum
    Public Enum AllowSortingEnum
        None
    End Enum
    Public Enum AllowDraggingEnum
        None
    End Enum
    Public Enum AllowResizingEnum
        None
    End Enum
    Public Enum HighLightEnum
        Always
        WithFocus
        Never
    End Enum
    <Flags()> Public Enum ScrollFlags
        DelayedScroll = 1
        ShowScrollTips = 2
    End Enum
    Public Enum ShowSortPositionEnum
        None
    End Enum
    Public Enum ShowButtonsEnum
        Always
    End Enum
    Public Enum CheckEnum
        Unchecked
        Checked
    End Enum
    <Flags()> Public Enum EditFlags
        None = 0
    End Enum

    Public Class RowColEventArgs
        Inherits EventArgs
        Public ReadOnly Row As Integer
        Public ReadOnly Col As Integer
        Public Cancel As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class RangeEventArgs
        Inherits EventArgs
        Public ReadOnly NewRange As CellRange
        Public Sub New(ByVal newRange As CellRange)
            Me.NewRange = newRange
        End Sub
    End Class

    Public Class KeyEditEventArgs
        Inherits KeyEventArgs
        Public ReadOnly Row As Integer
        Public ReadOnly Col As Integer
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal keyData As Keys)
            MyBase.New(keyData)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class KeyPressEditEventArgs
        Inherits KeyPressEventArgs
        Public ReadOnly Row As Integer
        Public ReadOnly Col As Integer
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal keyChar As Char)
            MyBase.New(keyChar)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    ''' <summary>Cell border of a style; unset parts come from the parent style.</summary>
    Public Class CellBorder
        Friend Parent As CellBorder
        Private _style As BorderStyleEnum?
        Private _direction As BorderDirEnum?
        Private _color As Color?
        Public Property Style As BorderStyleEnum
            Get
                Return If(_style, If(Parent Is Nothing, BorderStyleEnum.Flat, Parent.Style))
            End Get
            Set(value As BorderStyleEnum)
                _style = value
            End Set
        End Property
        Public Property Direction As BorderDirEnum
            Get
                Return If(_direction, If(Parent Is Nothing, BorderDirEnum.Both, Parent.Direction))
            End Get
            Set(value As BorderDirEnum)
                _direction = value
            End Set
        End Property
        Public Property Color As Color
            Get
                Return If(_color, If(Parent Is Nothing, SystemColors.ControlDark, Parent.Color))
            End Get
            Set(value As Color)
                _color = value
            End Set
        End Property
        Friend Sub CopyFrom(ByVal b As CellBorder)
            _style = b._style : _direction = b._direction : _color = b._color
        End Sub
    End Class

    ''' <summary>A named set of cell settings; what it does not set comes from its parent.</summary>
    Public Class CellStyle
        Private _parent As CellStyle
        Private _name As String
        Private _backColor As Color?
        Private _foreColor As Color?
        Private _font As Font
        Private _textAlign As TextAlignEnum?
        Private _trimming As StringTrimming?
        Private _wordWrap As Boolean?
        Private _dataType As Type
        Private _dataMap As IDictionary
        Private ReadOnly _border As New CellBorder

        Friend Sub New(ByVal name As String, ByVal parent As CellStyle)
            _name = name
            Me.Parent = parent
        End Sub

        Friend Property Parent As CellStyle
            Get
                Return _parent
            End Get
            Set(value As CellStyle)
                _parent = value
                _border.Parent = If(value Is Nothing, Nothing, value.Border)
            End Set
        End Property
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
        Public Property BackColor As Color
            Get
                Return If(_backColor, If(_parent Is Nothing, SystemColors.Window, _parent.BackColor))
            End Get
            Set(value As Color)
                _backColor = value
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return If(_foreColor, If(_parent Is Nothing, SystemColors.WindowText, _parent.ForeColor))
            End Get
            Set(value As Color)
                _foreColor = value
            End Set
        End Property
        Public Property Font As Font
            Get
                Return If(_font, If(_parent Is Nothing, Control.DefaultFont, _parent.Font))
            End Get
            Set(value As Font)
                _font = value
            End Set
        End Property
        Public Property TextAlign As TextAlignEnum
            Get
                Return If(_textAlign, If(_parent Is Nothing, TextAlignEnum.LeftCenter, _parent.TextAlign))
            End Get
            Set(value As TextAlignEnum)
                _textAlign = value
            End Set
        End Property
        Public Property Trimming As StringTrimming
            Get
                Return If(_trimming, If(_parent Is Nothing, StringTrimming.None, _parent.Trimming))
            End Get
            Set(value As StringTrimming)
                _trimming = value
            End Set
        End Property
        Public Property WordWrap As Boolean
            Get
                Return If(_wordWrap, _parent IsNot Nothing AndAlso _parent.WordWrap)
            End Get
            Set(value As Boolean)
                _wordWrap = value
            End Set
        End Property
        Public Property DataType As Type
            Get
                Return If(_dataType, If(_parent Is Nothing, Nothing, _parent.DataType))
            End Get
            Set(value As Type)
                _dataType = value
            End Set
        End Property
        Public Property DataMap As IDictionary
            Get
                Return If(_dataMap, If(_parent Is Nothing, Nothing, _parent.DataMap))
            End Get
            Set(value As IDictionary)
                _dataMap = value
            End Set
        End Property
        Public ReadOnly Property Border As CellBorder
            Get
                Return _border
            End Get
        End Property

        Friend Function CloneUnnamed() As CellStyle
            Dim s As New CellStyle("", _parent)
            s._backColor = _backColor : s._foreColor = _foreColor : s._font = _font : s._textAlign = _textAlign
            s._trimming = _trimming : s._wordWrap = _wordWrap : s._dataType = _dataType : s._dataMap = _dataMap
            s._border.CopyFrom(_border)
            Return s
        End Function

        ''' <summary>Reads "Property:Value;" pairs (BackColor, ForeColor, TextAlign).</summary>
        Friend Sub ParseSettings(ByVal text As String)
            For Each m As Match In Regex.Matches(text, "(\w+)\s*:\s*([^;]*);?")
                Dim v As String = m.Groups(2).Value.Trim()
                Select Case m.Groups(1).Value
                    ' Only BackColor, ForeColor and TextAlign are read, and any other element in a
                    ' style string (a Font or Border entry, for instance) is skipped. The
                    ' library's StyleInfo sets those elements too.
                    Case "BackColor" : BackColor = CType(New ColorConverter().ConvertFromInvariantString(v), Color)
                    Case "ForeColor" : ForeColor = CType(New ColorConverter().ConvertFromInvariantString(v), Color)
                    Case "TextAlign" : TextAlign = CType([Enum].Parse(GetType(TextAlignEnum), v), TextAlignEnum)
                End Select
            Next
        End Sub
    End Class

    Public Class CellStyleCollection
        Private ReadOnly _styles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New()
            Dim normal As New CellStyle("Normal", Nothing)
            _styles.Add("Normal", normal)
            ' Only these five built-in styles exist here, so a name the library predefines, such
            ' as Alternate, gives Nothing from Item until it is added.
            For Each name As String In {"Fixed", "Highlight", "Focus", "EmptyArea"}
                _styles.Add(name, New CellStyle(name, normal))
            Next
            Fixed.BackColor = SystemColors.Control
            Fixed.ForeColor = SystemColors.ControlText
            Highlight.BackColor = SystemColors.Highlight
            Highlight.ForeColor = SystemColors.HighlightText
            EmptyArea.BackColor = SystemColors.AppWorkspace
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                Dim s As CellStyle = Nothing
                _styles.TryGetValue(name, s)
                Return s
            End Get
        End Property
        Public ReadOnly Property Normal As CellStyle
            Get
                Return Item("Normal")
            End Get
        End Property
        Public ReadOnly Property Fixed As CellStyle
            Get
                Return Item("Fixed")
            End Get
        End Property
        Friend ReadOnly Property Highlight As CellStyle
            Get
                Return Item("Highlight")
            End Get
        End Property
        Friend ReadOnly Property EmptyArea As CellStyle
            Get
                Return Item("EmptyArea")
            End Get
        End Property

        ''' <summary>A new style based on Normal; an existing name gives the existing style.</summary>
        Public Function Add(ByVal name As String) As CellStyle
            If Not _styles.ContainsKey(name) Then _styles.Add(name, New CellStyle(name, Normal))
            Return Item(name)
        End Function
    End Class

    ''' <summary>A block of cells from (r1, c1) to (r2, c2) of one grid.</summary>
    Public Class CellRange
        ''' <summary>
        ''' CellRange is a class here, so a range kept in MergedRanges or in a field is shared with
        ''' the variable it came from, and later changes to its r1, c1, r2 or c2 show through. The
        ''' library's CellRange is a structure, which is copied on assignment and when added to a
        ''' collection.
        ''' </summary>
        Friend Grid As C1FlexGrid
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer

        Public ReadOnly Property TopRow As Integer
            Get
                Return Math.Min(r1, r2)
            End Get
        End Property
        Friend ReadOnly Property BottomRow As Integer
            Get
                Return Math.Max(r1, r2)
            End Get
        End Property
        Friend ReadOnly Property LeftCol As Integer
            Get
                Return Math.Min(c1, c2)
            End Get
        End Property
        Friend ReadOnly Property RightCol As Integer
            Get
                Return Math.Max(c1, c2)
            End Get
        End Property
        Friend Function Contains(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return row >= TopRow AndAlso row <= BottomRow AndAlso col >= LeftCol AndAlso col <= RightCol
        End Function
        Private Iterator Function Cells() As IEnumerable(Of Cell)
            For r As Integer = TopRow To BottomRow
                For c As Integer = LeftCol To RightCol
                    Yield Grid.CellAt(r, c)
                Next
            Next
        End Function

        ''' <summary>The top-left cell's data; setting it sets every cell of the range.</summary>
        Public Property Data As Object
            Get
                Return Grid.GetData(TopRow, LeftCol)
            End Get
            Set(value As Object)
                For r As Integer = TopRow To BottomRow
                    For c As Integer = LeftCol To RightCol
                        Grid.SetData(r, c, value)
                    Next
                Next
            End Set
        End Property
        Public Property Style As CellStyle
            Get
                Return Grid.CellAt(TopRow, LeftCol).Style
            End Get
            Set(value As CellStyle)
                For Each cl As Cell In Cells()
                    cl.Style = value
                Next
                Grid.Invalidate()
            End Set
        End Property
        ''' <summary>A style of the range's own, starting from the top-left cell's settings.</summary>
        Public ReadOnly Property StyleNew As CellStyle
            Get
                Dim old As CellStyle = Grid.CellAt(TopRow, LeftCol).Style
                Dim s As CellStyle = If(old Is Nothing, New CellStyle("", Grid.BaseStyleOf(TopRow, LeftCol)), If(old.Name = "", old.CloneUnnamed(), New CellStyle("", old)))
                Style = s
                Return s
            End Get
        End Property
        Public Sub Clear(ByVal flags As ClearFlags)
            For Each cl As Cell In Cells()
                If (flags And ClearFlags.Content) <> 0 Then cl.Data = Nothing : cl.Check = Nothing : cl.Image = Nothing
                If (flags And ClearFlags.Style) <> 0 Then cl.Style = Nothing
            Next
            Grid.Invalidate()
        End Sub
    End Class

    Public Class CellRangeCollection
        Inherits System.Collections.ObjectModel.Collection(Of CellRange)
    End Class

    Friend Class Cell
        Public Data As Object
        Public Style As CellStyle
        Public Check As CheckEnum?
        Public Image As Image
    End Class

    ''' <summary>What rows and columns share.</summary>
    Public MustInherit Class RowCol
        Friend Grid As C1FlexGrid
        Private _style As CellStyle
        Private _visible As Boolean = True
        Public Property AllowEditing As Boolean = True
        Public Property AllowMerging As Boolean
        Public Property UserData As Object
        Public Property EditMask As String = ""
        Public Property ComboList As String = ""
        Public Property Editor As Control
        Public Property DataType As Type
        Public Property DataMap As IDictionary
        Public MustOverride ReadOnly Property Index As Integer
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If Grid IsNot Nothing Then Grid.LayoutChanged()
            End Set
        End Property

        ''' <summary>The row's or column's own style, made on first use.</summary>
        Public ReadOnly Property Style As CellStyle
            Get
                If _style Is Nothing Then _style = New CellStyle("", Nothing)
                Return _style
            End Get
        End Property
        Friend ReadOnly Property StyleIfAny As CellStyle
            Get
                Return _style
            End Get
        End Property
        Public Property TextAlign As TextAlignEnum
            Get
                Return Style.TextAlign
            End Get
            Set(value As TextAlignEnum)
                Style.TextAlign = value
                If Grid IsNot Nothing Then Grid.Invalidate()
            End Set
        End Property
    End Class

    Public Class Row
        Inherits RowCol
        Friend ReadOnly Cells As New Dictionary(Of Column, Cell)
        Public Property Height As Integer = -1
        Public Overrides ReadOnly Property Index As Integer
            Get
                Return Grid.Rows.IndexOf(Me)
            End Get
        End Property
        Public Property HeightDisplay As Integer
            Get
                Return If(Height < 0, Grid.Rows.DefaultSize, Height)
            End Get
            Set(value As Integer)
                Height = value
                Grid.LayoutChanged()
            End Set
        End Property
    End Class

    Public Class Column
        Inherits RowCol
        Public Property Name As String = ""
        Private _width As Integer = -1
        Public Overrides ReadOnly Property Index As Integer
            Get
                Return Grid.Cols.IndexOf(Me)
            End Get
        End Property
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                If Grid IsNot Nothing Then Grid.LayoutChanged()
            End Set
        End Property
        Public Property WidthDisplay As Integer
            Get
                Return If(_width < 0, Grid.Cols.DefaultSize, _width)
            End Get
            Set(value As Integer)
                Width = value
            End Set
        End Property
        ''' <summary>The text of the column's cell in row 0.</summary>
        Public Property Caption As String
            Get
                Return If(Grid.Rows.Count > 0, CStr(Grid.GetData(0, Index)), "")
            End Get
            Set(value As String)
                If Grid.Rows.Count > 0 Then Grid.SetData(0, Index, value)
            End Set
        End Property
    End Class

    ''' <summary>Rows or columns of a grid; the first Fixed ones are headers.</summary>
    Public MustInherit Class RowColCollection(Of T As {RowCol, New})
        Inherits System.Collections.ObjectModel.Collection(Of T)
        Friend Grid As C1FlexGrid
        Private _fixed As Integer = 1
        Public Property DefaultSize As Integer

        Public Property Fixed As Integer
            Get
                Return _fixed
            End Get
            Set(value As Integer)
                _fixed = value
                Grid.LayoutChanged()
            End Set
        End Property
        Public Shadows Property Count As Integer
            Get
                Return MyBase.Count
            End Get
            Set(value As Integer)
                Grid.FinishEditing(False)
                While MyBase.Count < value
                    Add()
                End While
                While MyBase.Count > value
                    RemoveAt(MyBase.Count - 1)
                End While
            End Set
        End Property
        Public Shadows Function Add() As T
            Dim item As New T
            MyBase.Add(item)
            Return item
        End Function
        Public Shadows Sub Remove(ByVal index As Integer)
            Grid.FinishEditing(False)
            RemoveAt(index)
        End Sub
        Public Sub Move(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            Dim item As T = Me(oldIndex)
            MyBase.RemoveItem(oldIndex)
            MyBase.InsertItem(newIndex, item)
            Grid.LayoutChanged()
        End Sub
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            item.Grid = Grid
            MyBase.InsertItem(index, item)
            Grid.LayoutChanged()
        End Sub
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim item As T = Me(index)
            MyBase.RemoveItem(index)
            Removed(item)
            Grid.LayoutChanged()
        End Sub
        Protected Overridable Sub Removed(ByVal item As T)
        End Sub
    End Class

    Public Class RowCollection
        Inherits RowColCollection(Of Row)
    End Class

    Public Class ColumnCollection
        Inherits RowColCollection(Of Column)
        Protected Overrides Sub Removed(ByVal item As Column)
            For Each r As Row In Grid.Rows
                r.Cells.Remove(item)
            Next
        End Sub
    End Class

    ''' <summary>The grid control.</summary>
    Public Class C1FlexGrid
        Inherits ScrollableControl
        Implements ISupportInitialize

        Private ReadOnly _rows As New RowCollection
        Private ReadOnly _cols As New ColumnCollection
        Private ReadOnly _styles As New CellStyleCollection
        Private ReadOnly _mergedRanges As New CellRangeCollection
        Private _row As Integer = -1
        Private _col As Integer = -1
        Private _rowSel As Integer = -1
        Private _colSel As Integer = -1
        Private _redraw As Boolean = True
        Private _editor As Control
        Private _editRow As Integer
        Private _editCol As Integer
        Private _columnInfo As String = ""
        Private _styleInfo As String = ""
        Private _scrollBars As ScrollBars = ScrollBars.Both

        Public Event AfterEdit As EventHandler(Of RowColEventArgs)
        Public Event BeforeEdit As EventHandler(Of RowColEventArgs)
        Public Event StartEdit As EventHandler(Of RowColEventArgs)
        Public Event LeaveEdit As EventHandler(Of RowColEventArgs)
        Public Event SetupEditor As EventHandler(Of RowColEventArgs)
        Public Event CellChecked As EventHandler(Of RowColEventArgs)
        Public Event CellChanged As EventHandler(Of RowColEventArgs)
        Public Event KeyPressEdit As EventHandler(Of KeyPressEditEventArgs)
        Public Event KeyDownEdit As EventHandler(Of KeyEditEventArgs)
        Public Event SelChange As EventHandler
        Public Event AfterRowColChange As EventHandler(Of RangeEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            _rows.Grid = Me
            _cols.Grid = Me
            _rows.DefaultSize = 20
            _cols.DefaultSize = 75
            _rows.Count = 50
            _cols.Count = 10
            AutoScroll = True
            BackColor = SystemColors.Window
        End Sub

#Region "settings the dialogs set and the grid keeps"
        ''' <summary>
        ''' AllowSorting through BorderStyle are only stored; nothing here reads them. Whatever they
        ''' are set to, this grid never sorts, drags or resizes, never copies to the clipboard and
        ''' never draws a control border, whereas the library acts on each of them.
        ''' </summary>
        Public Property AllowSorting As AllowSortingEnum
        Public Property AllowDragging As AllowDraggingEnum
        Public Property AllowResizing As AllowResizingEnum
        Public Property AutoClipboard As Boolean
        Public Property AutoResize As Boolean
        Public Property AutoGenerateColumns As Boolean
        Public Property ScrollOptions As ScrollFlags
        Public Property ShowSortPosition As ShowSortPositionEnum
        Public Property ShowButtons As ShowButtonsEnum
        Public Property EditOptions As EditFlags
        Public Property BorderStyle As Util.BaseControls.BorderStyleEnum
        Public Property AllowEditing As Boolean = True
        Public Property KeyActionEnter As KeyActionEnum
        Public Property SelectionMode As SelectionModeEnum
        Public Property HighLight As HighLightEnum
        Public Property ExtendLastCol As Boolean
        Public Property AllowMerging As AllowMergingEnum
        Public Property AllowMergingFixed As AllowMergingEnum
        Public Property ComboList As String = ""
#End Region

        Public ReadOnly Property Rows As RowCollection
            Get
                Return _rows
            End Get
        End Property
        Public ReadOnly Property Cols As ColumnCollection
            Get
                Return _cols
            End Get
        End Property
        Public ReadOnly Property Styles As CellStyleCollection
            Get
                Return _styles
            End Get
        End Property
        Public ReadOnly Property MergedRanges As CellRangeCollection
            Get
                Return _mergedRanges
            End Get
        End Property
        ''' <summary>The editor while a cell is edited, else Nothing.</summary>
        Public ReadOnly Property Editor As Control
            Get
                Return _editor
            End Get
        End Property

        Public Property ScrollBars As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(value As ScrollBars)
                _scrollBars = value
                AutoScroll = value <> ScrollBars.None
                LayoutChanged()
            End Set
        End Property

        ''' <summary>Paints only while True; setting it True repaints.</summary>
        Public Property Redraw As Boolean
            Get
                Return _redraw
            End Get
            Set(value As Boolean)
                _redraw = value
                If value Then LayoutChanged()
            End Set
        End Property

        ''' <summary>Entries "Cols{Count:n;Fixed:n;}", "Rows{...}" and "ColN{Width:n;Name:s;Visible:b;}".</summary>
        Public Property ColumnInfo As String
            Get
                Return _columnInfo
            End Get
            Set(value As String)
                _columnInfo = If(value, "")
                For Each m As Match In Regex.Matches(_columnInfo, "(\w+)\s*\{([^}]*)\}")
                    Dim target As String = m.Groups(1).Value
                    For Each p As Match In Regex.Matches(m.Groups(2).Value, "(\w+)\s*:\s*([^;]*);?")
                        Dim v As String = p.Groups(2).Value.Trim()
                        Dim n As Integer = If(Regex.IsMatch(target, "^Col\d+$"), CInt(target.Substring(3)), -1)
                        Select Case If(n >= 0, "Col", target) & "." & p.Groups(1).Value
                            Case "Cols.Count" : _cols.Count = CInt(v)
                            Case "Cols.Fixed" : _cols.Fixed = CInt(v)
                            Case "Rows.Count" : _rows.Count = CInt(v)
                            Case "Rows.Fixed" : _rows.Fixed = CInt(v)
                            Case "Col.Width" : _cols(n).Width = CInt(v)
                            Case "Col.Name" : _cols(n).Name = v
                            Case "Col.Visible" : _cols(n).Visible = CBool(v)
                            Case "Col.DataType" : _cols(n).DataType = Type.GetType(v)
                        End Select
                    Next
                Next
            End Set
        End Property

        ''' <summary>Entries "Name{BackColor:c;ForeColor:c;TextAlign:a;}"; a new name adds a style.</summary>
        Public Property StyleInfo As String
            Get
                Return _styleInfo
            End Get
            Set(value As String)
                _styleInfo = If(value, "")
                For Each m As Match In Regex.Matches(_styleInfo, "(\w+)\s*\{([^}]*)\}")
                    _styles.Add(m.Groups(1).Value).ParseSettings(m.Groups(2).Value)
                Next
                Invalidate()
            End Set
        End Property

#Region "data"
        Friend Function CellAt(ByVal row As Integer, ByVal col As Integer) As Cell
            Dim r As Row = _rows(row)
            Dim c As Column = _cols(col)
            Dim cl As Cell = Nothing
            If Not r.Cells.TryGetValue(c, cl) Then
                cl = New Cell
                r.Cells.Add(c, cl)
            End If
            Return cl
        End Function

        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Return GetData(row, col)
            End Get
            Set(value As Object)
                SetData(row, col, value)
            End Set
        End Property

        Public Function GetData(ByVal row As Integer, ByVal col As Integer) As Object
            Dim cl As Cell = Nothing
            If _rows(row).Cells.TryGetValue(_cols(col), cl) Then Return cl.Data
            Return Nothing
        End Function

        ''' <summary>Stores the value, converted to the cell's data type where it converts; a change raises CellChanged.</summary>
        Public Function SetData(ByVal row As Integer, ByVal col As Integer, ByVal value As Object, Optional ByVal coerce As Boolean = True) As Boolean
            Dim t As Type = DataTypeOf(row, col)
            If coerce AndAlso value IsNot Nothing AndAlso t IsNot Nothing AndAlso Not t.IsInstanceOfType(value) Then
                ' A value that fails to convert is stored as it stands, and True is still
                ' returned. The library's SetData returns False when coercion fails.
                Try
                    value = Convert.ChangeType(value, t)
                Catch ex As Exception
                End Try
            End If
            Dim cl As Cell = CellAt(row, col)
            If Object.Equals(cl.Data, value) Then Return True
            cl.Data = value
            Invalidate()
            RaiseEvent CellChanged(Me, New RowColEventArgs(row, col))
            Return True
        End Function

        Private Function DataTypeOf(ByVal row As Integer, ByVal col As Integer) As Type
            Dim s As CellStyle = StyleOf(row, col)
            Return If(s.DataType, If(_rows(row).DataType, _cols(col).DataType))
        End Function

        Private Function DataMapOf(ByVal row As Integer, ByVal col As Integer) As IDictionary
            Return If(StyleOf(row, col).DataMap, If(_rows(row).DataMap, _cols(col).DataMap))
        End Function

        ''' <summary>The text a cell shows: its data through the data map, if any (a fixed row shows its own text).</summary>
        Private Function DisplayText(ByVal row As Integer, ByVal col As Integer) As String
            Dim data As Object = GetData(row, col)
            If data Is Nothing Then Return ""
            Dim map As IDictionary = DataMapOf(row, col)
            If map IsNot Nothing AndAlso row >= _rows.Fixed AndAlso map.Contains(data) Then Return Convert.ToString(map(data))
            Return data.ToString()
        End Function

        ''' <summary>A Boolean cell is a check box whose state is its data.</summary>
        Public Sub SetCellCheck(ByVal row As Integer, ByVal col As Integer, ByVal check As CheckEnum)
            If DataTypeOf(row, col) Is GetType(Boolean) Then SetData(row, col, check = CheckEnum.Checked) : Return
            CellAt(row, col).Check = check
            Invalidate()
        End Sub
        Public Function GetCellCheck(ByVal row As Integer, ByVal col As Integer) As CheckEnum
            ' A cell without a check box gives Unchecked here. The library's CheckEnum also has a
            ' None value, which it returns for such a cell.
            Return If(CheckOf(row, col), CheckEnum.Unchecked)
        End Function
        Private Function CheckOf(ByVal row As Integer, ByVal col As Integer) As CheckEnum?
            If row >= _rows.Fixed AndAlso DataTypeOf(row, col) Is GetType(Boolean) Then
                Return If(Object.Equals(GetData(row, col), True), CheckEnum.Checked, CheckEnum.Unchecked)
            End If
            Return CellAt(row, col).Check
        End Function
        Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal image As Image)
            CellAt(row, col).Image = image
            Invalidate()
        End Sub

        ''' <summary>Clears what the flags name from every cell; Everything also drops the merged ranges.</summary>
        Public Sub Clear(Optional ByVal flags As ClearFlags = ClearFlags.All)
            FinishEditing(False)
            If _rows.Count > 0 AndAlso _cols.Count > 0 Then GetCellRange(0, 0, _rows.Count - 1, _cols.Count - 1).Clear(flags)
            If (flags And ClearFlags.UserData) <> 0 Then
                For Each rc As RowCol In _rows.Cast(Of RowCol).Concat(_cols)
                    rc.UserData = Nothing
                Next
            End If
            If flags = ClearFlags.Everything Then _mergedRanges.Clear()
        End Sub

        Public Function GetCellRange(ByVal row As Integer, ByVal col As Integer) As CellRange
            Return GetCellRange(row, col, row, col)
        End Function
        Public Function GetCellRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As CellRange
            Return New CellRange With {.Grid = Me, .r1 = r1, .c1 = c1, .r2 = r2, .c2 = c2}
        End Function

        ''' <summary>Widths that fit each column's widest text.</summary>
        Public Sub AutoSizeCols()
            Using g As Graphics = CreateGraphics()
                For c As Integer = 0 To _cols.Count - 1
                    Dim w As Integer = 0
                    For r As Integer = 0 To _rows.Count - 1
                        w = Math.Max(w, CInt(g.MeasureString(DisplayText(r, c), StyleOf(r, c).Font).Width) + 6)
                    Next
                    If w > 0 Then _cols(c).Width = w
                Next
            End Using
        End Sub
#End Region

#Region "cursor and selection"
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(value As Integer)
                [Select](value, _col)
            End Set
        End Property
        Public Property Col As Integer
            Get
                Return _col
            End Get
            Set(value As Integer)
                [Select](_row, value)
            End Set
        End Property
        Public Property RowSel As Integer
            Get
                Return _rowSel
            End Get
            Set(value As Integer)
                _rowSel = value
                Invalidate()
                RaiseEvent SelChange(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property ColSel As Integer
            Get
                Return _colSel
            End Get
            Set(value As Integer)
                _colSel = value
                Invalidate()
                RaiseEvent SelChange(Me, EventArgs.Empty)
            End Set
        End Property
        Public ReadOnly Property CursorCell As CellRange
            Get
                Return GetCellRange(_row, _col)
            End Get
        End Property

        ''' <summary>Moves the cursor to a cell, ending any edit; raises AfterRowColChange and SelChange.</summary>
        Public Overloads Sub [Select](ByVal row As Integer, ByVal col As Integer)
            FinishEditing(True)
            Dim old As CellRange = CursorCell
            _row = row : _col = col : _rowSel = row : _colSel = col
            ScrollIntoView(row, col)
            Invalidate()
            If old.r1 <> row OrElse old.c1 <> col Then RaiseEvent AfterRowColChange(Me, New RangeEventArgs(CursorCell))
            RaiseEvent SelChange(Me, EventArgs.Empty)
        End Sub

        Private Function IsSelected(ByVal row As Integer, ByVal col As Integer) As Boolean
            If _row < _rows.Fixed OrElse _row >= _rows.Count Then Return False
            If SelectionMode = SelectionModeEnum.Row Then Return row >= Math.Min(_row, _rowSel) AndAlso row <= Math.Max(_row, _rowSel)
            Return GetCellRange(_row, _col, _rowSel, _colSel).Contains(row, col)
        End Function
#End Region

#Region "layout and painting"
        ''' <summary>Keeps the cursor inside the grid and fits the scroll area to the rows and columns.</summary>
        Friend Sub LayoutChanged()
            _row = Math.Min(_row, _rows.Count - 1) : _rowSel = Math.Min(_rowSel, _rows.Count - 1)
            _col = Math.Min(_col, _cols.Count - 1) : _colSel = Math.Min(_colSel, _cols.Count - 1)
            ' Once there is a scrollable cell, the cursor stands on one (the first), as the dialogs read it.
            If _row < _rows.Fixed AndAlso _rows.Count > _rows.Fixed AndAlso _cols.Count > _cols.Fixed Then _row = _rows.Fixed : _rowSel = _row : _col = Math.Max(_col, _cols.Fixed) : _colSel = _col
            If Not _redraw Then Return
            Dim w As Integer = 0, h As Integer = 0
            For Each c As Column In _cols
                If c.Visible Then w += c.WidthDisplay
            Next
            For Each r As Row In _rows
                If r.Visible Then h += r.HeightDisplay
            Next
            AutoScrollMinSize = New Size(If(_scrollBars And ScrollBars.Horizontal, w, 0), If(_scrollBars And ScrollBars.Vertical, h, 0))
            Invalidate()
        End Sub

        Private Function ColWidth(ByVal c As Integer) As Integer
            If Not _cols(c).Visible Then Return 0
            Dim w As Integer = _cols(c).WidthDisplay
            If ExtendLastCol AndAlso c = _cols.Count - 1 Then w = Math.Max(w, ClientSize.Width - ColLeft(c))
            Return w
        End Function

        ''' <summary>Left edge of a column on screen; fixed columns do not scroll.</summary>
        Private Function ColLeft(ByVal c As Integer) As Integer
            Dim x As Integer = If(c >= _cols.Fixed, AutoScrollPosition.X, 0)
            For i As Integer = 0 To c - 1
                If _cols(i).Visible Then x += _cols(i).WidthDisplay
            Next
            Return x
        End Function
        Private Function RowTop(ByVal r As Integer) As Integer
            Dim y As Integer = If(r >= _rows.Fixed, AutoScrollPosition.Y, 0)
            For i As Integer = 0 To r - 1
                If _rows(i).Visible Then y += _rows(i).HeightDisplay
            Next
            Return y
        End Function
        Private Function RowHeight(ByVal r As Integer) As Integer
            Return If(_rows(r).Visible, _rows(r).HeightDisplay, 0)
        End Function

        Private Function FixedSize() As Size
            Return New Size(ColLeft(Math.Min(_cols.Fixed, _cols.Count)) - If(_cols.Fixed < _cols.Count, AutoScrollPosition.X, 0),
                            RowTop(Math.Min(_rows.Fixed, _rows.Count)) - If(_rows.Fixed < _rows.Count, AutoScrollPosition.Y, 0))
        End Function

        Private Function RangeBounds(ByVal cr As CellRange) As Rectangle
            Dim x As Integer = ColLeft(cr.LeftCol), y As Integer = RowTop(cr.TopRow)
            Return New Rectangle(x, y, ColLeft(cr.RightCol) + ColWidth(cr.RightCol) - x, RowTop(cr.BottomRow) + RowHeight(cr.BottomRow) - y)
        End Function

        ''' <summary>The range a cell is drawn in: a merged range, or the cell alone.</summary>
        Private Function MergedRangeOf(ByVal row As Integer, ByVal col As Integer) As CellRange
            ' Under Free merging the ranges set apart come first too (the actual-capacity dialog's B
            ' system grid adds its headings, its two-row values and, to keep them apart, its split cells).
            If AllowMerging = AllowMergingEnum.Custom OrElse AllowMerging = AllowMergingEnum.Free Then
                ' Ranges in the collection are merged under Free as well as Custom here. The
                ' library applies MergedRanges only when AllowMerging is Custom.
                For Each cr As CellRange In _mergedRanges
                    If cr.Contains(row, col) Then Return GetCellRange(cr.TopRow, cr.LeftCol, cr.BottomRow, cr.RightCol)
                Next
            End If
            Dim isFixed As Boolean = row < _rows.Fixed OrElse col < _cols.Fixed
            Dim mode As AllowMergingEnum = If(isFixed AndAlso AllowMergingFixed <> AllowMergingEnum.None, AllowMergingFixed, AllowMerging)
            Dim result As CellRange = GetCellRange(row, col)
            If mode = AllowMergingEnum.Free OrElse (mode = AllowMergingEnum.FixedOnly AndAlso isFixed) Then
                Dim text As String = DisplayText(row, col)
                If text = "" Then Return result
                If _rows(row).AllowMerging Then
                    While result.c1 > 0 AndAlso DisplayText(row, result.c1 - 1) = text : result.c1 -= 1 : End While
                    While result.c2 < _cols.Count - 1 AndAlso DisplayText(row, result.c2 + 1) = text : result.c2 += 1 : End While
                End If
                ' A column's caption set over its fixed rows is one header cell (table edit's unit grids
                ' flag only column 0); a flagged column merges below them too.
                Dim lastRow As Integer = If(_cols(col).AllowMerging, _rows.Count, _rows.Fixed) - 1
                If (_cols(col).AllowMerging OrElse row < _rows.Fixed) AndAlso result.c1 = result.c2 Then
                    While result.r1 > 0 AndAlso DisplayText(result.r1 - 1, col) = text : result.r1 -= 1 : End While
                    While result.r2 < lastRow AndAlso DisplayText(result.r2 + 1, col) = text : result.r2 += 1 : End While
                End If
            End If
            Return result
        End Function

        Friend Function BaseStyleOf(ByVal row As Integer, ByVal col As Integer) As CellStyle
            Return If(row < _rows.Fixed OrElse col < _cols.Fixed, _styles.Fixed, _styles.Normal)
        End Function

        ''' <summary>The cell's own style, else its row's, else (below the fixed rows) its column's, else Fixed or Normal.</summary>
        Private Function StyleOf(ByVal row As Integer, ByVal col As Integer) As CellStyle
            Dim cl As Cell = Nothing
            If _rows(row).Cells.TryGetValue(_cols(col), cl) AndAlso cl.Style IsNot Nothing Then Return cl.Style
            Dim baseStyle As CellStyle = BaseStyleOf(row, col)
            Dim own As CellStyle = If(_rows(row).StyleIfAny, If(row < _rows.Fixed, Nothing, _cols(col).StyleIfAny))
            If own Is Nothing Then Return baseStyle
            own.Parent = baseStyle
            Return own
        End Function

        Private Shared Function ToFormat(ByVal s As CellStyle) As StringFormat
            Dim f As New StringFormat With {.Trimming = s.Trimming, .FormatFlags = If(s.WordWrap, 0, StringFormatFlags.NoWrap)}
            Dim name As String = s.TextAlign.ToString()
            f.Alignment = If(name.StartsWith("Left"), StringAlignment.Near, If(name.StartsWith("Right"), StringAlignment.Far, StringAlignment.Center))
            f.LineAlignment = If(name.EndsWith("Top"), StringAlignment.Near, If(name.EndsWith("Bottom"), StringAlignment.Far, StringAlignment.Center))
            Return f
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If Not _redraw Then Return
            Dim g As Graphics = e.Graphics
            g.Clear(_styles.EmptyArea.BackColor)
            Dim fixedArea As Size = FixedSize()
            Dim drawn As New HashSet(Of String)
            ' Scrolling cells first, then fixed rows, fixed columns and their corner on top.
            For pass As Integer = 0 To 3
                For r As Integer = 0 To _rows.Count - 1
                    For c As Integer = 0 To _cols.Count - 1
                        Dim fr As Boolean = r < _rows.Fixed, fc As Boolean = c < _cols.Fixed
                        If pass <> If(fr, 2, 0) + If(fc, 1, 0) OrElse RowHeight(r) = 0 OrElse ColWidth(c) = 0 Then Continue For
                        Dim cr As CellRange = MergedRangeOf(r, c)
                        If Not drawn.Add(pass & ":" & cr.TopRow & "," & cr.LeftCol & "," & cr.BottomRow & "," & cr.RightCol) Then Continue For
                        Dim clip As New Rectangle(If(fc, 0, fixedArea.Width), If(fr, 0, fixedArea.Height), ClientSize.Width, ClientSize.Height)
                        g.SetClip(clip)
                        DrawCell(g, cr, RangeBounds(cr))
                    Next
                Next
            Next
            g.ResetClip()
        End Sub

        Private Sub DrawCell(ByVal g As Graphics, ByVal cr As CellRange, ByVal rect As Rectangle)
            Dim r As Integer = cr.TopRow, c As Integer = cr.LeftCol
            Dim s As CellStyle = StyleOf(r, c)
            Dim selected As Boolean = r >= _rows.Fixed AndAlso c >= _cols.Fixed AndAlso IsSelected(r, c) AndAlso
                (HighLight = HighLightEnum.Always OrElse (HighLight = HighLightEnum.WithFocus AndAlso ContainsFocus))
            Using back As New SolidBrush(If(selected, _styles.Highlight.BackColor, s.BackColor))
                g.FillRectangle(back, rect)
            End Using
            Dim cl As Cell = CellAt(r, c)
            Dim textRect As Rectangle = Rectangle.Inflate(rect, -2, -1)
            Dim check As CheckEnum? = CheckOf(r, c)
            If check.HasValue Then
                ControlPaint.DrawCheckBox(g, textRect.X, rect.Y + (rect.Height - 13) \ 2, 13, 13, If(check.Value = CheckEnum.Checked, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                textRect.X += 15 : textRect.Width -= 15
            End If
            If cl.Image IsNot Nothing Then
                g.DrawImage(cl.Image, textRect.X, rect.Y + (rect.Height - cl.Image.Height) \ 2)
                textRect.X += cl.Image.Width + 2 : textRect.Width -= cl.Image.Width + 2
            End If
            Using fore As New SolidBrush(If(selected, _styles.Highlight.ForeColor, s.ForeColor)), f As StringFormat = ToFormat(s)
                If cl.Check.HasValue OrElse Not check.HasValue Then g.DrawString(DisplayText(r, c), s.Font, fore, textRect, f)
            End Using
            If s.Border.Style <> BorderStyleEnum.None Then
                Using p As New Pen(s.Border.Color)
                    g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                    If s.Border.Direction = BorderDirEnum.Both Then g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                End Using
            End If
            If r = _row AndAlso c = _col AndAlso Focused AndAlso _editor Is Nothing Then ControlPaint.DrawFocusRectangle(g, rect)
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            _styles.Normal.Font = Font
        End Sub

        Protected Overrides Sub OnScroll(ByVal se As ScrollEventArgs)
            FinishEditing(True)
            MyBase.OnScroll(se)
            Invalidate()
        End Sub
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Invalidate()
        End Sub

        Private Sub ScrollIntoView(ByVal row As Integer, ByVal col As Integer)
            If row < _rows.Fixed OrElse col < _cols.Fixed OrElse row >= _rows.Count OrElse col >= _cols.Count Then Return
            Dim rect As Rectangle = RangeBounds(GetCellRange(row, col))
            Dim fixedArea As Size = FixedSize()
            Dim p As New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y)
            If rect.Top < fixedArea.Height Then p.Y -= fixedArea.Height - rect.Top
            If rect.Bottom > ClientSize.Height Then p.Y += rect.Bottom - ClientSize.Height
            If rect.Left < fixedArea.Width Then p.X -= fixedArea.Width - rect.Left
            If rect.Right > ClientSize.Width Then p.X += rect.Right - ClientSize.Width
            AutoScrollPosition = p
        End Sub

        Private Function HitTest(ByVal pt As Point, ByRef row As Integer, ByRef col As Integer) As Boolean
            Dim fixedArea As Size = FixedSize()
            row = -1 : col = -1
            For r As Integer = 0 To _rows.Count - 1
                Dim y As Integer = RowTop(r)
                If (r < _rows.Fixed) = (pt.Y < fixedArea.Height) AndAlso pt.Y >= y AndAlso pt.Y < y + RowHeight(r) Then row = r
            Next
            For c As Integer = 0 To _cols.Count - 1
                Dim x As Integer = ColLeft(c)
                If (c < _cols.Fixed) = (pt.X < fixedArea.Width) AndAlso pt.X >= x AndAlso pt.X < x + ColWidth(c) Then col = c
            Next
            Return row >= 0 AndAlso col >= 0
        End Function
#End Region

#Region "mouse and keys"
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim r As Integer, c As Integer
            If Not HitTest(e.Location, r, c) OrElse r < _rows.Fixed OrElse c < _cols.Fixed Then Return
            If (Control.ModifierKeys And Keys.Shift) <> 0 AndAlso _row >= _rows.Fixed Then
                FinishEditing(True)
                _rowSel = r : _colSel = c
                Invalidate()
                RaiseEvent SelChange(Me, EventArgs.Empty)
                Return
            End If
            [Select](r, c)
            If e.Button <> MouseButtons.Left Then Return
            If CheckOf(r, c).HasValue Then
                ToggleCheck(r, c)
            ElseIf ListOf(c) <> "" OrElse DataMapOf(r, c) IsNot Nothing OrElse TypeOf _cols(c).Editor Is ComboBox Then
                ' A cell with a list (the room manager's floors, the wizard's types and rooms) opens it at the click.
                StartEditing(r, c, Nothing)
                If TypeOf _editor Is ComboBox Then CType(_editor, ComboBox).DroppedDown = True
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim r As Integer, c As Integer
            If HitTest(e.Location, r, c) AndAlso r = _row AndAlso c = _col AndAlso Not CheckOf(r, c).HasValue Then StartEditing(r, c, Nothing)
        End Sub

        Private Sub ToggleCheck(ByVal r As Integer, ByVal c As Integer)
            If Not CanEdit(r, c) Then Return
            SetCellCheck(r, c, If(GetCellCheck(r, c) = CheckEnum.Checked, CheckEnum.Unchecked, CheckEnum.Checked))
            RaiseEvent CellChecked(Me, New RowColEventArgs(r, c))
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Return
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse _row < 0 OrElse _col < 0 Then Return
            Dim r As Integer = _row, c As Integer = _col
            Select Case e.KeyCode
                Case Keys.Up : r = Math.Max(_rows.Fixed, r - 1)
                Case Keys.Down : r = Math.Min(_rows.Count - 1, r + 1)
                Case Keys.Left : c = Math.Max(_cols.Fixed, c - 1)
                Case Keys.Right : c = Math.Min(_cols.Count - 1, c + 1)
                Case Keys.F2 : StartEditing(r, c, Nothing) : Return
                Case Keys.Return
                    ' With None, the only other value of this enum, Enter leaves the cursor where
                    ' it is. The library's default for KeyActionEnter moves down a row, a value
                    ' this enum lacks.
                    If KeyActionEnter = KeyActionEnum.MoveAcross Then
                        If c < _cols.Count - 1 Then
                            c += 1
                        ElseIf r < _rows.Count - 1 Then
                            c = _cols.Fixed : r += 1
                        End If
                    End If
                Case Else : Return
            End Select
            e.Handled = True
            If r <> _row OrElse c <> _col Then [Select](r, c)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse _row < _rows.Fixed OrElse _col < _cols.Fixed OrElse _row >= _rows.Count OrElse _col >= _cols.Count Then Return
            If CheckOf(_row, _col).HasValue Then
                If e.KeyChar = " "c Then ToggleCheck(_row, _col)
            ElseIf Not Char.IsControl(e.KeyChar) Then
                StartEditing(_row, _col, e.KeyChar)
            End If
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)
            If (_row < _rows.Fixed OrElse _col < _cols.Fixed) AndAlso _rows.Count > _rows.Fixed AndAlso _cols.Count > _cols.Fixed Then
                [Select](_rows.Fixed, _cols.Fixed)
            End If
            Invalidate()
        End Sub
        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            Invalidate()
        End Sub
#End Region

#Region "editing"
        Private Function CanEdit(ByVal r As Integer, ByVal c As Integer) As Boolean
            Return AllowEditing AndAlso _rows(r).AllowEditing AndAlso _cols(c).AllowEditing AndAlso r >= _rows.Fixed AndAlso c >= _cols.Fixed
        End Function

        ''' <summary>Shows an editor over the cell: the column's own, a list for a combo list or data map, else a text box.</summary>
        Private Sub StartEditing(ByVal r As Integer, ByVal c As Integer, ByVal firstChar As Char?)
            If _editor IsNot Nothing OrElse Not CanEdit(r, c) Then Return
            Dim e As New RowColEventArgs(r, c)
            RaiseEvent BeforeEdit(Me, e)
            If e.Cancel Then Return
            RaiseEvent StartEdit(Me, e)
            If e.Cancel Then Return
            Dim list As String = ListOf(c)
            Dim map As IDictionary = DataMapOf(r, c)
            Dim ed As Control = _cols(c).Editor
            If ed Is Nothing AndAlso (list <> "" OrElse map IsNot Nothing) Then
                Dim cb As New ComboBox With {.DropDownStyle = If(list.StartsWith("|") OrElse map IsNot Nothing AndAlso list <> "", ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)}
                If map IsNot Nothing Then
                    For Each v As Object In map.Values
                        cb.Items.Add(Convert.ToString(v))
                    Next
                Else
                    cb.Items.AddRange(list.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries))
                End If
                ed = cb
            ElseIf ed Is Nothing Then
                ' An edit mask only caps the text box's length at the mask's length here. The
                ' characters typed are not checked against the mask, whereas the library's
                ' EditMask enforces the character kinds and literals it names.
                ed = New TextBox With {.BorderStyle = Windows.Forms.BorderStyle.None, .MaxLength = If(_cols(c).EditMask <> "", _cols(c).EditMask.Length, 32767)}
            End If
            _editor = ed
            _editRow = r : _editCol = c
            ed.Bounds = RangeBounds(MergedRangeOf(r, c))
            ed.Text = DisplayText(r, c)
            ed.Font = StyleOf(r, c).Font
            Controls.Add(ed)
            RaiseEvent SetupEditor(Me, e)
            ed.Visible = True
            ed.Focus()
            If TypeOf ed Is TextBox Then
                Dim tb As TextBox = CType(ed, TextBox)
                If firstChar.HasValue Then tb.Text = firstChar.Value
                tb.SelectionStart = tb.TextLength
            ElseIf TypeOf ed Is ComboBox AndAlso firstChar.HasValue AndAlso CType(ed, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then
                ed.Text = firstChar.Value
                CType(ed, ComboBox).SelectionStart = 1
            End If
            AddHandler ed.KeyDown, AddressOf Editor_KeyDown
            AddHandler ed.KeyPress, AddressOf Editor_KeyPress
            AddHandler ed.Leave, AddressOf Editor_Leave
        End Sub

        Private Function ListOf(ByVal c As Integer) As String
            Return If(_cols(c).ComboList <> "", _cols(c).ComboList, ComboList)
        End Function

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Dim a As New KeyEditEventArgs(_editRow, _editCol, e.KeyData)
            RaiseEvent KeyDownEdit(Me, a)
            If a.Handled Then e.Handled = True : Return
            If e.KeyCode = Keys.Return Then
                e.SuppressKeyPress = True
                FinishEditing(True)
            ElseIf e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                FinishEditing(False)
            End If
        End Sub

        Private Sub Editor_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            Dim a As New KeyPressEditEventArgs(_editRow, _editCol, e.KeyChar)
            RaiseEvent KeyPressEdit(Me, a)
            If a.Handled Then e.Handled = True
        End Sub

        Private Sub Editor_Leave(ByVal sender As Object, ByVal e As EventArgs)
            FinishEditing(True)
        End Sub

        ''' <summary>Ends an edit; with commit the text goes into the cell (through the data map back to its key).</summary>
        Friend Sub FinishEditing(ByVal commit As Boolean)
            Dim ed As Control = _editor
            If ed Is Nothing Then Return
            _editor = Nothing
            RemoveHandler ed.KeyDown, AddressOf Editor_KeyDown
            RemoveHandler ed.KeyPress, AddressOf Editor_KeyPress
            RemoveHandler ed.Leave, AddressOf Editor_Leave
            Dim r As Integer = _editRow, c As Integer = _editCol
            If commit AndAlso r < _rows.Count AndAlso c < _cols.Count Then
                Dim value As Object = ed.Text
                Dim map As IDictionary = DataMapOf(r, c)
                If map IsNot Nothing Then
                    For Each k As Object In map.Keys
                        If Convert.ToString(map(k)) = ed.Text Then value = k
                    Next
                End If
                SetData(r, c, value)
            End If
            ed.Visible = False
            Controls.Remove(ed)
            If ed IsNot _cols(Math.Min(c, _cols.Count - 1)).Editor Then ed.Dispose()
            Focus()
            Invalidate()
            Dim e As New RowColEventArgs(r, c)
            RaiseEvent LeaveEdit(Me, e)
            If commit Then RaiseEvent AfterEdit(Me, e)
        End Sub
#End Region

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _redraw = False
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Redraw = True
        End Sub
    End Class

End Namespace
