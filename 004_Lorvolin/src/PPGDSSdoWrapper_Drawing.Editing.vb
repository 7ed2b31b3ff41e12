' Builds and shows a floating size-entry window for one tube shape on the active drawing page, so
' the user can choose renewal pipe diameters. It highlights the tube and works out a "regular
' size" hint from the fixed size ranges, the system's length checks, the outdoor-unit group and
' the tube's master record. It then fills gas and liquid combo boxes, plus a discharge combo for
' 3-way tubes, from one shared size list. It places the window near the tube's midpoint and draws
' a leader line to it. Finally it restores the saved renewal sizes and hands control to
' PipeDiamSelect. The window, its labels and combos, _3wayInput, _comboChg and _afterScroll are
' class fields that other handlers share.
Option Strict Off
Option Explicit On

Imports Belnedex.DrawingObjects
Imports PpgGlobalModule = Lorvolin.PpgGlobalModule
Imports DocumentObjects = Lorvolin.DocumentObjects
Imports CalculationObjects = Lorvolin.CalculationObjects
Imports FixedDataObjects = Lorvolin.FixedDataObjects

Partial Public Class PPGDSSdoWrapper_Drawing
	Inherits PPGDSSdoWrapper

	'**********************************************************************
	'*  -  配管径書き込み処理
	'**********************************************************************
	Public Overrides Sub EditTubingDiameter(ByVal shape As Belnedex.DrawingObjects.SdoShape)

		Dim sdoPoint As SdoPoint
		Dim sdoPoint_2 As SdoPoint
		Dim lineDirectionKey As PpgGlobalModule.LineDirectionKeys
		Dim intStartX, intStartY As Integer

		' The shared _3wayInput flag is set before anything else reads it, because the background
		' width, the label texts, the discharge combo and the layout all depend on it.
		If TypeOf shape.Tag Is DocumentObjects.Tube Then _3wayInput = CType(shape.Tag, DocumentObjects.Tube).Type = PpgGlobalModule.TubeTypes._3Way

		Dim xlbl As System.Windows.Forms.Label = Nothing

		' Hides any tooltip on the page window so it does not sit over the edit window about to
		' appear.
		If Not _toolTip Is Nothing Then
			_toolTip.Hide(_sdo.ActivePage.WindowClient)
		End If
		' The leader line added later goes on this reserved layer, so the layer is created here if
		' the page lacks it.
		If Not _sdoActivePage.Layers.Contains(PpgGlobalModule.ReservedLayerKeys.UserInterface) Then _sdoActivePage.Layers.Add(PpgGlobalModule.ReservedLayerKeys.UserInterface)

		' These are the selectable sizes in ascending order, as "#.00"-style strings. Each combo
		' keeps a different slice of this list: gas above 9.52, discharge from 9.52 to 38.10, and
		' liquid below 28.58.
		Dim sizeList = New List(Of String)
		sizeList.Add("6.35")
		sizeList.Add("9.52")
		sizeList.Add("12.70")
		sizeList.Add("15.88")
		sizeList.Add("19.05")
		sizeList.Add("22.22")
		sizeList.Add("25.40")
		sizeList.Add("28.58")
		sizeList.Add("31.75")
		' 34.92 is offered only for GHP systems. It is inserted at this point so the list stays in
		' ascending order.
		If _activeSystem.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
			sizeList.Add("34.92")
		End If
		sizeList.Add("38.10")
		sizeList.Add("41.28")
		sizeList.Add("44.45")
		sizeList.Add("50.80")
		sizeList.Add("53.98")

        ' The editor is built only for tubes. For any other tag the method ends after the tooltip
        ' and layer steps above.
        If TypeOf shape.Tag Is DocumentObjects.Tube Then
			Dim objObject As DocumentObjects.Tube
			objObject = CType(shape.Tag, DocumentObjects.Tube)

			'帯の長方形のshapeオブジェクト
			Dim objShape_Bg As SdoShape

			Dim sizeInfo As FixedDataObjects.FixedTubingSizePossibleRange.SpecType
			Dim valDischargeMin As Double
			Dim valGasMin As Double
			Dim valLiquidMin As Double


            ' Both points start at the tube's midpoint. sdoPoint is shifted later to become the
            ' window anchor, while sdoPoint_2 stays put as the start of the leader line.
            ' lineDirectionKey is passed here and later picks the placement branch.
            sdoPoint = GetSdoPolylineHalfPoint(shape, lineDirectionKey, 0)
            sdoPoint_2 = GetSdoPolylineHalfPoint(shape, lineDirectionKey, 0)

            intStartX = 0
			intStartY = 0

			If SdoWrapperActionMode <> PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管径入力 Then
				SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管径入力
			End If

			' Stores the tube's current colour in a shared field before the tube is recoloured
			' with the selection colour.
			_normalLineColor = objObject.Shape.LineColor

			objObject.Shape.LineColor = _selectLineColor


			'帯の長方形を作成
            Dim newBG As Bitmap
			' Stretches the background resource to the 3-way or 2-way width. The Using block
			' disposes only the resource image; the new bitmap becomes the picture box image.
			Using bgSource As Image = Properties.Resources.FloatingWindowBackground
				newBG = New System.Drawing.Bitmap(bgSource, If(_3wayInput, _pipeEditWidth3Way, _pipeEditWidth2Way), _pipeEditHeight)
			End Using

			' 表示用ウィンドウが閉じてない場合
			' 前のウィンドウを破棄する
			If Not _pictBox Is Nothing Then
				' Any window left from a previous edit is detached from the page and disposed with
				' its image. Its labels shared one font, so disposing _gpLabel's font releases it
				' for all of them.
				If _sdoActivePage.WindowClient.Controls.Contains(_pictBox) Then
					_sdoActivePage.WindowClient.Controls.Remove(_pictBox)
				End If
				If _pictBox.Image IsNot Nothing Then _pictBox.Image.Dispose()
				_pictBox.Dispose()
				If _gpLabel IsNot Nothing Then _gpLabel.Font.Dispose()
			End If

			' 新しいウィンドウを作成
			_pictBox = New System.Windows.Forms.PictureBox
			_pictBox.Tag = shape
			_pictBox.BackColor = System.Drawing.Color.Transparent
			_pictBox.SizeMode = PictureBoxSizeMode.AutoSize
			_pictBox.Image = newBG
			_pictBox.Size = newBG.Size ' Mono sizes an AutoSize picture box only in its parent's layout, after the combos are placed.

			' ラベル：ガス管(mmφ)
			Dim sizeFont As New Font("MS UI Gothic", 9, FontStyle.Regular)

            _gpLabel = New Label
			_gpLabel.BackColor = System.Drawing.Color.Transparent
			_gpLabel.Font = sizeFont
			_gpLabel.ForeColor = Color.Black

			_lpLabel = New Label
			_lpLabel.BackColor = System.Drawing.Color.Transparent
			_lpLabel.Font = sizeFont
			_lpLabel.ForeColor = Color.Black

			_xLabel = New Label
			_xLabel.Width = 12
			_xLabel.BackColor = System.Drawing.Color.Transparent
			_xLabel.Font = sizeFont
			_xLabel.ForeColor = Color.Black
			_xLabel.Text = "ｘ"

            _machLabel = New Label
			_machLabel.BackColor = System.Drawing.Color.Transparent
			_machLabel.Font = sizeFont
			_machLabel.ForeColor = Color.Black

			' The 3-way window uses auto-sized short captions with the unit moved into the
			' regular-size caption. The 2-way window uses fixed widths with the unit in each
			' caption.
			If _3wayInput Then
				_gpLabel.AutoSize = True
				_gpLabel.Text = "ガス管"

				_lpLabel.AutoSize = True
				_lpLabel.Text = "液管"

                _machLabel.AutoSize = True
                _machLabel.Text = "正規サイズ(mmφ):"

                _dsLabel = New Label
				_dsLabel.AutoSize = True
				_dsLabel.BackColor = System.Drawing.Color.Transparent
				_dsLabel.Font = sizeFont
				_dsLabel.Text = "吐出管"
				_dsLabel.ForeColor = Color.Black
				xlbl = New Label
				xlbl.Width = 12
				xlbl.BackColor = System.Drawing.Color.Transparent
				xlbl.Font = sizeFont
				xlbl.Text = "ｘ"
				xlbl.ForeColor = Color.Black
			Else
				_gpLabel.Width = 85
				_gpLabel.Text = "ガス管(mmφ)"

                _lpLabel.Width = 85
                _lpLabel.Text = "液管(mmφ)"

                _machLabel.Width = 60
                _machLabel.Text = "正規サイズ:"
            End If
            ' If the master record lacks a gas or liquid size, the tube size is recalculated
            ' first, before the ranges are read.
            If objObject.Master IsNot Nothing AndAlso (objObject.Master.GasPipeSize = 0 OrElse objObject.Master.LiquidPipeSize = 0) Then
                _activeSystem.Drawing.SetTubeSize(objObject)
            End If

            ' These table minima are the defaults. The blocks below may replace them by group,
            ' length check or connection type.
            sizeInfo = FixedDataObjects.FixedDatas.TubingSizePossibleRange.GetPossibleRange(_activeSystem, objObject)
            valGasMin = sizeInfo.GasMin
            valLiquidMin = sizeInfo.LiquidMin
            valDischargeMin = sizeInfo.DischargeMin

            '''''''簡易自動ChNoなどで配管上でユーザーがチェック操作する機能追加（PPG上には表示します）''''''
            Dim errCheck_EquivTubingLength As Boolean
            Dim LengthOver50m As Boolean
            ' Note the Not: errCheck_EquivTubingLength is True when the equivalent-length check
            ' does not pass.
            errCheck_EquivTubingLength = Not _activeSystem.ErrorCheck_EquivTubingLength(False)
            LengthOver50m = _activeSystem.Check_MainLength50mOver()

			'' 第一分岐～最長配管のｈ差がX.X m を超える場合の流速チェック表示 2023/5/18
            Dim LengthOverFirstBranchLongestShortest As Boolean = False
			' The first-branch flag is evaluated only in plan-drawing mode, with an outdoor
			' division and main tube present and more than one indoor unit. The "To" range
			' includes every enum value that lies between those two keys, so reordering the enum
			' changes which groups qualify.
			If _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 AndAlso _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso _activeSystem.MainTube IsNot Nothing AndAlso _activeSystem.IndoorUnits.Count > 1 Then
				Select Case _activeSystem.OutdoorUnitDivision.GroupKey
					Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY,
					PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY To PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY
						Dim HDiff As Double = _activeSystem.OutdoorUnitDivision.AlertFirstBranchLongestShortest
						HDiff = 40.0
						' The flag is set only when the check item exists and its value exceeds
						' HDiff.
						If _activeSystem.LengthCheckItems.ContainsKey(DocumentObjects.TubingLengthCheckItemKeys.第一分岐から最長最短) AndAlso _activeSystem.LengthCheckItems(DocumentObjects.TubingLengthCheckItemKeys.第一分岐から最長最短).Value > HDiff Then
							LengthOverFirstBranchLongestShortest = True
						End If
				End Select
            End If

            ' For these renewal PAC groups, only the first true check applies, in this priority:
            ' equivalent-length error, then main length over 50 m, then first-branch difference.
            ' For example, with no equivalent-length error, LengthOver50m True, SizeUpedByDelta
            ' False and SizeUpped True, gas becomes GasOver90m and liquid stays LiquidMin. The
            ' discharge minimum changes only for the UXE3 3-way group.
            Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    If errCheck_EquivTubingLength Then
                        If objObject.SizeUpped Then
                            valGasMin = sizeInfo.GasOver90m
                            valLiquidMin = sizeInfo.LiquidOver90m
                            If _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                                valDischargeMin = sizeInfo.DischargeOver90m
                            End If
                        End If
					ElseIf LengthOver50m Then
                            If objObject.SizeUpedByDelta Then
                                If objObject.SizeUpped Then
                                    valGasMin = sizeInfo.GasOver90m
                                    valLiquidMin = sizeInfo.LiquidOver90m
                                End If
                            Else
                                If objObject.SizeUpped Then
                                    valGasMin = sizeInfo.GasOver90m '90m以上（メーカーテキスト中のグラフより）
                                    If _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                                        valDischargeMin = sizeInfo.DischargeOver90m
                                    End If
                                End If
                            End If
                        ElseIf LengthOverFirstBranchLongestShortest AndAlso objObject.SizeUpped Then
                        valGasMin = sizeInfo.GasOver90m
                        valLiquidMin = sizeInfo.LiquidOver90m
                    End If

                    ' This block runs after the length checks and can override them. For a tube
                    ' feeding an indoor unit first, it raises the values only when the tube is
                    ' over 30 and size-upped, and only if the Over90m value is larger. Otherwise
                    ' it resets gas and liquid to the base minima.
                    If _activeSystem.OutdoorUnitDivision.GroupKey <> PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                        If objObject.OutItems.Count > 0 Then
                            If TypeOf objObject.OutItems(0) Is DocumentObjects.IndoorUnit Then
                                If objObject.Length > 30 AndAlso objObject.SizeUpped Then
                                    If sizeInfo.GasMin < sizeInfo.GasOver90m Then
                                        valGasMin = sizeInfo.GasOver90m
                                    End If
                                    If sizeInfo.LiquidMin < sizeInfo.LiquidOver90m Then
                                        valLiquidMin = sizeInfo.LiquidOver90m
                                    End If
                                Else
                                    valGasMin = sizeInfo.GasMin
                                    valLiquidMin = sizeInfo.LiquidMin
                                End If
                            End If
                        End If
                    End If

                ' For these GHP renewal groups, only the equivalent-length error raises the
                ' minima, and it raises both gas and liquid to the Over90m values.
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1シングル_リニューアル,
				PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2シングル_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1シングル_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
                    If errCheck_EquivTubingLength Then
                        valGasMin = sizeInfo.GasOver90m
                        valLiquidMin = sizeInfo.LiquidOver90m
                    End If
            End Select

            ' A tube connected to the outdoor unit always falls back to the base minima,
            ' overriding every adjustment above.
            If _activeSystem.Connection.IsOutdoorUnitConnectTube(objObject) Then
				valGasMin = sizeInfo.GasMin
				valLiquidMin = sizeInfo.LiquidMin
			End If

			' if GHP
			If _activeSystem.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
				Dim min22 As Decimal = 0
				Dim min56 As Decimal = 0
				' For GHP, when this connection check returns True, the two values it fills
				' replace the gas and liquid minima.
				If _activeSystem.Connection.IsIndoorUnitConnectTube22_56(objObject, min22, min56) Then
					valGasMin = CType(min22, Double)
					valLiquidMin = CType(min56, Double)
				End If
			End If

			' 正規サイズ
			_preSizeLabel = New Label
			If _3wayInput Then
				_preSizeLabel.AutoSize = True
			Else
				_preSizeLabel.Width = 80
			End If
			_preSizeLabel.BackColor = System.Drawing.Color.Transparent
			_preSizeLabel.Font = sizeFont
			_preSizeLabel.ForeColor = Color.Blue

			Dim valGasMin_Text, valLiquidMin_Text As String
			' "#.00" turns 12.7 into "12.70". A zero is shown as a dash instead, because "#.00"
			' would render it as ".00".
			valGasMin_Text = valGasMin.ToString("#.00")
			If valGasMin = 0 Then valGasMin_Text = " － "
			valLiquidMin_Text = valLiquidMin.ToString("#.00")
			If valLiquidMin = 0 Then valLiquidMin_Text = " － "

			' For the listed groups, positive master sizes replace only the gas and liquid display
			' texts; valGasMin and valLiquidMin keep their numbers. The discharge value is changed
			' numerically instead, because its text is built afterwards.
			If _activeSystem IsNot Nothing AndAlso Not objObject.Master Is Nothing Then
				Select Case _activeSystem.OutdoorUnitDivision.GroupKey
					Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル '条件式の見直し
                        ' The UL4 group keeps the computed minima when the tube is size-upped
                        ' under any length check, or when it is not the main tube.
                        If (objObject.SizeUpped AndAlso (LengthOver50m OrElse errCheck_EquivTubingLength OrElse LengthOverFirstBranchLongestShortest)) _
                            OrElse Not objObject.IsMainTube OrElse objObject.Master Is Nothing Then
                            Exit Select
                        End If
                        If objObject.Master.GasPipeSize > 0 Then valGasMin_Text = objObject.Master.GasPipeSize.ToString("#.00")
                        If objObject.Master.LiquidPipeSize > 0 Then valLiquidMin_Text = objObject.Master.LiquidPipeSize.ToString("#.00")

                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル
                        If objObject.Master.GasPipeSize > 0 Then valGasMin_Text = objObject.Master.GasPipeSize.ToString("#.00")
                        If objObject.Master.LiquidPipeSize > 0 Then valLiquidMin_Text = objObject.Master.LiquidPipeSize.ToString("#.00")
                        If _3wayInput Then
                            If objObject.Master.DischargePipeSize > 0 Then valDischargeMin = CType(objObject.Master.DischargePipeSize, Double)
                        End If
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
										PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル,
										PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
                        If objObject.Master.GasPipeSize > 0 Then valGasMin_Text = objObject.Master.GasPipeSize.ToString("#.00")
                        If objObject.Master.LiquidPipeSize > 0 Then valLiquidMin_Text = objObject.Master.LiquidPipeSize.ToString("#.00")
                        If _3wayInput AndAlso objObject.Master.DischargePipeSize > 0 Then valDischargeMin = CType(objObject.Master.DischargePipeSize, Double)
                End Select
            End If

            If _3wayInput Then
                Dim tmp_Text As String = valDischargeMin.ToString("#.00")
                If valDischargeMin = 0 Then tmp_Text = " － "
                ' The order is gas x discharge x liquid, for example "15.88x12.70x9.52".
                _preSizeLabel.Text = valGasMin_Text & "x" & tmp_Text & "x" & valLiquidMin_Text
            Else
                _preSizeLabel.Text = valGasMin_Text & "x" & valLiquidMin_Text
            End If


            '''''''''''''''''' GASPIPE
            _gazCombo = New System.Windows.Forms.ComboBox
            ' The leading empty item lets the user clear the choice. The gas list starts at 12.70
            ' because only sizes above 9.52 are kept.
            _gazCombo.Items.Add("")
            For Each size As String In sizeList
                If CDbl(size) > 9.52 Then
                    _gazCombo.Items.Add(size)
                End If
            Next
            _gazCombo.DropDownStyle = ComboBoxStyle.DropDownList
            _gazCombo.FlatStyle = FlatStyle.Flat
            _gazCombo.Width = 56
            _gazCombo.Tag = objObject

            If _3wayInput Then
                '''''''''''''''' DISCHARGE PIPE
                _disCombo = New System.Windows.Forms.ComboBox
                _disCombo.Items.Add("")
                For Each size As String In sizeList
                    ' Both ends are included, so the discharge list runs from 9.52 to 38.10;
                    ' CDbl("38.10") equals 38.1.
                    If CDbl(size) >= 9.52 AndAlso CDbl(size) <= 38.1 Then
                        _disCombo.Items.Add(size)
                    End If
                Next
                _disCombo.DropDownStyle = ComboBoxStyle.DropDownList
                _disCombo.FlatStyle = FlatStyle.Flat
                _disCombo.Width = 56
            End If

            '''''''''''''''' LIQUIDPIPE
            _liqCombo = New System.Windows.Forms.ComboBox
            _liqCombo.Items.Add("")
            For Each size As String In sizeList
                ' Liquid sizes stop below 28.58, so the largest is 25.40.
                If CDbl(size) < 28.58 Then
                    _liqCombo.Items.Add(size)
                End If
            Next
            _liqCombo.DropDownStyle = ComboBoxStyle.DropDownList
            _liqCombo.FlatStyle = FlatStyle.Flat
            _liqCombo.Width = 56

            If _3wayInput Then

                ' In the 3-way layout, gas sits 15 px from the left edge, discharge is centred and
                ' liquid sits 15 px from the right edge. Captions are at y=6, combos sit at the
                ' caption height, and each "ｘ" is centred in the gap between two combos.
                Dim dx As Integer = _pictBox.Width \ 2

                _gazCombo.Location = New Point(15, _gpLabel.Height)
                _gpLabel.Location = New Point(_gazCombo.Left + 5, 6)

                _disCombo.Location = New Point(dx - _disCombo.Width \ 2, _gpLabel.Height)
                _dsLabel.Location = New Point(_disCombo.Left + 5, 6)

                _liqCombo.Location = New Point(_pictBox.Width - _liqCombo.Width - 15, _gpLabel.Height)
                _lpLabel.Location = New Point(_liqCombo.Left + 5, 6)

                _xLabel.Location = New Point(_gazCombo.Right + (_disCombo.Left - _gazCombo.Right) \ 2 - _xLabel.Width \ 2, _gpLabel.Height + 5)
                xlbl.Location = New Point(_disCombo.Right + (_liqCombo.Left - _disCombo.Right) \ 2 - _xLabel.Width \ 2, _gpLabel.Height + 5)

                ' 正規サイズ
                _preSizeLabel.Location = New Point(dx, _pictBox.Height - sizeFont.Height - 3)
                _machLabel.Location = New Point(dx - _machLabel.Width, _pictBox.Height - sizeFont.Height - 3)

            Else
                ' In the 2-way layout the combo pair is centred as a block. With a width of 300,
                ' the margin is 56-12=44, so the block is 156 wide. Gas then starts at x=72,
                ' liquid at 72+100=172, and "ｘ" at 150-3=147.
                Dim intCenterControlMargin As Integer = _gazCombo.Width - 12

                intStartX = (_pictBox.Width - (_gazCombo.Width + _liqCombo.Width + intCenterControlMargin)) \ 2
                intStartY = _gpLabel.Height

                _gpLabel.Location = New Point(intStartX - 3, 6)
                _gazCombo.Location = New Point(intStartX, intStartY)

                intStartX = intStartX + (_gazCombo.Width + intCenterControlMargin)
                _lpLabel.Location = New Point(intStartX - 3, 6)
                _liqCombo.Location = New Point(intStartX, intStartY)

                intStartX = _pictBox.Width \ 2

                _xLabel.Location = New Point(intStartX - 3, intStartY + 5)
                _machLabel.Location = New Point(25, 86)
                _preSizeLabel.Location = New Point(_machLabel.Location.X + _machLabel.Size.Width, 86)
            End If

            ''''''''''''''''' CONTROLS ADD
            _pictBox.Controls.Add(_gpLabel)
            _pictBox.Controls.Add(_lpLabel)
            _pictBox.Controls.Add(_xLabel)
            _pictBox.Controls.Add(_machLabel)
            _pictBox.Controls.Add(_preSizeLabel)

            ' The combos are brought to the front so they draw above any caption labels added
            ' before them that overlap.
            _pictBox.Controls.Add(_gazCombo)
            _gazCombo.BringToFront()

            _pictBox.Controls.Add(_liqCombo)
            _liqCombo.BringToFront()

            If _3wayInput Then
                _pictBox.Controls.Add(xlbl)
                _pictBox.Controls.Add(_dsLabel)
                _pictBox.Controls.Add(_disCombo)
                _disCombo.BringToFront()
            End If

            '''''''''''''''''' CREATE DRAW RECTANGLE
            Dim loc As SdoRectRegion

            ' Horizontal tubes, and the fallback case, centre the window on the midpoint, then
            ' shift it 120 right and 30 down. The pixel width is converted to world units so that
            ' the offset holds at any zoom.
            If lineDirectionKey = PpgGlobalModule.LineDirectionKeys.Horizontal Then
                sdoPoint.X -= _sdoActivePage.ScreenDevice.GetWorldWidth(_pictBox.Width \ 2)

                ' すこし下に移動する
                sdoPoint.Y -= 30

                sdoPoint.X += 120

            ElseIf lineDirectionKey = PpgGlobalModule.LineDirectionKeys.Vertical Then

                ' Vertical tubes put the window 50 to the right. If that passes the paper width,
                ' the window flips to the left side of the tube by its own width plus two 50
                ' margins.
                sdoPoint.X = sdoPoint.X + 50

                If sdoPoint.X > _sdoActivePage.PaperSize.Width Then
                    sdoPoint.X = sdoPoint.X - 50 - _sdoActivePage.ScreenDevice.GetWorldWidth(_pictBox.Width) - 50
                End If

                sdoPoint.Y = sdoPoint.Y + _root.RootRunArgs.InfomationTextBaseHeight / 2

                sdoPoint.X += 300


            Else
                sdoPoint.X -= _sdoActivePage.ScreenDevice.GetWorldWidth(_pictBox.Width \ 2)
                ' すこし下に移動する
                sdoPoint.Y -= 30
                sdoPoint.X += 120
            End If

            sdoPoint.Y -= 300

            ' The visible region runs from the anchor down by the window height; the height is
            ' converted with GetWorldWidth, the same call used for the width.
            loc = New SdoRectRegion(sdoPoint.X, sdoPoint.Y - _sdoActivePage.ScreenDevice.GetWorldWidth(_pictBox.Height), sdoPoint.X + _sdoActivePage.ScreenDevice.GetWorldWidth(_pictBox.Width), sdoPoint.Y)
            ' _afterScroll suppresses the scroll-into-view once and then resets, so the next edit
            ' scrolls normally.
            If _afterScroll Then
                _afterScroll = False
            Else
                _sdoActivePage.EnsureVisible(loc, 100)
            End If

            ' The window is attached to the page's client area, and the world anchor is converted
            ' to a device point in that client.
            _pictBox.Parent = _sdo.ActivePage.WindowClient
            _pictBox.Location = _sdo.ActivePage.ScreenDevice.GetDevicePoint(sdoPoint)

            _sdoActivePage.WindowEnterFocus = False

            ''''''''''''''''' BACKGROUND RECTANGLE DRAW
            objShape_Bg = _sdoActivePage.Shapes.AddPolyline(PpgGlobalModule.ReservedLayerKeys.UserInterface)
            objShape_Bg.Pin = GetSdoPolylineHalfPoint(shape, lineDirectionKey, 0)

            objShape_Bg.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid
            objShape_Bg.LineColor = Color.DarkRed
            objShape_Bg.LineWidth = 1
            objShape_Bg.MoveLocked = True
            objShape_Bg.Vertexes.Add(sdoPoint_2)
            sdoPoint.Y -= 8
            objShape_Bg.Vertexes.Add(sdoPoint)
            objShape_Bg.Refresh()

			' _comboChg stays True only while the saved renewal sizes are selected by code.
			' FindStringExact returns -1 for a size not in a list, which leaves that combo with no
			' selection.
			_comboChg = True
			If objObject.RenewalGazPipe.Length > 0 Then _gazCombo.SelectedIndex = _gazCombo.FindStringExact(objObject.RenewalGazPipe)
			If objObject.RenewalLiquidPipe.Length > 0 Then _liqCombo.SelectedIndex = _liqCombo.FindStringExact(objObject.RenewalLiquidPipe)
			If _3wayInput Then
				If objObject.RenewalDischargePipe.Length > 0 Then _disCombo.SelectedIndex = _disCombo.FindStringExact(objObject.RenewalDischargePipe)
			End If
			_comboChg = False

			' PipeDiamSelect is called directly with no sender or event args once the combos hold
			' their initial selections.
			PipeDiamSelect(Nothing, Nothing)

            _pictBox.Show()

            ' Only the gas combo's text is selected, and the gas combo gets focus, so typing
            ' starts there.
            _gazCombo.SelectionLength = _gazCombo.Text.Length
			_liqCombo.SelectionLength = 0
			If _3wayInput Then
				_disCombo.SelectionLength = 0
			End If
			_gazCombo.Focus()

			OnRefreshStatusMessage("リターンで次の入力項目へ移ります。(Shift + リターンで前の入力項目に戻ります。)")

            ' Redraws the page so the highlight colour and the leader line appear.
            _sdoActivePage.Draw()

        End If
    End Sub

    ''' <summary>
    ''' An empty overridable hook that does nothing here. EditTubingDiameter does not call it.
    ''' </summary>
    Protected Overridable Sub UpdateSizeUp(tb As DocumentObjects.Tube)

    End Sub

End Class
