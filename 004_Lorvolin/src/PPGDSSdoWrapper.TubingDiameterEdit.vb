' Opens a floating pipe-diameter editor over a selected tube on the active drawing page.
' EditTubingDiameter does its main work only when the shape's Tag is a Tube. It then highlights
' the tube and rebuilds a PictureBox panel holding labels and combo boxes for the gas and liquid
' sizes, plus the discharge size in 3-way mode. A blue label shows the minimum ("正規") sizes, which
' start from FixedDatas range data and are then overwritten step by step by outdoor-unit group,
' size-up state, outdoor-unit connection and the GHP indoor-unit check, so the last rule that
' applies wins. The panel, its image and its shared font live in fields and are disposed on the
' next call. A leader line is drawn on the UserInterface layer, stored renewal sizes are
' preselected, and PipeDiamSelect runs before focus moves to the gas combo.
Option Explicit On
Imports System.Collections.Generic
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule
Imports System.Windows.Forms
Imports System.Drawing.Text
Imports System.Drawing
Imports Lorvolin.Drawing
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.BaseCollections
Imports Lorvolin.Common
#If DEBUG Then
Imports Belnedex.Utilities.DebugTrace
#End If

Imports Belnedex.Diagnostics


Partial Public Class PPGDSSdoWrapper
    Inherits SdoWrapperBase


#Region " Publicメソッド"


#Region " 置き換え"

    Public Overridable Sub EditTubingDiameter(ByVal shape As SdoShape)
        ' _3wayInput is only assigned when the Tag is a Tube, so for any other shape it keeps its
        ' value from the previous call, and nothing below the size list is done.
        If TypeOf shape.Tag Is Tube Then Me._3wayInput = DirectCast(shape.Tag, Tube).Type = Lorvolin.PpgGlobalModule.TubeTypes._3Way
        Dim DsLabel As Windows.Forms.Label = Nothing   '吐出し

        Dim lineDirection As LineDirectionKeys

        Dim GasMinPipeSize As Double '' ガス配管径の最小値

        Dim LiquidMinPipeSize As Double '' 液配管径の最小値

        Dim DischargeMinPipeSize As Double '' 吐出管配管径の最小値

        Dim IsHigherRelator As Boolean '' 相当配管長
        Dim NewCategory As Boolean '' [30m超]サイズアップ

        Dim bln_SizeUp50Over As Boolean '' 50m超えサイズアップがあるかどうかのフラグ


        Dim strGas As String '' ガス配管径正規サイズの文字列

        Dim strLiq As String '' 液配管径正規サイズの文字列


        Dim ranges As FixedTubingSizePossibleRange.SpecType
        Dim strSize As List(Of String)
        Dim size As String
        Dim floatingWindowBG As Bitmap  'FloatingWindowのBG：ピクチャー
        Dim floatingWindowFont As Font  'FloatingWindowの文字フォント
        ' Any tooltip still showing on the page window is hidden so it does not overlap the panel
        ' opened below.
        If _toolTip IsNot Nothing Then
            _toolTip.Hide(_sdo.ActivePage.WindowClient)
        End If


        '最前面レイヤーがあるかどうかのチェック
        If Not _sdoActivePage.Layers.Contains(ReservedLayerKeys.UserInterface) Then
            ' The UserInterface layer must exist before the leader polyline is added to it further
            ' down.
            Me._sdoActivePage.Layers.Add(ReservedLayerKeys.UserInterface)
        End If

        '配管径リスト
        strSize = New List(Of String)
        ' Candidate diameters are kept as strings in ascending order. The combo filters below
        ' compare them numerically and add them in this same order.
        strSize.Add("6.35")
        strSize.Add("9.52")
        strSize.Add("12.70")
        strSize.Add("15.88")
        strSize.Add("19.05")
        strSize.Add("22.22")
        strSize.Add("25.40")
        strSize.Add("28.58")
        strSize.Add("31.75")
        If Me._activeSystem.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
            ' 34.92 is added only for GHP systems and is slotted between 31.75 and 38.10, so the
            ' list stays sorted. It then reaches the gas and discharge combos but not the liquid
            ' combo.
            strSize.Add("34.92")
        End If
        strSize.Add("38.10")
        strSize.Add("41.28")
        strSize.Add("44.45")
        strSize.Add("50.80")
        strSize.Add("53.98")
        ''' 配管径入力エディットコマンド設定
        If TypeOf shape.Tag Is Tube Then

            Dim tubing As Tube = CType(shape.Tag, Tube)

            Dim p1 As SdoPoint, p2 As SdoPoint  '配管中央点格納座標変数
            Dim w As Integer    '中央点格納用変数（X座標）
            Dim h As Integer    '中央点格納用変数（Y座標）

            '配管の中央点を取得
            p1 = Me.GetSdoPolylineHalfPoint(shape, lineDirection)
            ' p1 is later moved to the panel corner, while p2 keeps the untouched half point as
            ' the tube end of the leader line. lineDirection is passed to this call and is read
            ' later to choose horizontal or vertical placement.
            p2 = Me.GetSdoPolylineHalfPoint(shape, lineDirection)

            'FloatingWindowを配置する中央点の座標（暫定）
            w = 0
            h = 0

            '' 追加
            If Me.SdoWrapperActionMode <> SdoWrapperActionModeKeys.配管径入力 Then
                ' Puts the wrapper in pipe-diameter input mode, assigning the mode only when it
                ' differs.
                Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.配管径入力
            End If

            '対象の配管の色を取得して、保管
            Me._normalLineColor = tubing.Shape.LineColor

            '対象の配管の色を変える
            tubing.Shape.LineColor = Me._selectLineColor
            '
            ' 本体配管径入力
            '
            'FloatingWindowのBG用のピクチャーを準備
            Using bgSource As Image = Lorvolin.Properties.Resources.FloatingWindowBackground
                ' The resource image is disposed by Using once it has been copied into a new
                ' Bitmap. That bitmap is sized to the 3-way or 2-way panel width and the shared
                ' height, and the new PictureBox takes it over.
                floatingWindowBG = New Bitmap(bgSource,
                                              If(Me._3wayInput, Me._pipeEditWidth3Way, Me._pipeEditWidth2Way),
                                              Me._pipeEditHeight)
            End Using

            'FloatingWindowBG（ピクチャー）がある場合には、削除
            If Me._pictBox IsNot Nothing Then

                ' Any panel from an earlier call is detached from the page window before its
                ' resources are freed.
                If Me._sdoActivePage.WindowClient.Controls.Contains(Me._pictBox) Then
                    Me._sdoActivePage.WindowClient.Controls.Remove(Me._pictBox)
                End If

                ' The old image and font are fetched before Dispose. All labels share one Font
                ' instance, so disposing the gas label's font frees the font used by the whole old
                ' panel.
                Dim oldImage As Image = Me._pictBox.Image
                Dim oldFont As Font = Nothing
                If Me._gpLabel IsNot Nothing Then oldFont = Me._gpLabel.Font
                Me._pictBox.Dispose()
                If oldImage IsNot Nothing Then oldImage.Dispose()
                If oldFont IsNot Nothing Then oldFont.Dispose()

            End If

            ' A fresh panel is built on every call. Its Tag holds the edited shape.
            Me._pictBox = New PictureBox

            'タグ付（配管データ）
            Me._pictBox.Tag = shape

            'ピクチャー設定
            Me._pictBox.BackColor = Color.Transparent
            Me._pictBox.SizeMode = PictureBoxSizeMode.AutoSize
            Me._pictBox.Image = floatingWindowBG
            Me._pictBox.Size = floatingWindowBG.Size ' Mono sizes an AutoSize picture box only in its parent's layout, after the combos are placed.

            'フォント定義
            floatingWindowFont = New Font("MS UI Gothic", 9, FontStyle.Regular)

            'ガス配管径ラベル
            Me._gpLabel = New Label
            Me._gpLabel.BackColor = Color.Transparent
            Me._gpLabel.Font = floatingWindowFont
            Me._gpLabel.ForeColor = Color.Black

            '液配管径ラベル
            Me._lpLabel = New Label
            Me._lpLabel.BackColor = Color.Transparent
            Me._lpLabel.Font = floatingWindowFont
            Me._lpLabel.ForeColor = Color.Black

            ''[x]ラベル
            Me._xLabel = New Label
            ' The 12-pixel width of the "ｘ" separator is also used to centre the second separator
            ' in 3-way layout.
            Me._xLabel.Width = 12
            Me._xLabel.BackColor = Color.Transparent
            Me._xLabel.Font = floatingWindowFont
            Me._xLabel.ForeColor = Color.Black
            Me._xLabel.Text = "ｘ"

            '[正規]ラベル
            Me._machLabel = New Label
            Me._machLabel.BackColor = Color.Transparent
            Me._machLabel.Font = floatingWindowFont
            Me._machLabel.ForeColor = Color.Black

            ' In 3-way mode the labels size themselves to their text. In 2-way mode they get fixed
            ' widths, and the layout below uses those widths.
            If Me._3wayInput Then
                Me._gpLabel.AutoSize = True
                Me._gpLabel.Text = "ガス管"
                Me._lpLabel.AutoSize = True
                Me._lpLabel.Text = "液管"

                Me._machLabel.AutoSize = True
                Me._machLabel.Text = "正規サイズ(mmφ):"

                '吐出管ラベル
                Me._dsLabel = New Label
                Me._dsLabel.AutoSize = True
                Me._dsLabel.BackColor = Color.Transparent
                Me._dsLabel.Font = floatingWindowFont
                Me._dsLabel.ForeColor = Color.Black
                Me._dsLabel.Text = "吐出管"

                ' DsLabel is a second "ｘ" separator, placed between the discharge and liquid
                ' combos. It is kept only in a local variable, so afterwards it can only be
                ' reached through the panel's child controls.
                DsLabel = New Label
                DsLabel.Width = 12
                DsLabel.BackColor = Color.Transparent
                DsLabel.Font = floatingWindowFont
                DsLabel.ForeColor = Color.Black
                DsLabel.Text = "ｘ"
            Else
                Me._gpLabel.Width = 85
                Me._gpLabel.Text = "ガス管(mmφ)"
                Me._lpLabel.Width = 85
                Me._lpLabel.Text = "液管(mmφ)"
                Me._machLabel.Width = 60
                Me._machLabel.Text = "正規サイズ:"
            End If


            If tubing.Master IsNot Nothing Then
                If tubing.Master.GasPipeSize = 0 OrElse _
                   tubing.Master.LiquidPipeSize = 0 Then
                    ' When the master has a zero gas or liquid size, SetTubeSize runs first, so
                    ' that the range lookup and the master-size display below see computed sizes.
                    Me._activeSystem.Drawing.SetTubeSize(tubing)
                End If
            End If

            ' ranges supplies the base minimums (GasMin, LiquidMin, DischargeMin) and the larger
            ' Over90m variants. The group rules below choose between them.
            ranges = FixedDatas.TubingSizePossibleRange.GetPossibleRange(Me._activeSystem, tubing)

            GasMinPipeSize = ranges.GasMin
            LiquidMinPipeSize = ranges.LiquidMin
            DischargeMinPipeSize = ranges.DischargeMin

            ' IsHigherRelator is True when the equivalent-length check returns False.
            IsHigherRelator = Not Me._activeSystem.ErrorCheck_EquivTubingLength(False)

            '' 50m超えかを判定
            bln_SizeUp50Over = Me._activeSystem.Check_MainLength50mOver()

            '' 本管5ｍ毎超(40m超え)かを判定
            Dim work As Lorvolin.DocumentObjects.AutoSizeUp = New Lorvolin.DocumentObjects.AutoSizeUp(Me._root)
            ' NewCategory is True when the SizeUp_DeltaL40m rule reports this system as a target.
            ' It is used only by the PAC_UL4 display rule further down.
            NewCategory = New SizeUp_DeltaL40m(work, Lorvolin.DocumentObjects.SizeUpTypes.デルタL40m超).IsTarget(Me._activeSystem)

            ' The first group rule covers PAC renewal units. If the tube is size-upped, each pipe
            ' whose master size exceeds its base master size gets the Over90m minimum; otherwise
            ' the base minimums are used. UXE3 3-way also does this for discharge, and puts liquid
            ' back to LiquidMin unless IsHigherRelator.
            Select Case Me._activeSystem.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    '' >>[20230506] iPad(液体) PAC_UL4（リニューアル）での計算対策　相当配管長90m超えの場合は断ガス90m/断液90mを優先するように修正
                    If tubing.SizeUpped Then
                        If tubing.Master.GasPipeSize > tubing.BaseMaster.GasPipeSize Then
                            GasMinPipeSize = ranges.GasOver90m
                        End If
                        If tubing.Master.LiquidPipeSize > tubing.BaseMaster.LiquidPipeSize Then
                            LiquidMinPipeSize = ranges.LiquidOver90m
                        End If
                        If Me._activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                            If tubing.Master.DischargePipeSize > tubing.BaseMaster.DischargePipeSize Then
                                DischargeMinPipeSize = ranges.DischargeOver90m
                            End If
                            If Not IsHigherRelator Then
                                LiquidMinPipeSize = ranges.LiquidMin
                            End If
                        End If
                    Else
                        GasMinPipeSize = ranges.GasMin
                        LiquidMinPipeSize = ranges.LiquidMin
                    End If

                    ' For every group in this case except 設備用, a tube whose first outgoing item is
                    ' an indoor unit is judged again by length. This replaces the size-up result
                    ' above. Example: GasMin 15.88 and GasOver90m 19.05 give 19.05 for a 35 m
                    ' size-upped tube, but 15.88 for a 25 m one.
                    If Me._activeSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                        If tubing.OutItems.Count > 0 AndAlso TypeOf tubing.OutItems(0) Is IndoorUnit Then
                            If tubing.Length > 30 AndAlso _
                               tubing.SizeUpped Then
                                If ranges.GasMin < ranges.GasOver90m Then
                                    GasMinPipeSize = ranges.GasOver90m
                                End If
                                If ranges.LiquidMin < ranges.LiquidOver90m Then
                                    LiquidMinPipeSize = ranges.LiquidOver90m
                                End If
                            Else
                                GasMinPipeSize = ranges.GasMin
                                LiquidMinPipeSize = ranges.LiquidMin
                            End If
                        End If
                    End If
                    '<<[20230506] iPad(液体) PAC_UL4（リニューアル）での計算対策　相当配管長90m超えの場合は断ガス90m/断液90mを優先するように修正

                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1シングル_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2シングル_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1シングル_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル, _
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル

                    '' 50m超えているなら、無条件で90m超えサイズにする
                    If IsHigherRelator Then
                        GasMinPipeSize = ranges.GasOver90m 'ガス配管径 50m超えを採用

                        LiquidMinPipeSize = ranges.LiquidOver90m '液配管径 50m超え

                    End If

                    If tubing.SizeUpped Then
                        If tubing.Master.GasPipeSize > tubing.BaseMaster.GasPipeSize Then
                            GasMinPipeSize = ranges.GasOver90m 'ガス配管径 50m超えを採用
                        End If
                        If tubing.Master.LiquidPipeSize > tubing.BaseMaster.LiquidPipeSize Then
                            LiquidMinPipeSize = ranges.LiquidOver90m '液配管径 50m超え
                        End If
                    ElseIf Not IsHigherRelator Then
                        ''　ガス、液配管径とも最小のサイズまで有効にする
                        GasMinPipeSize = ranges.GasMin
                        LiquidMinPipeSize = ranges.LiquidMin
                    End If

            End Select

            ' This check runs after the group rules, so a tube connected to the outdoor unit
            ' always ends with the base minimums, whatever its group or size-up state.
            If Me._activeSystem.Connection.IsOutdoorUnitConnectTube(tubing) Then
                '' 室外機に繋がった配管の場合は、正規サイズ以下を表示しない
                GasMinPipeSize = ranges.GasMin
                LiquidMinPipeSize = ranges.LiquidMin
            End If

            If Me._activeSystem.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
                Dim gasSize As Decimal = 0
                Dim liquidSize As Decimal = 0
                ' gasSize and liquidSize are passed to the check and read back after it. When it
                ' returns True, they replace both minimums as the last override, converted from
                ' Decimal to Double.
                If Me._activeSystem.Connection.IsIndoorUnitConnectTube22_56( _
                    tubing, gasSize, liquidSize) Then
                    GasMinPipeSize = CDbl(gasSize)
                    LiquidMinPipeSize = CDbl(liquidSize)
                End If
            End If

            '正規サイズラベル
            Me._preSizeLabel = New Label

            'ラベルサイズを設定
            If Me._3wayInput Then
                ' In 3-way mode the label sizes itself to fit the longer three-part text. In 2-way
                ' mode it is 80 pixels wide and is placed right after the machLabel.
                Me._preSizeLabel.AutoSize = True
            Else
                Me._preSizeLabel.Width = 80
            End If

            Me._preSizeLabel.BackColor = Color.Transparent
            Me._preSizeLabel.Font = floatingWindowFont
            Me._preSizeLabel.ForeColor = Color.Blue

            ' The "#.00" format prints 0 as ".00", so a zero minimum is shown as a dash instead.
            ' For example, 15.88 prints as "15.88" and 6.35 as "6.35".
            strGas = GasMinPipeSize.ToString("#.00")
            If GasMinPipeSize = 0.0 Then
                strGas = " － "
            End If

            strLiq = LiquidMinPipeSize.ToString("#.00")
            If LiquidMinPipeSize = 0.0 Then
                strLiq = " － "
            End If


            If Me._activeSystem IsNot Nothing AndAlso tubing.Master IsNot Nothing Then

                ' This block changes only the displayed strings and the discharge minimum, not the
                ' gas and liquid minimums computed above. It shows the tube master's own positive
                ' sizes for the groups it lists. The GHP list here does not match the earlier GHP
                ' list.
                Select Case Me._activeSystem.OutdoorUnitDivision.GroupKey
                    Case Lorvolin.PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル
                        ' The Then branch is empty on purpose. PAC_UL4 shows the master sizes only
                        ' for a main tube that is not size-upped, or that is size-upped with none
                        ' of the 50 m, equivalent-length or ΔL 40 m flags set.
                        If (tubing.SizeUpped AndAlso _
                            (bln_SizeUp50Over OrElse _
                             IsHigherRelator OrElse _
                             NewCategory)) OrElse _
                           (Not tubing.IsMainTube) OrElse _
                           (tubing.Master Is Nothing) Then
                        Else
                            If tubing.Master.GasPipeSize > 0 Then
                                strGas = tubing.Master.GasPipeSize.ToString("#.00")
                            End If
                            If tubing.Master.LiquidPipeSize > 0 Then
                                strLiq = tubing.Master.LiquidPipeSize.ToString("#.00")
                            End If
                        End If
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル
                        If tubing.Master.GasPipeSize > 0 Then
                            strGas = tubing.Master.GasPipeSize.ToString("#.00")
                        End If
                        If tubing.Master.LiquidPipeSize > 0 Then
                            strLiq = tubing.Master.LiquidPipeSize.ToString("#.00")
                        End If
                        ' The discharge value is taken from the master only in 3-way input. It
                        ' feeds the middle part of the label built below.
                        If Me._3wayInput AndAlso _
                           tubing.Master.DischargePipeSize > 0 Then
                            DischargeMinPipeSize = tubing.Master.DischargePipeSize
                        End If
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル, _
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル

                        If tubing.Master.GasPipeSize > 0 Then
                            strGas = tubing.Master.GasPipeSize.ToString("#.00")
                        End If
                        If tubing.Master.LiquidPipeSize > 0 Then
                            strLiq = tubing.Master.LiquidPipeSize.ToString("#.00")
                        End If

                        If Me._3wayInput AndAlso _
                           tubing.Master.DischargePipeSize > 0 Then
                            DischargeMinPipeSize = tubing.Master.DischargePipeSize
                        End If

                End Select
            End If

            If Me._3wayInput Then
                Dim strDis As String
                strDis = DischargeMinPipeSize.ToString("#.00")
                If DischargeMinPipeSize = 0.0 Then
                    strDis = " － "
                End If
                ' Gas, discharge and liquid are joined with "x", for example "19.05x15.88x9.52".
                ' In 2-way mode the label shows only "gas x liquid".
                Me._preSizeLabel.Text = strGas & "x" & strDis & "x" & strLiq
            Else
                Me._preSizeLabel.Text = strGas & "x" & strLiq
            End If

            'ガス管用配管径コンボボックス
            Me._gazCombo = New ComboBox
            ' Index 0 of each combo is an empty entry. Each String size is converted to Double for
            ' the comparison, so the gas list runs from 12.70 upward: 12 entries, or 13 with the
            ' GHP-only 34.92.
            Me._gazCombo.Items.Add("")
            For Each size In strSize
                If size > 9.52 Then
                    Me._gazCombo.Items.Add(size)
                End If
            Next
            Me._gazCombo.DropDownStyle = ComboBoxStyle.DropDownList
            Me._gazCombo.FlatStyle = FlatStyle.Flat
            Me._gazCombo.Width = 56
            ' The gas combo carries the Tube in its Tag. The other combos carry none.
            Me._gazCombo.Tag = tubing

            '吐出管用配管径コンボボックス
            If Me._3wayInput Then
                Me._disCombo = New ComboBox
                Me._disCombo.Items.Add("")
                For Each work_size As String In strSize
                    ' The discharge list keeps 9.52 through 38.10 inclusive, since 38.10 equals
                    ' 38.1. That gives 9 entries, or 10 on GHP systems.
                    If work_size >= 9.52 AndAlso work_size <= 38.1 Then
                        Me._disCombo.Items.Add(work_size)
                    End If
                Next
                Me._disCombo.DropDownStyle = ComboBoxStyle.DropDownList
                Me._disCombo.FlatStyle = FlatStyle.Flat
                Me._disCombo.Width = 56
            End If

            '液管用配管計コンボボックス
            Me._liqCombo = New ComboBox
            Me._liqCombo.Items.Add("")
            For Each size In strSize
                ' The liquid list keeps only sizes below 28.58, so it offers 6.35 through 25.40: 7
                ' entries after the empty one.
                If size < 28.58 Then
                    Me._liqCombo.Items.Add(size)
                End If
            Next
            Me._liqCombo.DropDownStyle = ComboBoxStyle.DropDownList
            Me._liqCombo.FlatStyle = FlatStyle.Flat
            Me._liqCombo.Width = 56

            If Me._3wayInput Then

                '' インスタンス化した部品を順にピクチャにポジショニングする
                '' ガス管
                '' 吐出管
                '' 液管

                w = Me._pictBox.Width \ 2

                Me._gazCombo.Location = New Point(15, Me._gpLabel.Height)
                Me._gpLabel.Location = New Point(Me._gazCombo.Left + 5, 6)

                Me._disCombo.Location = New Point(w - Me._disCombo.Width \ 2, Me._gpLabel.Height)
                Me._dsLabel.Location = New Point(Me._disCombo.Left + 5, 6)

                Me._liqCombo.Location = New Point(Me._pictBox.Width - Me._liqCombo.Width - 15, Me._gpLabel.Height)
                Me._lpLabel.Location = New Point(Me._liqCombo.Left + 5, 6)

                ' Each "ｘ" is centred in the gap between two neighbouring combos and placed 5
                ' pixels below the combo row.
                Me._xLabel.Location = New Point(
                    Me._gazCombo.Right + (Me._disCombo.Left - Me._gazCombo.Right) \ 2 - Me._xLabel.Width \ 2,
                    Me._gpLabel.Height + 5)
                DsLabel.Location = New Point(
                    Me._disCombo.Right + (Me._liqCombo.Left - Me._disCombo.Right) \ 2 - Me._xLabel.Width \ 2,
                    Me._gpLabel.Height + 5)
                ' The minimum-size label starts at the panel centre and machLabel ends there, so
                ' the pair meets at the middle of the bottom row.
                Me._preSizeLabel.Location = New Point(
                    w, Me._pictBox.Height - floatingWindowFont.Height - 3)
                Me._machLabel.Location = New Point(
                    w - Me._machLabel.Width, Me._pictBox.Height - floatingWindowFont.Height - 3)
            Else
                '' 2way
                '' インスタンス化した部品を順にピクチャにポジショニングする
                '' ガス管
                '' 液管

                Dim dx As Integer = Me._gazCombo.Width - 12
                ' dx (combo width minus 12, so 44) is the gap between the two combos, and w
                ' centres the whole group. For a 300-pixel-wide panel, w = (300 - 156) \ 2 = 72,
                ' which puts the liquid combo at 72 + 100 = 172.
                w = (Me._pictBox.Width - (Me._gazCombo.Width + Me._liqCombo.Width + dx)) \ 2
                h = Me._gpLabel.Height
                Me._gpLabel.Location = New Point(w - 3, 6)
                Me._gazCombo.Location = New Point(w, h)

                w = w + (Me._gazCombo.Width + dx)
                Me._lpLabel.Location = New Point(w - 3, 6)
                Me._liqCombo.Location = New Point(w, h)

                w = Me._pictBox.Width \ 2
                Me._xLabel.Location = New Point(w - 3, h + 5)
                Me._machLabel.Location = New Point(25, 86)

                Me._preSizeLabel.Location = New Point(Me._machLabel.Location.X + Me._machLabel.Size.Width, 86)
            End If

            'ピクチャBGにコントロール配置
            Me._pictBox.Controls.Add(Me._gpLabel)
            Me._pictBox.Controls.Add(Me._lpLabel)
            Me._pictBox.Controls.Add(Me._xLabel)
            Me._pictBox.Controls.Add(Me._machLabel)
            Me._pictBox.Controls.Add(Me._preSizeLabel)
            Me._pictBox.Controls.Add(Me._gazCombo)
            ' The combos are added after the labels and brought to the front so the labels cannot
            ' cover them.
            Me._gazCombo.BringToFront()
            Me._pictBox.Controls.Add(Me._liqCombo)
            Me._liqCombo.BringToFront()

            '3way入力
            If Me._3wayInput Then
                Me._pictBox.Controls.Add(DsLabel)
                Me._pictBox.Controls.Add(Me._dsLabel)
                Me._pictBox.Controls.Add(Me._disCombo)
                Me._disCombo.BringToFront()
            End If

            If lineDirection = LineDirectionKeys.Horizontal Then
                'Y軸が固定（横）
                p1.X = p1.X - Me._sdoActivePage.ScreenDevice.GetWorldWidth(Me._pictBox.Width \ 2)
                p1.Y = p1.Y - 3
                p1.X = p1.X + 120                                   '配置座標の微調整（OffSet）
            Else
                'X軸が固定（縦）
                p1.X = p1.X + 5     '配置座標の微調整（OffSet）

                '配置X座標確認(PaperSize X座標値の範囲外になっている場合)
                If p1.X > Me._sdoActivePage.PaperSize.Width Then

                    ' If the panel would start beyond the paper width, it is moved to the other
                    ' side of the tube by its own world width plus two 5-unit margins.
                    p1.X = p1.X - 5 - Me._sdoActivePage.ScreenDevice.GetWorldWidth(Me._pictBox.Width) - 5

                End If

                p1.Y = p1.Y + Me._root.RootRunArgs.InfomationTextBaseHeight / 2   '配置座標の微調整（OffSet）
                p1.X = p1.X + 30

            End If

            '配置座標の微調整（OffSet）
            p1.Y = p1.Y - 30

            ' The region spans the panel's world width to the right of p1 and its converted height
            ' below p1, and is then used to scroll the page.
            Dim displayRegion As SdoRectRegion = _
                New SdoRectRegion(p1.X, _
                                  p1.Y - Me._sdoActivePage.ScreenDevice.GetWorldWidth(Me._pictBox.Height), _
                                  p1.X + Me._sdoActivePage.ScreenDevice.GetWorldWidth(Me._pictBox.Width), _
                                  p1.Y)

            ' _afterScroll acts as a one-shot flag: when set, it skips the EnsureVisible scroll
            ' once and is cleared.
            If Me._afterScroll Then

                Me._afterScroll = False

            Else

                Me._sdoActivePage.EnsureVisible(displayRegion, 100)

            End If

            'facingWindow がnullの場合は後で設定する事（Parentを設定した順で前後が決定する）
            Me._pictBox.Parent = _sdo.ActivePage.WindowClient

            'Windowsの描画領域内の実座標位置を取得
            Me._pictBox.Location = _sdo.ActivePage.ScreenDevice.GetDevicePoint(p1)

            'FloatingWindow更新・再描画防止用フラグ
            Me._sdoActivePage.WindowEnterFocus = False

            ' The leader line is a locked polyline from the tube's half point (p2) to 8 units
            ' above the panel corner. It lives on the UserInterface layer that was ensured
            ' earlier.
            With Me._sdoActivePage.Shapes.AddPolyline(ReservedLayerKeys.UserInterface)
                .Pin = Me.GetSdoPolylineHalfPoint(shape, lineDirection)
                .LineStyle = Drawing2D.DashStyle.Solid
                .LineColor = Color.DarkRed

                .LineWidth = 1
                .MoveLocked = True

                .Vertexes.Add(p2)
                p1.Y = p1.Y - 8
                .Vertexes.Add(p1)


                '線の描画
                .Refresh()

            End With

            '弱 --> コンボボックスに表示させる
            Me._comboChg = True
            If tubing.RenewalGazPipe.Length > 0 Then
                Me._gazCombo.SelectedIndex = Me._gazCombo.FindStringExact(tubing.RenewalGazPipe)
            End If
            If tubing.RenewalLiquidPipe.Length > 0 Then
                Me._liqCombo.SelectedIndex = Me._liqCombo.FindStringExact(tubing.RenewalLiquidPipe)
            End If
            If Me._3wayInput AndAlso tubing.RenewalDischargePipe.Length > 0 Then
                Me._disCombo.SelectedIndex = Me._disCombo.FindStringExact(tubing.RenewalDischargePipe)
            End If
            Me._comboChg = False

            ' PipeDiamSelect runs once with no sender or arguments, after the combos are filled
            ' and preselected, and before the panel is shown.
            Me.PipeDiamSelect(Nothing, Nothing)

            'FloatingWindow表示
            Me._pictBox.Show()

            ' The whole gas text is selected and the other combos get no selection, so typing
            ' starts in the gas field, which then receives focus.
            Me._gazCombo.SelectionLength = Me._gazCombo.Text.Length
            Me._liqCombo.SelectionLength = 0
            If Me._3wayInput Then Me._disCombo.SelectionLength = 0

            'ガス管コンボボックスにフォーカス
            Me._gazCombo.Focus()

            '状態表示メッセージ
            Me.OnRefreshStatusMessage("リターンで次の入力項目へ移ります。(Shift + リターンで前の入力項目に戻ります。)")

            '再描画
            Me._sdoActivePage.Draw()

        End If


    End Sub


#End Region

#End Region

End Class
