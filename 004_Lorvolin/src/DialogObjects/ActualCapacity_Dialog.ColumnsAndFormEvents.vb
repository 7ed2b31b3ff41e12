' Fills two C1FlexGrid grids, a system summary and a per-indoor-unit actual capacity table, for
' the piping system chosen in systemComboBox, and keeps the dialog's size and position in
' _root.AppConfig. The selection handler picks one of five layouts, A to E, from the system's
' outdoor unit division and application mode. For that layout it calls the matching Set…Header,
' Set…TubingSystem and Set…ActualCapacity methods in that order. The enums give each layout's
' column indices. InitializeOfDialog binds _document before the dialog is used, and InitializeForm
' records _saveSize, which this_Load then applies as the minimum size.
Imports Lorvolin.DocumentObjects
Imports PpgGlobal = Lorvolin.PpgGlobalModule

Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits Form

#Region "Fields"
#End Region

#Region "Enums"

    ''' <summary>
    ''' Members take consecutive values from 0, and max repeats the last member's value, so max
    ''' equals the member count minus one (here 4 for five members); inserting or reordering members
    ''' shifts every later index.
    ''' </summary>
    Public Enum BSystemInformationHeaderColumns
        冷暖房
        室外機
        室内外能力比
        室外温湿度条件
        相当長
        max = 相当長
    End Enum

    ''' <summary>
    ''' Seven members, so max is 6.
    ''' </summary>
    Public Enum ASystemInformationHeaderColumns
        冷暖房
        室内外能力比
        室外温湿度条件
        相当長
        室内機補正能力合計
        室外機補正能力合計
        室内外機補正能力比
        max = 室内外機補正能力比
    End Enum

    Public Enum CSystemInformationHeaderColumns
        冷暖房
        室内外能力比
        室外温湿度条件
        相当長
        max = 相当長
    End Enum

    ''' <summary>
    ''' Same members and values as CSystemInformationHeaderColumns, so both layouts share indices 0
    ''' to 3.
    ''' </summary>
    Public Enum ESystemInformationHeaderColumns
        冷暖房
        室内外能力比
        室外温湿度条件
        相当長
        max = 相当長
    End Enum

    Public Enum DSystemInformationHeaderColumns
        冷暖房
        室内外能力比
        相当長
        室内機定格能力合計
        室外機補正能力合計
        室内機補正能力合計
        max = 室内機補正能力合計
    End Enum

    ''' <summary>
    ''' Nineteen members, so max is 18, with 電気ヒータ last.
    ''' </summary>
    Public Enum BActualCapacityHeaderColumns
        番号_図番
        室名_品番
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        室内ユニットの補正能力
        室内温湿度条件
        温度条件による能力補正係数
        配管相当長による能力補正係数_高低差
        配管相当長による能力補正係数_相当長
        配管相当長による能力補正係数_補正係数
        実能力_kW
        実能力_kcal_h
        実能力_kW_顕熱表示用_潜熱
        実能力_kcal_h_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        実能力_kcal_h_顕熱表示用_顕熱
        電気ヒータ
        max = 電気ヒータ
    End Enum

    Public Enum CActualCapacityHeaderColumns
        番号_図番
        室名_品番
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        室内外接続容量比
        空気条件による能力補正_空気条件
        空気条件による能力補正_補正比
        補正能力
        配管相当長による補正_高低差
        配管相当長による補正_相当長
        配管相当長による補正_補正係数
        室内機配分比率
        室内機補正能力
        実能力
        実能力_顕熱表示用_潜熱
        実能力_顕熱表示用_顕熱
        max = 実能力_顕熱表示用_顕熱
    End Enum

    Public Enum DActualCapacityHeaderColumns
        番号_図番
        室名_品番
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        空気条件による能力補正_空気条件
        空気条件による能力補正_補正係数
        空気条件による能力補正_補正能力
        配管相当長による能力補正_高低差
        配管相当長による能力補正_相当長
        配管相当長による能力補正_補正係数
        着霜_除霜による補正係数
        電気ヒータ
        実能力_kW
        実能力_kcal_h
        実能力_kW_顕熱表示用_潜熱
        実能力_kcal_h_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        実能力_kcal_h_顕熱表示用_顕熱
        max = 実能力_kcal_h_顕熱表示用_顕熱
    End Enum

    ''' <summary>
    ''' Twenty-three members (max 22); 補正能力_kW and 補正能力_kcal_h sit between 着霜_除霜による補正係数 and
    ''' 室内外補正能力比による補正係数.
    ''' </summary>
    Public Enum AActualCapacityHeaderColumns
        番号_図番
        室名_品番
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        機種による能力補正係数
        空気条件による能力補正_空気条件
        空気条件による能力補正_補正係数
        配管相当長による能力補正_高低差
        配管相当長による能力補正_相当長
        配管相当長による能力補正_補正係数
        着霜_除霜による補正係数
        補正能力_kW
        補正能力_kcal_h
        室内外補正能力比による補正係数
        実能力_kW
        実能力_kcal_h
        実能力_kW_顕熱表示用_潜熱
        実能力_kcal_h_顕熱表示用_潜熱
        実能力_kW_顕熱表示用_顕熱
        実能力_kcal_h_顕熱表示用_顕熱
        電気ヒータ
        max = 電気ヒータ
    End Enum

    ''' <summary>
    ''' Matches CActualCapacityHeaderColumns except that 着霜_除霜による補正係数 is inserted at 10, so every
    ''' later member is one higher (for example 実能力 is 16 here and 15 in C).
    ''' </summary>
    Public Enum EActualCapacityHeaderColumns
        番号_図番
        室名_品番
        冷暖房
        定格能力
        定格能力_顕熱表示用_潜熱
        定格能力_顕熱表示用_顕熱
        室内外接続容量比
        空気条件による能力補正_空気条件
        空気条件による能力補正_補正比
        補正能力
        着霜_除霜による補正係数
        配管相当長による補正_高低差
        配管相当長による補正_相当長
        配管相当長による補正_補正係数
        室内機配分比率
        室内機補正能力
        実能力
        実能力_顕熱表示用_潜熱
        実能力_顕熱表示用_顕熱
        max = 実能力_顕熱表示用_顕熱
    End Enum

#End Region

    ''' <summary>
    ''' Both grids stop repainting while their rows and columns are rebuilt and repaint once at the
    ''' end, after column widths are recomputed.
    ''' </summary>
    Private Sub systemComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles systemComboBox.SelectedIndexChanged
        '再描画を停止
        Me.systemInformationC1FlexGrid.Redraw = False
        Me.actualCapacityOfIndoorUnitC1FlexGrid.Redraw = False

        '選択された要素を取得してグリッドにセットする
        If Me.systemComboBox.SelectedItem Is Nothing Then
            ' With nothing selected, only the actual-capacity grid is refilled, with Nothing; the
            ' header and system grid keep their previous content.
            Me.SetBtypeActualCapacity(Nothing)
        Else
            Dim selectedSystem = CType(Me.systemComboBox.SelectedItem, TubingSystem)
            ' A system with no outdoor unit division refills neither grid, but the columns are
            ' still auto-sized and redraw resumes.
            If selectedSystem.OutdoorUnitDivision Is Nothing Then
            Else
                ' The calculation-pattern test comes before the energy-type test, so a system
                ' using 能力計算DLL gets layout D even when its type is GHP.
                If selectedSystem.OutdoorUnitDivision.CalcPatternKey = PpgGlobal.CalcPatternKeys.能力計算DLL Then
                    ' The calculation runs once, and the same result goes to both fill methods, so
                    ' the two grids show the same figures.
                    Dim cc = selectedSystem.Calculation(PpgGlobal.CalculatingExceptionMode.None, PpgGlobal.EnergyTypes.All, Nothing)

                    Call Me.SetDtypeHeader()
                    Call Me.SetDtypeTubingSystem(selectedSystem, cc)
                    Call Me.SetDtypeActualCapacity(selectedSystem, cc)

                ElseIf selectedSystem.OutdoorUnitDivision.Type = PpgGlobal.EnergyTypes.GHP Then
                    ' When this flag is True, layout E is used instead of C.
                    Dim 国内Xシリーズ生産品か = False
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If selectedSystem.OutdoorUnitDivision.GroupKey = PpgGlobal.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム _
                                OrElse selectedSystem.OutdoorUnitDivision.GroupKey = PpgGlobal.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                                For Each unit As OutdoorUnit In selectedSystem.OutdoorUnits
                                    ' The pattern requires '-' as the second character and 'E' as
                                    ' the third, so a master text such as "A-E20" sets the flag; a
                                    ' single matching unit is enough.
                                    If System.Text.RegularExpressions.Regex.IsMatch(unit.Master.Text, "^.-E") Then
                                        国内Xシリーズ生産品か = True
                                    End If
                                Next
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            If selectedSystem.OutdoorUnitDivision.GroupKey = PpgGlobal.OutdoorUnitGroupKeys.GHP_ハイブリッド Then
                                For Each unit As OutdoorUnit In selectedSystem.OutdoorUnits
                                    ' Here '-' must be the second character and 'M' the fifth, so
                                    ' "Q-12M" matches; in any other application mode the flag
                                    ' stays False and layout C is used.
                                    If System.Text.RegularExpressions.Regex.IsMatch(unit.Master.Text, "^.-..M") Then
                                        国内Xシリーズ生産品か = True
                                    End If
                                Next
                            End If
                    End Select
                    If 国内Xシリーズ生産品か = True Then
                        Call Me.SetEtypeHeader()
                        Call Me.SetEtypeTubingSystem(selectedSystem)
                        Call Me.SetEtypeActualCapacity(selectedSystem)
                    Else
                        Call Me.SetCtypeHeader()
                        Call Me.SetCtypeTubingSystem(selectedSystem)
                        Call Me.SetCtypeActualCapacity(selectedSystem)
                    End If

                Else
                    '実能力算定不可に設定された型番ではない場合
                    If selectedSystem.OutdoorUnitDivision.ActualCapacityCancel = False Then

                        If selectedSystem.IsActualCapacityNewLayout Then
                            ' Only layouts A and D receive a calculation result; B, C and E are
                            ' filled from the system alone.
                            Dim cc = selectedSystem.Calculation(PpgGlobal.CalculatingExceptionMode.None, PpgGlobal.EnergyTypes.All, Nothing)
                            Call Me.SetAtypeHeader(selectedSystem)
                            Call Me.SetAtypeTubingSystem(selectedSystem, cc)
                            Call Me.SetAtypeActualCapacity(selectedSystem, cc)
                        Else
                            Call Me.SetBtypeHeader(selectedSystem)
                            Call Me.SetBtypeTubingSystem(selectedSystem)
                            Call Me.SetBtypeActualCapacity(selectedSystem)

                        End If
                    Else
                        Call Me.SetBtypeHeader(selectedSystem)
                        Call Me.SetBtypeTubingSystem(selectedSystem)
                        Call Me.SetBtypeActualCapacity(selectedSystem)
                    End If
                End If
            End If
        End If

        ' Widths are recomputed after filling so they fit the new headers and values.
        Me.systemInformationC1FlexGrid.AutoSizeCols()
        Me.actualCapacityOfIndoorUnitC1FlexGrid.AutoSizeCols()

        '再描画再開
        Me.systemInformationC1FlexGrid.Redraw = True
        Me.actualCapacityOfIndoorUnitC1FlexGrid.Redraw = True
    End Sub

    Private Sub closeButton_Click(sender As Object, e As EventArgs) Handles closeButton.Click
        Me.Close()
    End Sub

    Private Sub actualCapacity_Dialog_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Stores the closing bounds so the next Load can restore them.
        _root.AppConfig.SetFormBounds(Me)
    End Sub

    Private Sub borderColor()
        Me._item.StyleNew.Border.Color = Drawing.Color.LightGray
        Me._item.StyleNew.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both

    End Sub

    ''' <summary>
    ''' Size and location come from the stored configuration, and the resulting position is then
    ''' recorded again.
    ''' </summary>
    Private Sub actualCapacity_Dialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' 標準状態の位置・大きさをセット
        Me.Size = _root.AppConfig.GetFormSize(Me)
        Me.Location = _root.AppConfig.GetFormLocation(Me)

        ' サイズ設定をバックアップ
        _root.AppConfig.SetFormPosInScreen(Me)
    End Sub

    ''' <summary>
    ''' The current size is captured as _saveSize before it is replaced by the stored size, so
    ''' this_Load can use the earlier size as the minimum; fixed-border forms keep their size.
    ''' </summary>
    Public Sub InitializeForm()
        If Me.DesignMode Then
            Exit Sub
        End If

        _saveSize = New Size(Me.Size.Width, Me.Size.Height)

        If Me.FormBorderStyle = FormBorderStyle.Sizable Or Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            ' サイズ・位置をセット
            Me.Size = _root.AppConfig.GetFormSize(Me)
            _root.AppConfig.SetFormPosInScreen(Me)
        End If
    End Sub

    Private Sub this_Load(sender As Object, e As EventArgs)
        If Me.DesignMode Then
            Exit Sub
        End If

        Me.MinimumSize = _saveSize
        ' Returns the main window cursor to the default after the wait cursor started in
        ' InitializeOfDialog.
        _root.MainWindow.Cursor = Cursors.Default
    End Sub

    Private Sub this_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs)
        If Me.FormBorderStyle = FormBorderStyle.Sizable Or Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

#Region "ドキュメントを設定してフォームを開く"

    ''' <summary>
    ''' 各パラメータを初期化する処理(ダイアログ起動用)
    ''' </summary>
    ''' <returns>初期化成否</returns>
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        End If

        ' Passing Nothing makes the overload below fall back to the active document.
        Return Me.InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' 各パラメータを初期化する処理(ダイアログ起動用)
    ''' </summary>
    ''' <returns>初期化成否</returns>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If Me.DesignMode Then
            Return False
        End If

        ' Without a main window, it returns False and leaves _document unchanged.
        Dim result As Boolean = False
        If _root.MainWindow Is Nothing Then
        Else
            _root.BeginWaitCursor()

            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If

            ' The dialog cannot be shrunk below its size at this moment; unlike InitializeForm,
            ' this does not update _saveSize.
            Me.MinimumSize = Me.Size

            result = True
        End If
        Return result
    End Function

#End Region

End Class
End Namespace
