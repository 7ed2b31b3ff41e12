' Draws a text panel for the active tubing system and handles the tool menu commands that open the
' option, actual capacity and table edit dialogs. DrawTubingLengthCheck2 moves one running y
' position down the panel through three parts: the capacity ratio, one two-row entry per length
' check item, and a closing header. It then stores the final y in _lastCurrentY2. The menu
' handlers read the same _activeSystem and _root state, and after a dialog returns OK they refresh
' the drawing wrapper, pages and trees. Toolbar buttons call PerformClick on their menu items, so
' both paths run the same guards.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule
Imports System.Drawing.Drawing2D


Partial Public Class MainWindow

    Inherits System.Windows.Forms.Form

#Region "プロパティ"



#End Region

#Region "表示用メソッド"

    ''' <summary>
    ''' 全て表示用
    ''' </summary>
    ''' <param name="gra"></param>
    ''' <remarks></remarks>
    Private Sub DrawTubingLengthCheck2(gra As Graphics)

        'フォントの準備

        'フォントの準備
        Dim defaultFont As Font = Me.Font

        ' The bold font is for section headers and is disposed when the panel finishes; ordinary
        ' rows use the form font.
        Using resFont As New Font(defaultFont.Name, defaultFont.Size, FontStyle.Bold)

            ' LeftMargin is the fixed x of every text row, and TopMargin is the y cursor that each
            ' row, separator and gap moves down.
            Dim LeftMargin As Single = 10.0F   'テキストを書き込む左上座標
            Dim TopMargin As Single = 0.0F     'テキストを書き込む左上座標
            ' Row height is the measured height of one character in the form font plus 2 pixels. A
            ' measured height of 15 gives rows 17 pixels apart.
            Dim gyoKankaku As Single = gra.MeasureString("f", defaultFont).Height + 2.0F
            ' gra_ is the same Graphics as gra; text and lines go through gra_, while bounds are
            ' read from gra.
            Dim gra_ As Graphics = gra

            ' The brush covers the visible clip area horizontally, so every separator line fades
            ' from the active to the inactive caption colour across the full panel width.
            Using gradientBrush As New LinearGradientBrush(gra.VisibleClipBounds,
                                                       SystemColors.GradientActiveCaption,
                                                       SystemColors.GradientInactiveCaption,
                                                       LinearGradientMode.Horizontal)
                Using linePen As New Pen(gradientBrush)
                    ' This format is used only for the item name rows drawn into rectangles, where
                    ' NoWrap and ellipsis trimming keep a long name on one row cut at the clip
                    ' width.
                    Using drawFormat As New StringFormat()
                        drawFormat.FormatFlags = StringFormatFlags.NoWrap
                        drawFormat.Trimming = StringTrimming.EllipsisCharacter

                        Dim text As String = ""
                        Dim tmpBrush As Brush

                        '===================================================
                        '配管長チェック
                        '===================================================

                        text = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, _
                                                         TestResourceOffsetKeys.Other, 21)
                        ' The first section header comes from text resource offset 21 of the main
                        ' window resources.
                        gra_.DrawString(text, resFont, Brushes.Black, LeftMargin, TopMargin)

                        '横ライン
                        TopMargin += gyoKankaku
                        ' The separator sits right under the header, and half a row of space
                        ' follows before the content.
                        gra_.DrawLine(linePen, gra.VisibleClipBounds.Left, TopMargin, gra.VisibleClipBounds.Right, TopMargin)

                        TopMargin += (gyoKankaku * 0.5F)

                        '冷媒配管長の表示
                        If _activeSystem IsNot Nothing AndAlso _activeSystem.OutdoorUnits.Count > 0 Then
                            ' The capacity ratio is drawn in blue unless the cooling value falls
                            ' outside the limits worked out below.
                            tmpBrush = System.Drawing.Brushes.Blue

                            ' Both limits start from the master data of the typical outdoor unit.
                            ' The later steps may replace them, and the last replacement that
                            ' applies decides the value.
                            Dim maxCapacityRate As Double = _activeSystem.OutdoorUnits.Typical.Master.MaxCapacityRatio
                            Dim minCapacityRate As Double = _activeSystem.OutdoorUnits.Typical.Master.MinCapacityRatio

                            'T1マルチ・3wayマルチの場合、最大接続比率は125%
                            Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                                ' For these outdoor unit groups, the upper limit comes from the
                                ' system's own method instead of the master value.
                                Case OutdoorUnitGroupKeys.GHP_T1マルチ, OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル,
                                     OutdoorUnitGroupKeys.GHP_T2マルチ, OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム,
                                     OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム,
                                     OutdoorUnitGroupKeys.GHP_A1マルチ, OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                                     OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル,
                                     OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                                    maxCapacityRate = _activeSystem.GetT1MultiMaxCapacityRatio()
                            End Select

                            ' The lower limit is passed through a system method that receives the
                            ' master value as its starting point.
                            minCapacityRate = _activeSystem.GetGHP_WmultiMinimunCapacityRate(minCapacityRate)

                            'configにthru30mでMAXの100%を超えるフラグが有効 AND  室外室内高低差のチェック結果が超えている場合は、
                            '文字を太文字、赤色表示にする。

                            If _activeSystem.IsOver70mTarget(CType(_activeSystem.OutdoorUnitDivisionID, OutdoorUnitDivisionKeys)) AndAlso
                               _activeSystem.EqLengthCheckItems2.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) AndAlso
                               _activeSystem.EqLengthCheckItems2(TubingLengthCheckItemKeys.室外室内高低差).IsError2 Then
                                ' The upper limit drops to 100 when the 70 m rule applies to this
                                ' division and the outdoor-indoor height difference item reports
                                ' IsError2. ContainsKey is checked first so the indexer is only
                                ' used for keys that exist.
                                maxCapacityRate = 100.0
                            End If

                            '↓↓2014/05/12 ADD BEGIN
                            If _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso _activeSystem.OutdoorUnitDivision.PasswordManegement Then
                                ' For divisions under password management, an IsError2 on either
                                ' the outdoor-indoor or the indoor-indoor height difference also
                                ' drops the upper limit to 100.
                                If _activeSystem.EqLengthCheckItems2.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) AndAlso
                                    _activeSystem.EqLengthCheckItems2(TubingLengthCheckItemKeys.室外室内高低差).IsError2 Then
                                    maxCapacityRate = 100.0
                                End If

                                If _activeSystem.EqLengthCheckItems2.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) AndAlso
                                    _activeSystem.EqLengthCheckItems2(TubingLengthCheckItemKeys.室内間高低差).IsError2 Then
                                    maxCapacityRate = 100.0
                                End If
                            End If
                            '↑↑2014/05/12 ADD END

                            If _activeSystem.IsIndoorUnitVerticalInterval30m(_activeSystem.OutdoorUnitDivision) AndAlso
                                _activeSystem.EqLengthCheckItems2.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) AndAlso
                                _activeSystem.EqLengthCheckItems2(TubingLengthCheckItemKeys.室内間高低差).IsError2 Then
                                ' The same drop to 100 happens when the 30 m indoor interval rule
                                ' applies and the indoor-indoor height difference item reports
                                ' IsError2.
                                maxCapacityRate = 100.0
                            End If


                            ' The capacity calculation DLL pattern shows both the cooling and
                            ' heating values as resource-formatted text. Every other pattern shows
                            ' only the cooling value as a percentage.
                            If _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso
                                 _activeSystem.OutdoorUnitDivision.CalcPatternKey = CalcPatternKeys.能力計算DLL Then

                                ' Red marks a cooling value above the upper limit, or below the
                                ' lower limit when that limit is not zero; a lower limit of zero
                                ' turns the lower check off. With a maximum of 130 a value of
                                ' 132.5 is red, and with a minimum of 50 a value of 45 is red.
                                If _activeSystem.OutdoorUnits.Count > 0 Then
                                    If _activeSystem(CoolHeatKeys.冷房) > maxCapacityRate Then
                                        tmpBrush = System.Drawing.Brushes.Red
                                    ElseIf minCapacityRate <> 0 AndAlso _activeSystem(CoolHeatKeys.冷房) < minCapacityRate Then
                                        tmpBrush = System.Drawing.Brushes.Red
                                    End If
                                End If
                                ' Text resource 51353 receives the cooling value with two
                                ' decimals.
                                text = _root.TextManager.GetFormattedText(51353, {_activeSystem(PpgGlobalModule.CoolHeatKeys.冷房).ToString("0.00")})
                                gra_.DrawString(text, defaultFont, tmpBrush, LeftMargin, TopMargin)
                                ' The extra 1.5 pixels separate the cooling row from the heating
                                ' row.
                                TopMargin += gyoKankaku + 1.5F

                                ' The heating row is always blue because no limit check is applied
                                ' to it.
                                tmpBrush = System.Drawing.Brushes.Blue


                                ''---------------------------------------------------------
                                ''能力計算書＜暖房パターン用＞
                                ''---------------------------------------------------------
                                text = _root.TextManager.GetFormattedText(51354, {_activeSystem(PpgGlobalModule.CoolHeatKeys.暖房).ToString("0.00")})
                                gra_.DrawString(text, defaultFont, tmpBrush, LeftMargin, TopMargin)

                            Else

                                If _activeSystem.OutdoorUnits.Count > 0 Then
                                    If _activeSystem(CoolHeatKeys.冷房) > maxCapacityRate Then
                                        tmpBrush = System.Drawing.Brushes.Red
                                    ElseIf minCapacityRate <> 0 AndAlso _activeSystem(CoolHeatKeys.冷房) < minCapacityRate Then
                                        tmpBrush = System.Drawing.Brushes.Red
                                    End If
                                End If
                                ' This pattern writes the cooling value with one decimal and a
                                ' percent sign, so 98.26 is shown as 98.3%.
                                gra_.DrawString(_activeSystem(PpgGlobalModule.CoolHeatKeys.冷房).ToString("0.0") & "%", defaultFont, tmpBrush, LeftMargin, TopMargin)

                            End If

                        End If

                        ' The gap after the capacity section is added even when no system is
                        ' active, so the later sections start at a consistent offset.
                        TopMargin = TopMargin + (gyoKankaku * 1.5F)

                        ' The check results section is drawn only when the active system has at
                        ' least one length check item.
                        If _activeSystem IsNot Nothing AndAlso _activeSystem.EqLengthCheckItems2.Count > 0 Then

                            Dim r As RectangleF
                            ' The limit mark is drawn 65 pixels to the right of the value, and the
                            ' limit value another 25 pixels further right.
                            Dim tab As Integer = 65

                            r = New RectangleF(0, TopMargin, gra.ClipBounds.Width, gyoKankaku)
                            text = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, _
                                                             TestResourceOffsetKeys.Other, 22)

                            gra_.DrawString(text, resFont, Brushes.Black, LeftMargin, TopMargin)

                            '横ライン
                            TopMargin += gyoKankaku
                            gra_.DrawLine(linePen, gra.VisibleClipBounds.Left, TopMargin, gra.VisibleClipBounds.Right, TopMargin)

                            TopMargin += (gyoKankaku * 0.5F)

                            'チェック結果
                            For Each item In _activeSystem.EqLengthCheckItems2

                                Dim textFormat As String
                                Dim textLimitMark As String
                                Dim textUnit As String
                                Dim textFormat1 As String = ""
                                Dim textFormat2 As String = ""
                                Dim tmpBrush2 As Brush
                                Dim obj = item.Value

                                '決定した小数点を表示する。
                                '2014/08/20 誤算防止用に数字を表示
                                Select Case obj.ItemType
                                    ' The upper and lower capacity ratio items and the maximum
                                    ' refrigerant item show two decimals; every other item shows
                                    ' one decimal for both the value and the limit.
                                    Case TubingLengthCheckItemKeys.内外容量比_上限,
                                         TubingLengthCheckItemKeys.内外容量比_下限,
                                         TubingLengthCheckItemKeys.最大冷媒量
                                        textFormat1 = "0.00"
                                        textFormat2 = "0.00"
                                    Case Else
                                        textFormat1 = "0.0"
                                        textFormat2 = textFormat1
                                End Select

                                ' In domestic mode, the limit concentration item gets an extra
                                ' heading row above its own name row.
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    Select Case obj.ItemType
                                        Case TubingLengthCheckItemKeys.限界濃度
                                            textFormat = "・限界濃度"

                                            r = New RectangleF(0, TopMargin, gra.ClipBounds.Width, gyoKankaku)
                                            gra_.DrawString(textFormat, defaultFont, System.Drawing.Brushes.Black, r, drawFormat)

                                            TopMargin += gyoKankaku

                                    End Select
                                End If

                                ' The item name comes from the item's text key. In domestic mode
                                ' it gets a bullet prefix, except for the two capacity ratio
                                ' items.
                                textFormat = _root.TextManager.GetText(obj.TextKey)
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    Select Case obj.ItemType
                                        Case TubingLengthCheckItemKeys.内外容量比_上限,
                                        TubingLengthCheckItemKeys.内外容量比_下限
                                            '処理なし

                                        Case Else
                                            textFormat = String.Concat("・", textFormat)
                                    End Select
                                End If

                                ' The resource keys are read as consecutive: TextKey is the name,
                                ' TextKey + 1 the limit mark and TextKey + 2 the unit. For TextKey
                                ' 1000, the mark is 1001 (used only when obj.Mark is empty) and
                                ' the unit is 1002.
                                If String.IsNullOrEmpty(obj.Mark) Then
                                    textLimitMark = _root.TextManager.GetText(CType(CInt(obj.TextKey) + 1, TextResourceKeys))
                                Else
                                    textLimitMark = obj.Mark
                                End If
                                textUnit = _root.TextManager.GetText(CType(CInt(obj.TextKey) + 2, TextResourceKeys))

                                ' The name row is clipped to the full clip width and trimmed
                                ' through drawFormat.
                                r = New RectangleF(0, TopMargin, gra.ClipBounds.Width, gyoKankaku)
                                gra_.DrawString(textFormat, defaultFont, System.Drawing.Brushes.Black, r, drawFormat)
                                TopMargin += gyoKankaku

                                '2行目にターゲット値を表示する
                                tmpBrush2 = System.Drawing.Brushes.Blue
                                ' Colour is chosen in order. IsError gives red. Otherwise a
                                ' positive MaxValue2 together with IsError2 gives magenta.
                                ' Otherwise the first branch longest-shortest item can still turn
                                ' magenta.
                                If obj.IsError Then
                                    tmpBrush2 = System.Drawing.Brushes.Red
                                ElseIf obj.MaxValue2 > 0.0 And obj.IsError2 Then
                                    tmpBrush2 = System.Drawing.Brushes.Magenta
                                ElseIf obj.ItemType = TubingLengthCheckItemKeys.第一分岐から最長最短 Then
                                    '2015/10/14　室外機の種類に関係なくセット値が45mと50mの時に最長最短が５０ｍを超える時にマジェンダ
                                    Dim decFirstBranchLongestShortest As Decimal = 50
                                    Dim decFirstBranchLongestShortest2 As Decimal = 40
                                    ' The decimal constants are converted to Double for the
                                    ' comparison. If the division's maximum is exactly 50 and the
                                    ' value is above 40, the item turns magenta: a value of 42.3
                                    ' with a maximum of 50 is magenta, while the same value with a
                                    ' maximum of 45 stays blue.
                                    If _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso Convert.ToDouble(decFirstBranchLongestShortest) = _activeSystem.OutdoorUnitDivision.MaxFirstBranchLongestShortest Then
                                        If obj.Value > Convert.ToDouble(decFirstBranchLongestShortest2) Then
                                            tmpBrush2 = System.Drawing.Brushes.Magenta
                                        End If
                                    End If
                                End If
                                ' Each item's second row holds the coloured value with its unit,
                                ' the black limit mark, and the blue limit value with its unit,
                                ' all on the same y. Both number formats go through ConvertFormat
                                ' first.
                                gra_.DrawString(obj.Value.ToString(ConvertFormat(textFormat1)) & textUnit, defaultFont, tmpBrush2, LeftMargin, TopMargin)
                                gra_.DrawString(textLimitMark, defaultFont, Brushes.Black, LeftMargin + tab, TopMargin)

                                gra_.DrawString(obj.MaxValue.ToString(ConvertFormat(textFormat2)) & textUnit, defaultFont, Brushes.Blue, LeftMargin + tab + 25, TopMargin)
                                TopMargin += gyoKankaku

                            Next item

                        End If

                        ' Half a row of space separates the check list from the closing header.
                        TopMargin += (gyoKankaku * 0.5F)

                        ' The closing header and its separator are skipped when the working area
                        ' is marked as low.
                        If _isLowWorkingAreaHeight = False Then
                            '******最大長&最大タップ数の表示********************************************************
                            If _activeSystem IsNot Nothing AndAlso
                                            _activeSystem.OperationMode = OperationModeKeys.リニューアル Then
                                ' Renewal mode uses a literal header text, and every other mode
                                ' reads resource offset 23.
                                text = "追加冷媒量チェック"
                            Else
                                text = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, _
                                                                 TestResourceOffsetKeys.Other, 23)
                            End If
                            gra_.DrawString(text, resFont, Brushes.Black, LeftMargin, TopMargin)

                            TopMargin += gyoKankaku

                            '横ライン
                            gra_.DrawLine(linePen, gra.VisibleClipBounds.Left, TopMargin, gra.VisibleClipBounds.Right, TopMargin)

                            ' When there are no check items, tubeListView2 is aligned with
                            ' tubeListView on the left and moved to just below the separator. For
                            ' TopMargin 120.4 and row height 17, the offset 17 \ 2 = 8 gives y
                            ' 128.
                            If _activeSystem IsNot Nothing AndAlso _activeSystem.EqLengthCheckItems2.Count = 0 Then
                                tubeListView2.Location = New Drawing.Point(tubeListView.Left, CInt(TopMargin + (CInt(gyoKankaku) \ 2)))
                            End If

                        End If

                        ' The final cursor position is stored in a class field so the panel height
                        ' is known outside this method.
                        _lastCurrentY2 = TopMargin

                    End Using
                End Using
            End Using
        End Using

    End Sub

#End Region

#Region "メニューイベント"

    ''' <summary>
    ''' オプションダイアログ表示
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub toolOptionMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOptionMenuItem.Click

        ' The background colour is saved before the dialog, with alpha forced to 255, so a change
        ' made in the dialog can be detected afterwards.
        Dim backColor As Drawing.Color = Drawing.Color.FromArgb(255, PpgGlobalModule.SpgDrawingConfig.CaptureModeUnitBackground)

        ' Nothing is refreshed unless the option dialog closes with OK.
        If _root.Dialogs.ShowOptionDialog() = DialogResult.OK Then
            If _sdoWrapper IsNot Nothing Then
                _sdoWrapper.RefreshEnvironmentColors()
            End If

            If _root.ActiveDocument IsNot Nothing Then
                ' Every system in the active document rebuilds its information layer in Normal
                ' mode, and the component tree is refreshed after the loop.
                For Each system As DocumentObjects.TubingSystem In _root.ActiveDocument.TubingSystems
                    system.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                Next
                RefreshComponentTreeView()
            End If

            ' The active page is redrawn only when the wrapper and its active page both exist.
            If _sdoWrapper IsNot Nothing AndAlso _sdoWrapper.ActivePage Is Nothing = False Then
                _sdoWrapper.ActivePage.Draw()
            End If
            ' Unit images are rebuilt only when the background colour differs from the saved
            ' value, because the rebuild reloads the image of every unit shape on every plan
            ' floor.
            If PpgGlobalModule.SpgDrawingConfig.CaptureModeUnitBackground <> backColor Then
                '32.ユニット背景色の反映が正しくできていない・・・12/6AM 画面再表示時に再描画するように
                RefreshUnitBackColor()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reloads the unit images of plan drawings. It clears the document's floor drawing DXF data
    ''' dictionary, then visits every system that shares the active system's owner collection. Image
    ''' shapes tagged with an outdoor or indoor unit reload their image from the DXF file named by
    ''' the unit master's CAD image name, on the shape's layer. The method returns without doing
    ''' anything when there is no active document or system.
    ''' </summary>
    Private Sub RefreshUnitBackColor()
        If Me._root.ActiveDocument Is Nothing OrElse Me._activeSystem Is Nothing Then
            Return
        End If
        Me._root.ActiveDocument.ScreenUnitShapeManager.FloorDrawingScreenUnitDxfDataDic.Clear()
        For Each system As DocumentObjects.TubingSystem In Me._activeSystem.OwnerCollection
            ' Only systems in plan drawing mode have floors to visit; all other drawing modes are
            ' skipped.
            If system.DrawingMode = DrawingModeKeys.平面図 Then
                For Each flr In system.FloorList.Values
                    For Each shp In flr.Page.Shapes
                        ' Only image shapes tagged with a unit are reloaded; any other tag type is
                        ' left unchanged.
                        If shp.ShapeType = SdoShapeTypes.イメージ AndAlso shp.Tag IsNot Nothing Then
                            Dim cadImageName As String = ""
                            If TypeOf (shp.Tag) Is OutdoorUnit Then
                                cadImageName = DirectCast(shp.Tag, OutdoorUnit).Master.CadImageName
                                DirectCast(shp, SdoImageShape).Image = DirectCast(shp.Tag, OutdoorUnit).GetImageFromDxfFile(cadImageName, shp.Layer)
                                shp.Refresh()
                            ElseIf TypeOf (shp.Tag) Is IndoorUnit Then
                                cadImageName = DirectCast(shp.Tag, IndoorUnit).Master.CadImageName
                                DirectCast(shp, SdoImageShape).Image = DirectCast(shp.Tag, IndoorUnit).GetImageFromDxfFile(cadImageName, shp.Layer)
                                shp.Refresh()
                            End If
                        End If
                    Next
                    ' Each floor page is drawn once, after all of its shapes have been refreshed.
                    flr.Page.Draw()
                Next
            End If
        Next
    End Sub


#End Region

    '▼2017/05/22_実使用能力表示機能
#Region "実使用能力の確認"

    ''' <summary>
    ''' 実使用能力の確認（メニュー）クリック時イベント
    ''' </summary>
    ''' <param name="sender">オブジェクト</param>
    ''' <param name="e">イベント引数</param>
    ''' <remarks>実使用能力の確認ダイアログを表示する</remarks>
    Private Sub toolActualCapacityMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolActualCapacityMenuItem.Click
        '表示対象の系統が選択されていない場合は処理を終える
        If Me._activeSystem Is Nothing OrElse Me._activeSystem.OutdoorUnits.Count = 0 Then
            ' This guard is the same one used by the table edit command: with no active system or
            ' no outdoor units, message 27419 is shown as a warning titled with the product name,
            ' and no dialog opens.
            MessageBox.Show(_root.TextManager.GetText(27419), System.Windows.Forms.Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        '実使用能力の確認ボタンクリック
        _root.Dialogs.ShowActualCapacityDialog()

    End Sub

    ''' <summary>
    ''' 実使用能力の確認（ボタン）クリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub toolActualCapacityToolButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolActualCapacityToolButton.Click
        '実使用能力の確認ボタン表示
        toolActualCapacityMenuItem.PerformClick()


    End Sub

#End Region


#Region "テーブル編集ダイアログ表示"

    'テーブル編集ダイアログの表示ボタン

    Private Sub toolTableEditMenuItem_Click(sender As Object, e As EventArgs) Handles toolTableEditMenuItem.Click

        '表示対象の系統が選択されていない場合は処理を終える
        If Me._activeSystem Is Nothing OrElse Me._activeSystem.OutdoorUnits.Count = 0 Then
            ' With no active system or no outdoor units, the table edit dialog is not opened.
            MessageBox.Show(_root.TextManager.GetText(27419), System.Windows.Forms.Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' After OK, every system re-sorts its indoor units so the lists reflect the edited table
        ' values.
        If _root.Dialogs.ShowTableEdit() = DialogResult.OK Then

            '7.「テーブル編集」後、画面右下の室内機リストの表記が一般ガス管サイズ→高圧ガス配管締め替え用ガス管サイズに更新されない
            For Each system As DocumentObjects.TubingSystem In _root.ActiveDocument.TubingSystems
                system.IndoorUnits.SortByOrder(Nothing)
            Next

            ' Both refresh flags are set before AfterEditProcedure runs, so that call rebuilds the
            ' error list and the results; the active page is drawn last.
            _sdoWrapper.SetRefreshFlg_ErrorList(True)
            _sdoWrapper.SetRefreshFlg_Result(True)
            _sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
            _sdoActivePage.Draw()

        End If

    End Sub

    ''' <summary>
    ''' テーブル編集ボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub toolTableEditToolButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolTableEditToolButton.Click
        ' テーブル編集ボタン操作を反映
        toolTableEditMenuItem.PerformClick()
    End Sub


#End Region

End Class
