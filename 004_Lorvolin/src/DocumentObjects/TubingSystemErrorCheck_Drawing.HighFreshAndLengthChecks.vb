' Checks a tubing system on the drawing for capacity ratios and pipe lengths, overriding the base
' TubingSystemErrorCheck. Check_HighFresh adds up the cooling capacity of the system's installed
' indoor units and of any units being placed, which are passed in as shapes. It then compares the
' HighFresh indoor capacity with the normal indoor capacity and with the outdoor capacity.
' Depending on addErrorList and _root.ApplicationMode, it either adds entries to
' _tubingSystem.ErrorLists or asks the user in a Yes/No box. The two length checks read the
' outdoor division group key, the main tube, the connections and LengthCheckItems through
' _tubingSystem, and return True when a limit is exceeded.
Imports Lorvolin.DocumentObjects.TubingSystemErrorCheck
Imports Lorvolin.FixedDataObjects
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing
Imports Lorvolin.Utilitys
Imports PpgGlobalModule

Namespace DocumentObjects
Partial Public Class TubingSystemErrorCheck_Drawing
    Inherits TubingSystemErrorCheck

#Region " Overloadメソッド "

    ''' <summary>
    ''' e holds shapes that are being placed: an indoor unit whose shape is in e is left out of the
    ''' first pass, and the masters behind the image shapes in e are counted in the second pass
    ''' instead. Returns True to go ahead and False when an error was recorded or the user answered
    ''' No; some dialog branches return the answer at once and skip the checks after them.
    ''' </summary>
    Public Overrides Function Check_HighFresh(Optional ByVal addErrorList As Boolean = False _
        , Optional ByVal e As Belnedex.DrawingObjects.SdoShapeList = Nothing) As Boolean

        Dim hasHighFreshUnit As Boolean = False '運転中のハイフレッシュ室内機が存在するか
        Dim hasNormalUnit As Boolean = False    '運転中の通常室内機が存在するか

        Dim indoorTotal As Double = 0   '運転中のMaster設定済み室内機冷房容量
        Dim indoorHighFreshCapa As Double = 0 '運転中のMaster設定済みハイフレッシュ室内機冷房容量
        Dim indoorNomalCapa As Double = 0 '運転中のMaster設定済み通常室内機冷房容量
        Dim outdoorTotal As Double = 0 '運転中の室外機冷房容量合計
        ' Smallest cycle-dependent cooling capacity among outdoor masters found in e; 0 means none
        ' has been seen yet.
        Dim minUnconfirmedOutdoorCapa As Double = 0 '未設定室外機の最小冷房能力

        ' Starts True, so the method returns True when no HighFresh unit is counted or no limit is
        ' broken.
        Dim cancelDefault As Boolean = True 'キャンセルデフォルトフラグ

        ' Set only for HighFresh masters that come from e; the 40% rule uses it to choose between
        ' asking the user and returning True.
        Dim confirmedHighFresh As Boolean = False 'ハイフレッシュ室内機が確定で配管されている

        ' First pass over installed indoor units: each unit with a Master adds
        ' GetCapacity(CoolHeatKeys.冷房) to indoorTotal and to the HighFresh total or the normal
        ' total. A unit is HighFresh when the flag is set on either Master or MasterDivision.
        ' Units without a Master are not counted.
        For Each pi As IndoorUnit In _tubingSystem.IndoorUnits

            If e IsNot Nothing AndAlso e.Contains(pi.Shape) Then
                '運転中の室内機でない場合は次のループへ
                Continue For
            End If

            'Masterが設定されている場合
            If pi.Master IsNot Nothing Then

                'HighFresh
                If pi.Master.HighFreshFlg OrElse pi.MasterDivision.HighFreshFlg Then
                    hasHighFreshUnit = True
                    indoorHighFreshCapa += CDbl(pi.GetCapacity(CoolHeatKeys.冷房)) '冷房能力を加算

                Else
                    hasNormalUnit = True
                    indoorNomalCapa += CDbl(pi.GetCapacity(CoolHeatKeys.冷房)) '冷房能力を加算

                End If

                'Master設定済みの室内機冷房能力合計
                indoorTotal += CDbl(pi.GetCapacity(CoolHeatKeys.冷房))

            End If

        Next

        '未設定の室内機を追加する
        If e IsNot Nothing Then

            ' Holds the master taken from the current shape's Tag: ShapeTagItem.Item,
            ' IndoorUnit.Master or OutdoorUnit.Master.
            Dim masterFixed As Object = Nothing

            For Each sdoShape As SdoShape In e

                If sdoShape.ShapeType = SdoShapeTypes.イメージ Then

                    'TagがShapeTagItemの場合
                    If TypeOf sdoShape.Tag Is ShapeTagItem Then
                        masterFixed = DirectCast(DirectCast(sdoShape.Tag, ShapeTagItem).Item, Object)

                    ElseIf TypeOf sdoShape.Tag Is IndoorUnit Then '設置情報を含むTag
                        masterFixed = DirectCast(sdoShape.Tag, IndoorUnit).Master

                        'power会社変更 対応
                    ElseIf TypeOf sdoShape.Tag Is OutdoorUnit Then
                        masterFixed = DirectCast(sdoShape.Tag, OutdoorUnit).Master

                    End If

                    ' An outdoor master in e takes Cool50Hz when the document Cycle is Hz50 and
                    ' Cool60Hz otherwise, and adds it to outdoorTotal.
                    If TypeOf masterFixed Is FixedOutdoorUnit Then

                        'Power会社変更（室外機能力に運転電気条件を反映）
                        Dim unconfirmedCapa As Double
                        If _tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50 Then
                            unconfirmedCapa = CDbl(DirectCast(masterFixed, FixedOutdoorUnit).Cool50Hz)
                        Else
                            unconfirmedCapa = CDbl(DirectCast(masterFixed, FixedOutdoorUnit).Cool60Hz)
                        End If

                        outdoorTotal += unconfirmedCapa

                        '一番小さい室外機の能力をセット
                        If minUnconfirmedOutdoorCapa = 0 Or unconfirmedCapa < minUnconfirmedOutdoorCapa Then
                            minUnconfirmedOutdoorCapa = unconfirmedCapa
                        End If

                    ElseIf TypeOf masterFixed Is FixedIndoorUnit Then

                        ' An indoor master in e uses the same 50/60 Hz choice and goes into
                        ' indoorTotal plus either the HighFresh total or the normal total.
                        Dim unconfirmedCapa As Double

                        If _tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50 Then
                            unconfirmedCapa = CDbl(DirectCast(masterFixed, FixedIndoorUnit).Cool50Hz)
                        Else
                            unconfirmedCapa = CDbl(DirectCast(masterFixed, FixedIndoorUnit).Cool60Hz)
                        End If

                        indoorTotal += unconfirmedCapa

                        If DirectCast(masterFixed, FixedIndoorUnit).HighFreshFlg OrElse DirectCast(masterFixed, FixedIndoorUnit).Division.HighFreshFlg Then
                            hasHighFreshUnit = True
                            confirmedHighFresh = True '配管方法の確認用

                            '確定で設置されているハイフレッシュ室内機の冷房合計
                            indoorHighFreshCapa += unconfirmedCapa

                        Else
                            hasNormalUnit = True
                            indoorNomalCapa += unconfirmedCapa

                        End If

                    End If

                End If

            Next

        End If

        ' Everything below runs only when at least one HighFresh unit was counted. If
        ' SetOutdoorUnit exists, its cycle-dependent capacity replaces any outdoor sum collected
        ' from e.
        If hasHighFreshUnit Then

            '現在の設定を確認
            If _tubingSystem.SetOutdoorUnit IsNot Nothing Then

                'Power会社変更
                outdoorTotal = CDbl(If(_tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, _tubingSystem.SetOutdoorUnit.Cool50Hz, _tubingSystem.SetOutdoorUnit.Cool60Hz))

            End If

            '室外機能力が0の場合
            If outdoorTotal = 0.0 Then
                '最初に設定されている室外機能力を取得する
                For Each pi As OutdoorUnit In _tubingSystem.OutdoorUnits
                    ' Used only when nothing was summed so far: the installed outdoor units' 冷房
                    ' capacities are totalled instead.
                    outdoorTotal += CDbl(pi.GetCapacity(CoolHeatKeys.冷房))
                Next
            End If

            ' Total indoor capacity as a percentage of outdoor capacity, checked only when a
            ' normal unit exists. For example, indoorTotal 56 and outdoorTotal 50 give 112, which
            ' is over 100. When addErrorList is False and the mode is not 海外版, this case shows
            ' nothing.
            If outdoorTotal > 0.0 Then
                '室外機合計に対する比
                Dim rate As Double = indoorTotal / outdoorTotal * 100

                '対象 ハイフレッシュ室内機含み室内機能力 / 室外機能力
                If hasNormalUnit Then
                    '通常室内機が配置されていないといけない
                    If rate > 100 Then

                        ' Records the error and marks the result False, but the checks below still
                        ' run.
                        If addErrorList Then
                            _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_ハイフレッシュ_容量比100超 _
                                                         , _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 65) _
                                                         , ErrorLevelKeys.Exclamation _
                                                         , Nothing)
                            cancelDefault = False

                        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

                            ' In 海外版 mode the message is joined with a question line, and the
                            ' Yes/No answer is returned at once, skipping the group checks below.
                            Dim answer As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 65) _
                                                      & ControlChars.CrLf _
                                                      & _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 66)

                            Dim ret As System.Windows.Forms.DialogResult = MessageBox.Show(answer, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)

                            If ret = Windows.Forms.DialogResult.Yes Then
                                Return True
                            Else
                                Return False
                            End If

                        End If

                    End If
                End If

            End If

            '■HighPowerエクセル Ver2のみチェック（能力は条件によって変化するため）
            Dim isHighPowerExcell As Boolean = False

            ' Chooses which outdoor group keys use the 40%-of-indoor rule; the list differs by
            ' ApplicationMode, and every other group falls to the 30%-of-outdoor rule.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                Select Case _tubingSystem.GroupKey

                    Case OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ, _
                         OutdoorUnitGroupKeys.GHP_T2マルチ, _
                         OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, _
                         OutdoorUnitGroupKeys.GHP_U1マルチ, _
                         OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, _
                         OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, _
                         OutdoorUnitGroupKeys.GHP_A1マルチ, _
                         OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, _
                         OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル _
                        , OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル, OutdoorUnitGroupKeys.GHP_M1, OutdoorUnitGroupKeys.GHP_M1_Wマルチ _
                        , OutdoorUnitGroupKeys.GHP_S1_エクセルプラス, OutdoorUnitGroupKeys.GHP_T1マルチ, OutdoorUnitGroupKeys.GHP_S3_エクセルプラス

                        isHighPowerExcell = True

                End Select

                '海外
            ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

                Select Case _tubingSystem.GroupKey

                    Case OutdoorUnitGroupKeys.GHP_M1, OutdoorUnitGroupKeys.GHP_M1_Wマルチ, _
                         OutdoorUnitGroupKeys.GHP_M1_GE, OutdoorUnitGroupKeys.GHP_M1_Wマルチ_GE, _
                         OutdoorUnitGroupKeys.GHP_ハイブリッド

                        isHighPowerExcell = True

                End Select

            End If

            ' HighFresh share of all counted indoor capacity. For example, HighFresh 28 and normal
            ' 40 give 28 / 68 * 100 ≈ 41.2, which is over 40.
            If isHighPowerExcell Then
                '通常室内機がある
                If hasNormalUnit AndAlso indoorNomalCapa > 0 Then

                    'ハイパワーエクセルVer2 室外機1台の場合上記参照
                    'ハイフレッシュ室内機合計能力は通常室内機合計能力の40%を超えてはいけない
                    Dim borderRate As Double = indoorHighFreshCapa / (indoorHighFreshCapa + indoorNomalCapa) * 100
                    If borderRate > 40 Then

                        If addErrorList Then

                            _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_ハイフレッシュ_容量比全室内機40超 _
                                                         , "ハイフレッシュ室内機の能力が全室内機の能力の40%を超えています。" _
                                                         , ErrorLevelKeys.Exclamation _
                                                         , Nothing)
                            cancelDefault = False

                        Else

                            '系統内の配管方法を確認
                            If confirmedHighFresh Then
                                ' Asks only when a HighFresh master came from e, and returns the
                                ' answer directly.
                                Dim answer As String = "系統内のハイフレッシュ室内機の能力が全室内機の能力の40%を超えています。" _
                                         & ControlChars.CrLf _
                                         & "設置しますか?"

                                Dim ret As System.Windows.Forms.DialogResult = MessageBox.Show(answer, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)

                                If ret = Windows.Forms.DialogResult.Yes Then
                                    Return True
                                Else
                                    Return False
                                End If

                            Else
                                ' With no HighFresh unit from e, the method returns True here and
                                ' skips the outdoor-total check below.
                                Return True
                            End If

                        End If

                    End If

                End If

                '20090916汎用性を持たせるために追加
                'ハイフレッシュ室内機の能力合計が室外機の能力を超えてはいけない
                If outdoorTotal > 0 AndAlso indoorHighFreshCapa > outdoorTotal Then
                    ' Reached when the HighFresh total alone exceeds the outdoor total, e.g. 55
                    ' against 50. With addErrorList an error is recorded. In 海外版 mode the result
                    ' becomes False even when no error is added.
                    If addErrorList Then

                        _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_ハイフレッシュ_容量比室外機合計超 _
                                                    , _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 46) _
                                                    , ErrorLevelKeys.Exclamation _
                                                    , Nothing)

                        cancelDefault = False

                    End If
                    If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

                        cancelDefault = False

                    End If

                End If

                '室外機設置ずみ（ハイパワーエクセルVer1,2以外のGHP)
            Else

                ' For other groups, HighFresh capacity is measured against outdoorTotal. For
                ' example, HighFresh 16 and outdoor 50 give 32, which is over 30.
                If hasNormalUnit AndAlso indoorNomalCapa > 0 Then

                    'Ver1 室外機1台でも2台でもハイフレッシュ能力合計が通常室内機能力合計の30%を超えるとエラー
                    Dim rate As Decimal = 30

                    ' If outdoorTotal is 0, Double division yields infinity or NaN without
                    ' throwing, and the outdoorTotal > 0 test below discards that result.
                    Dim borderRate As Double = indoorHighFreshCapa / outdoorTotal * 100

                    If outdoorTotal > 0 AndAlso borderRate > CDbl(rate) Then

                        ' The limit is passed as the format argument, so the text shows the same
                        ' value used in the comparison.
                        Dim errorMsg As String = _root.TextManager.GetFormattedText(7244, New String() {rate.ToString})


                        If addErrorList Then

                            _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_ハイフレッシュ_容量比全室内機40超 _
                                                        , errorMsg _
                                                        , ErrorLevelKeys.Exclamation _
                                                        , Nothing)

                            cancelDefault = False

                        Else

                            Dim answer As String = errorMsg _
                                                    & vbCrLf _
                                                    & _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 66)

                            ' Unlike the 40% dialog, this answer only sets cancelDefault, and
                            ' control falls through to the final return.
                            If MessageBox.Show(answer, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                                cancelDefault = True
                            Else
                                cancelDefault = False
                            End If

                        End If

                    End If
                End If

            End If

        End If

        Return cancelDefault

    End Function


    ''' <summary>
    ''' 主管50m超のチェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CheckLength_Main50mOver() As Boolean

        ' Stays False unless the outdoor division and main tube exist, the group is one listed
        ' below, and a length passes 50.
        Dim flg As Boolean = False
        Dim lengthCheckValue As Double = 0

        '室外機分岐がとれていれば
        '20100708 GHP修正仕様

        'power会社変更
        If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.MainTube IsNot Nothing Then

            Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way _
                    , OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way _
                    , OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, OutdoorUnitGroupKeys.PAC_mini_8_10HP, OutdoorUnitGroupKeys.PAC_3WAY_MF3, OutdoorUnitGroupKeys.PAC_2WAY_MS3

                    ' The check starts from the main tube's own Length, which is compared as a raw
                    ' number with no MeasureCoefficient applied.
                    Dim tb As Tube = _tubingSystem.MainTube
                    lengthCheckValue = tb.Length

                    'すぐそばにレデューサがあった場合 idはアダプタ対応に並んでレデューサが配列に入っている

                    If tb.OutItems.Count > 0 AndAlso
                        GetObjectType(tb.OutItems(0)) = ObjectTypeKeys.レデューサー Then

                        ' When a reducer sits directly after the main tube and a tube follows it,
                        ' that tube's length is added and tb moves to it, so the per-unit loop
                        ' below does not count it twice. Example: 30 + 12 = 42.
                        Dim rd As Reducer = CType(tb.OutItems(0), Reducer)
                        If rd.OutItems.Count > 0 AndAlso
                            GetObjectType(rd.OutItems(0)) = ObjectTypeKeys.配管 Then

                            lengthCheckValue += CType(rd.OutItems(0), Tube).Length '計算用に2チェック本目。レデューサ後続配管Lengthを足し込み
                            tb = CType(rd.OutItems(0), Tube) '計算用に2チェック本目。このあとに続く配管になる。

                        End If
                    End If

                    ' Beyond the main run, each indoor unit's path back to the first branch is
                    ' checked. The same-BaseMaster tubes on that path, other than the main run,
                    ' add to the main length.
                    If lengthCheckValue > 50 Then
                        flg = True
                    Else

                        'User追加 20180703
                        '主管に繋がっている分岐を取得
                        Dim br As Branch = _tubingSystem.Connection.GetFirstBranch()

                        ' With no first branch, only the main-run length decides the result.
                        If br IsNot Nothing Then

                            For Each pi As IndoorUnit In _tubingSystem.IndoorUnits

                                Dim sum As Double = 0

                                ' Tubes from the unit up to the branch; the list is reversed
                                ' before the tubes are summed.
                                Dim connectedTubes As List(Of Tube) = _tubingSystem.Connection.GetTopConnectedTubes(pi, br)
                                connectedTubes.Reverse()

                                For Each paraTb As Tube In connectedTubes
                                    'MainTubeの場合は次のループへ
                                    If paraTb Is _tubingSystem.MainTube OrElse paraTb Is tb Then

                                        '次のループへ
                                        Continue For
                                    End If

                                    '同一のBaseMasterを持つ配管のLengthを加算（レデューサーの後続配管がある場合はそれを参照）
                                    If paraTb.BaseMaster IsNot Nothing AndAlso paraTb.BaseMaster Is _tubingSystem.MainTube.BaseMaster Then

                                        ' A tube with no OutItems, or whose first OutItem is an
                                        ' indoor unit or a 電磁弁, is not added.
                                        If paraTb.OutItems.Count > 0 Then

                                            Select Case PpgGlobalModule.GetObjectType(paraTb.OutItems(0))
                                                Case ObjectTypeKeys.室内機, ObjectTypeKeys.電磁弁
                                                    Continue For
                                                Case Else
                                                    sum += paraTb.Length
                                            End Select
                                        End If


                                    End If

                                Next

                                ' Stops at the first unit that goes over. For example, 42 from the
                                ' main run plus 5 and 4 from matching tubes gives 51, which is
                                ' over 50 and returns True.
                                If lengthCheckValue + sum > 50 Then
                                    flg = True
                                    Exit For
                                End If

                            Next

                        End If

                    End If

            End Select

        End If

        Return flg

    End Function


    ''' <summary>
    ''' 相当長90m超のチェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CheckLength_Equiv90mOver() As Boolean

        Dim flg As Boolean = False

        Dim errorflg As Boolean = False

        ' Without an outdoor division the check cannot apply, so it returns False.
        If _tubingSystem.OutdoorUnitDivision Is Nothing Then Return flg

        '室外機文字がとれていれば
        Select Case _tubingSystem.OutdoorUnitDivision.GroupKey

            ' Only these group keys are subject to the limit; any other group returns False.
            Case OutdoorUnitGroupKeys.GHP_M1, OutdoorUnitGroupKeys.GHP_M1_Wマルチ _
                , OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way _
                , OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way _
                , OutdoorUnitGroupKeys.PAC_Split_8HP, OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, OutdoorUnitGroupKeys.PAC_mini_8_10HP _
                , OutdoorUnitGroupKeys.GHP_M1_GE, OutdoorUnitGroupKeys.GHP_M1_Wマルチ_GE, OutdoorUnitGroupKeys.GHP_M1_3WAYマルチ_GF _
                , OutdoorUnitGroupKeys.PAC_3WAY_MF3, OutdoorUnitGroupKeys.GHP_ハイブリッド, OutdoorUnitGroupKeys.PAC_2WAY_MS3

                errorflg = True

        End Select

        If errorflg Then

            ' The 最大配管長 item is scaled by MeasureCoefficient before it is compared. For example, a
            ' value of 60 with a coefficient of 1.6 gives 96, which is over 90 and returns True.
            ' If the key is missing, the result is False.
            If _tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.最大配管長) Then

                '空気熱で最大配管長が90超えていたらtrue
                If _tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.最大配管長).Value * _tubingSystem.MeasureCoefficient > 90 Then '20181106 eq⇒max

                    flg = True

                End If
            End If

        End If

        Return flg

    End Function

#End Region

End Class
End Namespace
