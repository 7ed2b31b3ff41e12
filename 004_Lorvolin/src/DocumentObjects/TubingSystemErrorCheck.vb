Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects
    ''' <summary>
    ''' Checks a tubing system drawn as a schematic (系統図) and fills its error list. Lengths are
    ''' the lengths entered on the tubes. TubingSystemErrorCheck_Drawing checks plan drawings.
    ''' </summary>
    Public Class TubingSystemErrorCheck

        Protected _tubingSystem As TubingSystem = Nothing
        Protected _root As Root = Nothing

        ''' <summary>
        ''' The system must not be Nothing, because its Root is read at once and kept for the text
        ''' manager and application mode.
        ''' </summary>
        Public Sub New(ByVal ts As TubingSystem)
            _tubingSystem = ts
            _root = ts.Root
        End Sub

#Region "エラーチェック"
        ''' <summary>
        ''' Clears the error list and runs every check. range limits only the piping checks; the
        ''' unit, capacity and GHP checks run for every range.
        ''' </summary>
        Public Overridable Sub StartErrorCheck(Optional ByVal range As ErrorCheckRangeKeys = ErrorCheckRangeKeys.All)
            Dim ts As TubingSystem = _tubingSystem
            Dim errors As ErrorListItems = ts.ErrorLists
            ' Each run starts from an empty list, so no entry from an earlier run stays. The
            ' connection test further down also relies on the list holding only this run's
            ' entries.
            errors.Clear()

            ' With no outdoor division chosen, one information entry is added and nothing else is
            ' checked, since every later step reads division or outdoor master data.
            If ts.OutdoorUnitDivisionID <= 0 Then
                '室外機機種区分が未選択
                errors.Add(ErrorListTypeKeys.室外機接続台数, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 12), ErrorLevelKeys.Information, Nothing)
                Return
            End If

            ' The first outdoor unit without a master ends the whole check after one entry. The
            ' capacity-ratio step reads Typical.Master and needs it set.
            For Each ou As OutdoorUnit In ts.OutdoorUnits
                If ou.Master Is Nothing Then
                    errors.Add(ErrorListTypeKeys.室外機品番未確定, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連), ErrorLevelKeys.Exclamation, ou)
                    Return
                End If
            Next

            '台数
            If ts.OutdoorUnits.Count > ts.MaxOutdoorUnits Then
                ' Both count checks can add an entry in the same run. For example, 3 outdoor units
                ' against a maximum of 2 adds text 7201 filled with "2".
                errors.Add(ErrorListTypeKeys.室外機接続台数, _root.TextManager.GetFormattedText(7201, ts.MaxOutdoorUnits.ToString()), ErrorLevelKeys.Exclamation, Nothing)
            End If
            ' A chosen outdoor set's indoor limit takes precedence over the system's own
            ' MaxIndoorUnits.
            Dim maxIn As Integer = If(ts.SetOutdoorUnit IsNot Nothing, ts.SetOutdoorUnit.MaxIndoorUnits, ts.MaxIndoorUnits)
            If ts.IndoorUnits.Count > maxIn Then
                errors.Add(ErrorListTypeKeys.室内機接続台数, _root.TextManager.GetFormattedText(7202, maxIn.ToString()), ErrorLevelKeys.Exclamation, Nothing)
            End If
            ' An empty indoor list is only information-level, unlike the over-limit case.
            If ts.IndoorUnits.Count = 0 Then
                errors.Add(ErrorListTypeKeys.室内機接続台数, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 4), ErrorLevelKeys.Information, Nothing)
            End If

            '室内外容量比
            If ts.OutdoorUnits.Count > 0 AndAlso ts.IndoorUnits.Count > 0 Then
                ' Both capacity-ratio limits come from the typical outdoor unit's master alone.
                Dim master As FixedOutdoorUnit = ts.OutdoorUnits.Typical.Master
                ' The ratio is shown unformatted, but the minimum is formatted with "#.##", which
                ' drops the leading zero: a minimum of 0.5 appears as ".5".
                Dim ratio As Double = CDbl(ts(CoolHeatKeys.冷房))
                If ratio > master.MaxCapacityRatio Then
                    errors.Add(ErrorListTypeKeys.室内外容量比, _root.TextManager.GetFormattedText(7236, ratio.ToString(), master.MaxCapacityRatio.ToString()), ErrorLevelKeys.Exclamation, Nothing)
                ElseIf ratio < master.MinCapacityRatio Then
                    errors.Add(ErrorListTypeKeys.室内外容量比, _root.TextManager.GetFormattedText(7237, ratio.ToString(), master.MinCapacityRatio.ToString("#.##")), ErrorLevelKeys.Exclamation, Nothing)
                End If
                ' The high-fresh and GHP capacity checks run with addErrorList True, so they add
                ' list entries instead of showing dialogs, and their return values are not used
                ' here.
                Me.Check_HighFresh(True)
                If ts.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                    Me.Check_GHP_FloorMultiMix(True)
                    Me.Check_GHP_DirectExpansionCoil(True)
                End If
            End If

            ' Piping checks need range All or 冷媒配管 and at least one tube; otherwise connections
            ' and lengths are not examined.
            If (range = ErrorCheckRangeKeys.All OrElse range = ErrorCheckRangeKeys.冷媒配管) AndAlso ts.Tubes.Count > 0 Then
                Me.CheckConnections()
                Me.CheckLengths()
                ' The valve-kit and SYSTEM3 checks are skipped if this run found any connection
                ' error, because both read each indoor unit's InItems and the tube in front of it.
                If Not errors.Cast(Of ErrorListItem)().Any(Function(item) item.ErrorTypeKey = ErrorListTypeKeys.冷媒配管接続) Then
                    ' The listed division IDs choose the valve-kit check directly. Any other
                    ' division falls back to the T-series multi type, so either path can lead to
                    ' the same check.
                    Select Case ts.OutdoorUnitDivisionID
                        Case OutdoorUnitDivisionKeys.GHP_System2, OutdoorUnitDivisionKeys.GHP_System3,
                             OutdoorUnitDivisionKeys.GHP_System2_リニューアル, OutdoorUnitDivisionKeys.GHP_System3_リニューアル
                            Me.Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(True)
                        Case Else
                            Select Case ts.GetTseriesMultitType()
                                Case TseriesGHPType.System2, TseriesGHPType.System3
                                    Me.Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(True)
                            End Select
                    End Select
                    ' Called whenever no connection error exists; the method itself decides from
                    ' the division whether any limit applies.
                    Me.Check_GHP_SYSTEM3_IndoorUnitCapacityTotal(True)
                End If
            End If
        End Sub

        ''' <summary>Every unit and tube must be connected at both ends.</summary>
        Protected Sub CheckConnections()
            Dim ts As TubingSystem = _tubingSystem
            ' Shorthand for indexed messages from the error-check text group; each loop below uses
            ' a different index.
            Dim msg As Func(Of Integer, String) = Function(n) _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, n)
            If ts.TubingError Then
                ts.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続, msg(6), ErrorLevelKeys.Exclamation, Nothing)
            End If
            ' Each loop reports at most one entry, for the first offender, through Exit For. Three
            ' unconnected indoor units give a single entry pointing at the first of them.
            For Each ou As OutdoorUnit In ts.OutdoorUnits
                If ou.OutItems.Count = 0 Then
                    ts.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続, msg(7), ErrorLevelKeys.Exclamation, ou)
                    Exit For
                End If
            Next
            For Each iu As IndoorUnit In ts.IndoorUnits
                If iu.InItems.Count = 0 Then
                    ts.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続, msg(8), ErrorLevelKeys.Exclamation, iu)
                    Exit For
                End If
            Next
            ' A tube counts as unconnected when either side has no item. Its entry carries no
            ' object, so it cannot point at the tube.
            For Each tb As Tube In ts.Tubes
                If tb.InItems.Count = 0 OrElse tb.OutItems.Count = 0 Then
                    ts.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続, msg(11), ErrorLevelKeys.Exclamation, Nothing)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Main tube over 50 m, equivalent length over 90 m, and the piping from the outdoor
        ''' units to each indoor unit against the outdoor model's maximum piping length.
        ''' </summary>
        Protected Sub CheckLengths()
            Dim ts As TubingSystem = _tubingSystem
            ' The 50 m and 90 m tests are independent and can both add an entry.
            If Me.CheckLength_Main50mOver() Then
                ts.ErrorLists.Add(ErrorListTypeKeys.主管50m超, _root.TextManager.GetFormattedText(7225, "50"), ErrorLevelKeys.Exclamation, Nothing)
            End If
            If Me.CheckLength_Equiv90mOver() Then
                ' Add returns the new item, so a second text can be appended to its SubMessage.
                Dim item As ErrorListItem = ts.ErrorLists.Add(ErrorListTypeKeys.相当長90m超, _root.TextManager.GetText(7220), ErrorLevelKeys.Exclamation, Nothing)
                item.SubMessage &= _root.TextManager.GetText(7221)
            End If
            ' The other items the results pane marks past their limit (elevations, first branch, branch
            ' to unit, total length...) are listed as the plan check lists them, in text 7213.
            For Each item As TubingLengthCheckItem In ts.LengthCheckItems.Values
                ' The listed item types are never reported here; the maximum piping length is
                ' checked per indoor unit at the end instead.
                Select Case item.ItemType
                    Case TubingLengthCheckItemKeys.最大配管長, TubingLengthCheckItemKeys.メイン配管長, TubingLengthCheckItemKeys.最大配管相当長, TubingLengthCheckItemKeys.限界濃度,
                         TubingLengthCheckItemKeys.限界濃度_最下階, TubingLengthCheckItemKeys.室内最低床面積, TubingLengthCheckItemKeys.吐出管追加冷媒量
                    Case Else
                        If item.IsError Then
                            ' Value and limit use "#.#" with the unit label appended, so 45.67
                            ' against 40 shows as "45.7" and "40".
                            Dim itemUnit As String = _root.TextManager.GetText(CType(item.TextKey + 2, TextResourceKeys))
                            ' Only the first-branch longest/shortest item has its own error type.
                            ' Every other failing item is filed under 冷媒配管長_据付高低差.
                            ts.ErrorLists.Add(If(item.ItemType = TubingLengthCheckItemKeys.第一分岐から最長最短, ErrorListTypeKeys.第一分岐から最長最短, ErrorListTypeKeys.冷媒配管長_据付高低差),
                                              _root.TextManager.GetFormattedText(7213, _root.TextManager.GetText(item.TextKey), item.Value.ToString("#.#") & itemUnit, item.MaxValue.ToString("#.#") & itemUnit), ErrorLevelKeys.Exclamation, Nothing)
                        End If
                End Select
            Next

            ' The limit comes from the typical outdoor unit's master; zero or less means the model
            ' has no limit, and the per-unit scan is skipped.
            Dim maxLength As Double = ts.OutdoorUnits.Typical.Master.MaxTubeLength
            If maxLength <= 0 Then Return
            ' Only the first indoor unit over the limit is reported, with that unit attached to
            ' the entry.
            For Each iu As IndoorUnit In ts.IndoorUnits
                Dim length As Double = Me.GetPipingLength(iu)
                If length > maxLength Then
                    ' The unit label follows two keys after the item's label, as for every length item.
                    Dim unit As String = _root.TextManager.GetText(CType(TextResourceKeys.配管長チェック_最大配管長 + 2, TextResourceKeys))
                    Dim str As String = _root.TextManager.GetFormattedText(7213, _root.TextManager.GetText(TextResourceKeys.配管長チェック_最大配管長),
                                                                           length.ToString("#.#") & unit, maxLength.ToString("#.#") & unit)
                    ts.ErrorLists.Add(ErrorListTypeKeys.最大配管長, str, ErrorLevelKeys.Exclamation, iu)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>Sum of the entered lengths of the tubes from the outdoor side to the unit.</summary>
        Protected Function GetPipingLength(ByVal iu As IndoorUnit) As Double
            ' Entered lengths are summed as they stand. The measure coefficient is applied only by
            ' CheckLength_Equiv90mOver, and a unit with no connected tubes gives 0.
            Dim length As Double = 0
            For Each tb As Tube In _tubingSystem.Connection.GetTopConnectedTubes(iu, Nothing)
                length += tb.Length
            Next
            Return length
        End Function
#End Region

#Region "配管長"
        ''' <summary>
        ''' 主管50m超: for the listed PAC groups, the main tube (with the tube after a reducer fitted
        ''' right behind it) plus, towards any indoor unit, the further tubes of the main tube's
        ''' size may not pass 50 m.
        ''' </summary>
        Public Overridable Function CheckLength_Main50mOver() As Boolean
            Dim ts As TubingSystem = _tubingSystem
            ' Without a division or a main tube there is nothing to measure, so the check passes.
            If ts.OutdoorUnitDivision Is Nothing OrElse ts.MainTube Is Nothing Then Return False
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way,
                     OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way,
                     OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, OutdoorUnitGroupKeys.PAC_mini_8_10HP,
                     OutdoorUnitGroupKeys.PAC_3WAY_MF3, OutdoorUnitGroupKeys.PAC_2WAY_MS3
                Case Else
                    Return False
            End Select
            ' tb ends up as the tube after the reducer when one exists, else the main tube itself.
            ' Both are excluded from the per-unit sums below, so neither is counted twice.
            Dim tb As Tube = ts.MainTube
            Dim length As Double = tb.Length
            ' Only a reducer as the main tube's first out item is followed. For example, 30 m main
            ' + reducer + 12 m tube gives 42 m.
            If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is Reducer Then
                Dim rd As Reducer = CType(tb.OutItems(0), Reducer)
                If rd.OutItems.Count > 0 AndAlso TypeOf rd.OutItems(0) Is Tube Then
                    tb = CType(rd.OutItems(0), Tube)
                    length += tb.Length
                End If
            End If
            ' If the main run alone passes 50 m the indoor units are not examined: 30 m + 25 m =
            ' 55 m returns True at once.
            If length > 50 Then Return True
            ' The first branch bounds the tube walk for each unit; without a branch no extension
            ' is measured and the check passes.
            Dim br As Branch = ts.Connection.GetFirstBranch()
            If br Is Nothing Then Return False
            For Each iu As IndoorUnit In ts.IndoorUnits
                Dim sum As Double = 0
                For Each t As Tube In ts.Connection.GetTopConnectedTubes(iu, br)
                    ' Only tubes sharing the main tube's BaseMaster are added; tubes without a
                    ' BaseMaster are skipped.
                    If t Is ts.MainTube OrElse t Is tb OrElse t.BaseMaster Is Nothing OrElse t.BaseMaster IsNot ts.MainTube.BaseMaster Then Continue For
                    ' Tubes whose first out item is an indoor unit or solenoid valve, or that have
                    ' no out item, are left out. For example, 42 m + 5 m + 4 m of main size = 51 m
                    ' returns True.
                    If t.OutItems.Count > 0 AndAlso Not TypeOf t.OutItems(0) Is IndoorUnit AndAlso Not TypeOf t.OutItems(0) Is SolenoidValve Then sum += t.Length
                Next
                If length + sum > 50 Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' 相当長90m超: for the listed groups the longest piping to an indoor unit, as measured, may
        ''' not pass 90 m.
        ''' </summary>
        Public Overridable Function CheckLength_Equiv90mOver() As Boolean
            Dim ts As TubingSystem = _tubingSystem
            If ts.OutdoorUnitDivision Is Nothing Then Return False
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.GHP_M1, OutdoorUnitGroupKeys.GHP_M1_Wマルチ,
                     OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way,
                     OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way, OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way,
                     OutdoorUnitGroupKeys.PAC_Split_8HP, OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, OutdoorUnitGroupKeys.PAC_mini_8_10HP,
                     OutdoorUnitGroupKeys.GHP_M1_GE, OutdoorUnitGroupKeys.GHP_M1_Wマルチ_GE, OutdoorUnitGroupKeys.GHP_M1_3WAYマルチ_GF,
                     OutdoorUnitGroupKeys.PAC_3WAY_MF3, OutdoorUnitGroupKeys.GHP_ハイブリッド, OutdoorUnitGroupKeys.PAC_2WAY_MS3
                Case Else
                    Return False
            End Select
            For Each iu As IndoorUnit In ts.IndoorUnits
                ' Entered lengths are scaled by MeasureCoefficient before the comparison. With
                ' coefficient 1.5, 60 m gives 90 (passes) and 61 m gives 91.5 (fails), and the
                ' first unit over ends the loop.
                If Me.GetPipingLength(iu) * ts.MeasureCoefficient > 90 Then Return True
            Next
            Return False
        End Function
#End Region

#Region "容量チェック"
        ''' <summary>Master data of a unit shape being placed (tool box item or copied unit).</summary>
        Protected Shared Function GetShapeMaster(ByVal shape As SdoShape) As Object
            ' A tool box item's Item is returned whatever its type, so callers test for
            ' FixedIndoorUnit or FixedOutdoorUnit before using the result.
            If TypeOf shape.Tag Is ShapeTagItem Then Return CType(shape.Tag, ShapeTagItem).Item
            If TypeOf shape.Tag Is IndoorUnit Then Return CType(shape.Tag, IndoorUnit).Master
            If TypeOf shape.Tag Is OutdoorUnit Then Return CType(shape.Tag, OutdoorUnit).Master
            Return Nothing
        End Function

        ''' <summary>Cooling capacity of a master at the document's frequency.</summary>
        Protected Function GetCoolCapacity(ByVal master As Object) As Double
            ' Only CycleKeys.Hz50 selects the 50 Hz capacities; any other cycle value uses the 60
            ' Hz ones.
            Dim hz50 As Boolean = _tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50
            If TypeOf master Is FixedIndoorUnit Then
                Dim m As FixedIndoorUnit = CType(master, FixedIndoorUnit)
                Return CDbl(If(hz50, m.Cool50Hz, m.Cool60Hz))
            ElseIf TypeOf master Is FixedOutdoorUnit Then
                Dim m As FixedOutdoorUnit = CType(master, FixedOutdoorUnit)
                Return CDbl(If(hz50, m.Cool50Hz, m.Cool60Hz))
            End If
            ' Any other object, including Nothing, counts as 0 and adds nothing to a total.
            Return 0
        End Function

        ''' <summary>Outdoor cooling capacity: the chosen set, else the placed units plus extra.</summary>
        Protected Function GetOutdoorCoolTotal(ByVal extra As Double) As Double
            ' A chosen set replaces the placed units entirely and extra is ignored: a set of 56
            ' gives 56 even while outdoor shapes are being placed.
            If _tubingSystem.SetOutdoorUnit IsNot Nothing Then Return Me.GetCoolCapacity(_tubingSystem.SetOutdoorUnit)
            ' extra carries the outdoor shapes being placed, which are not yet among OutdoorUnits.
            Dim total As Double = extra
            For Each ou As OutdoorUnit In _tubingSystem.OutdoorUnits
                total += CDbl(ou.GetCapacity(CoolHeatKeys.冷房))
            Next
            Return total
        End Function

        ''' <summary>Adds the error, or asks (Yes/No) when placing. Returns False on a refusal.</summary>
        Private Function Report(ByVal addErrorList As Boolean, ByVal key As ErrorListTypeKeys, ByVal message As String, ByVal ask As Boolean) As Boolean
            ' In list mode the result is always False, and callers that pass True ignore it.
            If addErrorList Then
                _tubingSystem.ErrorLists.Add(key, message, ErrorLevelKeys.Exclamation, Nothing)
                Return False
            End If
            ' When asking, follow-up text 66 is appended, and only a Yes answer returns True to
            ' let the placement go on.
            If ask Then
                Return MessageBox.Show(message & vbCrLf & _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 66), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes
            End If
            ' Without the question, an OK box is shown and False is returned, so the placement
            ' stops.
            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Function

        ''' <summary>
        ''' High-fresh indoor units: with normal units beside them the indoor total may not pass
        ''' 100 % of the outdoor capacity, and the high-fresh units alone may not pass the outdoor
        ''' capacity. e holds unit shapes about to be placed. Returns True to go ahead.
        ''' </summary>
        Public Overridable Function Check_HighFresh(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As SdoShapeList = Nothing) As Boolean
            Dim highFresh As Double = 0
            Dim normal As Double = 0
            Dim outdoorExtra As Double = 0
            For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
                ' Units whose shape is being placed are skipped here and counted from their shape
                ' master below, so they are not counted twice.
                If iu.Master Is Nothing OrElse (e IsNot Nothing AndAlso e.Contains(iu.Shape)) Then Continue For
                ' A unit is high-fresh when either its master or its division carries the flag.
                If iu.Master.HighFreshFlg OrElse (iu.MasterDivision IsNot Nothing AndAlso iu.MasterDivision.HighFreshFlg) Then
                    highFresh += CDbl(iu.GetCapacity(CoolHeatKeys.冷房))
                Else
                    normal += CDbl(iu.GetCapacity(CoolHeatKeys.冷房))
                End If
            Next
            If e IsNot Nothing Then
                For Each shape As SdoShape In e
                    Dim master As Object = GetShapeMaster(shape)
                    If TypeOf master Is FixedIndoorUnit Then
                        Dim m As FixedIndoorUnit = CType(master, FixedIndoorUnit)
                        ' For shapes the division comes from the master's Division rather than the
                        ' unit's MasterDivision.
                        If m.HighFreshFlg OrElse m.Division.HighFreshFlg Then
                            highFresh += Me.GetCoolCapacity(m)
                        Else
                            normal += Me.GetCoolCapacity(m)
                        End If
                    ElseIf TypeOf master Is FixedOutdoorUnit Then
                        outdoorExtra += Me.GetCoolCapacity(master)
                    End If
                Next
            End If
            ' With no high-fresh capacity there is nothing to limit.
            If highFresh = 0 Then Return True

            Dim outdoor As Double = Me.GetOutdoorCoolTotal(outdoorExtra)
            ' A zero outdoor total skips the check instead of dividing by zero.
            If outdoor <= 0 Then Return True
            ' For example, high-fresh 20 + normal 40 against outdoor 56 is about 107 %, which
            ' fails. With high-fresh units only, this rule is skipped and just the second
            ' comparison applies: 60 against 56 fails.
            If normal > 0 AndAlso (highFresh + normal) / outdoor * 100 > 100 Then
                Return Me.Report(addErrorList, ErrorListTypeKeys.GHP_ハイフレッシュ_容量比100超, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 65), True)
            End If
            If highFresh > outdoor Then
                Return Me.Report(addErrorList, ErrorListTypeKeys.GHP_ハイフレッシュ_容量比室外機合計超, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 46), True)
            End If
            Return True
        End Function

        ''' <summary>
        ''' マルチ・フロア混在設置 (listed GHP groups): large indoor units (224/280, or 140 wall
        ''' built-in) mixed with other units allow up to 100 % capacity ratio, large units alone up
        ''' to 120 %. Systems with high-fresh or direct-expansion-coil units are not checked.
        ''' </summary>
        Public Overridable Function Check_GHP_FloorMultiMix(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As SdoShapeList = Nothing) As Boolean
            Dim division As FixedOutdoorUnitDivision = _tubingSystem.OutdoorUnitDivision
            If division Is Nothing Then Return True
            Dim isCheck As Boolean = False
            ' The group list depends on the application mode; in any other mode nothing is
            ' checked.
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    Select Case division.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_M1マルチフロア混合, OutdoorUnitGroupKeys.GHP_T1マルチ, OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ,
                             OutdoorUnitGroupKeys.GHP_S3_エクセルプラス, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル, OutdoorUnitGroupKeys.GHP_T2マルチ,
                             OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_U1マルチ,
                             OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_A1マルチ,
                             OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                             OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                            isCheck = True
                    End Select
                Case Root.ApplicationModeKeys.海外版
                    Select Case division.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_アウトドアAC_4章436PDF, OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_アウトドアAC_EC_4章436PDF,
                             OutdoorUnitGroupKeys.GHP_スーパースポットエアコン_コンテナAC_4章436PDF, OutdoorUnitGroupKeys.GHP_ハイブリッド
                            isCheck = True
                    End Select
            End Select
            If Not isCheck Then Return True
            ' Masters of placed units and of indoor shapes being placed are gathered into one
            ' list, and all later counts run over it.
            Dim masters As New List(Of FixedIndoorUnit)
            For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
                If iu.Master IsNot Nothing Then masters.Add(iu.Master)
            Next
            If e IsNot Nothing Then
                For Each shape As SdoShape In e
                    If TypeOf GetShapeMaster(shape) Is FixedIndoorUnit Then masters.Add(CType(GetShapeMaster(shape), FixedIndoorUnit))
                Next
            End If
            Dim large As Integer = 0
            Dim indoor As Double = 0
            For Each m As FixedIndoorUnit In masters
                ' A single high-fresh or direct-expansion-coil unit ends the check with True for
                ' the whole system.
                If m.HighFreshFlg OrElse m.Division.HighFreshFlg OrElse m.Division.CategoryKey = IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット Then Return True
                Select Case m.Division.CategoryKey
                    Case IndoorUnitCategoryKeys.天井埋込形, IndoorUnitCategoryKeys.壁ビルトイン形, IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形, IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形
                        ' 224 and 280 count as large in all four categories, but 140 only in the
                        ' wall built-in category.
                        If m.UnitSize = 224 OrElse m.UnitSize = 280 OrElse (m.UnitSize = 140 AndAlso m.Division.CategoryKey = IndoorUnitCategoryKeys.壁ビルトイン形) Then large += 1
                End Select
                ' Every unit's capacity is added, large or not.
                indoor += Me.GetCoolCapacity(m)
            Next
            If large = 0 Then Return True
            Dim outdoor As Double = Me.GetOutdoorCoolTotal(0)
            If outdoor <= 0 Then Return True
            ' The quotient is rounded to four places before scaling. For example, 68 / 56 =
            ' 1.214285… becomes 1.2143, about 121.43, which passes the 120 limit; 67.2 / 56 gives
            ' exactly 120 and passes.
            Dim ratio As Double = Math.Round(indoor / outdoor, 4) * 100
            ' Mixed systems are held to 100 % and large-only systems to 120 %. So 105 % fails when
            ' mixed but passes when every unit is large.
            If large < masters.Count AndAlso ratio > 100 Then
                Return Me.Report(addErrorList, ErrorListTypeKeys.GHP_マルチフロア混在設置_容量比100超, _root.TextManager.GetFormattedText(7236, ratio.ToString(), "100"), False)
            ElseIf ratio > 120 Then
                Return Me.Report(addErrorList, ErrorListTypeKeys.GHP_マルチフロア混在設置_容量比120超, _root.TextManager.GetFormattedText(7236, ratio.ToString(), "120"), False)
            End If
            Return True
        End Function

        ''' <summary>
        ''' With a direct-expansion-coil outdoor-air unit the indoor total may not pass 130 % of the
        ''' outdoor capacity.
        ''' </summary>
        Public Overridable Function Check_GHP_DirectExpansionCoil(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As SdoShapeList = Nothing) As Boolean
            Dim hasCoil As Boolean = False
            Dim indoor As Double = 0
            Dim outdoorExtra As Double = 0
            ' Units without a division are skipped entirely, their capacity included.
            For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
                If iu.MasterDivision Is Nothing Then Continue For
                If iu.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット Then hasCoil = True
                indoor += CDbl(iu.GetCapacity(CoolHeatKeys.冷房))
            Next
            If e IsNot Nothing Then
                For Each shape As SdoShape In e
                    Dim master As Object = GetShapeMaster(shape)
                    If TypeOf master Is FixedIndoorUnit Then
                        If CType(master, FixedIndoorUnit).Division.CategoryKey = IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット Then hasCoil = True
                        indoor += Me.GetCoolCapacity(master)
                    ElseIf TypeOf master Is FixedOutdoorUnit Then
                        outdoorExtra += Me.GetCoolCapacity(master)
                    End If
                Next
            End If
            If Not hasCoil Then Return True
            Dim outdoor As Double = Me.GetOutdoorCoolTotal(outdoorExtra)
            ' For example, indoor 75 against outdoor 56 is about 133.9 %, which fails the 130 %
            ' limit.
            If outdoor > 0 AndAlso indoor / outdoor * 100 > 130 Then
                Return Me.Report(addErrorList, ErrorListTypeKeys.GHP_直膨コイル_容量比130超, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 47), False)
            End If
            Return True
        End Function

        ''' <summary>Ducted 224/280 and wall units fed off a branch need a gas tube valve kit (SYSTEM2/3).</summary>
        Public Overridable Function Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As SdoShapeCollection = Nothing) As Boolean
            For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
                If iu.Master Is Nothing Then Continue For
                Dim needsKit As Boolean = False
                ' MasterDivision is read without a Nothing test once Master is set.
                Select Case iu.MasterDivision.CategoryKey
                    Case IndoorUnitCategoryKeys.天井埋込形, IndoorUnitCategoryKeys.床置形ダクト形_マルチ
                        needsKit = (iu.Master.UnitSize = 224 OrElse iu.Master.UnitSize = 280)
                    Case IndoorUnitCategoryKeys.壁ビルトイン形, IndoorUnitCategoryKeys.換気moぐっぴー, IndoorUnitCategoryKeys.壁掛形_エスパシオ
                        needsKit = True
                End Select
                ' The kit is required only where a unit is fed by exactly one tube, and that tube
                ' by exactly one item that is not an outdoor unit. The first such tube without
                ' RAPValveConnected is reported.
                If needsKit AndAlso iu.InItems.Count = 1 AndAlso TypeOf iu.InItems(0) Is Tube Then
                    Dim tb As Tube = CType(iu.InItems(0), Tube)
                    If tb.InItems.Count = 1 AndAlso Not TypeOf tb.InItems(0) Is OutdoorUnit AndAlso Not tb.RAPValveConnected Then
                        Return Me.Report(addErrorList, ErrorListTypeKeys.GHP_SYSTEM2_SYSTEM3_要ガス管弁キット, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 54), False)
                    End If
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' SYSTEM3 (and SYSTEM1 with clean PAC units): the indoor units without a gas tube valve
        ''' kit need at least half the capacity of a single 22.4-35.5 kW outdoor unit, 16 kW beside a
        ''' 45-85 kW one, or half the largest of two outdoor units.
        ''' </summary>
        Public Overridable Function Check_GHP_SYSTEM3_IndoorUnitCapacityTotal(Optional ByVal addErrorList As Boolean = False, Optional ByVal e As SdoShapeCollection = Nothing) As Boolean
            Dim ts As TubingSystem = _tubingSystem
            ' 3-way divisions never have this limit.
            If ts.OutdoorUnitDivision Is Nothing OrElse ts.OutdoorUnitDivision.Is3way Then Return True
            Dim hasCleanPac As Boolean = ts.IndoorUnits.Cast(Of IndoorUnit)().Any(Function(iu) iu.MasterDivision IsNot Nothing AndAlso
                (iu.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.クリーンＰＡＣ_吸込一体形 OrElse iu.MasterDivision.CategoryKey = IndoorUnitCategoryKeys.クリーンＰＡＣ_壁下吸込形))
            Dim limited As Boolean = False
            ' The listed division IDs decide directly; any other division decides through its
            ' T-series multi type.
            Select Case ts.OutdoorUnitDivisionID
                Case 10003, 10012
                    limited = True
                Case 10001, 10010
                    limited = hasCleanPac
                Case Else
                    Select Case ts.GetTseriesMultitType
                        Case TseriesGHPType.System3
                            limited = True
                        Case TseriesGHPType.System1
                            limited = hasCleanPac
                    End Select
            End Select
            If Not limited Then Return True

            Dim withoutKit As Double = 0
            For Each iu As IndoorUnit In ts.IndoorUnits
                ' Any indoor unit not fed by exactly one tube ends the check with True, so no
                ' partial sum is ever judged.
                If iu.InItems.Count <> 1 OrElse Not TypeOf iu.InItems(0) Is Tube Then Return True
                If Not CType(iu.InItems(0), Tube).RAPValveConnected Then withoutKit += CDbl(iu.GetCapacity(CoolHeatKeys.冷房))
            Next
            ' No kit-free capacity, no outdoor units, or more outdoor units than allowed means no
            ' judgement is made.
            If withoutKit <= 0 OrElse ts.OutdoorUnits.Count = 0 OrElse ts.OutdoorUnits.Count > ts.MaxOutdoorUnits Then Return True

            Dim largest As Double = 0
            For Each ou As OutdoorUnit In ts.OutdoorUnits
                largest = Math.Max(largest, CDbl(ou.GetCapacity(CoolHeatKeys.冷房)))
            Next
            Dim messageIndex As Integer = 0
            ' The rule follows the system's allowed outdoor count, not the placed one. With 1
            ' allowed: largest 28, kit-free 12 < 14 gives text 55, and largest 56, kit-free 14 <
            ' 16 gives 56. With 2 allowed: largest 45, kit-free 20 < 22.5 gives 57.
            Select Case ts.MaxOutdoorUnits
                Case 1
                    ' The two ranges do not overlap, so at most one message is chosen, and a
                    ' largest capacity between 35.5 and 45 is not checked.
                    If largest >= 22.4 AndAlso largest <= 35.5 AndAlso withoutKit < largest * 0.5 Then messageIndex = 55
                    If largest >= 45 AndAlso largest <= 85 AndAlso withoutKit < 16 Then messageIndex = 56
                Case 2
                    If withoutKit < largest * 0.5 Then messageIndex = 57
            End Select
            If messageIndex = 0 Then Return True
            Return Me.Report(addErrorList, ErrorListTypeKeys.GHP_SYSTEM3_接続制限, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, messageIndex), False)
        End Function
#End Region

    End Class
End Namespace
