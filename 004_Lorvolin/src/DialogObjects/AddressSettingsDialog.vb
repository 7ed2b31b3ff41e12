' Shows a grid of indoor units and lets the user set the addresses that one controller
' (intelligent, multi, system controller or communication adapter) keeps for them. The constructor
' detects the controller kind and builds the header. It then calls RefreshInformationLabel and
' ReadCurrentLinkData to fill one row per indoor unit from the controller's stored
' ControllerAddress entries. Editing a zone or group cell recomputes that row's central control
' address through RefreshAddress, and AutoAddressing fills those columns in sequence. Only the OK
' button runs WriteAddress, which rebuilds the controller's address list from the grid, so Cancel
' leaves the document untouched.
Imports Lorvolin.ErrorCheck
Imports Lorvolin.PipingCalculation
Imports Lorvolin.Utilitys

Namespace DialogObjects
Friend Class AddressSettingsDialog

#Region " Members (Composition) "

    '----------------------------------------------------------------
    '   Members (Inheritance)
    '----------------------------------------------------------------

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>
    ''' Form size captured by InitializeForm before the configured size is applied; this_Load uses
    ''' it as the minimum size.
    ''' </summary>
    Private _saveSize As Size

    '----------------------------------------------------------------
    '   単体システム要素
    '----------------------------------------------------------------
    Private _controller As Object = Nothing
    ''' <summary>
    ''' Set once in the constructor from the runtime type of the controller passed in; every later
    ''' branch chooses the address list by this key.
    ''' </summary>
    Private _controllerType As ObjectTypeKeys = ObjectTypeKeys.None
    ''' <summary>
    ''' True only when the controller is an intelligent controller; it keeps the unit name, tenant,
    ''' apportion and adapter address columns visible.
    ''' </summary>
    Private _newIntelligentController As Boolean = False

    ''' <summary>
    ''' The active tubing system when the dialog opened; ReadCurrentLinkData lists it alone or with
    ''' all systems sharing its link number.
    ''' </summary>
    Private _ts As DocumentObjects.TubingSystem = Nothing
    ''' <summary>
    ''' Of _ic, _mc, _sc and _ca, only the field matching _controllerType is assigned; the others
    ''' stay Nothing.
    ''' </summary>
    Private _ic As DocumentObjects.IntelligentController = Nothing
    Private _mc As DocumentObjects.MultiController = Nothing
    Private _sc As DocumentObjects.SystemController = Nothing
    Private _ca As DocumentObjects.ComunicationAdapter = Nothing

#End Region


#Region " Enumeration "

    ''' <summary>
    ''' Values are grid column indexes, and header text is fetched by the same index, so column
    ''' order and these values must change together.
    ''' </summary>
    Private Enum ColumnKeys
        No = 0
        系統名称
        室内機機番
        室名称
        品番
        ゾーン
        グループ
        ユニット名
        集中制御アドレス
        テナント
        按分
        系統      '2013/12/02追加
        ハイフン
        室内
        アダプタアドレス
        ''' <summary>
        ''' Aliases the last column so loops can run 0 To max over every column.
        ''' </summary>
        max = アダプタアドレス
    End Enum

    ''' <summary>
    ''' Selects which half of the zone numbers an intelligent controller is given by AutoAddressing
    ''' and shown in the information label.
    ''' </summary>
    Private Enum ZoneRangeKeys
        Zone1to4
        Zone5to8
    End Enum
#End Region

#Region " Member "
    ''' <summary>
    ''' Moved to Zone5to8 by the constructor when another intelligent controller with the same
    ''' Number already uses a zone of 4 or below.
    ''' </summary>
    Private _zoneRangeKey As AddressSettingsDialog.ZoneRangeKeys = ZoneRangeKeys.Zone1to4
    ''' <summary>
    ''' Zone of a multi controller, read in the constructor and written back unchanged by
    ''' WriteAddress.
    ''' </summary>
    Private _zoneNumber As Integer = 0
#End Region

#Region " Constructor "
    '============================================================================
    '   機能　　：コンストラクタ
    '   引数　　：root                  ：ルートクラス
    '           ：controller            ：操作元の設備機器
    '   戻り値　：なし
    '   機能説明：
    '   備考　　：
    '============================================================================
    Public Sub New(ByVal root As Root, ByVal controller As Object)
        ' Wait cursor on the main window during construction; this_Load restores the default
        ' cursor.
        root.MainWindow.Cursor = Cursors.WaitCursor     ' 2012/02/16 ADD
        Me._root = root
        Me._document = root.ActiveDocument
        ' Handlers are attached before InitializeComponent, so they stay in place however the
        ' designer code wires its own handlers.
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed
        InitializeComponent()

        ' Runs after InitializeComponent so the designer size exists to be saved in _saveSize.
        Me.InitializeForm()

        ' Captured before the grid is filled; ReadCurrentLinkData depends on it.
        Me._ts = Me._root.ActiveDocument.ActiveSystem
        Me._newIntelligentController = False
        If TypeOf controller Is DocumentObjects.IntelligentController Then
            Me._controllerType = ObjectTypeKeys.インテリジェントコントローラ
            Me._newIntelligentController = True
            Me._ic = CType(controller, DocumentObjects.IntelligentController)
            Me.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Base, 2)

            ' Scans the other intelligent controllers that share this controller's Number; a
            ' single address with zone 4 or below is enough to switch this one to zones 5-8.
            For Each ic As DocumentObjects.IntelligentController In Me._root.ActiveDocument.IntelligentControllers
                If ic IsNot Me._ic AndAlso ic.Number = Me._ic.Number Then
                    For Each ca As DocumentObjects.ControllerAddress In ic.Addresses
                        If ca.ZoneNumber <= 4 Then
                            Me._zoneRangeKey = ZoneRangeKeys.Zone5to8
                            ' Leaves only the inner address loop; the scan still goes on through
                            ' the remaining controllers, which can only set the same value again.
                            Exit For
                        End If
                    Next
                End If
            Next

        ElseIf TypeOf controller Is DocumentObjects.MultiController Then

            Me._controllerType = ObjectTypeKeys.マルチコントローラ
            Me._mc = CType(controller, DocumentObjects.MultiController)
            ' The multi controller's zone is fixed for the whole dialog; AutoAddressing uses the
            ' controller's own ZoneNumber and the zone column is locked below.
            Me._zoneNumber = Me._mc.ZoneNumber
            If CType(controller, DocumentObjects.MultiController).Type = DocumentObjects.MultiControllerKeys.MultiController Then
                Me.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Base, 0)
            Else
                ' Multi controllers of any type other than MultiController get this fixed title
                ' instead of a text resource.
                Me.Text = "ON/OFF集中コントローラー アドレス設定"
            End If

        ElseIf TypeOf controller Is DocumentObjects.SystemController Then
            Me._controllerType = ObjectTypeKeys.システムコントローラ
            Me._sc = CType(controller, DocumentObjects.SystemController)
            Me.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Base, 1)

        ElseIf TypeOf controller Is DocumentObjects.ComunicationAdapter Then
            Me._controllerType = ObjectTypeKeys.通信アダプタ
            Me._ca = CType(controller, DocumentObjects.ComunicationAdapter)
            Me.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Base, 4)
        End If
        Me._controller = controller

        '======================================================================
        '   グリッドのヘッダーを作成する。
        '======================================================================
        With Me.addressFlexGrid
            With .Rows(0)
                ' Header row is made three times its height because header texts may contain "|"
                ' line breaks, which the loop below turns into CRLF.
                .HeightDisplay = .HeightDisplay * 3
            End With
            For col As Integer = 0 To ColumnKeys.max
                .SetData(0, col, Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Spread, col).Replace("|", vbCrLf))
            Next
            ' Columns used only by intelligent controllers are hidden for every other kind, but
            ' their cells are still written to grid data.
            If Not Me._newIntelligentController Then
                .Cols(ColumnKeys.ユニット名).Visible = False    'インテリジェント専用
                .Cols(ColumnKeys.テナント).Visible = False      'インテリジェント専用
                .Cols(ColumnKeys.按分).Visible = False          'インテリジェント専用
                .Cols(ColumnKeys.アダプタアドレス).Visible = False
            End If
            If Me._controllerType = PpgGlobalModule.ObjectTypeKeys.マルチコントローラ Then
                ' Zone is read-only for a multi controller, and IsDataInput therefore ignores this
                ' column when deciding whether a row holds input.
                .Cols(ColumnKeys.ゾーン).AllowEditing = False
                .Cols(ColumnKeys.ゾーン).Style.BackColor = SystemColors.Info
            End If
        End With


        '****************************************************************************************************
        '   必要ない機能は非表示にする
        '****************************************************************************************************
        Me.zoneNoCorrectionsButton.Visible = False


        ' Label text depends on _controllerType and _zoneRangeKey, so it must run after the branch
        ' above has set both.
        Me.RefreshInformationLabel()

        ' Fills the rows after the header and column visibility are set; AutoSizeCols then sizes
        ' columns to the loaded data.
        Me.ReadCurrentLinkData()


        Me.addressFlexGrid.AutoSizeCols()

        Me._root.TextManager.InitializeWindow(Me)
    End Sub
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds the hint above the grid: zone range 1-4 or 5-8 for an intelligent controller, the
    ''' fixed zone number appended after a colon for a multi controller, and the zone 1-4 text
    ''' otherwise.
    ''' </summary>
    Private Sub RefreshInformationLabel()
        Select Case Me._controllerType
            Case ObjectTypeKeys.インテリジェントコントローラ
                Select Case Me._zoneRangeKey
                    Case ZoneRangeKeys.Zone1to4
                        Me.infomationLabel.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Label, 1) 'ゾーン1～4に設定します。
                    Case ZoneRangeKeys.Zone5to8
                        Me.infomationLabel.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Label, 2) 'ゾーン5～8に設定します。
                    Case Else

                End Select
            Case ObjectTypeKeys.マルチコントローラ
                Me.infomationLabel.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Label, 0) & ":" & Me._zoneNumber.ToString
            Case Else
                Me.infomationLabel.Text = Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Label, 1)
        End Select
    End Sub

    ''' <summary>
    ''' Adds one row per indoor unit, in document order of systems and then units, and stores the
    ''' unit in Rows(row).UserData so WriteAddress can map rows back to units. With link number 0
    ''' only the active system is listed; with a positive link number every system having that
    ''' number is listed, including the active one.
    ''' </summary>
    Private Sub ReadCurrentLinkData()
        Dim linkSystemNumber As Integer = Me._ts.LinkSystemNumber
        Dim row As Integer = 0
        With Me.addressFlexGrid
            .Redraw = False
            For Each ts As DocumentObjects.TubingSystem In Me._root.ActiveDocument.TubingSystems
                Dim controllerAddress As Integer = 0
                ' Non-short-circuit And/Or, but both operands are plain comparisons, so evaluating
                ' all of them has no side effects.
                If (linkSystemNumber = 0 And ts Is Me._ts) Or (linkSystemNumber > 0 And ts.LinkSystemNumber = linkSystemNumber) Then

                    '2013/12/02 室内機リスト重複防止追加
                    Dim cwGroupList As New List(Of Integer)

                    ' Units sharing a positive ControlWiringGroupKey within one system produce a
                    ' single row for the first such unit; units with key 0 or less always get
                    ' their own row. The list is created per system, so the same key in another
                    ' system still yields a row.
                    For Each iu As DocumentObjects.IndoorUnit In ts.IndoorUnits
                        Dim add As Boolean = False
                        '無印イレギュラー
                        If iu.ControlWiringGroupKey > 0 Then
                            If cwGroupList.Contains(iu.ControlWiringGroupKey) = False Then
                                add = True
                                cwGroupList.Add(iu.ControlWiringGroupKey)
                            End If
                        Else
                            add = True
                        End If

                        If add = True Then
                            row += 1
                            ' Grows the grid on demand; e.g. with 1 fixed row and 3 rows total,
                            ' the fourth data unit sets Rows.Count to 5.
                            If row > .Rows.Count - .Rows.Fixed Then .Rows.Count = row + .Rows.Fixed
                            .Rows(row).UserData = iu
                            .SetData(row, ColumnKeys.No, row.ToString)
                            ' Counts rows within the current system only, so the system name is
                            ' written just on that system's first row.
                            controllerAddress += 1

                            '系統名称
                            If controllerAddress = 1 Then
                                .SetData(row, ColumnKeys.系統名称, (ts.Text))
                            End If
                            '機番
                            .SetData(row, ColumnKeys.室内機機番, iu.DrawingNumber)
                            '室名称
                            .SetData(row, ColumnKeys.室名称, iu.RoomName)
                            '品番
                            .SetData(row, ColumnKeys.品番, iu.Master.ModelName)
                            'ハイフン列の表示
                            .SetData(row, ColumnKeys.ハイフン, .GetData(0, ColumnKeys.ハイフン))

                            ' Stored entries are found by tubing system key plus unit key, in the
                            ' list of whichever controller this dialog edits.
                            Dim controllerAddressInUnit As DocumentObjects.ControllerAddress = Nothing
                            Select Case Me._controllerType
                                Case ObjectTypeKeys.インテリジェントコントローラ
                                    controllerAddressInUnit = Me._ic.Addresses.Search(iu.OwnerCollection.TubingSystem.Key, iu.Key)
                                Case ObjectTypeKeys.マルチコントローラ
                                    controllerAddressInUnit = Me._mc.Addresses.Search(iu.OwnerCollection.TubingSystem.Key, iu.Key)
                                Case ObjectTypeKeys.システムコントローラ
                                    controllerAddressInUnit = Me._sc.Addresses.Search(iu.OwnerCollection.TubingSystem.Key, iu.Key)
                                Case ObjectTypeKeys.通信アダプタ
                                    controllerAddressInUnit = Me._ca.Addresses.Search(iu.OwnerCollection.TubingSystem.Key, iu.Key)
                            End Select
                            If controllerAddressInUnit IsNot Nothing Then
                                ' Zero values are left as empty cells rather than "0", so
                                ' IsDataInput does not count them as input.
                                If controllerAddressInUnit.ZoneNumber > 0 Then
                                    .SetData(row, ColumnKeys.ゾーン, controllerAddressInUnit.ZoneNumber.ToString)
                                End If
                                If controllerAddressInUnit.GroupNumber > 0 Then
                                    .SetData(row, ColumnKeys.グループ, controllerAddressInUnit.GroupNumber.ToString)
                                End If

                                ' 2019/01/08 address値を直接グリッドへ格納
                                .SetData(row, ColumnKeys.集中制御アドレス, If(controllerAddressInUnit.ZoneNumber > 0, controllerAddressInUnit.Address.ToString, ""))

                                If controllerAddressInUnit.SystemNumber > 0 Then
                                    .SetData(row, ColumnKeys.系統, controllerAddressInUnit.SystemNumber.ToString)
                                End If
                                If controllerAddressInUnit.IndoorUnitNumber > 0 Then
                                    .SetData(row, ColumnKeys.室内, controllerAddressInUnit.IndoorUnitNumber.ToString)
                                End If

                                If Me._controllerType = ObjectTypeKeys.インテリジェントコントローラ Then
                                    .SetData(row, ColumnKeys.ユニット名, controllerAddressInUnit.UnitName)
                                    If controllerAddressInUnit.Tenant > 0 Then
                                        .SetData(row, ColumnKeys.テナント, controllerAddressInUnit.Tenant.ToString)
                                    End If
                                    If controllerAddressInUnit.Devide > 0 Then
                                        .SetData(row, ColumnKeys.按分, controllerAddressInUnit.Devide.ToString)
                                    End If
                                ElseIf Me._controllerType = ObjectTypeKeys.通信アダプタ Then
                                    ' The adapter address column is filled with an empty string;
                                    ' no stored adapter address is read here.
                                    .SetData(row, ColumnKeys.アダプタアドレス, "")
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' Trims the grid to the rows filled, removing any extra rows the designer or earlier
            ' growth left.
            .Rows.Count = row + .Rows.Fixed
            .Redraw = True
        End With


    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.Close()
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' Addresses are written before closing; the Cancel path closes without calling
        ' WriteAddress.
        Me.WriteAddress()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Replaces the controller's whole address list: it is cleared first, so a row whose editable
    ''' cells are all empty loses its entry instead of keeping old values. Each row that passes
    ''' IsDataInput gets a new ControllerAddress bound to the row's indoor unit and filled from the
    ''' grid cells.
    ''' </summary>
    Private Sub WriteAddress()
        ' コントローラタイプ毎にアドレスリストを精査
        Select Case Me._controllerType

            Case ObjectTypeKeys.インテリジェントコントローラ
                Me._ic.Addresses.Clear()

            Case ObjectTypeKeys.マルチコントローラ
                Me._mc.Addresses.Clear()
                ' _zoneNumber is assigned only in the constructor, so this writes back the value
                ' read there.
                Me._mc.ZoneNumber = Me._zoneNumber

            Case ObjectTypeKeys.システムコントローラ
                Me._sc.Addresses.Clear()

            Case ObjectTypeKeys.通信アダプタ
                Me._ca.Addresses.Clear()

        End Select

        With Me.addressFlexGrid
            For row As Integer = .Rows.Fixed To .Rows.Count - 1
                ' Skips rows without an IndoorUnit in UserData as well as rows with no input, so
                ' only rows loaded by ReadCurrentLinkData and holding data become entries.
                If (.Rows(row).UserData IsNot Nothing) AndAlso (TypeOf .Rows(row).UserData Is DocumentObjects.IndoorUnit) AndAlso (Me.IsDataInput(row) = True) Then
                    Dim indoorUnit As DocumentObjects.IndoorUnit = CType(.Rows(row).UserData, DocumentObjects.IndoorUnit)
                    Dim controllerAddressInUnit As DocumentObjects.ControllerAddress = Nothing

                    ' コントローラタイプ毎にアドレスリストを作成
                    Select Case Me._controllerType
                        Case ObjectTypeKeys.インテリジェントコントローラ
                            controllerAddressInUnit = Me._ic.Addresses.Add()
                        Case ObjectTypeKeys.マルチコントローラ
                            controllerAddressInUnit = Me._mc.Addresses.Add()
                        Case ObjectTypeKeys.システムコントローラ
                            controllerAddressInUnit = Me._sc.Addresses.Add()
                        Case ObjectTypeKeys.通信アダプタ
                            controllerAddressInUnit = Me._ca.Addresses.Add()

                        Case Else
                    End Select

                    If controllerAddressInUnit IsNot Nothing Then

                        controllerAddressInUnit.IndoorUnit = indoorUnit

                        ' Null cells leave the new entry's default value; cells holding text are
                        ' converted with ConvertValue.ToInt.
                        If .GetData(row, ColumnKeys.ゾーン) IsNot Nothing Then
                            controllerAddressInUnit.ZoneNumber = ConvertValue.ToInt(.GetData(row, ColumnKeys.ゾーン).ToString)
                        End If
                        If .GetData(row, ColumnKeys.グループ) IsNot Nothing Then
                            controllerAddressInUnit.GroupNumber = ConvertValue.ToInt(.GetData(row, ColumnKeys.グループ).ToString)
                        End If

                        '2019/01/08　IDP2パーツ対応
                        If .GetData(row, ColumnKeys.系統) IsNot Nothing Then
                            controllerAddressInUnit.SystemNumber = ConvertValue.ToInt(.GetData(row, ColumnKeys.系統).ToString)
                        End If
                        If .GetData(row, ColumnKeys.室内) IsNot Nothing Then
                            controllerAddressInUnit.IndoorUnitNumber = ConvertValue.ToInt(.GetData(row, ColumnKeys.室内).ToString)
                        End If

                        ' Unit name, tenant and apportion are stored only for intelligent
                        ' controllers, matching the columns that are visible only for them.
                        If Me._controllerType = ObjectTypeKeys.インテリジェントコントローラ Then
                            If .GetData(row, ColumnKeys.ユニット名) IsNot Nothing Then
                                controllerAddressInUnit.UnitName = .GetData(row, ColumnKeys.ユニット名).ToString
                            End If
                            If .GetData(row, ColumnKeys.テナント) IsNot Nothing Then
                                controllerAddressInUnit.Tenant = ConvertValue.ToInt(.GetData(row, ColumnKeys.テナント).ToString)
                            End If
                            If .GetData(row, ColumnKeys.按分) IsNot Nothing Then
                                controllerAddressInUnit.Devide = ConvertValue.ToInt(.GetData(row, ColumnKeys.按分).ToString)
                            End If
                        End If

                    End If
                End If

            Next
        End With
    End Sub

    ''' <summary>
    ''' フォーム終了時に実行
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub AddressSettingsDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Saves form bounds on every close; this_FormClosed, also attached to FormClosed, saves
        ' them again only for sizable borders.
        Me._root.AppConfig.SetFormBounds(Me)
    End Sub

    ''' <summary>
    ''' Only edits to zone or group trigger a recalculation; the address cell itself is not
    ''' validated when edited directly.
    ''' </summary>
    Private Sub addressFlexGrid_CellChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles addressFlexGrid.CellChanged
        With Me.addressFlexGrid
            Select Case CType(e.Col, ColumnKeys)
                Case ColumnKeys.ゾーン, ColumnKeys.グループ
                    Me.RefreshAddress(e.Row)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Computes the central control address as (zone - 1) * 16 + group, folding zones above 4 into
    ''' 1-4 first. E.g. zone 6, group 3: (6 - 1) Mod 4 + 1 = 2, then (2 - 1) * 16 + 3 = 19. With
    ''' zone empty or 0 the address cell is cleared; an empty group counts as 0.
    ''' </summary>
    Private Sub RefreshAddress(ByVal row As Integer)
        With Me.addressFlexGrid
            Dim zoneNumber As Integer = 0
            If .GetData(row, ColumnKeys.ゾーン) IsNot Nothing Then zoneNumber = ConvertValue.ToInt(.GetData(row, ColumnKeys.ゾーン).ToString)
            If zoneNumber > 4 Then zoneNumber = (zoneNumber - 1) Mod 4 + 1
            Dim groupNumber As Integer = 0
            If .GetData(row, ColumnKeys.グループ) IsNot Nothing Then groupNumber = ConvertValue.ToInt(.GetData(row, ColumnKeys.グループ).ToString)
            .SetData(row, ColumnKeys.集中制御アドレス, If(zoneNumber > 0, ((zoneNumber - 1) * 16 + groupNumber).ToString, ""))
        End With
    End Sub

    ''' <summary>
    ''' Numbers rows with zone and group in sequence, then derives each address through
    ''' RefreshAddress. For most controllers the groups run 1-16 in the starting zone (1, or 5 for
    ''' Zone5to8), then restart at 1 in the next zone, stopping after four zones, so row 17 gets
    ''' zone 2, group 1, and rows past 64 stay empty. For a multi controller the zone is always the
    ''' controller's ZoneNumber and only 16 rows from startRow are numbered.
    ''' </summary>
    Private Sub AutoAddressing(Optional ByVal startRow As Integer = 0)
        With Me.addressFlexGrid
            ' Restores the caller's Redraw setting instead of forcing True, so a caller that has
            ' already turned drawing off keeps it off.
            Dim hasRedraw As Boolean = .Redraw
            .Redraw = False
            Dim cr As New C1.Win.C1FlexGrid.CellRange
            ' The cleared range covers every data row from the first non-fixed row, whatever
            ' startRow is, across the zone through address columns.
            cr = .GetCellRange(.Rows.Fixed, ColumnKeys.ゾーン, .Rows.Count - 1, ColumnKeys.集中制御アドレス)
            cr.Clear(C1.Win.C1FlexGrid.ClearFlags.Content)
            Dim no As Integer = 0
            Dim zoneNumber As Integer = If(Me._zoneRangeKey = ZoneRangeKeys.Zone5to8, 5, 1)
            Dim groupNumber As Integer = 0
            Dim unitNumber As Integer = 0
            Dim zoneCount As Integer = 1
            ' A startRow of 0 means the first data row.
            Dim si As Integer = If(startRow = 0, .Rows.Fixed, startRow)
            For r As Integer = si To .Rows.Count - 1
                no += 1
                If Me._controllerType = PpgGlobalModule.ObjectTypeKeys.マルチコントローラ Then '20150707 ADD
                    zoneNumber = Me._mc.ZoneNumber
                    groupNumber += 1
                    If groupNumber > 16 Then Exit For
                Else

                    ' For zones 5-8 the grid shows 5 to 8, while RefreshAddress folds them, so
                    ' addresses still run 1-64.
                    If groupNumber >= 16 Then
                        If zoneCount = 4 Then
                            Exit For
                        End If
                        groupNumber = 1
                        zoneNumber += 1
                        zoneCount += 1
                    Else
                        groupNumber += 1
                    End If

                End If ' 20150707 ADD
                .SetData(r, ColumnKeys.ゾーン, zoneNumber.ToString)
                .SetData(r, ColumnKeys.グループ, groupNumber.ToString)
                Me.RefreshAddress(r)

                ' In domestic mode an intelligent controller's unit name is built from the address
                ' padded to three digits, e.g. address 19 gives "ユニット019".
                If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _
                            Me._controllerType = ObjectTypeKeys.インテリジェントコントローラ AndAlso _
                            .GetData(r, ColumnKeys.集中制御アドレス) IsNot Nothing Then
                    unitNumber = ConvertValue.ToInt(.GetData(r, ColumnKeys.集中制御アドレス).ToString)
                    Dim un As String = "ユニット" & unitNumber.ToString("000")
                    .SetData(r, ColumnKeys.ユニット名, un)
                End If
            Next
            .Redraw = hasRedraw
        End With

    End Sub

    '入力のある行か？
    Private Function IsDataInput(ByVal row As Integer) As Boolean
        Dim rc As Boolean = False
        With Me.addressFlexGrid
            For col As Integer = 0 To .Cols.Count - 1
                If .Cols(col).AllowEditing = True AndAlso _
                    .Item(row, col) IsNot Nothing AndAlso _
                    .Item(row, col).ToString.Length > 0 Then
                    rc = True
                    Exit For
                End If
            Next
        End With
        Return rc
    End Function

    Private Sub autoSettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles autoSettingsButton.Click
        ' Asks for confirmation with No as the default button, because auto addressing overwrites
        ' the existing zone, group and address cells.
        If MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.画面_コントローラアドレス設定, TestResourceOffsetKeys.Message, 0), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            '20150707 ADD
            If Me._controllerType = PpgGlobalModule.ObjectTypeKeys.マルチコントローラ Then
                ' Multi controllers number from the grid's current row; every other kind starts
                ' from the first data row.
                Call Me.AutoAddressing(Me.addressFlexGrid.Row)
                Return
            End If
            Call Me.AutoAddressing(0)
        End If
    End Sub

    'ローカル座標を画面左上にする
    Private Sub AddressSettingsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'フォームサイズ決定
        Me.Size = Me._root.AppConfig.GetFormSize(Me)
        '位置決定
        Me.Location = Me._root.AppConfig.GetFormLocation(Me)
        'フォームが画面外に出ないようにする
        Me._root.AppConfig.SetFormPosInScreen(Me)
    End Sub

#End Region

#Region " Methods "

    '============================================================================
    '   機能　　：ダイアログの初期化［オーバーロード－１］
    '   引数　　：なし
    '   戻り値　：なし
    '   機能説明：
    '   備考　　：
    '============================================================================
    Public Sub InitializeForm()
        ' In the designer there is no root object to read settings from, so nothing is done.
        If Me.DesignMode Then Exit Sub

        ' Size before the configured size is applied; this_Load later uses it as the minimum, so
        ' the form cannot shrink below its designer size.
        Me._saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
        'サイズ可変の場合
        If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
            'ディフォルトサイズは設定で調整できるようにする
            Me.Size = Me._root.AppConfig.GetFormSize(Me)
            'フォームが画面外に出ないようにする
            Me._root.AppConfig.SetFormPosInScreen(Me)
        End If
    End Sub
    ''' <summary>
    ''' Runs on Load together with AddressSettingsDialog_Load, which is also attached to that event.
    ''' </summary>
    Private Sub this_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Me.DesignMode Then Exit Sub

        '最小サイズはディフォルトサイズ
        Me.MinimumSize = Me._saveSize

        ' カーソルを元に戻す
        Me._root.MainWindow.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Saves bounds only when the border is sizable; the Handles-based FormClosed handler saves
    ''' them regardless of border style.
    ''' </summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'サイズ可変の場合
        If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
            'サイズを設定に反映
            Me._root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    '============================================================================
    '   機能　　：ダイアログの初期化［オーバーロード－２］
    '   引数　　：なし
    '   戻り値　：Boolean       ：成否
    '   機能説明：
    '   備考　　：
    '============================================================================
    Public Function InitializeOfDialog() As Boolean
        ' Delegates with Nothing, which makes the overload below fall back to the active document.
        If Me.DesignMode Then Return False
        Return Me.InitializeOfDialog(Nothing)
    End Function

    '============================================================================
    '   機能　　：ダイアログの初期化［オーバーロード－３］
    '   引数　　：document      ：ドキュメント
    '   戻り値　：Boolean      ：成否
    '   機能説明：
    '   備考　　：
    '============================================================================
    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean
        ' Returns True only when the root has a main window; then it also starts the wait cursor
        ' and sets the document.
        If Me.DesignMode Then Return False
        Dim rc As Boolean = False

        If Me._root.MainWindow IsNot Nothing Then
            Me._root.BeginWaitCursor()
            Me._document = document
            ' A null document argument means the active document.
            If Me._document Is Nothing Then Me._document = Me._root.ActiveDocument

            'フォームが閉じられる時にも最小サイズが指定されて動作がおかしくなるため。[FormBorderStyle opposition]
            Me.MinimumSize = Me.Size

            rc = True

        End If
        '-------------------------------------------------------------------
        Return rc
    End Function

#End Region

End Class
End Namespace
