' Presents a wizard page where the user builds a list of indoor units in a C1FlexGrid. The grid
' has two fixed header rows and then one data row per unit, with that row's
' EquipmentSelectionIndoorUnit object kept in a hidden last column. InitializePage rebuilds the
' header and refills the rows from the parent form's IndoorUnitDatas. The Add and Edit buttons
' open CreateIndoorUnitDialog, and the CellChanged handler copies in-grid edits back into the row
' object, guarded by the _selChanged flag so that writes made by code are not processed again. On
' leaving, LeavePage resolves each row to a fixed model (the one chosen by hand or one picked by
' capacity), then rebuilds the tubing system's indoor units and the per-floor key map; BackPage
' only stores the row objects.
Option Strict On
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys

Namespace DialogObjects
''' <summary>
''' 室内機を追加する為のクラス
''' </summary>
''' <remarks></remarks>
Public Class WizardIndoorUnitsPage
    Implements IWizardPage

    ''' <summary>
    ''' 列の名称
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ColumnName
        ''' <summary>
        ''' Each value is used directly as a grid column index, so declaration order is column
        ''' order; UnitName is column 0 and RowData is column 11, giving SetGridHeader 12 columns
        ''' via max + 1.
        ''' </summary>
        UnitName                                    '室内機名称
        Floor                                       '階
        RoomName                                    '室内名称
        Type                                        '分類
        Model                                       'モデル（デフォルトはメーカー名称）
        Rated                                       '定格能力
        Sencible                                    '冷房時　顕熱比
        Heating                                     '暖房能力
        CoolingDB                                   '冷房時　DB
        CoolongWB                                   '冷房時　WB
        HeatingDB                                   '暖房時　DB
        RowData                                     '行データ
        ''' <summary>
        ''' max aliases the last column so loops and the column count follow RowData if columns are
        ''' inserted before it.
        ''' </summary>
        max = RowData
    End Enum

    ''' <summary>
    ''' Raised after Add and Remove so that listeners can re-query CanLeave and refresh the wizard's
    ''' navigation buttons.
    ''' </summary>
    Public Event RefreshNavigationButtonEnabled() Implements IWizardPage.RefreshNavigationButtonEnabled

    ''' <summary>
    ''' Shared store for this page: unit data, tubing system, floor and room lists, text manager and
    ''' document cycle all come from it; the parameterless constructor leaves it Nothing and skips
    ''' SetGridHeader, which reads through it.
    ''' </summary>
    Private WithEvents _parentForm As WizardMainDialog = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The parent must be assigned before SetGridHeader, because header captions and the floor mode
    ''' are read from it.
    ''' </summary>
    Public Sub New(ByVal parentForm As WizardMainDialog)
        _parentForm = parentForm
        InitializeComponent()
        SetGridHeader()
    End Sub

#Region "ページ遷移に伴う処理"
    ''' <summary>
    ''' 管理データを構成し直す
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BackPage() Implements IWizardPage.BackPage
        '管理データを構成し直す（行の追加・削除・並び替えを行っている可能性があるため）
        Dim rowDataList As New List(Of EquipmentSelectionIndoorUnit)

        ' Rows 0 and 1 are the fixed header rows, so data rows start at index 2.
        With UnitInformationC1FlexGrid
            For i As Integer = 2 To .Rows.Count - 1
                Dim rowData As EquipmentSelectionIndoorUnit = CType(.GetData(i, ColumnName.RowData), EquipmentSelectionIndoorUnit)
                ' Rows whose TypeList is Nothing are left out of the stored list, as LeavePage
                ' also does.
                If Not rowData.TypeList Is Nothing Then
                    rowDataList.Add(rowData)
                End If
            Next
        End With

        '再構築
        _parentForm.IndoorUnitDatas = rowDataList
    End Sub

    Public Sub InitializePage() Implements IWizardPage.InitializePage
        ' SetGridHeader clears the whole grid including data rows, so re-entering the page refills
        ' from IndoorUnitDatas without duplicating rows.
        Me.SetGridHeader()

        For Each TempRowData As EquipmentSelectionIndoorUnit In _parentForm.IndoorUnitDatas
            Me.AddIndoorUnitDataRow(TempRowData)
        Next

        ' Enables Remove and Edit only if the refill produced at least one data row.
        Me.RefreshButton()

    End Sub

    Public ReadOnly Property ContentPanel() As System.Windows.Forms.Panel Implements IWizardPage.ContentPanel
        Get
            Return Me._contentPanel
        End Get
    End Property

    Public Function CanLeave() As Boolean Implements IWizardPage.CanLeave
        ' With the two header rows, a count below 3 means no units, for example Rows.Count = 2
        ' returns False and the user cannot move on.
        If UnitInformationC1FlexGrid.Rows.Count < 3 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function CanFinish() As Boolean Implements IWizardPage.CanFinish

        ' This page never ends the wizard; finishing is left to later pages.
        Return False

    End Function

    Public Function LeavePage() As Boolean Implements IWizardPage.LeavePage
        Dim rowDataList As New List(Of EquipmentSelectionIndoorUnit)

        ' A fresh map from floor index to the keys of the indoor units on that floor, rebuilt on
        ' every leave so repeated visits do not accumulate keys.
        _parentForm.IndoorUnitByFloorList = New Dictionary(Of Integer, List(Of Integer))


        With UnitInformationC1FlexGrid
            ' Emptied first so the tubing system ends up holding exactly one indoor unit per
            ' qualifying grid row, in grid order.
            _parentForm.TubingSystem.IndoorUnits.Clear()

            For rowIndex As Integer = 2 To .Rows.Count - 1
                Dim rowData As EquipmentSelectionIndoorUnit = CType(.GetData(rowIndex, ColumnName.RowData), EquipmentSelectionIndoorUnit)
                If Not rowData.TypeList Is Nothing Then
                    Dim fixedModel As FixedIndoorUnit = Nothing
                    Select Case rowData.SelectionMode
                        Case EquipmentSelectionIndoorUnit.SelectionModeType.マニュアルモード

                            ' In the マニュアルモード case the user's choice is taken from ModelList
                            ' through the stored ModelIndex.
                            fixedModel = CType(rowData.ModelList(rowData.ModelIndex), FixedIndoorUnit)

                        Case EquipmentSelectionIndoorUnit.SelectionModeType.自動選定モード
                            ' In the 自動選定モード case a model is chosen from the row's requirements;
                            ' Nothing means no model in the list is large enough.
                            fixedModel = Me.AutoSelection(rowData)
                            If fixedModel Is Nothing Then
                                ' The Rated cell of the failing row is selected so the user sees
                                ' which unit failed; units already added for earlier rows stay in
                                ' TubingSystem until the next LeavePage clears it.
                                .Select(rowIndex, ColumnName.Rated)
                                MessageBox.Show(_parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 39),
                                       Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End If

                    End Select
                    rowDataList.Add(rowData)

                    '室内機を追加
                    Dim indoorUnit As IndoorUnit = _parentForm.TubingSystem.IndoorUnits.Add
                    ' The division comes from TypeList at the row's typeindex, which is the index
                    ' the Type column's DataMap shows.
                    indoorUnit.MasterDivision = CType(rowData.TypeList(rowData.typeindex), FixedIndoorUnitDivision)
                    indoorUnit.Master = fixedModel

                    indoorUnit.RoomName = rowData.RoomName
                    indoorUnit.Temperature.DB.Summer = rowData.CoolingDB
                    indoorUnit.Temperature.DB.Winter = rowData.HeatingDB
                    indoorUnit.Temperature.WB.Summer = rowData.CoolingWB

                    '要求能力
                    If rowData.SelectionMode = EquipmentSelectionIndoorUnit.SelectionModeType.自動選定モード Then
                        ' AutoSelection checked only rated cooling, so a chosen model can still
                        ' fall short on sensible or heating capacity at the document's 50/60 Hz
                        ' cycle; for example a requested heating of 2.5 against a model's 2.2
                        ' flags IsCapacityError and stores the three requirements.
                        If rowData.Rated > Convert.ToDouble(If(_parentForm.Document.Properties.Cycle = CycleKeys.Hz50, indoorUnit.Master.Cool50Hz, indoorUnit.Master.Cool60Hz)) OrElse
                           rowData.Sencible > Convert.ToDouble(If(_parentForm.Document.Properties.Cycle = CycleKeys.Hz50, indoorUnit.Master.Cool50Hz_SH, indoorUnit.Master.Cool60Hz_SH)) OrElse
                           rowData.Heating > Convert.ToDouble(If(_parentForm.Document.Properties.Cycle = CycleKeys.Hz50, indoorUnit.Master.Hot50Hz, indoorUnit.Master.Hot60Hz)) Then
                            indoorUnit.IsCapacityError = True
                            indoorUnit.RequirementRated = rowData.Rated
                            indoorUnit.RequirementSensible = rowData.Sencible
                            indoorUnit.RequirementHeating = rowData.Heating
                        End If
                    End If

                    ' Floor grouping applies only in Multiple mode; in Simple mode the map stays
                    ' empty.
                    If _parentForm.FloorMode = FloorModeType.Multiple Then
                        ' The first unit seen on a floor creates its key list, and later units on
                        ' that floor are appended to it.
                        If Not _parentForm.IndoorUnitByFloorList.ContainsKey(rowData.FloorSelectedIndex) Then
                            Dim tempList As New List(Of Integer)
                            tempList.Add(indoorUnit.Key)

                            _parentForm.IndoorUnitByFloorList.Add(rowData.FloorSelectedIndex, tempList)
                        Else
                            _parentForm.IndoorUnitByFloorList(rowData.FloorSelectedIndex).Add(indoorUnit.Key)
                        End If

                    End If


                End If
            Next

        End With

        '再構築
        _parentForm.IndoorUnitDatas = rowDataList

        ' Reached only when every auto-mode row found a model; the stored row list is replaced
        ' just before.
        Return True

    End Function

    ''' <summary>
    ''' Walks ModelList.Values in enumeration order and returns the first FixedIndoorUnit whose
    ''' cooling capacity for the document's cycle is at least Rated, so with 1.8, 2.2, 2.8 in that
    ''' order and Rated 2.2 it returns the 2.2 model. Entries that are not FixedIndoorUnit are
    ''' skipped, and Nothing is returned when none qualifies.
    ''' </summary>
    Private Function AutoSelection(ByVal rowData As EquipmentSelectionIndoorUnit) As FixedIndoorUnit
        Dim returnValue As FixedIndoorUnit = Nothing

        For Each model As Object In rowData.ModelList.Values
            If TypeOf (model) Is FixedIndoorUnit Then
                Dim tempModel As FixedIndoorUnit = CType(model, FixedIndoorUnit)
                If Convert.ToDouble(If(_parentForm.Document.Properties.Cycle = CycleKeys.Hz50, tempModel.Cool50Hz, tempModel.Cool60Hz)) >= rowData.Rated Then
                    returnValue = tempModel
                    Exit For
                End If
            End If
        Next

        Return returnValue

    End Function

#End Region

#Region "グリッドの操作処理"

    ''' <summary>
    ''' Scratch ranges reused across iterations of the header loop; _topItem is only reassigned and
    ''' used for the three grouped columns.
    ''' </summary>
    Private _topItem As CellRange
    Private _bottomItem As CellRange

    ''' <summary>
    ''' グリッドのヘッダ部を作成
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetGridHeader()

        With UnitInformationC1FlexGrid

            ' ClearFlags.Everything removes data, styles and merges, so every data row is dropped
            ' along with the header.
            .Clear(ClearFlags.Everything)
            .Cols.Count = ColumnName.max + 1
            ' Row 0 carries group captions and row 1 carries per-column captions.
            .Rows.Fixed = 2
            .Rows.Count = 2
            ' Custom merging merges only the ranges added to MergedRanges below.
            .AllowMerging = AllowMergingEnum.Custom

            '結合の解除はClearFlags.Everythingにて！
            .MergedRanges.Clear()

            .Styles.Fixed.TextAlign = TextAlignEnum.CenterCenter

            For colIndex As ColumnName = ColumnName.UnitName To ColumnName.max
                Select Case colIndex
                    Case ColumnName.UnitName
                        ' The UnitName group caption spans columns 0 to 4, from UnitName to Model.
                        _topItem = .GetCellRange(0, colIndex, 0, CInt(colIndex) + 4)
                    Case ColumnName.Rated, ColumnName.CoolingDB
                        ' The Rated group spans columns 5 to 7, from Rated to Heating, and the
                        ' CoolingDB group spans columns 8 to 10, from CoolingDB to HeatingDB.
                        _topItem = .GetCellRange(0, colIndex, 0, CInt(colIndex) + 2)
                End Select
                _bottomItem = .GetCellRange(1, colIndex, 1, CInt(colIndex))

                Select Case colIndex
                    Case ColumnName.UnitName
                        _topItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 18)
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 19)
                        .Cols(colIndex).AllowEditing = True
                    Case ColumnName.Floor
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 20)
                        ' In Simple mode the Floor column is read-only, and SetIndoorUnitData
                        ' never fills it.
                        If _parentForm.FloorMode = FloorModeType.Simple Then
                            .Cols(ColumnName.Floor).AllowEditing = False
                        End If
                    Case ColumnName.RoomName
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 21)
                        .Cols(colIndex).AllowEditing = True
                    Case ColumnName.Type
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 22)
                    Case ColumnName.Model
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 23)
                    Case ColumnName.Rated
                        _topItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 24)
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 25)
                        .Cols(colIndex).Width = 65
                    Case ColumnName.Sencible
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 26)
                        .Cols(colIndex).Width = 65
                    Case ColumnName.Heating
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 27)
                        .Cols(colIndex).Width = 65
                    Case ColumnName.CoolingDB
                        _topItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 28)
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 29)
                        .Cols(colIndex).Width = 65
                    Case ColumnName.CoolongWB
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 30)
                        .Cols(colIndex).Width = 65
                    Case ColumnName.HeatingDB
                        _bottomItem.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 31)
                        .Cols(colIndex).Width = 65
                    Case ColumnName.RowData
                        ' The hidden column holds each row's EquipmentSelectionIndoorUnit object,
                        ' which all other handlers read back through GetData.
                        .Cols(colIndex).Visible = False
                End Select

                Select Case colIndex
                    Case ColumnName.UnitName, ColumnName.Rated, ColumnName.CoolingDB
                        .MergedRanges.Add(_topItem)
                End Select

            Next

        End With
    End Sub

    ''' <summary>
    ''' デフォルトの室内ユニット名を取得する
    ''' </summary>
    ''' <returns>デフォルトの室内ユニット名</returns>
    ''' <remarks></remarks>
    Private Function GetDefaultUnitName() As String
        ' Starts from a resource text and scans the data rows; on any match the name is passed
        ' through NumberIncrement and the scan restarts from the first row, because the new name
        ' could equal a row already passed. It stops after a full pass finds no match.
        Dim defaultUnitName As String = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 38)
        With UnitInformationC1FlexGrid
            Dim isDuplicate As Boolean = False
            Do
                isDuplicate = False
                For row As Integer = 2 To .Rows.Count - 1
                    If Not .GetData(row, ColumnName.UnitName) Is Nothing AndAlso _
                                .GetData(row, ColumnName.UnitName).ToString = defaultUnitName Then
                        defaultUnitName = TextTools.NumberIncrement(defaultUnitName)
                        isDuplicate = True
                        Exit For
                    End If
                Next
            Loop Until isDuplicate = False

        End With

        Return defaultUnitName

    End Function

    ''' <summary>
    ''' 自動選定モード用初期データを設定する
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="rowData"></param>
    ''' <remarks></remarks>
    Private Sub SetInitializeAutoSelectionModeValue(ByVal rowIndex As Integer, ByRef rowData As EquipmentSelectionIndoorUnit)
        With UnitInformationC1FlexGrid
            ' Model index 0 is the entry used for automatic selection, as CellChanged treats any
            ' non-FixedIndoorUnit entry as auto mode.
            .SetData(rowIndex, ColumnName.Model, 0)       '自動選定用モデル
            ' Empty requirement cells get defaults formatted as "0.0" (2.2, 2.2 and 2.5), and each
            ' cell is parsed back with CDbl so the row object holds exactly what the cell shows.
            If .GetData(rowIndex, ColumnName.Rated).ToString = "" Then
                .SetData(rowIndex, ColumnName.Rated, 2.2.ToString("0.0"))
            End If
            rowData.Rated = CDbl(.GetData(rowIndex, ColumnName.Rated))

            If .GetData(rowIndex, ColumnName.Sencible).ToString = "" Then
                .SetData(rowIndex, ColumnName.Sencible, 2.2.ToString("0.0"))
            End If
            rowData.Sencible = CDbl(.GetData(rowIndex, ColumnName.Sencible))

            If UnitInformationC1FlexGrid.GetData(rowIndex, ColumnName.Heating).ToString = "" Then
                .SetData(rowIndex, ColumnName.Heating, 2.5.ToString("0.0"))
            End If
            rowData.Heating = CDbl(.GetData(rowIndex, ColumnName.Heating))

            ' Setting the mode last marks the row for AutoSelection in LeavePage.
            rowData.SelectionMode = EquipmentSelectionIndoorUnit.SelectionModeType.自動選定モード

        End With
    End Sub

    Public Sub AddIndoorUnitDataRow(ByVal rowData As EquipmentSelectionIndoorUnit)

        ' Appends one row below the last and fills it; used by InitializePage for each stored
        ' unit.
        UnitInformationC1FlexGrid.Rows.Count += 1
        Dim rowIndex As Integer = UnitInformationC1FlexGrid.Rows.Count - 1
        SetIndoorUnitData(rowData, rowIndex)
    End Sub


    ''' <summary>
    ''' 行データを設定する
    ''' </summary>
    ''' <param name="rowData"></param>
    ''' <param name="rowIndex"></param>
    ''' <remarks></remarks>
    Private Sub SetIndoorUnitData(ByVal rowData As EquipmentSelectionIndoorUnit, ByVal rowIndex As Integer)

        With UnitInformationC1FlexGrid
            ' Suppresses CellChanged while the cells are written, so filling a row does not reset
            ' models or switch modes; it is restored at the end.
            _selChanged = False
            .SetData(rowIndex, ColumnName.RowData, rowData)     '行データ

            '室内機名称
            .SetData(rowIndex, ColumnName.UnitName, rowData.UnitName)

            '納品先の階
            If _parentForm.FloorMode = FloorModeType.Multiple Then
                ' Floor cells store an integer index and show text through FloorList's DataMap.
                .Cols(ColumnName.Floor).DataType = GetType(Integer)
                .GetCellRange(rowIndex, ColumnName.Floor).StyleNew.DataMap = _parentForm.FloorList

                .SetData(rowIndex, ColumnName.Floor, rowData.FloorSelectedIndex)
            End If

            '空調される部屋
            SetRoomNameCombo()

            .SetData(rowIndex, ColumnName.RoomName, rowData.RoomName)      '空調される部屋

            '分類
            .Cols(ColumnName.Type).DataType = GetType(Integer)
            ' Type and Model cells get per-cell DataMaps, because each row's model list depends on
            ' its own division.
            .GetCellRange(rowIndex, ColumnName.Type).StyleNew.DataMap = _parentForm.IndoorUnitDivisionList
            .SetData(rowIndex, ColumnName.Type, rowData.typeindex)        '分類

            'モデル
            .Cols(ColumnName.Model).DataType = GetType(Integer)
            ' The Model DataMap is the row's own ModelList, so the same index means different
            ' models in different rows.
            .GetCellRange(rowIndex, ColumnName.Model).StyleNew.DataMap = rowData.ModelList

            Select Case rowData.SelectionMode
                Case EquipmentSelectionIndoorUnit.SelectionModeType.マニュアルモード
                    .SetData(rowIndex, ColumnName.Model, rowData.ModelIndex)       'モデル（マニュアルモード用）
                Case EquipmentSelectionIndoorUnit.SelectionModeType.自動選定モード '自動選定モード
                    .SetData(rowIndex, ColumnName.Model, 0)       '自動選定用モデル
            End Select

            Select Case rowData.SelectionMode
                Case EquipmentSelectionIndoorUnit.SelectionModeType.マニュアルモード
                    ' In manual mode the requirement cells are blanked, since capacity then comes
                    ' from the fixed model itself.
                    .SetData(rowIndex, ColumnName.Rated, "")       '能力要求
                    .SetData(rowIndex, ColumnName.Sencible, "")       '顕熱比
                    .SetData(rowIndex, ColumnName.Heating, "")       '能力要求
                Case EquipmentSelectionIndoorUnit.SelectionModeType.自動選定モード
                    .SetData(rowIndex, ColumnName.Rated, rowData.Rated.ToString("0.0"))       '能力要求
                    .SetData(rowIndex, ColumnName.Sencible, rowData.Sencible.ToString("0.0"))       '顕熱比
                    .SetData(rowIndex, ColumnName.Heating, rowData.Heating.ToString("0.0"))       '暖房能力
            End Select

            ' Temperatures are always shown with one decimal regardless of mode.
            .SetData(rowIndex, ColumnName.CoolingDB, rowData.CoolingDB.ToString("0.0"))       '冷房時DB
            .SetData(rowIndex, ColumnName.CoolongWB, rowData.CoolingWB.ToString("0.0"))       '冷房時WB
            .SetData(rowIndex, ColumnName.HeatingDB, rowData.HeatingDB.ToString("0.0"))       '暖房時DB

            _selChanged = True
        End With
    End Sub

    ''' <summary>
    ''' 部屋名称のコンボを設定する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetRoomNameCombo()
        ' A new ComboBox is filled from RoomNameList each call; the previous editor is disposed
        ' only after being replaced.
        Dim roomNameBox As New ComboBox
        For Each roomName As String In _parentForm.RoomNameList.Values
            roomNameBox.Items.Add(roomName)
        Next
        Dim oldEditor As Control = UnitInformationC1FlexGrid.Cols(ColumnName.RoomName).Editor
        UnitInformationC1FlexGrid.Cols(ColumnName.RoomName).Editor = roomNameBox
        If oldEditor IsNot Nothing Then
            oldEditor.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' 自動選定の室内機をキーで取得する
    ''' </summary>
    ''' <param name="ratedCapacity"></param>
    ''' <param name="modelList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAutoSelectionIndoorUnitKey(ByVal ratedCapacity As Double, ByVal modelList As SortedList) As Integer
        For Each value As FixedIndoorUnit In modelList.Values
            Dim coolingCapacity As Double = Convert.ToDouble(If(_parentForm.Document.Properties.Cycle = CycleKeys.Hz50, value.Cool50Hz, value.Cool60Hz))

        Next
    End Function

#End Region

#Region "各種ボタン処理"

    ''' <summary>
    ''' ボタンの入力可能状態設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshButton()
        ' More than two rows means at least one data row, which Remove and Edit need.
        If UnitInformationC1FlexGrid.Rows.Count > 2 Then
            Me.RemoveButton.Enabled = True
            Me.EditButton.Enabled = True
        Else
            Me.RemoveButton.Enabled = False
            Me.EditButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' [Add]押下時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        ' The dialog receives a name that no grid row already uses, plus this page.
        Using dlg As New CreateIndoorUnitDialog(_parentForm, GetDefaultUnitName, Me)
            dlg.ShowDialog()
        End Using

        RaiseEvent RefreshNavigationButtonEnabled()
        Me.RefreshButton()
    End Sub

    ''' <summary>
    ''' [remove]押下時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RemoveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveButton.Click
        With UnitInformationC1FlexGrid
            If .Rows.Count > 1 Then
                Dim topRow As Integer = .CursorCell.TopRow
                ' Removing the row also removes its row object, so BackPage and LeavePage no
                ' longer see it.
                .Rows.Remove(.CursorCell.TopRow)
            End If
        End With
        RaiseEvent RefreshNavigationButtonEnabled()
        Me.RefreshButton()

    End Sub

    ''' <summary>
    ''' [Edit...]押下時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EditButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditButton.Click
        '選択行の行データを参照渡し
        Dim topRow As Integer = UnitInformationC1FlexGrid.CursorCell.TopRow
        ' The row's object is passed to the dialog, and on OK the dialog's RowData is written back
        ' to the same row, redrawing every cell of it.
        Dim rowData As EquipmentSelectionIndoorUnit = CType(UnitInformationC1FlexGrid.GetData(topRow, ColumnName.RowData), EquipmentSelectionIndoorUnit)

        '編集画面→OK時に戻ってきた行データを反映
        Using dlg As New CreateIndoorUnitDialog(_parentForm, rowData)

            If dlg.ShowDialog() = DialogResult.OK Then
                Me.SetIndoorUnitData(dlg.RowData, topRow)
            End If
        End Using


    End Sub

#End Region

#Region "グリッド処理"

    ''' <summary>
    ''' While False, CellChanged does nothing; SetIndoorUnitData and the handler itself clear it
    ''' around their own SetData calls.
    ''' </summary>
    Private _selChanged As Boolean = True
    ''' <summary>
    ''' セルの内容が変更された時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UnitInformationC1FlexGrid_CellChanged(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles UnitInformationC1FlexGrid.CellChanged
        If _selChanged Then
            ' The handler works from the selection's row and column rather than from the event
            ' arguments.
            Dim selectedCol As Integer = UnitInformationC1FlexGrid.ColSel
            Dim selectedRow As Integer = UnitInformationC1FlexGrid.RowSel
            ' Cells written by this handler do not raise a nested round of processing.
            _selChanged = False
            Try
            With UnitInformationC1FlexGrid
                ' Header rows and empty cells are ignored.
                If selectedRow >= 2 AndAlso Not (.GetData(selectedRow, selectedCol)) Is Nothing Then
                    Dim rowData As EquipmentSelectionIndoorUnit = CType(.GetData(selectedRow, ColumnName.RowData), EquipmentSelectionIndoorUnit)
                    Select Case selectedCol
                        Case ColumnName.UnitName
                            rowData.UnitName = .GetData(selectedRow, ColumnName.UnitName).ToString
                        Case ColumnName.Floor
                            rowData.FloorSelectedIndex = CInt(.GetData(selectedRow, ColumnName.Floor))
                        Case ColumnName.RoomName
                            rowData.RoomName = .GetData(selectedRow, ColumnName.RoomName).ToString
                            ' A typed name not yet in RoomNameList is added with key Count, for
                            ' example key 3 when keys 0 to 2 exist, and the combo is rebuilt to
                            ' include it.
                            If Not _parentForm.RoomNameList.ContainsValue(rowData.RoomName) Then
                                _parentForm.RoomNameList.Add(_parentForm.RoomNameList.Count, rowData.RoomName)
                            End If
                            SetRoomNameCombo()
                        Case ColumnName.Type
                            Dim typeIndex As Integer = CInt(.GetData(selectedRow, selectedCol))
                            rowData.typeindex = typeIndex
                            ' The division object is found through the cell's DataMap by the
                            ' chosen index, then used to fetch that division's model list.
                            Dim divisionValue As FixedIndoorUnitDivision = CType(.GetCellRange(selectedRow, ColumnName.Type).StyleNew.DataMap.Item(typeIndex), FixedIndoorUnitDivision)

                            Dim modelList As SortedList = _parentForm.GetIndoorUnitModel(divisionValue)

                            .GetCellRange(selectedRow, ColumnName.Model).StyleNew.DataMap = modelList


                            ' Changing the type resets the model to index 1 in manual mode or 0 in
                            ' auto mode, and ModelIndex is read back from the cell.
                            If rowData.SelectionMode = EquipmentSelectionIndoorUnit.SelectionModeType.マニュアルモード Then
                                .SetData(selectedRow, ColumnName.Model, 1)      '選択行をデフォルトに戻す
                            Else
                                .SetData(selectedRow, ColumnName.Model, 0)      '選択行をデフォルトに戻す
                            End If


                            rowData.ModelList = modelList
                            rowData.ModelIndex = CInt(.GetData(selectedRow, ColumnName.Model))

                        Case ColumnName.Model
                            Dim modelIndex As Integer = CInt(.GetData(selectedRow, selectedCol))
                            Dim modelValue As Object = .GetCellRange(selectedRow, ColumnName.Model).StyleNew.DataMap.Item(modelIndex)

                            'マニュアルモードか？
                            If TypeOf modelValue Is FixedIndoorUnit Then
                                'マニュアルモード
                                rowData.ModelIndex = CInt(.GetData(selectedRow, ColumnName.Model))
                                rowData.SelectionMode = EquipmentSelectionIndoorUnit.SelectionModeType.マニュアルモード

                                .SetData(selectedRow, ColumnName.Rated, "")       '能力要求
                                .SetData(selectedRow, ColumnName.Sencible, "")       '顕熱比
                                .SetData(selectedRow, ColumnName.Heating, "")       '暖房能力

                            Else
                                'オートモード
                                Me.SetInitializeAutoSelectionModeValue(selectedRow, rowData)

                            End If
                        Case ColumnName.Rated, ColumnName.Sencible, ColumnName.Heating
                            ' ConvertNum replaces unparsable text with "0.0" first, so the CDbl
                            ' calls that follow succeed; editing any requirement also puts the row
                            ' into auto mode, for example typing "abc" in Rated leaves Rated = 0.
                            Me.ConvertNum(selectedRow, selectedCol)
                            Me.SetInitializeAutoSelectionModeValue(selectedRow, rowData)

                        Case ColumnName.CoolingDB, ColumnName.CoolongWB, ColumnName.HeatingDB
                            ' Temperature cells are only checked here so that non-numeric text
                            ' becomes "0.0".
                            Me.ConvertNum(selectedRow, selectedCol)
                    End Select
                End If
            End With
            Finally
                ' Restored in Finally so an exception in one edit does not leave later edits
                ' ignored.
                _selChanged = True
            End Try
        End If

    End Sub

    ''' <summary>
    ''' 数値へ変換する
    ''' </summary>
    ''' <param name="rowIndex">行index</param>
    ''' <param name="colIndex">列index</param>
    ''' <remarks></remarks>
    Private Sub ConvertNum(ByVal rowIndex As Integer, ByVal colIndex As Integer)
        With UnitInformationC1FlexGrid
            Dim result As Double = 0
            ' Parsing uses the current culture, and only text that fails to parse is overwritten.
            If Not Double.TryParse(.GetData(rowIndex, colIndex).ToString, result) Then
                .SetData(rowIndex, colIndex, "0.0")
            End If
        End With

    End Sub
    ''' <summary>
    ''' 半角数字以外を受け付けない
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UnitInformationC1FlexGrid_KeyPressEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyPressEditEventArgs) Handles UnitInformationC1FlexGrid.KeyPressEdit
        '入力不可な項目なら処理を行わない
        Select Case UnitInformationC1FlexGrid.ColSel
            Case ColumnName.Rated, ColumnName.Sencible, ColumnName.Heating, _
                 ColumnName.CoolingDB, ColumnName.CoolongWB, ColumnName.HeatingDB
                ' In the six numeric columns only the digits 0 to 9, backspace, "." and "-" pass
                ' through; any other key is marked handled and discarded.
                If ((e.KeyChar < ChrW(Keys.D0) Or e.KeyChar > ChrW(Keys.D9)) And e.KeyChar <> vbBack And e.KeyChar <> ".") And e.KeyChar <> "-" Then
                    e.Handled = True
                End If
        End Select

    End Sub

#End Region

End Class
End Namespace
