' Lists, as a wizard page, the outdoor units of the chosen division whose cooling capacity ratio
' fits each unit's own range, then draws the chosen unit and the indoor units on a new drawing
' page. InitializePage builds the header and rows. SetGridData tries each candidate by adding it
' to the tubing system's outdoor units, reading the ratio and clearing the list again; it leaves
' error text that makes CanFinish return False. LeavePage takes the unit object stored in the
' hidden column and passes it to SetUnit. SetUnit places the shapes in rows 200 apart and shifts
' them down into positive coordinates.
Imports System.Drawing

Namespace DialogObjects

    Public Class WizardOutdoorUnitListPage
        Implements IWizardPage

        ''' <summary>
        ''' Grid column order; max aliases master (4), so the column count and the header loop cover
        ''' all five columns, HP through the hidden master column.
        ''' </summary>
        Public Enum ColumnName
            HP
            Diversity
            kW_Cool
            kW_Heat
            master
            max = master
        End Enum

        Public Event RefreshNavigationButtonEnabled() Implements IWizardPage.RefreshNavigationButtonEnabled

        ''' <summary>
        ''' Supplies the tubing system, document, text manager and floor data; the parameterless
        ''' constructor leaves it Nothing, so the page methods need the other constructor.
        ''' </summary>
        Private WithEvents _parentForm As WizardMainDialog = Nothing

        ''' <summary>
        ''' Scratch header cell range, reused for each column in SetGridHeader.
        ''' </summary>
        Private _item As C1.Win.C1FlexGrid.CellRange

        Public Sub New()

            ' この呼び出しは、Windows フォーム デザイナで必要です。
            InitializeComponent()

            ' InitializeComponent() 呼び出しの後で初期化を追加します。

        End Sub

        Public Sub New(parentForm As WizardMainDialog)

            ' この呼び出しは、Windows フォーム デザイナで必要です。
            _parentForm = parentForm
            InitializeComponent()

            ' InitializeComponent() 呼び出しの後で初期化を追加します。

        End Sub

        Public Sub BackPage() Implements IWizardPage.BackPage
        End Sub

        Public Sub InitializePage() Implements IWizardPage.InitializePage
            'ヘッダーの作成
            Me.SetGridHeader()

            'データの設定
            Me.SetGridData()

            ' Raised after SetGridData so that handlers see the new error text that CanFinish
            ' reads.
            RaiseEvent RefreshNavigationButtonEnabled()
        End Sub

        Public ReadOnly Property ContentPanel As System.Windows.Forms.Panel Implements IWizardPage.ContentPanel
            Get
                Return _contentPanel
            End Get
        End Property

        ''' <summary>
        ''' Always False, whatever row is selected.
        ''' </summary>
        Public Function CanLeave() As Boolean Implements IWizardPage.CanLeave
            Return False
        End Function

        Public Function CanFinish() As Boolean Implements IWizardPage.CanFinish
            ' Only SetGridData fills this label: when no unit fits, or when a candidate takes
            ' fewer indoor units than are present.
            If ErrorMassegeLabel.Text <> "" Then
                Return False
            End If
            Return True
        End Function

        Public Function LeavePage() As Boolean Implements IWizardPage.LeavePage

            ' TopRow of the cursor cell is the selected row, and its master column holds the
            ' FixedOutdoorUnit that AddRow stored there.
            Dim selectedRowIndex As Integer = UnitInformationC1FlexGrid.CursorCell.TopRow
            Dim unit As FixedDataObjects.FixedOutdoorUnit = CType(UnitInformationC1FlexGrid.GetData(selectedRowIndex, ColumnName.master), FixedDataObjects.FixedOutdoorUnit)

            ' This is only a warning; the unit is still applied and True is returned.
            If unit.MaxIndoorUnits < _parentForm.IndoorUnitDatas.Count Then
                MessageBox.Show(_parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 45), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            SetUnit(unit)

            Return True
        End Function

        Private Sub SetGridHeader()
            With UnitInformationC1FlexGrid
                ' Clearing user data as well means that re-entering the page starts from an empty
                ' grid.
                .Clear(C1.Win.C1FlexGrid.ClearFlags.All Or C1.Win.C1FlexGrid.ClearFlags.UserData)
                .Cols.Count = CInt(ColumnName.max) + 1
                .Rows.Fixed = 1 '★
                .Rows.Count = 1 '★
                .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom '★
                .MergedRanges.Clear()

                .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter


                For i As ColumnName = 0 To ColumnName.max

                    ' A one-cell range on fixed row 0 for column i, used to set the header text.
                    _item = .GetCellRange(0, i, 0, i)
                    Select Case i
                        Case ColumnName.HP
                            _item.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 33)
                        Case ColumnName.Diversity
                            _item.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 34) '負荷率
                        Case ColumnName.kW_Cool
                            _item.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 35) '冷房
                        Case ColumnName.kW_Heat
                            _item.Data = _parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 36) '暖房
                        Case ColumnName.master
                            ' The column is hidden but still holds data, so LeavePage can read the
                            ' unit object from it.
                            .Cols(i).Visible = False
                    End Select
                Next
            End With
        End Sub

        ''' <summary>
        ''' Rebuilds the rows and the error text. Each candidate is added to the tubing system,
        ''' checked and then removed, so the outdoor unit list is empty when this method ends.
        ''' </summary>
        Private Sub SetGridData()
            ' 表示をクリア
            Me.ErrorMassegeLabel.Text = ""
            '室内機の能力を合計
            Dim GoukeiKW As Double = 0
            ' Adds up the 50 Hz or 60 Hz cooling capacity, depending on the document cycle. For
            ' example, 2.2 + 2.8 + 3.6 gives 8.6. The total is used only in the error messages.
            For Each ind As DocumentObjects.IndoorUnit In _parentForm.TubingSystem.IndoorUnits
                GoukeiKW += Convert.ToDouble(If(_parentForm.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50,
                                                ind.Master.Cool50Hz, ind.Master.Cool60Hz))
            Next

            ' flg stays True until a row is added. flg2 marks any candidate in the division with
            ' MaxIndoorUnits below the indoor count, even one that the ratio check later skips.
            Dim flg As Boolean = True
            Dim flg2 As Boolean = False

            ' マスターテーブルの作成（行作成）
            For Each s As FixedDataObjects.FixedOutdoorUnit In FixedDataObjects.FixedDatas.OutdoorUnits

                ' 追加した工区で使っている室外機のみを表示する
                If s.DivisionKey = _parentForm.OutdoorUnitDivision.Key Then

                    If s.MaxIndoorUnits < _parentForm.IndoorUnitDatas.Count Then
                        flg2 = True
                    End If

                    'この時点でセットだった場合は構成を追加
                    Me.SetOutdoorUnits(s)

                    Dim Requestdiversity As Double
                    ' The ratio is read while this candidate's units are in
                    ' TubingSystem.OutdoorUnits, so it is computed against this candidate.
                    Requestdiversity = _parentForm.TubingSystem.CapacityRatio(CoolHeatKeys.冷房)
                    '需要率が対象機種の下限値より小さい、又需要率が上限値より大きい（未設定の場合は上限チェックなし）場合は何もしない
                    If s.MinCapacityRatio > Requestdiversity OrElse _
                            ((s.MaxCapacityRatio <> 0) AndAlso _
                            (s.MaxCapacityRatio < Requestdiversity)) Then
                        ' A MaxCapacityRatio of 0 means there is no upper bound. Example: Min 50,
                        ' Max 0, ratio 120 keeps the unit; Max 110 skips it. The list is cleared
                        ' so the next candidate starts empty.
                        _parentForm.TubingSystem.OutdoorUnits.Clear()
                        Continue For
                    End If
                    ' Row 0 is the header, so the new data row index is Count - 1, starting at 1.
                    Me.UnitInformationC1FlexGrid.Rows.Count += 1
                    Me.AddRow(s, Requestdiversity, Me.UnitInformationC1FlexGrid.Rows.Count - 1)
                    '一度処理をしたらチューニングシステムのセット構成フラグは外す
                    _parentForm.TubingSystem.SetOutdoorUnit = Nothing
                    ' Emptying the list here lets the next candidate, and later SetUnit, add units
                    ' to an empty list.
                    _parentForm.TubingSystem.OutdoorUnits.Clear()
                    flg = False
                End If

            Next

            If flg Then
                ' Message 47 is formatted with the total indoor capacity.
                Me.ErrorMassegeLabel.Text += String.Format(_parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 47), GoukeiKW.ToString)
            End If
            If flg2 Then
                ' Separates message 48 from message 47 when both apply.
                If Me.ErrorMassegeLabel.Text <> "" Then
                    Me.ErrorMassegeLabel.Text += vbCrLf
                End If
                Me.ErrorMassegeLabel.Text += String.Format(_parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 48), GoukeiKW.ToString)
            End If

        End Sub

        ''' <summary>
        ''' Appends to TubingSystem.OutdoorUnits without clearing it, so callers must start from an
        ''' empty list. A set division adds one document unit for each member and records the set;
        ''' otherwise one unit is added.
        ''' </summary>
        Private Sub SetOutdoorUnits(fou As FixedDataObjects.FixedOutdoorUnit)

            If _parentForm.OutdoorUnitDivision.SetFlg Then
                'セットの構成を設定する場合
                _parentForm.TubingSystem.SetOutdoorUnit = fou
                For Each outdoorUnit As FixedDataObjects.FixedOutdoorUnit In fou.SetOutdoorUnits.Values
                    '室外機をセット
                    Dim ou As DocumentObjects.OutdoorUnit = _parentForm.TubingSystem.OutdoorUnits.Add()
                    ou.MasterDivision = _parentForm.OutdoorUnitDivision
                    ou.Master = outdoorUnit
                Next
            Else
                '室外機をセット
                Dim ou As DocumentObjects.OutdoorUnit = _parentForm.TubingSystem.OutdoorUnits.Add()
                ou.MasterDivision = _parentForm.OutdoorUnitDivision
                ou.Master = fou
            End If
        End Sub

        ''' <summary>
        ''' Capacities are formatted as "0.0", so 14 shows as "14.0". The master column keeps the
        ''' object itself.
        ''' </summary>
        Private Sub AddRow(ou As FixedDataObjects.FixedOutdoorUnit, diversity As Double, rowIndex As Integer)
            With Me.UnitInformationC1FlexGrid
                .SetData(rowIndex, ColumnName.HP, ou.HorsePower)
                .SetData(rowIndex, ColumnName.Diversity, diversity.ToString("0.0"))
                .SetData(rowIndex, ColumnName.kW_Cool, If(_parentForm.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, ou.Cool50Hz, ou.Cool60Hz).ToString("0.0"))
                .SetData(rowIndex, ColumnName.kW_Heat, If(_parentForm.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, ou.Hot50Hz, ou.Hot60Hz).ToString("0.0"))
                .SetData(rowIndex, ColumnName.master, ou)
            End With
        End Sub

        ''' <summary>
        ''' Builds a new page on the main window's drawing and adds the chosen unit's outdoor units,
        ''' relying on SetGridData having emptied the list. Indoor units are drawn in rows to the
        ''' right of the outdoor column, then the outdoor units, then the page is sized and shifted.
        ''' </summary>
        Private Sub SetUnit(fou As FixedDataObjects.FixedOutdoorUnit)

            Dim wrapper As New SdoWrapperBase(_parentForm.Root)
            Dim page As New Belnedex.DrawingObjects.SdoPage(_parentForm.Root.MainWindow.SdoWrapper.Sdo)
            _parentForm.TubingSystem.SdoPage = page

            '室外機をセット
            SetOutdoorUnits(fou)
            Dim pin As Belnedex.DrawingObjects.SdoPoint = Nothing
            '部屋の数を数える（室外機の総数から数える）
            Dim RoomCount As Integer
            ' Row width is counted in 200-wide blocks, and the outdoor units come first.
            RoomCount = _parentForm.TubingSystem.OutdoorUnits.Count()
            '使うフロア数　-　室外機を入れるフロア数　で計算
            Dim FloorCount As Integer = 0
            'ブロック数リセット
            _parentForm.TubingSystem.CanvasBlockCount = 0

            Dim OutdoorNumX As Integer
            ' Indoor units start to the right of the outdoor units. For example, 2 outdoor units
            ' at x 100 and 300 put the first indoor unit at 500.
            OutdoorNumX = 100 + (200 * _parentForm.TubingSystem.OutdoorUnits.Count)
            Dim CursorLineY As Integer = -100

            ' 室外機の位置
            Dim BasyoNum As Integer = -100

            ' Becomes True once the y of the outdoor row has been fixed.
            Dim OCposition As Boolean = False

            pin = New Belnedex.DrawingObjects.SdoPoint(OutdoorNumX, CursorLineY)

            ' Simple mode puts all indoor units on the single row at y -100.
            If _parentForm.FloorMode = FloorModeType.Simple Then
                '
                ' 【Single】
                '
                For Each iu As DocumentObjects.IndoorUnit In _parentForm.TubingSystem.IndoorUnits
                    Dim image As System.Drawing.Image = _parentForm.Root.ImageManager.GetImage(iu.Master.ImageKey)
                    Dim shape As Belnedex.DrawingObjects.SdoImageShape = Me.SetShape(_parentForm.TubingSystem, pin, image)
                    iu.Shape = shape
                    iu.Shape.Tag = iu
                    iu.Shape.Refresh()

                    If iu.Master IsNot Nothing Then
                        wrapper.RefreshImageShapeImage(iu.Shape, iu.Master.ImageKey)
                    ElseIf iu.MasterDivision IsNot Nothing Then
                        wrapper.RefreshImageShapeImage(iu.Shape, iu.MasterDivision.ImageKey)
                    End If

                    pin.Offset(200, 0)
                    ' For example, 2 outdoor units and 3 indoor units give a RoomCount of 5.
                    RoomCount += 1    '部屋数のカウントアップ
                Next iu
            Else
                '
                ' 【Multi】
                '

                ' 総部屋同時フロア数をマルチフロアと１フロアの数を加える
                For Each Floorlevel As Integer In _parentForm.IndoorUnitByFloorList.Keys
                    ' 室外機の設置フロアで室外機の位置を決める
                    If Not OCposition Then
                        ' The first level equal to the installation level shares its row with the
                        ' outdoor units, which sit to the left.
                        If Floorlevel = _parentForm.OutdoorUnitInstallationLevelIndex Then
                            BasyoNum = CursorLineY
                            OCposition = True
                        ElseIf Floorlevel > _parentForm.OutdoorUnitInstallationLevelIndex Then
                            ' The first level above the installation level gives the outdoor units
                            ' their own row, and the floors move up one row.
                            BasyoNum = CursorLineY
                            CursorLineY -= 200
                            pin = New Belnedex.DrawingObjects.SdoPoint(OutdoorNumX, CursorLineY)
                            FloorCount += 1
                            OCposition = True
                        End If
                    End If

                    Dim roomList As List(Of Integer) = _parentForm.IndoorUnitByFloorList(Floorlevel)
                    ' Each floor's width also counts the outdoor block at the left.
                    Dim floorRoomCount As Integer = _parentForm.TubingSystem.OutdoorUnits.Count

                    ' フロアに順番に部屋を描く
                    For Each Roomindex As Integer In roomList
                        Dim iu As DocumentObjects.IndoorUnit = _parentForm.TubingSystem.IndoorUnits(Roomindex)
                        Dim image As System.Drawing.Image = _parentForm.Root.ImageManager.GetImage(iu.Master.ImageKey)
                        Dim shape As Belnedex.DrawingObjects.SdoImageShape = Me.SetShape(_parentForm.TubingSystem, pin, image)
                        iu.Shape = shape
                        iu.Shape.Tag = iu
                        iu.Shape.Refresh()

                        If iu.Master IsNot Nothing Then
                            wrapper.RefreshImageShapeImage(iu.Shape, iu.Master.ImageKey)
                        ElseIf iu.MasterDivision IsNot Nothing Then
                            wrapper.RefreshImageShapeImage(iu.Shape, iu.MasterDivision.ImageKey)
                        End If
                        pin.Offset(200, 0)
                        floorRoomCount += 1
                    Next

                    ' フロアの全部屋数が最大の部屋数より大きい時は最大の部屋数にする
                    If RoomCount < floorRoomCount Then
                        RoomCount = floorRoomCount
                    End If

                    ' The next floor goes one row higher, which is a smaller y.
                    CursorLineY -= 200
                    pin = New Belnedex.DrawingObjects.SdoPoint(OutdoorNumX, CursorLineY)
                    FloorCount += 1
                Next

            End If

            '室外機の描画
            pin = New Belnedex.DrawingObjects.SdoPoint(100, BasyoNum)
            ' If every level is below the installation level, BasyoNum stays -100 and the outdoor
            ' units share the first row.
            For Each ou As DocumentObjects.OutdoorUnit In _parentForm.TubingSystem.OutdoorUnits
                Dim image As System.Drawing.Image = _parentForm.Root.ImageManager.GetImage(ou.Master.ImageKey)
                Dim shape As Belnedex.DrawingObjects.SdoImageShape = Me.SetShape(_parentForm.TubingSystem, pin, image)
                ou.Shape = shape
                ou.Shape.Tag = ou
                ou.Shape.Refresh()

                If ou.Master IsNot Nothing Then
                    wrapper.RefreshImageShapeImage(ou.Shape, ou.Master.ImageKey)
                ElseIf ou.MasterDivision IsNot Nothing Then
                    wrapper.RefreshImageShapeImage(ou.Shape, ou.MasterDivision.ImageKey)
                End If

                pin.Offset(200, 0)
            Next
            Dim maxRow As Integer = 0
            ' The canvas uses the larger of width and height, with a minimum of 5. For example,
            ' RoomCount 5 and FloorCount 3 give 5.
            If RoomCount > FloorCount Then
                maxRow = RoomCount
            Else
                maxRow = FloorCount
            End If
            If maxRow < 5 Then
                maxRow = 5
            End If
            _parentForm.TubingSystem.CanvasBlockCount = maxRow
            ' The top row sits at -100 - 200*(FloorCount-1), and maxRow is at least FloorCount, so
            ' after the shift every row's y is at least 100.
            _parentForm.TubingSystem.SdoPage.Shapes.MoveOffset(0, maxRow * 200)

            _parentForm.Root.MainWindow.SdoWrapper.RefreshDrawArea(_parentForm.TubingSystem.SdoPage)
        End Sub

        ''' <summary>
        ''' Adds an 80x60 image shape at pin on the Unit layer, with a right-middle pin and no
        ''' rotation.
        ''' </summary>
        Private Function SetShape(ByRef ts As DocumentObjects.TubingSystem, pin As Belnedex.DrawingObjects.SdoPoint, image As System.Drawing.Image) As Belnedex.DrawingObjects.SdoImageShape
            Dim result As Belnedex.DrawingObjects.SdoImageShape = ts.SdoPage.Shapes.AddImage(pin, image, ReservedLayerKeys.Unit)
            result.Width = 80
            result.Height = 60
            result.PinTypeDirect = Belnedex.DrawingObjects.SdoShapePinTypes.RightMiddle
            result.Angle = 0
            Return result
        End Function

    End Class
End Namespace
