' Applies a common setup to C1FlexGrid controls on one owner form and tracks them so the setup can
' be removed. Regist scales column widths for DPI, fixes the merge and Enter-key settings, applies
' styles and attaches six handlers. Unregist detaches those handlers, and Clear unregisters every
' tracked grid. The handlers make Return move to the next cell. While a grid has focus, it takes
' away the form's AcceptButton; while a grid is editing, it takes away the CancelButton. Both
' buttons are restored from backup fields shared by all grids.
Imports C1.Win.C1FlexGrid

Public Class FlexGridInitialize

    Public Const DefaultRowHeight As Integer = 20

    Private _ownerForm As Form = Nothing
    ''' <summary>
    ''' Holds the form's AcceptButton captured on the most recent grid Enter. It is shared by every
    ''' registered grid and restored on Leave.
    ''' </summary>
    Private _backupAcceptButton As IButtonControl = Nothing
    Private _backupCancelButton As IButtonControl = Nothing
    Private _gridList As List(Of C1FlexGrid)
    Private _root As Root = Nothing

#Region "コンストラクタ"
    Public Sub New(ByVal root As Root, ByVal ownerForm As Form)
        _root = root
        _ownerForm = ownerForm
        _gridList = New List(Of C1FlexGrid)
    End Sub
#End Region

    Public Sub Clear()
        ' Iterates backwards because Unregist removes each grid from _gridList. A forward loop
        ' would skip entries as the indices shift.
        For i As Integer = _gridList.Count - 1 To 0 Step -1
            Unregist(_gridList(i))
        Next
    End Sub

    Public Sub Regist(ByVal grid As C1FlexGrid)
        If grid Is Nothing = False Then
            ' Widths are converted on every call. Registering the same grid twice scales its
            ' widths twice, attaches its handlers twice and adds it to the list twice.
            For i As Integer = 0 To grid.Cols.Count - 1
                grid.Cols(i).WidthDisplay = _root.GetEnvDpiPixel(grid.Cols(i).WidthDisplay)
            Next

            ' The grid's own Return handling is turned off; the KeyDown and KeyDownEdit handlers
            ' move the cell instead.
            grid.KeyActionEnter = KeyActionEnum.None
            grid.AllowMerging = AllowMergingEnum.None
            grid.AllowMergingFixed = AllowMergingEnum.FixedOnly
            InitStyles(grid)

            AddHandler grid.Enter, AddressOf _grid_Enter
            AddHandler grid.Leave, AddressOf _grid_Leave
            AddHandler grid.KeyDown, AddressOf _grid_KeyDown
            AddHandler grid.KeyDownEdit, AddressOf _grid_KeyDownEdit
            AddHandler grid.StartEdit, AddressOf _grid_StartEdit
            AddHandler grid.LeaveEdit, AddressOf _grid_LeaveEdit

            grid.EditOptions = CType(95, EditFlags)

            _gridList.Add(grid)
        End If
    End Sub

    Public Sub Unregist(ByVal grid As C1FlexGrid)
        ' Unregistered grids are ignored. RemoveHandler and List.Remove each drop only one
        ' occurrence per call.
        If _gridList.Contains(grid) Then
            RemoveHandler grid.Enter, AddressOf _grid_Enter
            RemoveHandler grid.Leave, AddressOf _grid_Leave
            RemoveHandler grid.KeyDown, AddressOf _grid_KeyDown
            RemoveHandler grid.KeyDownEdit, AddressOf _grid_KeyDownEdit
            RemoveHandler grid.StartEdit, AddressOf _grid_StartEdit
            RemoveHandler grid.LeaveEdit, AddressOf _grid_LeaveEdit

            _gridList.Remove(grid)
        End If
    End Sub

    Protected Overridable Sub InitStyles(ByVal grid As C1FlexGrid)
        ' EmptyArea is the part of the control not covered by cells. It is painted in the window
        ' colour with no border. The method is Overridable, so a derived class can style more.
        Dim style As CellStyle = grid.Styles("EmptyArea")
        If style Is Nothing = False Then
            style.BackColor = SystemColors.Window
            style.Border.Style = BorderStyleEnum.None
        End If
    End Sub

    Private Sub MoveEntrerNextCell(ByVal grid As C1FlexGrid)
        ' Moves one column right. At the last column it wraps to the first non-fixed column of the
        ' next row, and on the last row it does nothing. For example, with 5 columns (1 fixed),
        ' row 2 column 4 becomes row 3 column 1.
        If grid.Col < grid.Cols.Count - 1 Then
            grid.Col += 1
        ElseIf grid.Row < grid.Rows.Count - 1 Then
            grid.Col = grid.Cols.Fixed
            grid.Row += 1
        End If
    End Sub

    Public Shared Sub FitHeight(ByVal grid As C1FlexGrid)
        ' Starts from the non-client thickness and adds each row's displayed height. For example,
        ' Height 104 with ClientSize.Height 100 gives 4; adding three rows of 20 sets Height to
        ' 64.
        Dim height As Integer = grid.Height - grid.ClientSize.Height

        For i As Integer = 0 To grid.Rows.Count - 1
            height += grid.Rows(i).HeightDisplay
        Next

        grid.Height = height
    End Sub

    Private Sub _grid_Enter(ByVal sender As Object, ByVal e As EventArgs)
        _backupAcceptButton = _ownerForm.AcceptButton
        ' Clearing AcceptButton stops Return from firing the form's default button while the grid
        ' has focus.
        _ownerForm.AcceptButton = Nothing
    End Sub

    Private Sub _grid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        _ownerForm.AcceptButton = _backupAcceptButton
    End Sub

    Private Sub _grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        If e.KeyCode = Keys.Return Then
            ' SuppressKeyPress stops further processing of Return once the cell has moved.
            e.SuppressKeyPress = True
            MoveEntrerNextCell(grid)
        End If
    End Sub

    Private Sub _grid_KeyDownEdit(ByVal sender As Object, ByVal e As KeyEditEventArgs)
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        If e.KeyCode = Keys.Return Then
            MoveEntrerNextCell(grid)
        End If
    End Sub

    Private Sub _grid_StartEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        _backupCancelButton = _ownerForm.CancelButton
        ' Clearing CancelButton during the edit keeps the form from taking Escape. LeaveEdit puts
        ' the saved button back.
        _ownerForm.CancelButton = Nothing
    End Sub

    Private Sub _grid_LeaveEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        _ownerForm.CancelButton = _backupCancelButton
    End Sub

End Class
