' Edits the document's room list in a grid. Each data row holds a room name and a floor picked
' from a drop-down that stores an integer index into the floor list. The constructor builds the
' floor list before loading rooms, and it stores each Room in its row's UserData so that saving
' can carry the old room's data forward. On OK, duplicateCheck runs first and then SaveData
' rebuilds the document's Rooms in grid order. The toolbar buttons add, remove and reorder rows,
' after which refreshButton recomputes which buttons are enabled, and window bounds are restored
' at construction and saved on close.
Namespace DialogObjects
Public Class RoomManagerDialog

#Region "コンストラクタ"

    ''' <summary>グリッドのデータ開始行番号</summary>
    Private ReadOnly mainGridDataTopRow As Integer = 1
    ''' <summary>フロアリスト</summary>
    Private _floorList As List(Of DocumentObjects.Floor)

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>
    ''' Size the form had before any restored size was applied; this_Load uses it as the minimum
    ''' size.
    ''' </summary>
    Private _saveSize As New Size

    ''' <summary>
    ''' Order matters here: the wait cursor set now is reset in this_Load. SetFloorList must also
    ''' run before LoadData, because LoadData looks up floor indexes in _floorList.
    ''' </summary>
    Public Sub New(ByVal root As Root, Optional ByVal doc As DocumentObjects.Document = Nothing)
        '' メイン部品のカーソルを砂時計に。
        root.MainWindow.Cursor = Cursors.WaitCursor

        '' 本クラスに渡された引数を設定。
        _root = root
        ' With no document passed, the dialog edits whatever document is active at construction.
        If doc Is Nothing Then
            _document = root.ActiveDocument
        Else
            _document = doc
        End If
        AddHandler Load, New EventHandler(AddressOf this_Load)
        AddHandler FormClosed, New FormClosedEventHandler(AddressOf this_FormClosed)
        InitializeComponent()
        InitializeForm()

        '' テキストマネージャへ登録
        _root.TextManager.InitializeWindow(Me)

        SetTitle()

        SetFloorList()
        LoadData()

    End Sub

#End Region

    ''' <summary>
    ''' Fills one row per room below header row 0, so Rows.Count is the room count plus one. The
    ''' floor cell holds an index into _floorList, for example floors A and B give the list
    ''' {Nothing, A, B}, so a room on B gets 2.
    ''' </summary>
    Private Sub LoadData()
        Dim rowIndex As Integer = mainGridDataTopRow

        ' Redraw is suspended during the bulk fill and turned back on after the loop.
        Me.mainGrid.Redraw = False

        If _document.Rooms.Count > 0 Then
            Me.mainGrid.Rows.Count = _document.Rooms.Count + 1
            For Each room As DocumentObjects.Room In _document.Rooms
                mainGrid.Rows(rowIndex).UserData = room
                mainGrid.SetData(rowIndex, Columns.ルーム名, room.RoomName)
                ' Defaults to index 0, the blank entry, so a room whose floor is not found in the
                ' list shows no floor.
                mainGrid(rowIndex, Columns.フロア名) = 0

                If Not room.Floor Is Nothing Then
                    ' Starts at 1 to skip the Nothing entry at index 0, and it matches floors by
                    ' Key rather than by reference.
                    For i As Integer = 1 To _floorList.Count - 1
                        If room.Floor.Key = _floorList(i).Key Then
                            mainGrid(rowIndex, Columns.フロア名) = i
                            Exit For
                        End If
                    Next
                End If

                rowIndex += 1
            Next
        Else
            Me.mainGrid.Rows.Count = 1
        End If

        mainGrid.Redraw = True
        refreshButton()
    End Sub

    ''' <summary>
    ''' Rebuilds the document's room collection from the grid. Grid order becomes room order, and
    ''' rows whose name is empty or only whitespace are dropped.
    ''' </summary>
    Private Sub SaveData()
        ' Snapshot of the current rooms by Key, taken before the collection is cleared.
        ' Dictionary.Add throws if two rooms share a Key.
        Dim existRooms As New Dictionary(Of Integer, DocumentObjects.Room)

        For Each room As DocumentObjects.Room In _document.Rooms
            existRooms.Add(room.Key, room)
        Next

        _document.Rooms.Clear()
        Dim listIndex As Integer = 0
        For rowIndex As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1
            If Not mainGrid.GetData(rowIndex, Columns.ルーム名) Is Nothing Then
                If mainGrid.GetData(rowIndex, Columns.ルーム名).ToString.Trim.Length > 0 Then
                    Dim roomBase As DocumentObjects.Room = Nothing
                    If Not mainGrid.Rows(rowIndex).UserData Is Nothing AndAlso TypeOf (mainGrid.Rows(rowIndex).UserData) Is DocumentObjects.Room Then
                        roomBase = CType(mainGrid.Rows(rowIndex).UserData, DocumentObjects.Room)
                    End If

                    ' Every kept row creates a fresh Room. A row added through the toolbar has no
                    ' UserData, so it gets no Import and starts from defaults.
                    Dim newRoom As DocumentObjects.Room = _document.Rooms.Add()

                    If Not roomBase Is Nothing AndAlso existRooms.ContainsKey(roomBase.Key) Then
                        'この行に対応する部屋が存在した場合はその部屋を取り込む
                        newRoom.Import(existRooms(roomBase.Key))
                    End If
                    ' The name is stored untrimmed, even though duplicateCheck compares names with
                    ' trailing spaces removed.
                    newRoom.RoomName = mainGrid.GetData(rowIndex, Columns.ルーム名).ToString
                    ' Floor index 0 maps to Nothing, which leaves the room without a floor.
                    newRoom.Floor = _floorList(CInt(mainGrid(rowIndex, Columns.フロア名)))
                End If
            End If
        Next
    End Sub


#Region "入力チェック"


    ''' <summary>
    ''' Compares every pair of rows by name with trailing whitespace removed. An empty cell converts
    ''' to an empty string, so two blank rows also count as duplicates. The first row of the first
    ''' pair found is selected before the warning is shown.
    ''' </summary>
    Private Function duplicateCheck() As Boolean
        For rowIndex As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1
            Dim name As String = Convert.ToString(mainGrid.GetData(rowIndex, Columns.ルーム名)).TrimEnd
            For rowIndex2 As Integer = rowIndex + 1 To mainGrid.Rows.Count - 1
                If name = Convert.ToString(mainGrid.GetData(rowIndex2, Columns.ルーム名)).TrimEnd Then
                    mainGrid.[Select](rowIndex, Columns.ルーム名)
                    MessageBox.Show(_root.TextManager.GetText(81508), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            Next
        Next
        Return True
    End Function

#End Region


#Region "イベントハンドラ"

    ''' <summary>
    ''' OKクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click

        '' メイン部品のカーソルを砂時計に。
        Me.Cursor = Cursors.WaitCursor

        '' 入力チェック
        If duplicateCheck() = False Then
            '' メイン部品のカーソルをデフォルトに戻す。
            Me.Cursor = Cursors.Default
            ' Returning here leaves the dialog open and the document unchanged, so the user can
            ' correct the names.
            Exit Sub
        End If

        '' データの保存
        SaveData()

        '' メイン部品のカーソルをデフォルトに戻す。
        Me.Cursor = Cursors.Default

        '' ダイアログを閉じる。
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' The form is hidden rather than closed, so it stays available to the caller, which reads
        ' DialogResult.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' キャンセルクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cancelDialogButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelDialogButton.Click

        '' ダイアログを閉じる 。
        Me.Hide()

    End Sub

    ''' <summary>
    ''' A new row carries no UserData, so SaveData treats it as a new room. Its name comes from
    ''' GetDefaultRoomName so that it does not collide with existing names.
    ''' </summary>
    Private Sub addRoomToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addRoomToolStripButton.Click

        '行の追加
        Dim newRowIndex As Integer
        mainGrid.Rows.Count += 1
        newRowIndex = mainGrid.Rows.Count - 1
        mainGrid.Rows(newRowIndex).AllowEditing = True
        mainGrid.SetData(newRowIndex, Columns.ルーム名, Me.GetDefaultRoomName())
        mainGrid(newRowIndex, Columns.フロア名) = 0

        refreshButton()
    End Sub

    Private Sub removeRoomToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeRoomToolStripButton.Click

        ' Removes the selected row. The guard keeps header row 0, and refreshButton additionally
        ' disables the button when only one data row remains.
        If mainGrid.Rows.Count > 1 Then
            mainGrid.Rows.Remove(mainGrid.RowSel)
        End If

        refreshButton()
    End Sub

    Private Sub moveUpToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moveUpToolStripButton.Click
        If mainGrid.Rows.Count > 1 Then
            Dim selRowIndex As Integer = mainGrid.RowSel
            ' Row 1 is the top data row; the guard stops it from being moved into the header row.
            If selRowIndex > 1 Then
                mainGrid.Rows.Move(selRowIndex, selRowIndex - 1)
            End If
        End If
        refreshButton()
    End Sub

    Private Sub moveDownToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moveDownToolStripButton.Click
        If mainGrid.Rows.Count > 1 Then
            Dim selRowIndex As Integer = mainGrid.RowSel
            ' The last row cannot move down.
            If selRowIndex < mainGrid.Rows.Count - 1 Then
                mainGrid.Rows.Move(selRowIndex, selRowIndex + 1)
            End If
        End If
        refreshButton()
    End Sub

    Private Sub mainGrid_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mainGrid.SelChange
        refreshButton()
    End Sub

#End Region

    ''' <summary>
    ''' ルーム名のデフォルト値を取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDefaultRoomName() As String
        Dim newName As String

        ' The base name comes from text resource 7 of this screen.
        Dim name As String = _root.TextManager.GetText(TextResourceKeys.画面_ルーム管理, TestResourceOffsetKeys.Base, 7)
        Dim suf As Integer = 0
        newName = name
        Dim loop_flg As Boolean
        ' The scan restarts from the top each time the candidate matches a row exactly. For
        ' example, if the base text and base(1) both exist, the result is base(2).
        Do
            loop_flg = False
            For rowIndex As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1
                If Not mainGrid.GetData(rowIndex, Columns.ルーム名) Is Nothing Then
                    If mainGrid.GetData(rowIndex, Columns.ルーム名).ToString = newName Then
                        suf += 1
                        newName = name & "(" & suf.ToString & ")"
                        loop_flg = True
                        Exit For
                    End If
                End If
            Next
        Loop While loop_flg = True

        Return newName
    End Function

    ''' <summary>
    ''' フロアリストの設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetFloorList()
        ' Index 0 holds Nothing with an empty label, so a room can have no floor. The keys run 0,
        ' 1, 2… in step with _floorList, so each DataMap key equals the matching list index.
        Dim floorNames As New SortedList
        _floorList = New List(Of DocumentObjects.Floor)

        Dim floorNameKey As Integer = 0
        _floorList.Add(Nothing)
        floorNames.Add(floorNameKey, "")

        For Each floor As DocumentObjects.Floor In _document.Floors
            floorNameKey += 1
            _floorList.Add(floor)
            floorNames.Add(floorNameKey, floor.FloorName)
        Next

        ' The cell stores the integer key while the grid displays the mapped floor name.
        Me.mainGrid.Cols(Columns.フロア名).DataType = GetType(Integer)
        Me.mainGrid.Cols(Columns.フロア名).DataMap = floorNames
    End Sub

    ''' <summary>
    ''' 状態の更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub refreshButton()
        ' Remove is enabled only with at least two data rows; for example, Rows.Count 3 means two
        ' data rows. Up needs a selection below row 1, and down needs a selection above the last
        ' row.
        Dim selRowIndex As Integer = mainGrid.RowSel

        '行削除
        If mainGrid.Rows.Count - 1 > 1 Then
            Me.removeRoomToolStripButton.Enabled = True
        Else
            Me.removeRoomToolStripButton.Enabled = False
        End If

        '上へボタン
        If mainGrid.Rows.Count > 1 AndAlso selRowIndex > 1 Then
            moveUpToolStripButton.Enabled = True
        Else
            moveUpToolStripButton.Enabled = False
        End If

        '下へボタン
        If mainGrid.Rows.Count > 1 AndAlso selRowIndex < mainGrid.Rows.Count - 1 Then
            moveDownToolStripButton.Enabled = True
        Else
            moveDownToolStripButton.Enabled = False
        End If

    End Sub

#Region "画面タイトル"


    ''' <summary>
    ''' Grid column indexes; the row 0 cells of these columns are the header texts set in SetTitle.
    ''' </summary>
    Private Enum Columns
        ルーム名 = 1
        フロア名 = 2
    End Enum

    ''' <summary>
    ''' タイトルを設定します
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetTitle()
        ' Row selection mode makes RowSel refer to the whole selected row, which the move and
        ' remove handlers rely on.
        mainGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Text = _root.TextManager.GetText(TextResourceKeys.画面_ルーム管理, TestResourceOffsetKeys.Base, 0)
        addRoomToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_ルーム管理, TestResourceOffsetKeys.Base, 1)
        removeRoomToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_ルーム管理, TestResourceOffsetKeys.Base, 2)
        moveUpToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_ルーム管理, TestResourceOffsetKeys.Base, 3)
        moveDownToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_ルーム管理, TestResourceOffsetKeys.Base, 4)

        ' The header cells for columns 1 and 2 take text offsets 5 and 6.
        For i As Integer = 1 To 2
            mainGrid(0, i) = _root.TextManager.GetText(TextResourceKeys.画面_ルーム管理, TestResourceOffsetKeys.Base, i + 4)
        Next
    End Sub

#End Region

#Region "ウィンドウサイズ・位置の復元"

    ''' <summary>
    ''' ウィンドウサイズと位置を復元
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForm()
        ' Runs in the constructor after InitializeComponent, so the designer size is captured
        ' before the saved size replaces it. Only resizable forms get a size and on-screen
        ' position restored.
        If Me.DesignMode = False Then
            'フォームの初期サイズを保持
            _saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)

            If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                ' 前回終了時の値に更新
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Load fires once the dialog is being shown, after the constructor has loaded the data, which
    ''' is why the main window's cursor is reset here.
    ''' </summary>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.DesignMode = False Then
            '初期サイズより小さくならないようにする
            Me.MinimumSize = _saveSize
            ' フォーム単体表示のケースもあるためデータが準備出来てからカーソルを元に戻す
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' フォームクロースイベントハンドラ
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' Saves bounds only for resizable borders, mirroring the restore condition in
        ' InitializeForm.
        If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            ' 終了時のサイズと位置を保存
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

#End Region

End Class
End Namespace
