' Lets the user edit a document's floors in a grid, with one row per floor holding its name, GL
' flag, height and a background-attached icon, and then either commits or rolls back those edits.
' The constructor fills the grid with LoadData and copies every floor into _backupFloors. The
' toolbar handlers add, remove, reorder and background-edit rows and set _changeFlg. OK validates
' the rows, detaches rooms from removed floors and calls SaveData, which rebuilds the document's
' floors from the grid. Any close without OK calls Cancel from FormClosed, which restores the
' floors from the snapshot.
Imports C1.Win.C1FlexGrid
Imports Belnedex.DrawingObjects
Imports Talvato.Windows.Forms.Etsueki.Addings

Namespace DialogObjects
Partial Public Class FloorManagerDialog
    Inherits System.Windows.Forms.Form

#Region "定数定義"

    ''' <summary>
    ''' Display format for floor heights in the grid: 3.5 shows as "3.50" and 0 as "0.00".
    ''' </summary>
    Private Const floorHeightFormat As String = "#0.00"

#End Region

#Region "フィールド"

    ''' <summary>
    ''' Grid column indexes. The first member is set to 1, so the others are 2, 3 and 4, and column
    ''' 0 is left out. SetTitle writes headers for exactly columns 1 to 4.
    ''' </summary>
    Private Enum Columns
        フロア名 = 1
        GLフロアフラグ
        階高
        背景図
    End Enum

    ''' <summary>
    ''' Snapshot of a page's paper key, orientation and scale, taken before and after the background
    ''' dialog to tell whether the paper changed.
    ''' </summary>
    Private Class PageSettings

        Public PaperKey As SdoPaperKeys = SdoPaperKeys.A4
        Public PaperOrientation As SdoPaperOrientations = SdoPaperOrientations.Portrait
        Public PaperScale As Double = 0

        Public Sub New(ByVal page As SdoPage)

            PaperKey = page.PaperKey
            PaperOrientation = page.PaperOrientation
            PaperScale = page.PaperScale

        End Sub

        ''' <summary>
        ''' Compares field by field, with PaperScale compared exactly as a Double. It overloads
        ''' rather than overrides Object.Equals, so only calls with a PageSettings argument reach
        ''' it.
        ''' </summary>
        Public Function Equals(ByVal ps As PageSettings) As Boolean

            Return PaperKey = ps.PaperKey AndAlso _
                   PaperOrientation = ps.PaperOrientation AndAlso _
                   PaperScale = ps.PaperScale

        End Function

    End Class

    ''' <summary>
    ''' Every loop over data rows starts here, but several handlers hard-code 1 for the same row
    ''' instead.
    ''' </summary>
    Private ReadOnly mainGridDataTopRow As Integer = 1 '1行目はタイトル行
    ''' <summary>
    ''' Floors whose rows were removed. okButton_Click detaches rooms from them before SaveData
    ''' runs.
    ''' </summary>
    Private _deleteFloorList As New List(Of DocumentObjects.Floor)
    Private _newProject As Boolean = False
    ''' <summary>
    ''' When True, background editing stays off: the constructor disables the button, refreshButton
    ''' leaves it alone and a double-click does not open the dialog.
    ''' </summary>
    Private _enableBackGround As Boolean = False
    ''' <summary>
    ''' Set by the add, remove, move and background handlers. SaveData rebuilds tubing-system print
    ''' ranges only when it is True.
    ''' </summary>
    Private _changeFlg As Boolean = False
    ''' <summary>
    ''' Becomes True once a background dialog closes with OK and the page's paper settings differ
    ''' from before. It is never reset to False.
    ''' </summary>
    Private _pageSettingChanged As Boolean = False
    ''' <summary>
    ''' Copy of the floors taken at construction, restored by Cancel.
    ''' </summary>
    Private _backupFloors As DocumentObjects.Floors = Nothing
    ''' <summary>
    ''' Read in FormClosed to decide whether the edits must be rolled back.
    ''' </summary>
    Private _okFlg As Boolean = False

#End Region

#Region "プロパティ"

    Public ReadOnly Property PageSettingChanged() As Boolean
        Get
            Return _pageSettingChanged
        End Get
    End Property

#End Region

#Region "コンストラクタ"

    ''' <summary>
    ''' doc falls back to root.ActiveDocument. The wait cursor set on the main window is reset in
    ''' this_Load.
    ''' </summary>
    Public Sub New(ByVal root As Root, Optional ByVal doc As DocumentObjects.Document = Nothing, Optional ByVal newProject As Boolean = False, Optional ByVal enableBackGround As Boolean = False)

        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        If doc Is Nothing Then
            _document = root.ActiveDocument
        Else
            _document = doc
        End If
        _newProject = newProject
        _enableBackGround = enableBackGround

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Runs after InitializeComponent because it reads the designer's Size and FormBorderStyle.
        Me.InitializeForm()

        ' Add any initialization after the InitializeComponent() call.
        Me._root.TextManager.InitializeWindow(Me)
        Me.SetTitle()
        LoadData()


        If _enableBackGround Then
            editBackGroundToolStripButton.Enabled = False
        End If

        ' 平面図　キャンセル時の処理に使用する
        _backupFloors = New DocumentObjects.Floors(_document)

        ' Each document floor gets a counterpart with the same key in _backupFloors, filled by
        ' Import. Cancel runs the same loop in the other direction.
        For Each f As DocumentObjects.Floor In _document.Floors
            Dim bf As DocumentObjects.Floor = _backupFloors.Add(f.Key)
            bf.Import(_document.Floors(f.Key))
        Next

        'プロジェクトを開いてフロアがない場合のみ自動生成ボタンを表示する。
        autoCreateButton.Visible = _document.Floors.Count = 0
        ' This handler is attached here in code rather than through a Handles clause.
        AddHandler autoCreateButton.Click, AddressOf AutoCreateButton_Click

    End Sub

#End Region

#Region "メソッド"
    '*****************************************************
    '* ロードデータ処理
    '*****************************************************
    Private Sub LoadData()

        ' LoadData writes one row per floor under the header and stores the Floor in the row's
        ' UserData. SaveData and the remove handler use UserData to tell rows of existing floors
        ' from new rows. The background column gets an icon only when the page has at least one
        ' shape.
        Dim rowIndex As Integer = mainGridDataTopRow

        ' Redraw is turned off so the grid repaints once, not after every SetData.
        mainGrid.Redraw = False


        If _document.Floors.Count > 0 Then
            mainGrid.Rows.Count = _document.Floors.Count + 1
            For Each flr As DocumentObjects.Floor In _document.Floors

                mainGrid.Rows(rowIndex).UserData = flr
                mainGrid.SetData(rowIndex, Columns.フロア名, flr.FloorName)
                mainGrid.SetCellCheck(rowIndex, Columns.GLフロアフラグ, If(flr.IsGLFloor, CheckEnum.Checked, CheckEnum.Unchecked))
                mainGrid.SetData(rowIndex, Columns.階高, flr.FloorHeight.ToString(floorHeightFormat))
                If Not flr.Page Is Nothing AndAlso flr.Page.Shapes.Count > 0 Then
                    mainGrid.SetCellImage(rowIndex, Columns.背景図, Global.Lorvolin.Properties.Resources.Attach_16x)
                End If
                rowIndex += 1
            Next
        Else
            ' With no floors, only the header row remains.
            mainGrid.Rows.Count = 1
        End If

        mainGrid.Redraw = True


        '各ボタンの使用可否を更新
        refreshButton()
    End Sub

    '*****************************************************
    '* 保存データ処理
    '*****************************************************
    Private Sub SaveData()

        ' SaveData rebuilds _document.Floors in grid order. Rows with a Floor in UserData keep
        ' that floor's key, and new rows get keys above the highest key present. For example, with
        ' keys 1, 2 and 5, two new rows get 6 and 7. Removed floors are still in the collection at
        ' this point, so their keys count toward the maximum and are not reused in this save.
        Dim maxFloorKey As Integer = 0

        ' Keeps references to the old floor objects, because Clear below empties the collection
        ' they are read back from.
        Dim floorDic As New Dictionary(Of Integer, Lorvolin.DocumentObjects.Floor)
        ' Records each room's floor key before Clear, with -1 for a room without a floor. Rooms
        ' are rebound by these keys further down.
        Dim roomFloorKeyDic As New Dictionary(Of Integer, Integer)

        For Each flr As DocumentObjects.Floor In _document.Floors
            floorDic.Add(flr.Key, flr)
            If flr.Key > maxFloorKey Then
                maxFloorKey = flr.Key
            End If
        Next

        For Each rm As DocumentObjects.Room In _document.Rooms
            If Not rm.Floor Is Nothing Then
                roomFloorKeyDic.Add(rm.Key, rm.Floor.Key)
            Else
                roomFloorKeyDic.Add(rm.Key, -1)
            End If
        Next

        ' From here on, the document holds only the floors recreated from grid rows.
        _document.Floors.Clear()

        Dim newFloor As DocumentObjects.Floor

        For row = mainGridDataTopRow To mainGrid.Rows.Count - 1
            ' Rows whose name is empty or only whitespace are skipped. blankCheck normally rejects
            ' them before this runs.
            If Not mainGrid.GetData(row, Columns.フロア名) Is Nothing AndAlso _
               mainGrid.GetData(row, Columns.フロア名).ToString.Trim.Length > 0 Then

                Dim oldFloor As DocumentObjects.Floor = Nothing

                If Not mainGrid.Rows(row).UserData Is Nothing AndAlso _
                   TypeOf mainGrid.Rows(row).UserData Is Lorvolin.DocumentObjects.Floor Then

                    oldFloor = CType(mainGrid.Rows(row).UserData, Lorvolin.DocumentObjects.Floor)

                    ' The row came from LoadData or from background editing, so the floor keeps
                    ' its key.
                    newFloor = _document.Floors.Add(oldFloor.Key)
                Else
                    'フロアキーはすでに利用済みでないフロアキーの最大値＋1にする
                    maxFloorKey += 1
                    newFloor = _document.Floors.Add(maxFloorKey)
                End If

                If Not oldFloor Is Nothing Then
                    If floorDic.ContainsKey(oldFloor.Key) Then
                        ' Import brings over the old floor's data first, and the grid values then
                        ' overwrite name, GL flag and height. The ContainsKey guard covers a
                        ' UserData floor that was not in the document when the save began.
                        newFloor.Import(floorDic(oldFloor.Key))
                    End If
                End If

                newFloor.FloorName = mainGrid.GetData(row, Columns.フロア名).ToString
                newFloor.IsGLFloor = mainGrid.GetCellCheck(row, Columns.GLフロアフラグ) = CheckEnum.Checked
                ' The height text, for example "3.50", is parsed with Decimal.Parse, which uses
                ' the current culture and throws on text it cannot parse.
                newFloor.FloorHeight = Decimal.Parse(mainGrid.GetData(row, Columns.階高).ToString)

                If Not oldFloor Is Nothing Then
                    For Each rm As DocumentObjects.Room In _document.Rooms
                        ' Every room recorded under the old key is pointed at the recreated Floor
                        ' object. Rooms recorded with -1 are left as they are.
                        If roomFloorKeyDic(rm.Key) = oldFloor.Key Then
                            rm.Floor = newFloor
                        End If
                    Next
                End If
            End If
        Next

        '印刷範囲の作成　平面図の場合
        If _changeFlg Then
            ' For each tubing system in 平面図 mode, FloorList is rebuilt to hold only keys still in
            ' the document, in document order, with the system's previous Floor objects as values.
            For Each tubSys As DocumentObjects.TubingSystem In _document.TubingSystems
                If tubSys.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                    ' A local copy is needed because the system's own FloorList is cleared just
                    ' below.
                    Dim FloorList As New Dictionary(Of Integer, Lorvolin.DocumentObjects.Floor)
                    For Each fl As KeyValuePair(Of Integer, DocumentObjects.Floor) In tubSys.FloorList
                        FloorList.Add(fl.Key, fl.Value)
                    Next
                    tubSys.FloorList.Clear()
                    For Each flr As DocumentObjects.Floor In _document.Floors
                        If FloorList.ContainsKey(flr.Key) Then
                            tubSys.FloorList.Add(flr.Key, FloorList.Item(flr.Key))
                            '現状のフロアとFloorListのフロアをインポートする。印刷範囲もインポートされる。
                            '建物モデルで追加されたフロアの場合、印刷範囲のシェイプ枠を作成する必要あり
                        End If
                    Next
                    For Each flr As DocumentObjects.Floor In tubSys.FloorList.Values
                        If FloorList.ContainsKey(flr.Key) Then
                            Dim oldflr As DocumentObjects.Floor = FloorList.Item(flr.Key)
                            flr.PrintRange.Import(oldflr.PrintRange, flr)
                        Else
                            Dim newPrintRange As DocumentObjects.PrintRange = New DocumentObjects.PrintRange(flr)
                            flr.PrintRange = newPrintRange
                            Dim rect As SdoRectRegion = Nothing
                            Dim layerShape As Belnedex.DrawingObjects.SdoShape = Nothing
                            ' The frame comes from the first shape on a capture-background layer.
                            ' On the CAD layer it is that shape's TopMost() result, and on the
                            ' picture layer it is the shape itself.
                            For Each shp As SdoShape In flr.Page.Shapes
                                If shp.LayerKey = ReservedLayerKeys.DrawingCaptureBackgroundCAD Then
                                    layerShape = shp.TopMost()
                                    Exit For
                                ElseIf shp.LayerKey = ReservedLayerKeys.DrawingCaptureBackgroundPicture Then
                                    layerShape = shp
                                    Exit For
                                End If
                            Next
                            ' With no background shape, the rectangle falls back to the page's
                            ' drawable paper region.
                            If layerShape Is Nothing Then
                                rect = flr.Page.GetDrawPaperRectRegion()
                            Else
                                rect = layerShape.RectRegion
                            End If
                            ' (X1, Y2) and (X2, Y1) are opposite corners of rect, so the new
                            ' rectangle covers the same area.
                            Dim _p1 As New SdoPoint(rect.X1, rect.Y2)
                            Dim _p2 As New SdoPoint(rect.X2, rect.Y1)
                            Dim newPRShape As Belnedex.DrawingObjects.SdoRectangleShape = flr.Page.Shapes.AddRectangle(_p1, _p2, ReservedLayerKeys.PrintRange)
                            newPRShape.LineStyle = Drawing2D.DashStyle.Dot
                            newPRShape.LineColor = Color.DodgerBlue
                            newPRShape.LinePrintWidth.Items.Clear()
                            newPRShape.LineWidth = 150.0
                            ' The print range and its shape reference each other through Shape and
                            ' Tag.
                            newPrintRange.Shape = newPRShape
                            newPRShape.Tag = newPrintRange
                            newPRShape.Refresh()
                        End If
                    Next
                    ' Tab pages are refreshed after FloorList has been rebuilt.
                    tubSys.RefreshFloorTabPages()
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Compares every pair of names after trimming trailing spaces, so "A" and "A " match but " A"
    ''' does not. On the first match it selects the earlier row, shows a warning and returns False.
    ''' </summary>
    Private Function duplicateCheck() As Boolean

        For row As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1

            Dim f As String = mainGrid.GetData(row, Columns.フロア名).ToString.TrimEnd()

            For row2 As Integer = row + 1 To mainGrid.Rows.Count - 1
                If f = mainGrid.GetData(row2, Columns.フロア名).ToString.TrimEnd() Then
                    mainGrid.Select(row, Columns.フロア名)
                    MessageBox.Show(_root.TextManager.GetText(81012), _
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            Next

        Next

        Return True

    End Function

    ''' <summary>
    ''' TrimEnd makes a name made only of spaces count as blank. The first blank row is selected and
    ''' reported.
    ''' </summary>
    Private Function blankCheck() As Boolean

        For row As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1

            Dim f As String = mainGrid.GetData(row, Columns.フロア名).ToString.TrimEnd()

            If f = "" Then
                mainGrid.Select(row, Columns.フロア名)
                MessageBox.Show(_root.TextManager.GetText(81018), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' The checks run in order: blanks, then duplicates, then a GL floor. Each failure sets
    ''' DialogResult to None, which keeps the dialog open.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Me.Cursor = Cursors.WaitCursor

        If Not blankCheck() Then
            Me.Cursor = Cursors.Default
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If

        If Not duplicateCheck() Then
            Me.Cursor = Cursors.Default
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If

        ' The GL check applies only when at least one data row exists. An empty grid passes, and
        ' SaveData then leaves the document with no floors.
        If mainGrid.Rows.Count - 1 >= mainGridDataTopRow Then
            Dim gf As Boolean = False
            For row As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1
                If mainGrid.GetCellCheck(row, Columns.GLフロアフラグ) = CheckEnum.Checked Then
                    gf = True
                    Exit For
                End If
            Next
            If gf = False Then
                Me.Cursor = Cursors.Default
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_フロア管理, 14), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Me.DialogResult = Windows.Forms.DialogResult.None
                Return
            End If
        End If

        ' Rooms are detached before SaveData so that they are recorded with -1 and are not rebound
        ' to any recreated floor.
        For Each flr As DocumentObjects.Floor In _deleteFloorList
            For Each rm As DocumentObjects.Room In _document.Rooms
                If Not rm.Floor Is Nothing AndAlso rm.Floor.Key = flr.Key Then
                    rm.Floor = Nothing
                End If
            Next
        Next

        SaveData()
        Me.Cursor = Cursors.Default
        ' _okFlg is set first: Mono closes the modal form as soon as DialogResult is set, so
        ' FormClosed must already see it.
        _okFlg = True
        DialogResult = System.Windows.Forms.DialogResult.OK
        ' The form is hidden rather than closed, so its owner can still read PageSettingChanged.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Replaces the document's floors with floors imported from the snapshot. This also discards
    ''' floors that background editing added to the document. Room-to-floor links are not touched
    ''' here.
    ''' </summary>
    Private Sub Cancel()

        _document.Floors.Clear()

        For Each f As DocumentObjects.Floor In _backupFloors
            Dim bf As DocumentObjects.Floor = _document.Floors.Add(f.Key)
            bf.Import(_backupFloors(f.Key))
        Next
        Me.Hide()

    End Sub

    Private Sub addFloorToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addFloorToolStripButton.Click

        ' A new row has no UserData, so SaveData treats it as a new floor. The name comes from
        ' GetDefaultFloorName, which keeps it unique in the grid.
        mainGrid.Rows.Count += 1
        Dim row As Integer = mainGrid.Rows.Count - 1
        mainGrid.Rows(row).AllowEditing = True
        mainGrid.SetData(row, Columns.フロア名, GetDefaultFloorName())
        Dim h As Decimal = 0
        ' Copies the height of the row above. With 3 rows, the new row 3 takes row 2's height,
        ' while the first data row starts at 0.
        If row > 1 Then
            h = Me.mainGrid.GetData(row - 1, Columns.階高)
        End If
        mainGrid.SetData(row, Columns.階高, h.ToString(floorHeightFormat))

        '各ボタンの使用可否を更新
        refreshButton()

        _changeFlg = True
    End Sub

    Private Sub removeFloorToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeFloorToolStripButton.Click
        ' A floor listed in any tubing system's FloorList cannot be removed, and a message names
        ' it. Otherwise the floor is recorded in _deleteFloorList and its row goes. A row without
        ' a floor is simply removed.
        If mainGrid.Rows.Count > 1 Then
            Dim row As Integer = mainGrid.RowSel
            If Not mainGrid.Rows(row).UserData Is Nothing AndAlso _
TypeOf mainGrid.Rows(row).UserData Is Lorvolin.DocumentObjects.Floor Then
                Dim f As Lorvolin.DocumentObjects.Floor = _
      CType(mainGrid.Rows(row).UserData, Lorvolin.DocumentObjects.Floor)
                For Each tb As DocumentObjects.TubingSystem In _document.TubingSystems
                    Dim flrDic As Dictionary(Of Integer, Lorvolin.DocumentObjects.Floor) = tb.FloorList
                    If tb.FloorList.ContainsKey(f.Key) Then
                        Dim args() As String = {f.FloorName}
                        ' Each "|" in the formatted text becomes a line break.
                        MessageBox.Show(_root.TextManager.GetFormattedText(81011, args).Replace("|", vbNewLine), _
                                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                Next
                _deleteFloorList.Add(f)
                mainGrid.Rows.Remove(mainGrid.RowSel)
            Else
                mainGrid.Rows.Remove(mainGrid.RowSel)
            End If
        End If

        '各ボタンの使用可否を更新
        refreshButton()

        _changeFlg = True
    End Sub

    ''' <summary>
    ''' row &gt; 1 stops a data row from moving into the header row 0. SaveData follows grid order,
    ''' so moving rows reorders the floors.
    ''' </summary>
    Private Sub moveUpToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moveUpToolStripButton.Click
        If mainGrid.Rows.Count > 1 Then
            Dim row As Integer = mainGrid.RowSel
            If row > 1 Then
                mainGrid.Rows.Move(row, row - 1)
            End If
        End If

        '各ボタンの使用可否を更新
        refreshButton()

        _changeFlg = True

    End Sub

    ''' <summary>
    ''' Stops at the last row. Like moving up, this changes the order SaveData gives the floors.
    ''' </summary>
    Private Sub moveDownToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moveDownToolStripButton.Click
        If mainGrid.Rows.Count > 1 Then
            Dim row As Integer = mainGrid.RowSel
            If row < mainGrid.Rows.Count - 1 Then
                mainGrid.Rows.Move(row, row + 1)
            End If
        End If

        '各ボタンの使用可否を更新
        refreshButton()

        _changeFlg = True

    End Sub

    ''' <summary>
    ''' Works on the cursor cell's row. A row without a floor gets a new Floor added straight to
    ''' _document.Floors and bound through UserData, so SaveData reuses its key and Cancel discards
    ''' it. The new page copies paper key, orientation and scale from the first other floor, and
    ''' also its original size when the key is User. OnPaperInfoChanged is then raised.
    ''' </summary>
    Private Sub editBackGroundToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editBackGroundToolStripButton.Click

        If Not mainGrid.GetData(mainGrid.CursorCell.TopRow, Columns.フロア名) Is Nothing Then

            Dim flr As Lorvolin.DocumentObjects.Floor
            If Not mainGrid.Rows(mainGrid.CursorCell.TopRow).UserData Is Nothing Then
                flr = CType(mainGrid.Rows(mainGrid.CursorCell.TopRow).UserData, Lorvolin.DocumentObjects.Floor)
            Else
                flr = _document.Floors.Add
                flr.Page.OwnerContainer = flr.Container
                If _document.Floors.Count > 1 Then
                    For Each otherFloor As Lorvolin.DocumentObjects.Floor In _document.Floors
                        If otherFloor IsNot flr Then
                            flr.Page.PaperKey = otherFloor.Page.PaperKey
                            If flr.Page.PaperKey = SdoPaperKeys.User Then
                                flr.Page.PaperOriginalSize = otherFloor.Page.PaperOriginalSize
                            End If
                            flr.Page.PaperOrientation = otherFloor.Page.PaperOrientation
                            flr.Page.PaperScale = otherFloor.Page.PaperScale
                            flr.Page.OnPaperInfoChanged(EventArgs.Empty)
                            Exit For
                        End If
                    Next
                End If
                mainGrid.Rows(mainGrid.CursorCell.TopRow).UserData = flr
            End If

            ' Paper settings are captured before the dialog and compared again after it closes
            ' with OK.
            Dim oPS As PageSettings = New PageSettings(flr.Page)
            Dim dialog As New BackgroundImportDialogEx("", flr.Page, _root, _document)

            If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                mainGrid.SetCellImage(mainGrid.CursorCell.TopRow, Columns.背景図, Global.Lorvolin.Properties.Resources.Attach_16x)
                Dim nPS As PageSettings = New PageSettings(flr.Page)
                If Not nPS.Equals(oPS) Then
                    _pageSettingChanged = True
                End If
            End If
            ' A dialog shown with ShowDialog is not disposed when it closes, so it is disposed
            ' here.
            dialog.Dispose()

            Me.Cursor = Cursors.Default
            _changeFlg = True
        End If
    End Sub

    Private Sub mainGrid_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles mainGrid.SelChange
        '各ボタンの使用可否を更新
        refreshButton()
    End Sub

    'GLフロアは一つで切り替え可能に
    Private Sub mainGrid_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles mainGrid.CellChecked
        ' Keeps at most one GL flag by clearing the flag on every row except the selected one.
        Dim checkedRow As Integer = mainGrid.RowSel
        For row As Integer = 1 To mainGrid.Rows.Count - 1
            If checkedRow <> row Then mainGrid.SetData(row, Columns.GLフロアフラグ, False)
        Next
    End Sub

    Private Sub mainGrid_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mainGrid.MouseDoubleClick
        ' A double-click in the background column opens the same dialog as the toolbar button,
        ' unless background editing is off.
        If mainGrid.Col = Columns.背景図 AndAlso Not _enableBackGround Then
            editBackGroundToolStripButton.PerformClick()
        End If
    End Sub

    Private Function GetDefaultFloorName() As String

        ' Appends "(n)" and rescans from the first row until the name is unused. If the base name
        ' and the name with "(1)" both exist, the result ends in "(2)".
        Dim name As String = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, 10)
        Dim nameCount As Integer = 0
        Dim defaultFloorName As String = name

        Dim duplicatedFloorName As Boolean
        Do
            duplicatedFloorName = False
            For row As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1
                If mainGrid.GetData(row, Columns.フロア名) IsNot Nothing AndAlso _
                    mainGrid.GetData(row, Columns.フロア名).ToString() = defaultFloorName Then

                    nameCount += 1
                    defaultFloorName = name & "(" & nameCount.ToString() & ")"
                    duplicatedFloorName = True
                    Exit For
                End If
            Next
        Loop While duplicatedFloorName
        Return defaultFloorName
    End Function

    ''' <summary>
    ''' maxRow is the number of data rows. Remove is enabled only with at least two data rows, up
    ''' only below the first data row, and down only above the last row.
    ''' </summary>
    Private Sub refreshButton()

        Dim rowSel As Integer = Me.mainGrid.RowSel
        Dim maxRow As Integer = Me.mainGrid.Rows.Count - 1

        If Not _enableBackGround Then
            If maxRow > 0 Then
                editBackGroundToolStripButton.Enabled = True
            Else
                editBackGroundToolStripButton.Enabled = False
            End If
        End If

        If maxRow > 1 Then
            removeFloorToolStripButton.Enabled = True
        Else
            removeFloorToolStripButton.Enabled = False
        End If

        If mainGrid.Rows.Count > 1 AndAlso rowSel > 1 Then
            moveUpToolStripButton.Enabled = True
        Else
            moveUpToolStripButton.Enabled = False
        End If

        If mainGrid.Rows.Count > 1 AndAlso rowSel < mainGrid.Rows.Count - 1 Then
            moveDownToolStripButton.Enabled = True
        Else
            moveDownToolStripButton.Enabled = False
        End If
    End Sub

    Private Sub SetTitle()

        ' Sets whole-row selection. Text offsets 0 to 5 feed the title and buttons, and offsets 6
        ' to 9 feed the headers of columns 1 to 4.
        mainGrid.SelectionMode = SelectionModeEnum.Row
        Me.Text = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, 0)
        addFloorToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, 1)
        removeFloorToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, 2)
        moveUpToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, 3)
        moveDownToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, 4)
        editBackGroundToolStripButton.Text = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, 5)

        For index As Integer = 1 To 4
            Me.mainGrid.Item(0, index) = _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, TestResourceOffsetKeys.Base, index + 5)
        Next index

    End Sub

    ''' <summary>
    ''' The name editor is limited to 15 characters, and other columns keep their default editors.
    ''' </summary>
    Private Sub mainGrid_SetupEditor(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles mainGrid.SetupEditor
        If TypeOf mainGrid.Editor Is TextBox Then
            Dim textbox As TextBox = CType(mainGrid.Editor, TextBox)
            If e.Col = Columns.フロア名 Then
                textbox.MaxLength = 15
            End If
        End If
    End Sub

    ''' <summary>
    ''' Designer size recorded before the saved size is applied. this_Load makes it MinimumSize, so
    ''' the form cannot shrink below its designer size.
    ''' </summary>
    Private _saveSize As Size

    Public Sub InitializeForm()
        If Not Me.DesignMode Then
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)
            ' Forms with a fixed border keep their designer size and position.
            If Not (Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow) Then
                Return
            End If
            Me.Size = Me._root.AppConfig.GetFormSize(Me)
            Me._root.AppConfig.SetFormPosInScreen(Me)
        End If
    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            Me.MinimumSize = Me._saveSize
            ' Resets the wait cursor that the constructor set on the main window.
            Me._root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Any close without OK, such as a cancel button or the window's close box, rolls the floors
    ''' back. Sizable forms also store their bounds.
    ''' </summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If Not _okFlg Then
            Cancel()
        End If


        If Not (Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow) Then
            Return
        End If
        Me._root.AppConfig.SetFormBounds(Me)

    End Sub

    ''' <summary>
    ''' The root and document the dialog works on, both set in the constructor.
    ''' </summary>
    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing

#End Region

#Region "＜建物モデルを見開き図面から自動生成＞"
    ''' <summary>
    ''' If data rows exist, it asks for confirmation with No as the default, and after Yes it drops
    ''' all data rows before generating. Floors are written from the top down: for 3 floors and 2
    ''' basements the rows are "3F", "2F", "1F", "B1F", "B2F". 1F gets the GL flag and every row
    ''' gets the same height. The new rows have no UserData, so they become new floors on save.
    ''' </summary>
    Private Sub AutoCreateButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ret As Boolean = False
        If mainGrid.Rows.Count > mainGrid.Rows.Fixed Then
            Dim res As DialogResult = MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_フロア管理, 15) & vbNewLine & _
                                                      _root.TextManager.GetText(TextResourceKeys.画面_フロア管理, 16), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If res <> DialogResult.Yes Then Exit Sub
            ret = True
        Else
            ' Redraw is turned off here only when the grid has no data rows, and it is turned back
            ' on at the end whatever the dialog returns.
            mainGrid.Redraw = False
        End If
        Dim dialog As New floorAutoGenerateDialog(_root)
        If dialog.ShowDialog(Me) = DialogResult.OK Then
            mainGrid.Redraw = False
            If ret Then
                mainGrid.Rows.Count = mainGrid.Rows.Fixed
            End If
            For col As Integer = dialog.NumberOfFloor To 1 Step -1
                mainGrid.Rows.Count += 1
                mainGrid.SetData(mainGrid.Rows.Count - 1, Columns.フロア名, col.ToString & "F")
                mainGrid.SetData(mainGrid.Rows.Count - 1, Columns.階高, dialog.FloorHeight.ToString("0.00"))
                If col = 1 Then
                    mainGrid.SetCellCheck(mainGrid.Rows.Count - 1, Columns.GLフロアフラグ, CheckEnum.Checked)
                End If
            Next
            For col As Integer = 1 To dialog.NumberOfUndergroundFloor
                mainGrid.Rows.Count += 1
                mainGrid.SetData(mainGrid.Rows.Count - 1, Columns.フロア名, "B" & col.ToString & "F")
                mainGrid.SetData(mainGrid.Rows.Count - 1, Columns.階高, dialog.FloorHeight.ToString("0.00"))
            Next
        End If
        mainGrid.Redraw = True
        dialog.Dispose()
    End Sub
#End Region

End Class
End Namespace
