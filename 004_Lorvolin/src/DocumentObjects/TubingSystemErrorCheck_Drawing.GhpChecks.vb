' Adds GHP-specific rule checks to the drawing-side tubing system error checker. Each check reads
' the current tubing system's outdoor division, indoor units and tube connections, and returns
' False when its rule is broken. On failure a check appends an entry to the tubing system's error
' list when addErrorList is True; the first two checks instead show a message box when it is
' False. The first two checks can also take a shape list, whose image shapes are resolved through
' their Tag to master unit records, so those units are counted alongside the system's existing
' units. Master record capacities are taken at 50 Hz or 60 Hz according to the document's cycle,
' while existing units report cooling capacity through GetCapacity.
Imports System.Windows.Forms
Imports Belnedex.CadDrawing
Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects
    Partial Public Class TubingSystemErrorCheck_Drawing
        Inherits TubingSystemErrorCheck

#Region "マルチ・フロア混在設置容量比チェック"

        ''' <summary>
        ''' 「マルチ・フロア混在設置容量比」のエラーチェックを行います.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function Check_GHP_FloorMultiMix(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As Belnedex.DrawingObjects.SdoShapeList = Nothing) As Boolean

            Dim flag As Boolean = True
            ' Holds the indoor-to-outdoor cooling capacity ratio in percent, compared later
            ' against the 100 and 120 limits.
            Dim capacitySum As Double = 0

            ' Without an outdoor division there is no group key to test, so the check passes.
            If _tubingSystem.OutdoorUnitDivision Is Nothing Then Return True


            ' Decides whether the ratio limit applies at all. The group key sets it first, then
            ' existing indoor units can clear it, and then the shapes in e can set or clear it
            ' again.
            Dim isCheck As Boolean = False

            ' Each application mode has its own list of group keys. Any other mode, or an unlisted
            ' key, leaves isCheck False at this point.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                'マルチ・フロア混在設置チェックが必要な形式のリスト
                Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1マルチフロア混合,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_エクセルプラス, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                        isCheck = True
                End Select
            ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_アウトドアAC_4章436PDF, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_アウトドアAC_EC_4章436PDF,
                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_コンテナAC_4章436PDF, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_ハイブリッド
                        isCheck = True
                End Select
            End If

            ' One indoor unit with HighFreshFlg on its master or division, or of category
            ' 直膨コイル付外気処理ユニット, is enough to exempt the whole system, so the loop stops at the first
            ' one.
            For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                If indoor.Master.HighFreshFlg OrElse indoor.MasterDivision.HighFreshFlg OrElse
                   indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット Then
                    isCheck = False
                    Exit For
                End If
            Next

            ' Shapes are scanned in order, and the first decisive shape ends the scan. An outdoor
            ' master in a listed group turns the check on, and a fresh-air-type indoor master
            ' turns it off. A shape can therefore re-enable a check that the indoor loop cleared,
            ' and when both kinds are present their order in e decides the result.
            If Not e Is Nothing Then
                ' Holds the master record resolved from the shape tag: the Item of a ShapeTagItem,
                ' or the Master of an IndoorUnit or OutdoorUnit.
                Dim u As Object = Nothing
                For Each sd As SdoShape In e
                    If sd.ShapeType = SdoShapeTypes.イメージ Then
                        If TypeOf (sd.Tag) Is ShapeTagItem Then
                            u = CType(sd.Tag, ShapeTagItem).Item
                        ElseIf TypeOf (sd.Tag) Is IndoorUnit Then
                            u = CType(sd.Tag, IndoorUnit).Master
                        ElseIf TypeOf (sd.Tag) Is OutdoorUnit Then
                            u = CType(sd.Tag, OutdoorUnit).Master
                        End If

                        If TypeOf (u) Is FixedOutdoorUnit Then

                            Dim fixedOutdoor As FixedOutdoorUnit = CType(u, FixedOutdoorUnit)

                            If fixedOutdoor Is Nothing Then Continue For
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                Select Case fixedOutdoor.Division.GroupKey
                                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1マルチフロア混合,
                                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ,
                                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_エクセルプラス, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル,
                                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム,
                                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ,
                                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                                        isCheck = True
                                        Exit For
                                End Select
                            ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                Select Case fixedOutdoor.Division.GroupKey
                                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_アウトドアAC_4章436PDF, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_アウトドアAC_EC_4章436PDF,
                                        PpgGlobalModule.OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_コンテナAC_4章436PDF, PpgGlobalModule.OutdoorUnitGroupKeys.GHP_ハイブリッド
                                        isCheck = True
                                        Exit For
                                End Select
                            End If
                        ElseIf TypeOf (u) Is FixedIndoorUnit Then
                            Dim fixedIndoor As FixedIndoorUnit = CType(u, FixedIndoorUnit)
                            If Not fixedIndoor Is Nothing Then
                                If fixedIndoor.HighFreshFlg OrElse fixedIndoor.Division.HighFreshFlg OrElse
                                   fixedIndoor.Division.CategoryKey = IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット Then
                                    isCheck = False
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            '容量比チェック不要
            If isCheck = False Then Return True

            ' Sorts indoor units into two groups. cnt_240large counts units of size 224 or 280 in
            ' the four listed categories, plus size 140 in 壁ビルトイン形; cnt_other counts everything
            ' else.
            Dim cnt_240large As Integer = 0
            Dim cnt_140space As Integer = 0
            Dim cnt_other As Integer = 0
            Dim isSpace As Boolean = False

            'エスパシオがあるとき:純国内大容量フラグ(140エスパシオ or 大容量)

            For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                ' Reset for each unit so one unit's classification does not carry over to the
                ' next.
                isSpace = False

                Select Case indoor.MasterDivision.CategoryKey
                    Case IndoorUnitCategoryKeys.天井埋込形,
                         IndoorUnitCategoryKeys.壁ビルトイン形,
                         IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形,
                         IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形
                        ' For example, 壁ビルトイン形 at size 140 counts as large, 天井埋込形 at size 140
                        ' counts as other, and 天井埋込形 at size 224 counts as large.
                        If indoor.Master.UnitSize = 140 AndAlso indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.壁ビルトイン形 Then
                            cnt_140space += 1
                            isSpace = True
                        ElseIf indoor.Master.UnitSize = 224 OrElse
                               indoor.Master.UnitSize = 280 Then
                            isSpace = True
                        End If
                End Select

                If isSpace Then
                    cnt_240large += 1
                Else
                    cnt_other += 1
                End If
            Next

            ' When shapes are given, the ratio is computed here rather than read from the tubing
            ' system. Shape masters are summed at the document's cycle frequency, and the existing
            ' units' GetCapacity values are added on each side.
            If Not e Is Nothing Then
                Dim cap As Double = 0
                Dim capOut As Double = 0
                Dim u As Object = Nothing

                For Each sd As SdoShape In e
                    If sd.ShapeType = SdoShapeTypes.イメージ Then
                        If TypeOf (sd.Tag) Is ShapeTagItem Then
                            u = CType(sd.Tag, ShapeTagItem).Item
                        ElseIf TypeOf (sd.Tag) Is IndoorUnit Then
                            u = CType(sd.Tag, IndoorUnit).Master
                        ElseIf TypeOf (sd.Tag) Is OutdoorUnit Then
                            u = CType(sd.Tag, OutdoorUnit).Master
                        End If
                        If TypeOf (u) Is FixedOutdoorUnit Then
                            'OutDoorunit
                            Dim fixedOutdoor As FixedOutdoorUnit = CType(u, FixedOutdoorUnit)
                            Dim coolingCapacity As Double = Convert.ToDouble(If(Me._tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, fixedOutdoor.Cool50Hz, fixedOutdoor.Cool60Hz))
                            capOut += coolingCapacity
                        ElseIf TypeOf (u) Is FixedIndoorUnit Then
                            'Indoorunit
                            Dim fixedIndoor As FixedIndoorUnit = CType(u, FixedIndoorUnit)
                            Dim coolingCapacity As Double = Convert.ToDouble(If(Me._tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, fixedIndoor.Cool50Hz, fixedIndoor.Cool60Hz))
                            cap += coolingCapacity
                            ' Shape indoor units get the same large/other classification, so they
                            ' also count toward the mix test below.
                            isSpace = False

                            Select Case fixedIndoor.Division.CategoryKey
                                Case IndoorUnitCategoryKeys.天井埋込形,
                                     IndoorUnitCategoryKeys.壁ビルトイン形,
                                     IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形,
                                     IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形
                                    If fixedIndoor.UnitSize = 140 AndAlso fixedIndoor.Division.CategoryKey = IndoorUnitCategoryKeys.壁ビルトイン形 Then
                                        cnt_140space += 1
                                        isSpace = True
                                    ElseIf fixedIndoor.UnitSize = 224 OrElse
                                           fixedIndoor.UnitSize = 280 Then
                                        isSpace = True
                                    End If
                            End Select

                            If isSpace Then
                                cnt_240large += 1
                            Else
                                cnt_other += 1
                            End If
                        End If
                    End If
                Next

                For Each outdoor As OutdoorUnit In _tubingSystem.OutdoorUnits
                    capOut += Convert.ToDouble(outdoor.GetCapacity(CoolHeatKeys.冷房))
                Next
                For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                    cap += Convert.ToDouble(indoor.GetCapacity(CoolHeatKeys.冷房))
                Next
                ' The guard prevents division by zero, which yields a 0% ratio. The quotient is
                ' rounded to four decimals before scaling; for example, cap 150 and capOut 140
                ' give 1.0714, so the ratio is 107.14.
                If capOut > 0 Then
                    capacitySum = System.Math.Round(cap / capOut, 4) * 100
                Else
                    capacitySum = 0
                End If
            Else
                ' Without shapes, the value comes from the tubing system's default indexer for
                ' cooling and is tested against the same percentage limits.
                capacitySum = _tubingSystem(CoolHeatKeys.冷房)
            End If

            ' Large and other units mixed fail above 100%; large units only fail above 120%; with
            ' no large unit the check passes at any ratio. For example, at 107.14% one large unit
            ' plus two others fails, while large units alone pass.
            If cnt_240large > 0 And cnt_other > 0 Then
                If capacitySum > 100 Then
                    Dim message As String = ""
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            message = "マルチ・フロア混在設置で、室内外機容量比が100%を超えるため設置できません。"
                        Case Root.ApplicationModeKeys.海外版
                            message = "For the multiple large capacity of indoor unit mixed installation, the capacity ratio of indoor and outdoor units exceeds 100%."
                    End Select

                    ' With addErrorList the failure is recorded for later listing; otherwise a
                    ' modal message is shown immediately.
                    If addErrorList Then
                        _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_マルチフロア混在設置_容量比100超, message, ErrorLevelKeys.Exclamation, Nothing)
                    Else
                        MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If

                    flag = False
                End If
            ElseIf cnt_240large > 0 AndAlso capacitySum > 120 Then
                Dim message As String = ""
                Select Case _root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        message = "マルチ・フロア混在設置で、室内外機容量比が120%を超えるため設置できません。"
                    Case Root.ApplicationModeKeys.海外版
                        message = "For the multiple large capacity of indoor unit mixed installation, the capacity ratio of indoor and outdoor units exceeds 120%."
                End Select

                If addErrorList Then
                    _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_マルチフロア混在設置_容量比120超, message, ErrorLevelKeys.Exclamation, Nothing)
                Else
                    MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                flag = False
            End If

            Return flag
        End Function

#End Region

#Region "直膨コイルエラーチェック"
        ''' <summary>
        ''' GHP直膨コイルエラーチェックを行います。
        ''' </summary>
        ''' <param name="addErrorList"></param>
        ''' <returns></returns>
        Public Overrides Function Check_GHP_DirectExpansionCoil(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As Belnedex.DrawingObjects.SdoShapeList = Nothing) As Boolean
            ' Set only when an examined indoor unit is of category 直膨コイル付外気処理ユニット; the 130% limit
            ' applies only in that case.
            Dim isCheck As Boolean = False
            Dim outdoorCapacitySum As Double = 0
            Dim indoorCapacitySum As Double = 0
            Dim bln As Boolean = True

            ' When e is given, only indoor units whose Shape is in e count, both for coil
            ' detection and for the indoor sum. Without e, every indoor unit counts.
            For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                '置換の場合エラーチェックをしない
                If Not e Is Nothing AndAlso Not e.Contains(indoor.Shape) Then Continue For
                ''直膨を含むか
                If indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット Then

                    isCheck = True
                End If
                ''屋内機計算　Calculation
                indoorCapacitySum += indoor.GetCapacity(CoolHeatKeys.冷房)
            Next

            ' Shape masters add only to the capacity sums. Only existing IndoorUnit objects in the
            ' loop above can set isCheck.
            If Not e Is Nothing Then
                Dim u As Object = Nothing
                For Each sd As SdoShape In e
                    If sd.ShapeType = SdoShapeTypes.イメージ Then
                        If TypeOf (sd.Tag) Is ShapeTagItem Then
                            u = CType(sd.Tag, ShapeTagItem).Item
                        ElseIf TypeOf (sd.Tag) Is IndoorUnit Then
                            u = CType(sd.Tag, IndoorUnit).Master
                        ElseIf TypeOf (sd.Tag) Is OutdoorUnit Then
                            u = CType(sd.Tag, OutdoorUnit).Master
                        End If
                        If TypeOf (u) Is FixedOutdoorUnit Then
                            ''OutDoorunit
                            Dim fixedOutdoor As FixedOutdoorUnit = CType(u, FixedOutdoorUnit)
                            Dim coolingCapacity As Double = Convert.ToDouble(If(Me._tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, fixedOutdoor.Cool50Hz, fixedOutdoor.Cool60Hz))
                            outdoorCapacitySum += coolingCapacity

                        ElseIf TypeOf (u) Is FixedIndoorUnit Then
                            ''Indoorunit
                            Dim fixedIndoor As FixedIndoorUnit = CType(u, FixedIndoorUnit)
                            Dim coolingCapacity As Double = Convert.ToDouble(If(Me._tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, fixedIndoor.Cool50Hz, fixedIndoor.Cool60Hz))
                            indoorCapacitySum += coolingCapacity

                        End If
                    End If
                Next

            End If

            ' For example, 70 of indoor capacity against 50 of outdoor capacity gives 140%, which
            ' exceeds 130 and fails. A zero outdoor capacity skips the comparison.
            If isCheck Then
                '直膨コイル含む場合の外機の容量
                If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                    ' When a set outdoor unit exists, its capacity replaces any outdoor sum built
                    ' from the shapes.
                    outdoorCapacitySum = Convert.ToDouble(If(Me._tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz))
                End If
                ' Falls back to the system's outdoor units when neither the set unit nor the
                ' shapes supplied any outdoor capacity.
                If outdoorCapacitySum = 0 Then
                    For Each outdoor As OutdoorUnit In _tubingSystem.OutdoorUnits
                        outdoorCapacitySum += outdoor.GetCapacity(CoolHeatKeys.冷房)
                    Next
                End If
                '直膨コイルの容量比130％を超える
                If outdoorCapacitySum > 0 AndAlso indoorCapacitySum / outdoorCapacitySum * 100 > 130 Then
                    If addErrorList Then
                        ' The same text resource is used in every application mode.
                        _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_直膨コイル_容量比130超, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 47), ErrorLevelKeys.Exclamation, Nothing)
                    Else
                        System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 47), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    bln = False
                End If
            End If
            Return bln
        End Function
#End Region
        ''' <summary>
        ''' Ｒ２・Ｒ３制限のエラーチェックを行います.
        ''' </summary>
        ''' <param name="addErrorList">True:エラーチェック時にエラーリストへ追加する.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As Belnedex.DrawingObjects.SdoShapeCollection = Nothing) As Boolean

            Dim flag As Boolean = True

            If _tubingSystem.OutdoorUnitDivision Is Nothing Then Return True


            ' rapValveCheck goes False when a subject unit's first tube lacks the valve.
            ' indexCheck goes False when a subject unit does not have exactly one Tube input, and
            ' this suppresses the error.
            Dim rapValveCheck As Boolean = True
            Dim f As Boolean = False
            Dim indexCheck As Boolean = True

            '非東西チェック
            Select Case _tubingSystem.OutdoorUnitDivisionID
                ' The listed division IDs always go on to the check. Any other division goes on
                ' only when GetTseriesMultitType reports System2 or System3.
                Case 10002, 10003, 10011, 10012

                Case Else
                    If _tubingSystem.GetTseriesMultitType <> PpgGlobalModule.TseriesGHPType.System2 _
                    AndAlso _tubingSystem.GetTseriesMultitType <> PpgGlobalModule.TseriesGHPType.System3 Then
                        Return True
                    End If
            End Select

            'System2 System3:"要ガス管弁キット"

            For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                ' f marks an indoor unit as subject to the valve rule.
                f = False
                Select Case indoor.MasterDivision.CategoryKey
                    Case IndoorUnitCategoryKeys.天井埋込形,
                         IndoorUnitCategoryKeys.床置形ダクト形_マルチ
                        ' Ceiling and duct categories are subject only at sizes 224 and 280; the
                        ' three categories below are subject at any size.
                        If indoor.Master.UnitSize = 224 Or indoor.Master.UnitSize = 280 Then f = True
                    Case IndoorUnitCategoryKeys.壁ビルトイン形,
                         IndoorUnitCategoryKeys.換気moぐっぴー,
                         IndoorUnitCategoryKeys.壁掛形_エスパシオ
                        f = True
                End Select

                If f Then
                    'チェック対象の室内機
                    If indoor.InItems.Count = 1 AndAlso
                       TypeOf (indoor.InItems(0)) Is Tube Then

                        Dim firstTube As Tube = CType(indoor.InItems(0), Tube)
                        '室内機に繋がった最初の管
                        If firstTube.InItems.Count = 1 Then

                            ' A tube fed directly by an outdoor unit is exempt. A tube with zero
                            ' or several inputs is not examined either.
                            If TypeOf (firstTube.InItems(0)) Is OutdoorUnit Then

                            Else
                                If firstTube.RAPValveConnected = False Then
                                    rapValveCheck = False
                                End If
                            End If

                        End If
                    Else
                        indexCheck = False
                    End If

                    ' Stops at the first problem, so later units are not examined.
                    If indexCheck = False Or rapValveCheck = False Then Exit For
                End If
            Next

            ' An error needs every examined subject unit to have a single tube input and at least
            ' one first tube without the valve.
            If indexCheck AndAlso rapValveCheck = False Then
                ' With addErrorList False, no message is shown and only the False result reports
                ' the failure.
                If addErrorList Then
                    Dim message = ""
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            message = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 54)
                        Case Root.ApplicationModeKeys.海外版
                            message = "For the type of ducted (224/280), gas tube valve kit is required."
                    End Select
                    _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_SYSTEM2_SYSTEM3_要ガス管弁キット, message, ErrorLevelKeys.Exclamation, Nothing)
                End If
                flag = False
            End If

            Return flag
        End Function
        ''' <summary>
        ''' SYSTEM3天吊カセットタイプの合計が一定範囲内である必要がある
        ''' </summary>
        ''' <returns>required:正常|not required:異常</returns>
        ''' <remarks></remarks>
        Public Overrides Function Check_GHP_SYSTEM3_IndoorUnitCapacityTotal(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As Belnedex.DrawingObjects.SdoShapeCollection = Nothing) As Boolean


            Dim flag As Boolean = True

            If _tubingSystem.OutdoorUnitDivision Is Nothing Then Return True


            ' Sums the cooling capacity of indoor units whose first tube has RAPValveConnected
            ' False.
            Dim coolCapacity As Double = 0

            'ガス管弁キットを持たないパソコンが繋がっているか
            Dim isError As Boolean = False

            ' Three-way divisions are never limited by this check.
            If _tubingSystem.OutdoorUnitDivision.Is3way Then
                'スリーウェイの場合制限なし
                Return True
            End If

            '非東西チェック
            Select Case _tubingSystem.OutdoorUnitDivisionID
                ' Here isError means the capacity rule applies. For the first two IDs it applies
                ' only when a clean PAC unit is present, and for the next two it always applies.
                ' Other IDs decide by Tseries type, and any type other than System1 or System3
                ' passes.
                Case 10001, 10010
                    'System1:"吸込一体形ＰＡＣ・床下吸込ＰＡＣ"

                    For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                        If indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形 _
                            OrElse indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形 Then
                            isError = True
                            Exit For
                        End If
                    Next

                Case 10003, 10012
                    'System3
                    isError = True
                Case Else
                    Select Case _tubingSystem.GetTseriesMultitType
                        Case PpgGlobalModule.TseriesGHPType.System1
                            'System1:"吸込一体形ＰＡＣ・床下吸込ＰＡＣ"

                            For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                                If indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形 _
                                    OrElse indoor.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形 Then
                                    isError = True
                                    Exit For
                                End If
                            Next
                        Case PpgGlobalModule.TseriesGHPType.System3
                            isError = True
                        Case Else
                            Return True
                    End Select
            End Select


            ' Every indoor unit must have exactly one Tube input. The first unit that does not
            ' clears isError and ends the loop, so the check passes.
            For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits
                'チェック対象の室内機
                If indoor.InItems.Count = 1 AndAlso
                   TypeOf (indoor.InItems(0)) Is Tube Then

                    Dim firstTube As Tube = CType(indoor.InItems(0), Tube)

                    If firstTube.RAPValveConnected = False Then
                        coolCapacity += indoor.GetCapacity(CoolHeatKeys.冷房)
                    End If
                Else
                    isError = False
                    Exit For
                End If
            Next

            'ガス管弁キットを持たないパソコンと繋がっている場合
            If isError AndAlso coolCapacity > 0 Then
                ' Limits are evaluated only when the outdoor count is between 1 and
                ' MaxOutdoorUnits. A MaxOutdoorUnits other than 1 or 2 sets no limit.
                Dim outCount As Integer = _tubingSystem.OutdoorUnits.Count
                Dim compareValue As Double = 0
                If outCount > 0 AndAlso outCount <= _tubingSystem.MaxOutdoorUnits Then
                    Select Case _tubingSystem.MaxOutdoorUnits
                        Case 1
                            ' Uses the capacity of the single outdoor unit as the reference.
                            compareValue = _tubingSystem.OutdoorUnits.ItemAt(0).GetCapacity(CoolHeatKeys.冷房)
                            'SX50 -  80 のとき
                            If compareValue >= 22.4 AndAlso compareValue <= 35.5 Then
                                ' For example, an outdoor capacity of 28.0 gives a threshold of
                                ' 14.0, so a valve-less total of 12 fails and 14 passes.
                                If coolCapacity < compareValue * 0.5 Then
                                    ' With addErrorList False, nothing is recorded or shown; only
                                    ' the returned False reports the failure.
                                    If addErrorList Then
                                        Dim message = ""
                                        Select Case _root.ApplicationMode
                                            Case Root.ApplicationModeKeys.国内
                                                message = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 55)
                                            Case Root.ApplicationModeKeys.海外版
                                                message = "Total capacity of the indoor unit without gas tube valve kit is less than 50% of the outdoor unit capacity."
                                        End Select
                                        _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_SYSTEM3_接続制限, message, ErrorLevelKeys.Exclamation, Nothing)
                                    End If
                                    flag = False
                                End If
                            ElseIf compareValue >= 45 AndAlso
                                   compareValue <= 85 AndAlso
                                   coolCapacity < 16 Then
                                ' Reached when the outdoor capacity is 45 through 85 and the
                                ' valve-less total is below a fixed 16. For example, 56 outdoor
                                ' with 12 valve-less fails. Outdoor capacities outside both ranges
                                ' always pass.
                                If addErrorList Then
                                    Dim message = ""
                                    Select Case _root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            message = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 56)
                                        Case Root.ApplicationModeKeys.海外版
                                            message = "Total capacity of the indoor unit without gas tube valve kit is less than 16kW."
                                    End Select
                                    _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_SYSTEM3_接続制限, message, ErrorLevelKeys.Exclamation, Nothing)
                                End If
                                flag = False
                            End If
                        Case 2
                            ' compareValue starts at 0 and ends as the largest outdoor capacity.
                            ' For example, units of 45 and 56 give 56, so the threshold is 28.
                            For Each outdoor As OutdoorUnit In _tubingSystem.OutdoorUnits
                                If outdoor.GetCapacity(CoolHeatKeys.冷房) > compareValue Then
                                    compareValue = outdoor.GetCapacity(CoolHeatKeys.冷房)
                                End If
                            Next
                            If coolCapacity < compareValue * 0.5 Then
                                If addErrorList Then
                                    Dim message = ""
                                    Select Case _root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            message = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 57)
                                        Case Root.ApplicationModeKeys.海外版
                                            message = "Total capacity of the indoor unit without gas tube valve kit is less than 50% of large outdoor unit capacity."
                                    End Select
                                    _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_SYSTEM3_接続制限, message, ErrorLevelKeys.Exclamation, Nothing)
                                End If
                                flag = False
                            End If
                    End Select
                End If
            End If

            ' Stays True unless one of the limits above was exceeded.
            Return flag
        End Function
    End Class
End Namespace
