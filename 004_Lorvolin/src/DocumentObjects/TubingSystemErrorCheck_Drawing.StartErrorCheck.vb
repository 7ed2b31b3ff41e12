Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing
Imports Belnedex.BaseCollections
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects
Partial Public Class TubingSystemErrorCheck_Drawing
    Inherits TubingSystemErrorCheck

#Region "エラーチェック"

    ''' <summary>
    ''' 全てのエラーチェック項目に行う項目
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub StartErrorCheck(Optional ByVal range As ErrorCheckRangeKeys = ErrorCheckRangeKeys.All)
        'アウトドアユニットピンリスト
        Dim outPinList As New List(Of SdoPoint)

        '特殊処理識別キー
        Dim ouSpecialActionKey As OutdoorUnitSpecialActionKeys = OutdoorUnitSpecialActionKeys.None

        'エラーリストをクリア
        Me._tubingSystem.ErrorLists.Clear()

        ' Almost every check needs a selected outdoor unit division. Without one, only the
        ' Information entry at the end of this If is added. The checks after it, from the
        ' large-indoor-unit rule on, still run either way.
        If Me._tubingSystem.OutdoorUnitDivisionID > 0 Then

            '特殊処理識別キーを取得
            For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                ' Only the first unit with a special action key decides the key. Later units' keys
                ' are ignored by the 850 combination checks that use it.
                If ou.Master IsNot Nothing AndAlso ou.Master.SpecialActionKey <> OutdoorUnitSpecialActionKeys.None Then
                    ' The key is read from each unit's Master, so a unit without a Master can
                    ' never supply it and the scan simply moves on to the next unit. When no unit
                    ' carries a key, ouSpecialActionKey keeps its starting value of None. Both 850
                    ' combination rules further down compare against this single value, so with
                    ' None neither of them runs, whatever the unit sizes are.
                    ouSpecialActionKey = ou.Master.SpecialActionKey
                    ' Exit For keeps the first key found in outdoor-unit list order. Example: if
                    ' the first unit has no key and the second and third carry different keys, the
                    ' second unit's key decides which of the 850 rules applies for the whole
                    ' system.
                    Exit For
                End If
            Next

            '室外機単独設置不可の場合、エラーを表示する。
            Dim standAloneFlg As Boolean = True
            ' Pins are collected before the Master check, so a unit with no Master still adds its
            ' pin for the control-wire check.
            For Each outdoorUnit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                ' A unit that has no Shape adds no pin. Its wires then cannot be matched against
                ' outdoor pins in the star-wiring count, so such wires are counted like any other
                ' wire. The pin list is built here, inside the first loop over the outdoor units,
                ' so that no second pass is needed later.
                If outdoorUnit.Shape IsNot Nothing Then
                    '接続エラーチェックで使用するため、このタイミングでリストへ登録
                    outPinList.Add(outdoorUnit.Shape.Pin)
                End If
                'Mから流用することはないのでMasterが空チェックする必要はないが
                '安全処理
                If outdoorUnit.Master Is Nothing Then
                    '室外機の品番(Master)が不明なオブジェクトがあります
                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室外機品番未確定,
                                                    Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連),
                                                    ErrorLevelKeys.Exclamation, outdoorUnit)
                    ' Continue For skips the stand-alone test for this unit, so a unit without a
                    ' Master neither clears nor keeps the flag. The unknown-model entry is added
                    ' once for each such unit, so two units without a Master give two entries,
                    ' each with that unit as its target.
                    Continue For
                End If
                ' Once any unit with a Master allows stand-alone, the flag stays False. It ends
                ' True when every unit with a Master forbids it. It also ends True when no unit
                ' has a Master.
                If standAloneFlg = True Then
                    ' The outer test stops any further reads once the flag has dropped. Example:
                    ' unit A forbids stand-alone and unit B allows it, so after B the flag is
                    ' False and no message is added. With A alone, or with A plus a unit that has
                    ' no Master, the flag stays True and the message is added.
                    If outdoorUnit.Master.ForbidStandAlone = False Then
                        standAloneFlg = False
                    End If
                End If
            Next
            ' This fires whenever the flag survived, whatever the number of outdoor units. The
            ' message names the typical unit's model.
            If standAloneFlg = True Then
                ' Text 7235 is formatted with one argument. That argument is the outdoor-unit
                ' object label followed by the typical unit's model name in parentheses, giving a
                ' form like label(model). The resulting message names one model only, even when
                ' several outdoor units are placed.
                Dim str As String = Me._root.TextManager.GetFormattedText(7235,
                                                                          Me._root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機) _
                                                                          & "(" & Me._tubingSystem.OutdoorUnits.Typical.Master.ModelName & ")")
                ' The entry is added with Nothing as its target, so it is tied to no single drawn
                ' object. Every other entry in this method that passes Nothing behaves the same
                ' way, while entries that pass a unit, tube or valve carry that object with them.
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室外機単独設置不可, str, ErrorLevelKeys.Exclamation,
                                                Nothing)
            End If

            '室外機の台数
            If Me._tubingSystem.OutdoorUnits.Count > Me._tubingSystem.MaxOutdoorUnits Then
                '市場報告118による判定分岐（UXEハイパワーに対して）
                If (Me._tubingSystem.IsUXEquipment1600 = False) OrElse
                   (Me._tubingSystem.MaxOutdoorUnits >= 4) Then
                    '$2を接続できる室外機の台数は$1台以下です。
                    Dim str1 As String = Me._root.TextManager.GetFormattedText(7201, Me._tubingSystem.MaxOutdoorUnits.ToString())
                    ' The entry is reached only when IsUXEquipment1600 is False or the system
                    ' limit is 4 or more. Example: a 1600 system with a limit of 3 and 4 placed
                    ' units adds nothing. A limit of 4 with 5 units adds text 7201 showing 4.
                    ' Outside 1600 systems, any count above the limit is reported.
                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室外機接続台数, str1, ErrorLevelKeys.Exclamation, Nothing)
                End If
            End If

            '室内機の台数
            Dim maxIn As Integer
            ' A chosen combination's own indoor limit replaces the system-level limit.
            maxIn = Me._tubingSystem.MaxIndoorUnits
            ' When a combination is chosen, its own MaxIndoorUnits wins even if it is higher than
            ' the system figure. Example: a system limit of 32 and a set limit of 48 give 48
            ' before the height cap below. With no combination chosen, the system figure stays in
            ' place.
            If Me._tubingSystem.SetOutdoorUnit IsNot Nothing Then
                maxIn = Me._tubingSystem.SetOutdoorUnit.MaxIndoorUnits
            End If

            ' isOver70m is reused later for the capacity ratio and the height-difference notes.
            Dim isOver70m As Boolean = Me._tubingSystem.IsOver70mTarget(DirectCast(Me._tubingSystem.OutdoorUnitDivisionID,
                                                                                   OutdoorUnitDivisionKeys))
            ' All three conditions must hold: the division is a 70 m target, the outdoor-to-indoor
            ' height item exists, and its second limit is exceeded. Because AndAlso
            ' short-circuits, ContainsKey is tested before the indexer runs, so the indexer never
            ' reads a key that is missing. The same three-part test appears again later for the
            ' capacity ratio.
            If isOver70m = True AndAlso
           Me._tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) = True AndAlso
           Me._tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).IsError2 = True Then
                ' The cap only lowers the limit. Example: a limit of 64 with two outdoor units
                ' becomes 48, and with one unit it becomes 24. A limit of 16 stays 16.
                If Me._tubingSystem.OutdoorUnits.Count > 1 Then
                    If maxIn > 48 Then
                        maxIn = 48
                    End If
                Else
                    If maxIn > 24 Then
                        maxIn = 24
                    End If
                End If
            End If

            ' The count is compared with maxIn after any height cap has been applied. The message
            ' built from text 7202 also shows that capped figure. So when the height rule is
            ' active, a user sees 24 or 48 in the message rather than the model's own limit.
            If Me._tubingSystem.IndoorUnits.Count > maxIn Then
                '$2を接続できる室内機の台数は$1台以下です。
                Dim str As String = Me._root.TextManager.GetFormattedText(7202,
                                                                          maxIn.ToString())
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内機接続台数, str, ErrorLevelKeys.Exclamation, Nothing)
            End If

            ' The typical unit's master is used when no combination is chosen.
            Dim masterOu As FixedOutdoorUnit
            ' masterOu is read once here and is used for both ice thermal storage checks below. A
            ' combination chosen in this run, further below, does not change the value these two
            ' checks have already used.
            masterOu = Me._tubingSystem.SetOutdoorUnit
            If masterOu Is Nothing Then
                masterOu = Me._tubingSystem.OutdoorUnits.Typical.Master
            End If
            '主管に必要な氷蓄熱ユニット
            If Me._tubingSystem.IceThermalStorageUnits.Count > masterOu.NeedIceThermalUnits Then
                ' NeedIceThermalUnits works as both the upper bound and the required count.
                ' Together with the shortfall check below, any count other than the exact figure
                ' is reported, provided that figure is above zero. Example: need 2 and 3 placed
                ' gives text 7203. Need 2 and 1 placed gives text 7205. Need 2 and 2 placed gives
                ' nothing. With need 0, any placed ice unit is reported here.
                Dim str As String = Me._root.TextManager.GetFormattedText(7203,
                                                                      masterOu.NeedIceThermalUnits.ToString())

                '$2を接続できる氷蓄熱ユニットの台数は$1台以下です。
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内機接続台数, str, ErrorLevelKeys.Exclamation, Nothing)
            End If
            '必要台数だけ設置されていない
            If masterOu.NeedIceThermalUnits > 0 AndAlso
           Me._tubingSystem.IceThermalStorageUnits.Count < masterOu.NeedIceThermalUnits Then

                ' A required count of 0 means nothing is required, so this shortfall check is
                ' skipped.
                Dim str As String = Me._root.TextManager.GetFormattedText(7205,
                                                                      masterOu.NeedIceThermalUnits.ToString())
                '氷蓄熱ユニットが必要台数設置されていません
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.氷蓄熱ユニット未設置, str, ErrorLevelKeys.Exclamation, Nothing)
            End If

            ' An empty indoor list is only Information, not Exclamation. The capacity, piping and
            ' wiring checks below need at least one indoor unit.
            If Me._tubingSystem.IndoorUnits.Count = 0 Then
                '室内機が登録されていません
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内機接続台数,
                                                Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 4),
                                                ErrorLevelKeys.Information, Nothing)
            End If

            '構成する室外機が1台の場合に室内機を単独で組み合わせることが出来ない品番
            If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso
           Me._tubingSystem.OutdoorUnitDivision.ForbidAloneIndoorUnit = True AndAlso
           Me._tubingSystem.IndoorUnits.Count = 1 Then
                ' The rule needs the division itself to forbid a lone indoor unit, and exactly one
                ' indoor unit must be placed. An empty indoor list is covered by the Information
                ' entry above instead. Text 68 is added with the typical outdoor unit as its
                ' target.
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内機単独設置エラー,
                                                Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 68),
                                                ErrorLevelKeys.Exclamation, Me._tubingSystem.OutdoorUnits.Typical)
            End If

            '########################
            '# 組み合わせ
            '########################
            If Me._tubingSystem.OutdoorUnits.Count >= 2 Then
                '現在の「室外機機種区分」グループ内の機種区分を取得
                Dim list As New List(Of FixedOutdoorUnitDivision)
                ' This collects each division of the current group once, and only divisions with
                ' SetFlg. A division qualifies when one of its set models shares a key with at
                ' least one placed outdoor unit. The model list itself is not filtered here.
                For Each out As FixedOutdoorUnit In FixedDatas.OutdoorUnits
                    ' Each fixed outdoor model in FixedDatas is treated as a possible set. Its
                    ' SetOutdoorUnits holds the member models. AndAlso makes sure Division is not
                    ' Nothing before GroupKey and SetFlg are read. The Contains test skips a
                    ' division that has already been accepted, so that division is not examined
                    ' again for the later models that share it.
                    If out.Division IsNot Nothing AndAlso
                   list.Contains(out.Division) = False AndAlso
                   out.Division.GroupKey = Me._tubingSystem.OutdoorUnitDivision.GroupKey AndAlso
                   out.Division.SetFlg = True Then

                        ' div is reset for every fixed model. Because of that, a match found for
                        ' one candidate model never carries over to the next candidate in the
                        ' scan.
                        Dim div As FixedOutdoorUnitDivision = Nothing
                        For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                            ' SetOutdoorUnits is walked as DictionaryEntry pairs. Only the Value
                            ' of each pair is used: it is cast to FixedOutdoorUnit and compared
                            ' with the placed unit's model by Key, not by object identity.
                            For Each dic As DictionaryEntry In out.SetOutdoorUnits
                                ' Every placed unit's Master is read here without a Nothing check.
                                If DirectCast(dic.Value, FixedOutdoorUnit).Key = ou.Master.Key Then
                                    div = out.Division
                                    ' This Exit For leaves only the member loop. The loop over
                                    ' placed units is then left through the div test that follows,
                                    ' so the first placed unit that matches ends the search for
                                    ' this candidate.
                                    Exit For
                                End If
                            Next
                            If div IsNot Nothing Then
                                Exit For
                            End If
                        Next
                        If div IsNot Nothing Then
                            ' Divisions are added in the order in which they first appear in the
                            ' fixed model list. That order decides which division is tried first
                            ' in the matching loop below, and the search stops at the first
                            ' division that gives a match.
                            list.Add(div)
                        End If

                    End If
                Next

                '現在の機種区分の組み合わせが可能か確認
                If list.Count > 0 Then
                    ' When no division in the group has a set model that shares a key with any
                    ' placed unit, the list is empty. In that case this block is skipped and no
                    ' combination error is added at all, even with two or more outdoor units.
                    Dim flg As Boolean = False
                    For Each div As FixedOutdoorUnitDivision In list
                        ' The whole fixed model list is scanned again for each division. Only
                        ' models of that division whose slot count equals the number of placed
                        ' units are kept. Example: three placed units are only matched against
                        ' three-member sets, so a two-member or four-member set is never compared.
                        For Each out As FixedOutdoorUnit In FixedDatas.OutdoorUnits
                            ' A candidate must have exactly as many slots as there are placed
                            ' outdoor units.
                            If out.Division Is div AndAlso out.SetOutdoorUnits.Count = Me._tubingSystem.OutdoorUnits.Count Then
                                '登録されている全ての室外機がセットされているか
                                Dim lst As New List(Of Integer)
                                ' Each placed unit claims one slot with a matching model key that
                                ' no other unit has claimed yet. Claimed indexes go into lst and
                                ' are skipped on later passes, so two identical placed units need
                                ' two identical slots in the set.
                                For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                    ' The set's items are read with indexes 1 through Count. The
                                    ' claimed indexes in lst use that same 1-based numbering.
                                    For i As Integer = 1 To out.SetOutdoorUnits.Count
                                        ' Item(i) reads the slot at 1-based index i, and the match
                                        ' is by model Key. A placed unit with no Master fails at
                                        ' this read. The claim test below keeps one slot from
                                        ' serving two placed units.
                                        If DirectCast(out.SetOutdoorUnits.Item(i), FixedOutdoorUnit).Key = ou.Master.Key Then
                                            If lst.Contains(i) = False Then
                                                lst.Add(i)
                                                ' Exit For stops at the first free matching slot, so
                                                ' each placed unit claims at most one slot. When the
                                                ' matching slot is already taken, the loop goes on
                                                ' to the later slots and looks for another slot with
                                                ' the same key.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                Next
                                ' Every placed unit must have claimed a slot. Example: placed
                                ' models A, A, B against slots A, B, B. The first A claims slot 1.
                                ' The second A finds slot 1 taken and no other A. B claims slot 2.
                                ' lst then holds 2 indexes for 3 units, so this candidate fails.
                                If lst.Count = Me._tubingSystem.OutdoorUnits.Count Then
                                    '組み合わせが可能
                                    flg = True

                                    ' The matched set is already the chosen one, so nothing
                                    ' changes.
                                    If out Is Me._tubingSystem.SetOutdoorUnit Then
                                        ' Leaving the candidate loop with flg True also ends the
                                        ' division loop through the test after it. So when the
                                        ' matched set is already the chosen one, no message box
                                        ' and no redraw happen.
                                        Exit For
                                    Else
                                        ' This keeps the user's chosen combination when it has the
                                        ' same members as the matched candidate. Each candidate
                                        ' member removes one matching entry from a copy of the
                                        ' chosen set. An empty copy means both sets hold the same
                                        ' units, so no switch and no message happen.
                                        Dim setFlg As Boolean = True
                                        If Me._tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                            ' Members are only compared when the chosen set has
                                            ' the same number of slots. With a different slot
                                            ' count, or with no chosen set at all, setFlg stays
                                            ' True, and the matched candidate replaces the current
                                            ' choice.
                                            If Me._tubingSystem.SetOutdoorUnit.SetOutdoorUnits.Count = out.SetOutdoorUnits.Count Then
                                                '組み合わせが設定の室外機設定と異なる
                                                Dim list2 As New List(Of FixedOutdoorUnit)
                                                ' The chosen set's members are copied into list2, so
                                                ' the removals below leave the set itself untouched.
                                                ' Duplicate members are kept in the copy, so each
                                                ' occurrence of a member has to be cancelled
                                                ' separately.
                                                For Each sos As FixedOutdoorUnit In Me._tubingSystem.SetOutdoorUnit.SetOutdoorUnits.Values
                                                    list2.Add(sos)
                                                Next
                                                For Each so As FixedOutdoorUnit In out.SetOutdoorUnits.Values
                                                    ' List.Remove drops only the first equal entry. A
                                                    ' candidate member therefore cancels just one copy
                                                    ' of that member. Example: chosen A, A against
                                                    ' candidate A, B leaves one A in list2, so setFlg
                                                    ' stays True and the candidate replaces the choice.
                                                    If list2.Contains(so) = True Then
                                                        list2.Remove(so)
                                                    End If
                                                Next
                                                ' Both sets have the same count, so an empty copy
                                                ' means every chosen member was cancelled by a
                                                ' distinct candidate member. The two sets then hold
                                                ' the same models in possibly different slot orders,
                                                ' and the user's choice is kept.
                                                If list2.Count = 0 Then
                                                    setFlg = False
                                                End If
                                            End If
                                        End If
                                        ' This runs inside the check itself. It opens a modal
                                        ' message box and replaces SetOutdoorUnit, so a check run
                                        ' can change the system and block the UI. maxIn and
                                        ' masterOu were read above from the previous
                                        ' SetOutdoorUnit, so those count checks used the old
                                        ' combination.
                                        If setFlg = True Then
                                            'セットしている室外機と異なる場合はセットしている組み合わせに変更する
                                            MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 60) & vbCrLf & _
                                                            Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 61),
                                                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

                                            ' The information layer is redrawn right after the
                                            ' combination changes, so the drawing shows the new
                                            ' set.
                                            Me._tubingSystem.SetOutdoorUnit = out
                                            Me._tubingSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                                        End If

                                        ' Exit For ends the candidate loop after the first
                                        ' candidate that matches, whether or not it replaced the
                                        ' choice. Later candidates of the same division are never
                                        ' compared, so the earliest matching model in fixed-data
                                        ' order is the one used.
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        ' The first division with a match ends the search.
                        If flg = True Then
                            Exit For
                        End If
                    Next
                    '組み合わせが不可の場合、エラーを表示する。
                    If flg = False Then
                        ' Texts 58 and 59 are joined with a single space into one message. The
                        ' entry has no target object because the combination problem concerns all
                        ' outdoor units together.
                        Dim str As String = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 58) & " " &
                                            Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 59)
                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室外機組コンビネーション, str, ErrorLevelKeys.Exclamation, Nothing)
                        ' With no valid combination, SetOutdoorUnit is cleared here. Every check
                        ' later in this run sees Nothing for it.
                        Me._tubingSystem.SetOutdoorUnit = Nothing
                        Me._tubingSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                    End If
                End If
            End If

            '###################
            '# GHP U1ハイブリッドシステム
            '###################
            If Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム OrElse
           Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル Then
                ' This applies only to a 560-size typical outdoor unit with exactly one indoor
                ' unit. The error is raised when that unit's model key is in the list below.
                If Me._tubingSystem.OutdoorUnits.Typical.Master.UnitSize = 560 AndAlso
               Me._tubingSystem.IndoorUnits.Count = 1 Then
                    '品番で判断する
                    Dim lst As New List(Of Integer)(New Integer() _
                                                    {10953, 11571,
                                                     11001, 11002, 11008, 11011,
                                                     11573})
                    ' Select Case on a Boolean is used here: True adds the entry and Case Else
                    ' does nothing. With exactly one indoor unit, ItemAt(0) is that unit, and its
                    ' model Key is looked up in the list. The entry reuses text 68 from the
                    ' lone-indoor rule, filed under the large-space type with no target.
                    Select Case lst.Contains(Me._tubingSystem.IndoorUnits.ItemAt(0).Master.Key)
                        Case True
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP大空間室内機台数,
                                                            Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 68),
                                                            ErrorLevelKeys.Exclamation, Nothing)
                        Case Else
                            'エラーとしない
                    End Select
                End If
            End If
            '###################
            ' GHP大空間
            '###################
            If Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_S1_大空間 OrElse Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T1大空間 OrElse Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T2大空間 OrElse Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル Then
                ' Each outdoor unit requires exactly 6 indoor units. Example: 2 outdoor units need
                ' exactly 12, and 11 or 13 is an error. An empty indoor list is not reported here.
                Dim n As Integer = Me._tubingSystem.OutdoorUnits.Count * 6
                ' The fixed text 64 is added as it is. The required count n is not written into
                ' the message. Example: 3 outdoor units need exactly 18 indoor units, and 17 or 19
                ' each add one entry.
                If Me._tubingSystem.IndoorUnits.Count > 0 AndAlso Me._tubingSystem.IndoorUnits.Count <> n Then
                    '$2を接続できる室内機の台数は$1台です。
                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP大空間室内機台数, Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 64), ErrorLevelKeys.Exclamation, Nothing)
                End If
            End If

            '#############################
            '# GHPハイパワー室外組合せエラー(S-GWH850/Z850)
            '#############################
            If ouSpecialActionKey = OutdoorUnitSpecialActionKeys.GHP_SGWH850orSGWZ850 Then
                ' Only the 850 and 710 sizes are accepted. One entry is added per unit of another
                ' size, so three such units give three entries.
                For Each __ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                    ' Units without a Master are passed over and add nothing. The key that turns
                    ' this rule on comes from the first keyed unit only, so every other unit is
                    ' judged by its size alone, whatever its own special key is.
                    If __ou.Master IsNot Nothing AndAlso __ou.Master.UnitSize <> 850 AndAlso __ou.Master.UnitSize <> 710 Then
                        Dim str As String = ""

                        ' The message is chosen by application mode. Any other mode leaves it
                        ' empty.
                        Select Case Me._root.ApplicationMode
                            ' Both mode texts are fixed literals rather than text resources. The
                            ' Japanese text is used in domestic mode and the English text in
                            ' overseas mode.
                            Case Root.ApplicationModeKeys.国内
                                str = "室外機のS-GWH850およびS-GWZ850は、850形同士または850形と710形のみ組合せ可能です。"
                            Case Root.ApplicationModeKeys.海外版
                                str = "For the outdoor unit U-30GE3E5, it is only possible to make combination of U-30GE3E5 each other or U-30GE3E5 and U-25GE3E5."
                        End Select

                        ' The entry is added even when str is still empty, so there is always one
                        ' entry per unit of another size, whatever the application mode is.
                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHPハイパワー室外組合せ,
                                                        str, ErrorLevelKeys.Exclamation, Nothing)

                    End If
                Next
            End If

            ' This flag holds the verdict of whichever of the two key-specific rules below
            ' applies. With any other special key it stays False, and the shared message is never
            ' added.
            Dim notIdenticalOu850Flg As Boolean = False
            ' In this mode, a single entry covers any number of units that are not 850 or 710.
            If ouSpecialActionKey = OutdoorUnitSpecialActionKeys.GHP_TGWH850orTGWZ850 Then
                For Each __ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                    If __ou.Master IsNot Nothing Then
                        ' Example: sizes 850, 710 and 560. The 560 unit sets the flag, and one
                        ' entry is added after the loop. Sizes 850 and 710 alone leave the flag
                        ' False.
                        If __ou.Master.UnitSize <> 850 AndAlso __ou.Master.UnitSize <> 710 Then
                            notIdenticalOu850Flg = True
                        End If
                    End If
                Next
                'W Multiの室外機の組み合わせ条件に"710とＸＸＸＸ"が登場したため、別扱いとした（2017.11.13）
            ElseIf ouSpecialActionKey = OutdoorUnitSpecialActionKeys.GHP_T1_WMulti Then
                ' Under the W-Multi key, an 850-key unit is accepted only when at least one
                ' 710-size unit is also present. Two 850-key units with no 710 raise the error.
                Dim flg850 As Boolean = False
                ' flg710 is judged by unit size, while flg850 is judged by each unit's own special
                ' key. The system-wide key in this branch is the W-Multi key, so a unit's size
                ' alone does not tell whether it belongs to the 850 family.
                Dim flg710 As Boolean = False
                For Each __ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                    If __ou.Master IsNot Nothing Then
                        If __ou.Master.UnitSize = 710 Then
                            flg710 = True
                        End If
                        ' Example: an 850-key unit together with a 560 unit sets flg850 but not
                        ' flg710, so the error is raised. Adding a 710-size unit to the same
                        ' system clears the error.
                        If __ou.Master.SpecialActionKey = OutdoorUnitSpecialActionKeys.GHP_TGWH850orTGWZ850 Then
                            flg850 = True
                        End If
                    End If
                Next
                ' A W-Multi system that contains no 850-key unit never raises this error, whatever
                ' the sizes of its units.
                If flg850 = True AndAlso flg710 = False Then
                    notIdenticalOu850Flg = True
                End If
            End If
            If notIdenticalOu850Flg = True Then
                Dim str As String = ""
                ' As in the first 850 rule, the message depends on the mode. In a mode that is not
                ' handled here, the entry is added with an empty message.
                Select Case Me._root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        str = "室外機のT-GWH850およびT-GWZ850は、850形同士または850形と710形のみ組合せ可能です。"
                    Case Root.ApplicationModeKeys.海外版
                        str = "For the outdoor unit U-30GE3E5, it is only possible to make combination of U-30GE3E5 each other or U-30GE3E5 and U-25GE3E5."
                End Select
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHPハイパワー室外組合せ,
                                                    str, ErrorLevelKeys.Exclamation, Nothing)
            End If

            'GHP_マルチフロア混在設置_224_280複数
            If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                ' Only the first indoor unit is checked for the 1120 size.
                Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                    ' Both listed groups share the 1120 rule. Any other group leaves this Select
                    ' Case without doing anything.
                    Case OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル
                        '1120
                        If Me._tubingSystem.IndoorUnits.Count > 0 Then
                            If Me._tubingSystem.IndoorUnits.ItemAt(0).Master.UnitSize = 1120 Then
                                Dim str As String = "室内機1120形には、ハイパワーエクセル室外機は接続できません。"
                                ' The entry targets the first outdoor unit, ItemAt(0). Indoor
                                ' units of size 1120 later in the list are not looked at.
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHPハイパワー室外組合せ, str, ErrorLevelKeys.Exclamation, Me._tubingSystem.OutdoorUnits.ItemAt(0))
                            End If
                        End If
                End Select
            End If

            '###################
            ' GHPでマルチとWマルチは組合せ出来ない
            '###################
            If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                ' The two counters sort each placed unit into normal multi or W-multi. Only the
                ' groups listed below fill them. Any other group leaves both counters at 0, so the
                ' error can never fire for it.
                If Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                    Dim normalMultiCount As Integer = 0
                    Dim hiPowerMultiCount As Integer = 0
                    If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                        Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.GHP_M1
                                For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                    ' For this domestic group, units are classed by tubing table
                                    ' key 29 rather than by special action key.
                                    If ou.Master.TubingTableKey = 29 Then
                                        ' Example: one unit on tubing table key 29 and one on
                                        ' another table give counts of 1 and 1, which raises the
                                        ' error below. Two units on table 29 give counts of 0 and
                                        ' 2, which does not.
                                        hiPowerMultiCount += 1
                                    Else
                                        normalMultiCount += 1
                                    End If
                                Next
                            Case OutdoorUnitGroupKeys.GHP_T1マルチ, OutdoorUnitGroupKeys.GHP_T2マルチ, _
                            OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル, _
                            OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_A1マルチ, _
                            OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, _
                            OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                                For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                    ' Units without a special key count as normal multi. Units
                                    ' with any special key count as W-multi.
                                    If ou.Master.SpecialActionKey = OutdoorUnitSpecialActionKeys.None Then
                                        ' The ElseIf tests the exact opposite of the If, so every
                                        ' unit lands in one of the two counters.
                                        normalMultiCount += 1
                                    ElseIf ou.Master.SpecialActionKey <> OutdoorUnitSpecialActionKeys.None Then
                                        hiPowerMultiCount += 1
                                    End If
                                Next
                            Case Else
                                'なにもしない

                        End Select

                    ElseIf (Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
                        ' Overseas mode covers only these three groups and always sorts units by
                        ' their special key.
                        Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_A1マルチ, OutdoorUnitGroupKeys.GHP_A2マルチ
                                For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                    If ou.Master.SpecialActionKey = OutdoorUnitSpecialActionKeys.None Then
                                        normalMultiCount += 1
                                    ElseIf ou.Master.SpecialActionKey <> OutdoorUnitSpecialActionKeys.None Then
                                        hiPowerMultiCount += 1
                                    End If
                                Next
                            Case Else
                                'なにもしない

                        End Select
                    End If
                    ' The error is raised only when both kinds are present. Each unit's Master is
                    ' read without a Nothing check.
                    If normalMultiCount > 0 AndAlso hiPowerMultiCount > 0 Then
                        'エラー表示
                        Dim str As String = ""
                        ' The message is chosen by mode, like the other fixed messages in this
                        ' method. The entry targets the first outdoor unit.
                        Select Case Me._root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                str = "GHPマルチ室外機とWマルチ室外機は組合せできません。"
                            Case Root.ApplicationModeKeys.海外版
                                str = "It is impossible to make combination between GHP multiple outdoor unit and W-multiple outdoor unit."
                        End Select
                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室外機組コンビネーション, str, ErrorLevelKeys.Exclamation, Me._tubingSystem.OutdoorUnits.ItemAt(0))
                    End If
                End If
            End If

            '############################
            '# ツイン専用室内機
            '############################
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' A key of 0 means no twin-only model was found. Only the first twin-only model
                ' found is checked, and other twin-only models are not counted.
                Dim twinOnlyModelKey As Integer = 0
                ' The first twin-only model in indoor list order is chosen. Units without a Master
                ' are passed over. With two different twin-only models, only the earlier one is
                ' counted and named in the message.
                For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                    If indoor.Master IsNot Nothing Then
                        If indoor.Master.TwinOnly = True Then
                            twinOnlyModelKey = indoor.Master.Key
                            Exit For
                        End If
                    End If
                Next
                If twinOnlyModelKey <> 0 Then
                    Dim cnt As Integer = 0
                    Dim errorFlg As Boolean = False
                    ' cnt counts only indoor units of exactly that model. Other models, including
                    ' other twin-only models, are not counted, so any mixture of models makes the
                    ' count test below fail.
                    For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                        If indoor.Master IsNot Nothing Then
                            If indoor.Master.Key = twinOnlyModelKey Then
                                cnt += 1
                            End If
                        End If
                    Next
                    ' Exactly 2 units, both of that model, with no other indoor units, and an
                    ' outdoor size equal to twice the indoor size pass. Example: two 56 units with
                    ' a 112 outdoor unit pass. With a 140 outdoor unit, or with a third indoor
                    ' unit, the error is raised.
                    If cnt = 2 And Me._tubingSystem.IndoorUnits.Count = cnt Then
                        '2台以上であり、全台数が同じ品番（2台を想定、3台以上のチェックはしていない）
                        'ツイン台数で2台あり、かつ、外機がツインサイズの場合はエラーとしない
                        If Me._tubingSystem.OutdoorUnits.Typical.Master.UnitSize <> Me._tubingSystem.IndoorUnits.ItemAt(0).Master.UnitSize * 2 Then
                            ' The system has exactly two indoor units here and both are the twin
                            ' model, so ItemAt(0) is one of them. The outdoor size is taken from
                            ' the typical unit's UnitSize.
                            errorFlg = True
                        Else
                            'エラーとしない
                        End If
                    Else
                        ' Any count other than exactly two, or any other indoor unit in the
                        ' system, ends here. Example: one twin-only unit alone, or two twin-only
                        ' units together with a third unit of another model.
                        errorFlg = True
                    End If
                    If errorFlg = True Then
                        ' The message is built from the fixed model data for the twin key. It
                        ' names the model and asks for an outdoor size of twice the indoor
                        ' UnitSize. Example: an indoor size of 56 asks for a 112 outdoor unit and
                        ' two units of that model. The entry targets the first indoor unit.
                        Dim str As String = "室内機 " &
                                            FixedDatas.IndoorUnits(twinOnlyModelKey).ModelName & "はツイン接続専用です。"
                        str &= vbCrLf & "必ず" & (FixedDatas.IndoorUnits(twinOnlyModelKey).UnitSize * 2).ToString() & "形の室外機と、"
                        str &= FixedDatas.IndoorUnits(twinOnlyModelKey).ModelName & "を2台組み合わせてください。"
                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.ツイン接続専用室内機, str, ErrorLevelKeys.Exclamation, Me._tubingSystem.IndoorUnits.ItemAt(0))
                    End If
                End If '.ツイン専用

                ' The concentration checks sit inside the domestic-only block. They are skipped
                ' when the division sets LimitDensityDisableFlag. When there is no division, they
                ' still run.
                If Me._tubingSystem.OutdoorUnitDivision Is Nothing OrElse Me._tubingSystem.OutdoorUnitDivision.LimitDensityDisableFlag = False Then

                    Dim m3 As Double
                    ' GetRefrigerantAmount(False) gives the amount that the messages label in kg.
                    ' The room ratio and the bottom-floor ratio both divide this same value.
                    m3 = Me._tubingSystem.GetRefrigerantAmount(False)
                    Dim roomCapacity As Double
                    ' RoomCapacity is the volume that the message labels as the smallest room, in
                    ' m3. The ratio j0 is therefore the amount divided by that volume.
                    roomCapacity = Me._tubingSystem.RoomCapacity

                    Dim j0 As Double = 0
                    If roomCapacity <> 0 Then
                        ' The ratio is rounded to 3 decimals before it is compared. Example: 12.7
                        ' kg over 30 m3 gives 0.4233, rounded to 0.423, which is above 0.42 and an
                        ' error. 12.6 kg over 30 m3 gives exactly 0.420, which is not. A room
                        ' capacity of 0 leaves the ratio at 0, so no concentration error is
                        ' raised.
                        j0 = Math.Round(m3 / roomCapacity, 3)
                    End If
                    If j0 > 0.42 Then
                        Dim str4 As String = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 49)

                        ' str5 prints the amount with three decimals and the room volume with one,
                        ' for example 12.700 kg and 30.0 m3. The same text is used inside the main
                        ' message and again in SubMessage.
                        Dim str5 As String = "冷媒量(" & m3.ToString("0.000") & "kg)" & " " & "最小居室容量(" &
                                             roomCapacity.ToString("0.0") & "m3)"
                        str4 &= "で基準値を超えています。" & " " & str5 & "　"
                        str4 &= Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 51)
                        Dim ei As ErrorListItem = _
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.限界濃度, str4, ErrorLevelKeys.Exclamation, Nothing)
                        ' SubMessage holds the figures and text 51 separated by a line break,
                        ' while the main message keeps them on one line. Only this entry gets a
                        ' SubMessage, so the return value of Add is kept in ei.
                        ei.SubMessage = str5 & vbCrLf & Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 51)
                    End If

                    '下　0.42 エラー
                    '下　0.39 チェック

                    Dim bottomRoomCapacity As Double = Me._tubingSystem.BottomRoomCapacity
                    ' jo stays 0 when BottomRoomCapacity is 0, so neither bottom-floor branch
                    ' fires. Otherwise the ratio uses the same refrigerant amount as the room
                    ' check.
                    Dim jo As Double = 0
                    If bottomRoomCapacity <> 0 Then
                        ' This is the same rounding for the bottom floor. Above 0.42 the message
                        ' ends with text 53. Above 0.39 up to 0.42 it ends with text 52. Both
                        ' cases are recorded as Exclamation under the same error type.
                        jo = Math.Round(m3 / Me._tubingSystem.BottomRoomCapacity, 3)
                    End If

                    If jo > 0.42 Then
                        Dim str6 As String = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50)
                        Dim str7 As String = "冷媒量(" & m3.ToString("0.000") & "kg)" & " 最小居室容量(" &
                                             bottomRoomCapacity.ToString("0.0") & "m3)"
                        str6 &= "で基準値を超えています。 " & str7 & "　"
                        str6 &= Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 53)
                        ' Both bottom-floor branches file their entry under the bottom-floor type,
                        ' which is separate from the room type. One run can therefore list a room
                        ' entry and a bottom-floor entry together.
                        Dim ei As ErrorListItem = Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.限界濃度_最下層階, str6, ErrorLevelKeys.Exclamation, Nothing)
                        ei.SubMessage = str7 & vbCrLf & Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 53)
                    ElseIf jo > 0.39 Then
                        Dim str6 As String = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50)
                        Dim str7 As String = "冷媒量(" & m3.ToString("0.000") & "kg)" & " 最小居室容量(" &
                                             bottomRoomCapacity.ToString("0.0") & "m3)"
                        str6 &= "で基準値を超えています。 " & str7 & "　"
                        str6 &= Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 52)
                        Dim ei As ErrorListItem = Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.限界濃度_最下層階, str6, ErrorLevelKeys.Exclamation, Nothing)
                        ei.SubMessage = str7 & vbCrLf & Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 52)
                    End If
                End If
            End If '.Japan

            'サイズアップチェック
            Dim sizeUp As Boolean = False
            ' One tube marked as size-upped is enough to add the reducer warning once.
            For Each t As Tube In Me._tubingSystem.Tubes
                ' The loop keeps running after a hit, but it only sets the same flag again. The
                ' result is the same as stopping at the first size-upped tube.
                If t.SizeUpped = True Then
                    sizeUp = True

                End If
            Next
            If sizeUp = True Then
                Dim str As String = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 70)
                ' The '|' characters in resource text 70 become spaces so the message reads as one
                ' line.
                str = str.Replace("|"c, " "c)
                ' Text 71 is appended after a single space. The same two-part message is built
                ' again for the main-tube case below, so both routes give identical text.
                str &= " " & Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 71)

                ' Reducer warnings are recorded at Check level with no target. Both routes use the
                ' same type key, so the list shows at most one reducer warning.
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.現地手配レデューサ必要警告, str, ErrorLevelKeys.Check, Nothing)

            End If
            Select Case Me._root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' For domestic systems, a sized-up main tube adds the same warning. This
                    ' happens only when no tube already triggered it, so the warning appears at
                    ' most once.
                    If sizeUp = False AndAlso Me._tubingSystem.MainTube IsNot Nothing Then
                        If Me._tubingSystem.MainTube.SizeUpIndex > 0 _
           AndAlso Me._tubingSystem.MainTube.Master IsNot Nothing Then

                            Dim str As String = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 70)
                            str = str.Replace("|"c, " "c)
                            str &= " " & Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 71)

                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.現地手配レデューサ必要警告, str, ErrorLevelKeys.Check, Nothing)

                        End If
                    End If

                Case Root.ApplicationModeKeys.海外版

                    ' The overseas oil warning needs a GHP division limited to 2 outdoor units and
                    ' more than one unit placed.
                    Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                        ' Only the W-Multi GE group is handled here. Example: that group with a
                        ' division limit of 2 and two placed units adds the oil note. One placed
                        ' unit, or a division limit of 3, adds nothing.
                        Case OutdoorUnitGroupKeys.GHP_M1_Wマルチ_GE
                            If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                                If Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP AndAlso Me._tubingSystem.OutdoorUnitDivision.MaxOutdoorUnits = 2 Then
                                    If Me._tubingSystem.OutdoorUnits.Count > 1 Then
                                        Dim str As String = "When using in W Multi system, additional oil charge for a system is required in the local field. Check it separately."
                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_現地手配オイル追加必要警告, str, ErrorLevelKeys.Check, Nothing)
                                    End If
                                End If
                            End If
                    End Select

            End Select

            '############################################################################
            '# 室内機容量比
            '#############################################################################
            If Me._tubingSystem.OutdoorUnits.Count > 0 And Me._tubingSystem.IndoorUnits.Count > 0 Then
                ' Both ratio limits start from the typical unit's master. The group rules below
                ' can replace them.
                Dim cl_1_hrate As Double
                ' The upper and lower limits are compared below with the cooling ratio from the
                ' system indexer, and the messages print them next to a percent sign. Starting
                ' both from the typical unit means a group without a special rule uses the model's
                ' own range.
                cl_1_hrate = Me._tubingSystem.OutdoorUnits.Typical.Master.MaxCapacityRatio '室内外容量比

                Dim cl_1_lrate As Double
                cl_1_lrate = Me._tubingSystem.OutdoorUnits.Typical.Master.MinCapacityRatio '室内外容量比

                'GHP マルチ100%
                If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                    ' Only the upper limit is replaced for these domestic groups. The lower limit
                    ' stays the typical unit's value unless the W-multi rule below changes it.
                    Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_T1マルチ, OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル, OutdoorUnitGroupKeys.GHP_T2マルチ, _
                                    OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, _
                                    OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_A1マルチ, _
                                    OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, _
                                    OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル

                            ' Domestic GHP multi groups take their upper limit from the system
                            ' rather than the unit master.
                            cl_1_hrate = Me._tubingSystem.GetT1MultiMaxCapacityRatio()
                        Case Else
                            'なにもしない

                    End Select

                ElseIf (Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
                    Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_A1マルチ, OutdoorUnitGroupKeys.GHP_A2マルチ, OutdoorUnitGroupKeys.GHP_ハイブリッド _
                             , OutdoorUnitGroupKeys.GHP_M1_Wマルチ_GE
                            ' The overseas list differs from the domestic one and includes the
                            ' hybrid group and the W-Multi GE group. As in domestic mode, only the
                            ' upper limit is replaced.
                            cl_1_hrate = Me._tubingSystem.GetT1MultiMaxCapacityRatio()

                        Case Else
                            'なにもしない

                    End Select
                End If

                'GHP Wマルチ
                Dim cl_1_W_f As Boolean = False
                ' W-multi means a GHP division limited to 2 units with exactly 2 placed. At least
                ' one unit must carry a special key.
                If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _
                Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP AndAlso _
                Me._tubingSystem.OutdoorUnitDivision.MaxOutdoorUnits = 2 AndAlso _
                Me._tubingSystem.OutdoorUnits.Count = 2 Then
                    ' The loop stops at the first unit that has a special key. Example: two units,
                    ' one with key None and one with a W-multi key, set the flag. Two units that
                    ' both have None leave the flag False, so the normal lower limit is kept.
                    For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                        If ou.Master.SpecialActionKey <> OutdoorUnitSpecialActionKeys.None Then
                            cl_1_W_f = True
                            Exit For
                        End If
                    Next
                End If

                If cl_1_W_f = True Then
                    ' The W-multi lower limit is derived from the unit master's lower limit.
                    cl_1_lrate = Me._tubingSystem.GetGHP_WmultiMinimunCapacityRate(cl_1_lrate)
                End If

                ' This repeats the isOver70m height test used for the indoor count cap. When it
                ' holds, the upper limit is set to 100.0, overriding any group value chosen above,
                ' and the oil and high-fresh notes below are added.
                If isOver70m = True _
            AndAlso Me._tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) = True _
            AndAlso Me._tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).IsError2 = True Then
                    cl_1_hrate = 100.0 '制限なし

                    If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) Then

                        For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                            If ou.Master IsNot Nothing Then
                                ' A model limit of 0 falls back to the division's limit. Units
                                ' limited to fewer than 2 add one Check entry at most.
                                Dim outMax As Integer = ou.Master.MaxOutdoorUnits
                                ' The division's MaxOutdoorUnits is read only when the model's own
                                ' limit is 0. Example: a model limit of 0 with a division limit of
                                ' 1 gives 1, so text 73 is added. A model limit of 4 adds nothing.
                                If outMax = 0 Then outMax = ou.Master.Division.MaxOutdoorUnits
                                If outMax < 2 Then
                                    Dim str As String = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 73)
                                    str = str.Replace("|"c, " "c)
                                    str &= " " & Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 71)
                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_高低差70m_マルチ_室外機容量, str, ErrorLevelKeys.Check, Nothing)
                                    Exit For
                                End If
                            End If
                        Next

                    ElseIf (Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
                        Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                            ' The M1 GE group gets one fixed oil note whatever the unit sizes are.
                            ' Every other overseas group adds the note only when some unit is 13
                            ' HP or less.
                            Case OutdoorUnitGroupKeys.GHP_M1_GE
                                Dim str As String = "If the maximum height different of the outdoor and indoor unit system exceeds 50m, additional oil charge for a system is required in the local field. Contact us separately."
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_高低差70m_マルチ_室外機容量, str, ErrorLevelKeys.Check, Nothing)
                            Case Else
                                For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                                    If ou.Master IsNot Nothing Then
                                        ' Overseas units of 13 HP or less add the oil note once.
                                        If ou.Master.HorsePower <= 13 Then
                                            Dim str As String = "If the maximum height different of the outdoor and indoor unit system exceeds 50m, additional oil charge for a system is required for 8 - 13 HP models in the local field. Contact us separately."
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_高低差70m_マルチ_室外機容量, str, ErrorLevelKeys.Check, Nothing)
                                            ' Exit For keeps the note to one entry, even when
                                            ' several units are 13 HP or less.
                                            Exit For
                                        End If
                                    End If
                                Next
                        End Select
                    End If

                    ' hifreshF is never reset inside the loop, but the loop ends as soon as the
                    ' flag becomes True. So at most one entry is added, and it names no unit.
                    Dim hifreshF As Boolean = False
                    For Each ind As IndoorUnit In Me._tubingSystem.IndoorUnits
                        If ind.Master IsNot Nothing Then
                            ' An indoor unit qualifies by high-fresh flag on its model or
                            ' division, or by 8 HP or more. Once any unit qualifies, one entry is
                            ' added and the loop stops.
                            If ind.Master.HighFreshFlg = True OrElse _
                       ind.MasterDivision.HighFreshFlg = True Then
                                ' MasterDivision is read only when the model's own flag is False,
                                ' because OrElse short-circuits.
                                hifreshF = True
                            End If
                            ' Example: a 10 HP indoor unit with neither high-fresh flag still
                            ' qualifies, and so does an 8 HP unit. A 6 HP unit without a flag does
                            ' not.
                            If ind.Master.HorsePower >= 8 Then
                                hifreshF = True
                            End If
                            If hifreshF = True Then
                                Dim str As String = ""
                                Select Case Me._root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        str = Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 74)
                                        str = str.Replace("|"c, " "c)
                                        str &= " " & Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 71)
                                    Case Root.ApplicationModeKeys.海外版
                                        str = "If the maximum height different of the outdoor and indoor unit system exceeds 50m, it is impossible to include the high-fresh type of indoor unit more than 22.4kW. Check it separately."
                                End Select
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_高低差70m_ハイフレッシュ_容量制限,
                                                                str, ErrorLevelKeys.Exclamation, Nothing)
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' passwordMsg can be set by either of two routes below: the password-managed
                ' indoor height branch or the domestic 30 m interval branch. The outdoor-to-indoor
                ' height route never sets it.
                Dim passwordMsg As String = ""
                ' For password-managed divisions, an outdoor-indoor height beyond the second limit
                ' lifts the upper limit. An indoor-indoor height beyond it does too, and also adds
                ' the reason suffix.
                If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso Me._tubingSystem.OutdoorUnitDivision.PasswordManegement = True Then
                    If Me._tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室外室内高低差) = True AndAlso
                   Me._tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差).IsError2 = True Then
                        ' The outdoor-to-indoor height item lifts the limit without any reason
                        ' text. The indoor-to-indoor item below both lifts the limit and sets the
                        ' reason.
                        cl_1_hrate = 100.0 '制限なし
                    End If
                    If Me._tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) = True AndAlso
                       Me._tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).IsError2 = True Then
                        cl_1_hrate = 100.0 '制限なし
                        '室内高低差の場合もあるので４連１２連など「制限」は追記しない
                        passwordMsg = " (室内間最大高低差が15mを超えているため)"
                    End If
                End If

                Select Case Me._root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        ' Domestic divisions with the 30 m indoor interval rule lift the upper
                        ' limit the same way.
                        If Me._tubingSystem.IsIndoorUnitVerticalInterval30m(Me._tubingSystem.OutdoorUnitDivision) = True AndAlso
                           Me._tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.室内間高低差) = True AndAlso
                           Me._tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.室内間高低差).IsError2 = True Then
                            ' This lift applies even to divisions without password management, as
                            ' long as IsIndoorUnitVerticalInterval30m returns True and the indoor
                            ' height item has its second limit exceeded.
                            cl_1_hrate = 100.0 '制限なし
                            passwordMsg = " (室内間最大高低差が15mを超えているため)"
                        End If

                        ' The indexer gives the cooling capacity ratio in percent, which is why it
                        ' is compared with 130 below.
                        If Me._tubingSystem(CoolHeatKeys.冷房) > cl_1_hrate Then
                            '室内機容量比が$1 / $2%を超えています。
                            Dim str As String = Me._root.TextManager.GetFormattedText(7236, Me._tubingSystem(CoolHeatKeys.冷房).ToString(), cl_1_hrate.ToString())

                            ' The reason text is appended only here. Example: a cooling ratio of
                            ' 135 with the limit lifted to 100 gives text 7236 with 135 and 100,
                            ' followed by the indoor height reason.
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str & passwordMsg, ErrorLevelKeys.Exclamation, Nothing)
                            ' The reason suffix is attached only to the over-limit message.
                            passwordMsg = ""

                        ElseIf Me._tubingSystem(CoolHeatKeys.冷房) < cl_1_lrate Then
                            '室内機容量比が$1 / $2%未満です。
                            Dim str As String = Me._root.TextManager.GetFormattedText(7237, Me._tubingSystem(CoolHeatKeys.冷房).ToString(), cl_1_lrate.ToString("#.##"))
                            ' The lower limit is formatted with "#.##", so 50 prints as 50 and
                            ' 52.5 prints as 52.5. The upper limit uses the default ToString. The
                            ' under-limit message never carries the height reason.
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Exclamation, Nothing)

                        End If

                    ' Overseas mode compares against the same two limits but never appends
                    ' passwordMsg, even when the password route has set it above.
                    Case Root.ApplicationModeKeys.海外版
                        If Me._tubingSystem(CoolHeatKeys.冷房) > cl_1_hrate Then
                            '室内機容量比が$1 / $2%を超えています。
                            Dim str As String = Me._root.TextManager.GetFormattedText(7236, Me._tubingSystem(CoolHeatKeys.冷房).ToString(), cl_1_hrate.ToString())
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Exclamation, Nothing)

                        ElseIf Me._tubingSystem(CoolHeatKeys.冷房) < cl_1_lrate Then
                            '室内機容量比が$1 / $2%未満です。
                            Dim str As String = Me._root.TextManager.GetFormattedText(7237, Me._tubingSystem(CoolHeatKeys.冷房).ToString(), cl_1_lrate.ToString("#.##"))
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Exclamation, Nothing)

                        End If

                        ' For these overseas groups, a ratio above 130 adds a Check note. This
                        ' happens even when the ratio is within the upper limit.
                        If Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way Then
                            ' These 130% notes are Check level and come in addition to any
                            ' Exclamation entry from the comparison above. Example: a ratio of 140
                            ' with an upper limit of 130 gives both an over-limit error and this
                            ' note.
                            If Me._tubingSystem(CoolHeatKeys.冷房) > 130 Then
                                Dim str As String = ""
                                str = "The indoor/outdoor capacity ratio exceeds 130 %." & vbNewLine
                                str &= "If the following conditions are satisfied, the effective range is above 130 % and below 200 %." & vbNewLine
                                str &= "1. Obey the limited number of connectable indoor units." & vbNewLine
                                str &= "2. The lower limit of operating range for heating outdoor" & vbNewLine
                                str &= "   temperature is limited to -10°CWB (standard -25°CWB)." & vbNewLine
                                str &= "3. Simultaneous operation is limited to less than 130 % of connectable indoor units."
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Check, Nothing)

                            End If
                        ElseIf Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                            If Me._tubingSystem(CoolHeatKeys.冷房) > 130 Then
                                Dim str As String = ""
                                str = "The indoor/outdoor capacity ratio exceeds 130 %." & vbNewLine
                                str &= "If the following conditions are satisfied, the effective range is above 130 % and below 200 %." & vbNewLine
                                str &= "1. Obey the limited number of connectable indoor units." & vbNewLine
                                str &= "2. The lower limit of operating range for heating outdoor" & vbNewLine
                                str &= "   temperature is limited to -10°CWB (standard -25°CWB)." & vbNewLine
                                str &= "3. Simultaneous operation is limited to less than 130 % of connectable indoor units."
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Check, Nothing)

                            End If

                        ElseIf Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_8_10HP Then
                            If Me._tubingSystem(CoolHeatKeys.冷房) > 130 Then
                                Dim str As String = ""
                                str = "The indoor/outdoor capacity ratio exceeds 130 %." & vbNewLine
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Check, Nothing)

                            End If
                        ElseIf Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2 Then
                            If Me._tubingSystem(CoolHeatKeys.冷房) > 130 Then
                                Dim str As String = ""
                                str = "The indoor/outdoor capacity ratio exceeds 130 %." & vbNewLine
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Check, Nothing)

                            End If
                        ElseIf Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32 Then
                            If Me._tubingSystem(CoolHeatKeys.冷房) > 130 Then
                                Dim str As String = "The indoor/outdoor capacity ratio exceeds 130 %." & vbNewLine
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Check, Nothing)

                            End If
                        ElseIf Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_8_10HP_LZ2_R32 Then
                            If Me._tubingSystem(CoolHeatKeys.冷房) > 130 Then
                                Dim str As String = "The indoor/outdoor capacity ratio exceeds 130 %." & vbNewLine
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内外容量比, str, ErrorLevelKeys.Check, Nothing)

                            End If
                        End If
                End Select


                ' This and the GHP checks below run only when there is at least one outdoor and
                ' one indoor unit.
                Check_HighFresh(True)

                ' There are three GHP routes here. The floor-multi-mix group always runs
                ' Check_GHP_FloorMultiMix. Three groups never run it. Every other group runs it
                ' only when it is listed for the current mode below. This Select reads the
                ' system's GroupKey rather than the division's.
                If Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                    Select Case Me._tubingSystem.GroupKey
                        Case OutdoorUnitGroupKeys.GHP_M1マルチフロア混合
                            Check_GHP_FloorMultiMix(True)

                        ' These groups skip the floor-multi-mix check. The direct expansion coil
                        ' check still runs for every GHP group.
                        Case OutdoorUnitGroupKeys.GHP_M1, OutdoorUnitGroupKeys.GHP_M1_Wマルチ, OutdoorUnitGroupKeys.GHP_S1_エクセルプラス
                            'なにもしない

                        Case Else
                            Dim flg As Boolean = False
                            If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) Then

                                '【国内】
                                Select Case Me._tubingSystem.GroupKey
                                    Case OutdoorUnitGroupKeys.GHP_T1マルチ, OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ, OutdoorUnitGroupKeys.GHP_S3_エクセルプラス, OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル, _
                                    OutdoorUnitGroupKeys.GHP_T2マルチ, _
                                    OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム, _
                                    OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_A1マルチ, _
                                    OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル, OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, _
                                    OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル

                                        flg = True
                                    Case Else
                                        'なにもしない

                                End Select

                            ElseIf (Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版) Then
                                '【海外】
                                Select Case Me._tubingSystem.GroupKey

                                    Case OutdoorUnitGroupKeys.GHP_U1マルチ, OutdoorUnitGroupKeys.GHP_A1マルチ, OutdoorUnitGroupKeys.GHP_A2マルチ, OutdoorUnitGroupKeys.GHP_ハイブリッド, _
                                         OutdoorUnitGroupKeys.GHP_M1_Wマルチ_GE
                                        flg = True
                                    Case Else
                                        'なにもしない

                                End Select
                            End If
                            If flg = True Then
                                Check_GHP_FloorMultiMix(True)
                            End If

                    End Select
                    ' The coil check runs after the floor-mix step for every GHP division, in that
                    ' order.
                    Check_GHP_DirectExpansionCoil(True)
                End If


                '配管接続
                If (range = ErrorCheckRangeKeys.All Or range = ErrorCheckRangeKeys.冷媒配管) Then
                    ' The range filter applies only to piping, control wiring and power wiring.
                    ' Those three run only with at least one outdoor and one indoor unit. All
                    ' other checks run for every range.
                    If Me._tubingSystem.Tubes.Count > 0 Then

                        '冷媒配管接続
                        If Me._tubingSystem.TubingError = True Then
                            ' TubingError is a flag already held by the system. When it is set,
                            ' one text-6 entry with no target is added, before the per-unit
                            ' connection checks.
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                            Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 6),
                                                            ErrorLevelKeys.Exclamation, Nothing)
                        End If

                        '室外機への冷媒配管
                        For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                            ' Only the first unconnected outdoor unit is reported.
                            If ou.OutItems.Count = 0 Then
                                ' An outdoor unit with no OutItems has no tube leaving it. The
                                ' entry carries the unit itself as its target.
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                                Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 7),
                                                                ErrorLevelKeys.Exclamation, ou)
                                Exit For
                            End If
                        Next
                        '室内機への冷媒配管
                        For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                            ' Only the first unconnected indoor unit is reported.
                            If indoor.InItems.Count = 0 Then
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                                Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 8),
                                                                ErrorLevelKeys.Exclamation, indoor)
                                Exit For
                            End If
                        Next
                        '室内機が3分岐の２番目・３番目に接続されている
                        For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                            ' An indoor unit fed directly by a 3-way tube is an error. Only the
                            ' first such unit is reported.
                            If indoor.InItems.Count = 1 AndAlso TypeOf indoor.InItems(0) Is Tube Then
                                ' TypeOf is tested before the DirectCast, so an input that is not
                                ' a tube is never cast. A unit with more than one input item is
                                ' not examined by this check.
                                If DirectCast(indoor.InItems(0), Tube).Type = TubeTypes._3Way Then
                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                                    Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 9),
                                                                    ErrorLevelKeys.Exclamation, indoor)
                                    Exit For
                                End If
                            End If
                        Next
                        'ヘッダー先に冷媒配管でつながっていない
                        For Each header As HeaderJoint In Me._tubingSystem.HeaderJoints
                            ' A header with two or more inputs stops the header scan. Otherwise,
                            ' every output tube that leads into a single branch gets its own
                            ' entry.
                            If header.InItems.Count >= 2 Then
                                ' Text 10 targets the header. Because of Exit For, the headers
                                ' after it get neither this test nor the re-branch test.
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                                Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 10),
                                                                ErrorLevelKeys.Exclamation, header)
                                Exit For
                            ElseIf header.OutItems.Count > 0 Then
                                'ヘッダー分岐後に再分岐されている
                                For Each subObj As Object In header.OutItems
                                    If TypeOf subObj Is Tube Then
                                        Dim t As Tube = DirectCast(subObj, Tube)
                                        ' Only a tube with exactly one output, where that output
                                        ' is a Branch, counts. A tube that ends at an indoor unit
                                        ' passes. The entry targets the tube, and one entry is
                                        ' added for each such tube.
                                        If t.OutItems.Count = 1 AndAlso TypeOf t.OutItems(0) Is Branch Then
                                            '分岐のサブアイテムは許可していない
                                            Dim str As String = "ヘッダー分岐後に再分岐されています。"
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                                            str, ErrorLevelKeys.Exclamation, t)
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        For Each tubeItem As Tube In Me._tubingSystem.Tubes
                            ' One dangling tube is enough. A single entry is added without
                            ' pointing at the tube.
                            If tubeItem.InItems.Count = 0 Or tubeItem.OutItems.Count = 0 Then
                                ' A tube with no input or no output counts. Text 11 is also the
                                ' message used for the main-tube branch test below, so both
                                ' problems appear with the same wording in the list.
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                                Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 11),
                                                                ErrorLevelKeys.Exclamation, Nothing)
                                Exit For
                            End If
                        Next
                        '主配管が室内からすぐに分岐されたり、室外機がつながっていないなど
                        If Me._tubingSystem.InMainTube IsNot Nothing Then
                            If Me._tubingSystem.InMainTube.InItems.Count > 0 Then
                                ' When the indoor main tube starts at a branch, at least one of
                                ' that branch's input tubes must lead back to an outdoor unit.
                                ' Otherwise the dangling-tube message is added.
                                If TypeOf Me._tubingSystem.InMainTube.InItems(0) Is Branch Then
                                    '室内機に接続されている配管であればエラーにしない。
                                    '現行ではすぐ主管に分岐した場合に室内分岐ができないため
                                    'チェックを行わない
                                    Dim br As Branch = DirectCast(Me._tubingSystem.InMainTube.InItems(0), Branch)
                                    Dim outdoorTubeConnected As Boolean = False
                                    For Each subObj As Object In br.InItems
                                        If TypeOf subObj Is Tube Then
                                            Dim sub_t As Tube = DirectCast(subObj, Tube)
                                            ' The type returned for each input tube of the branch
                                            ' is compared with the outdoor-unit type. The first
                                            ' input tube that reaches an outdoor unit ends the
                                            ' search, and the check passes.
                                            If Me._tubingSystem.Connection.GetTubeInsideConnectedObjectType(sub_t, Nothing, False) = ObjectTypeKeys.室外機 Then
                                                outdoorTubeConnected = True
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If outdoorTubeConnected = False Then
                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続,
                                                                        Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 11),
                                                                        ErrorLevelKeys.Exclamation, Nothing)
                                    End If
                                End If
                            End If


                        End If

                        ' Only the first overlapping tube found is reported, and the search then
                        ' stops.
                        Dim overlapTube As Tube = Nothing
                        For Each tubeItem As Tube In Me._tubingSystem.Tubes

                            If tubeItem.Shape IsNot Nothing Then
                                ' Segments are consecutive vertex pairs, so a shape with n
                                ' vertexes has n-1 segments. A shape with fewer than two vertexes
                                ' gives an empty range and is passed over.
                                For i As Integer = 0 To tubeItem.Shape.Vertexes.Count - 2
                                    Dim p As SdoPoint = tubeItem.Shape.Vertexes.Item(i)
                                    Dim p2 As SdoPoint = tubeItem.Shape.Vertexes.Item(i + 1)
                                    For Each tube2 As Tube In Me._tubingSystem.Tubes
                                        ' Only tubes on the same Floor object are compared, and a
                                        ' tube is never compared with itself.
                                        If tube2 IsNot tubeItem AndAlso tube2.Floor Is tubeItem.Floor Then
                                            For ij As Integer = 0 To tube2.Shape.Vertexes.Count - 2
                                                Dim tp As SdoPoint = tube2.Shape.Vertexes.Item(ij)
                                                Dim tp2 As SdoPoint = tube2.Shape.Vertexes.Item(ij + 1)
                                                ' Overlap is tested only between two segments on the
                                                ' same vertical or horizontal line. The test is
                                                ' exact coordinate equality, and diagonal segments
                                                ' are never compared. The midpoint of the other
                                                ' segment must lie strictly inside this segment.
                                                ' Example: this segment runs (0,0)-(0,10). Another
                                                ' at (0,4)-(0,8) has midpoint 6, so it overlaps. One
                                                ' at (0,10)-(0,14) has midpoint 12, so it does not.
                                                ' One at (0,8)-(0,20) has midpoint 14, so it is not
                                                ' counted.
                                                If p.X = p2.X And tp.X = tp2.X And p.X = tp.X Then
                                                    Dim mY As Double = (tp.Y + tp2.Y) / 2
                                                    If (mY > p.Y And mY < p2.Y) Or (mY > p2.Y And mY < p.Y) Then
                                                        overlapTube = tubeItem
                                                        Exit For
                                                    End If
                                                ElseIf p.Y = p2.Y And tp.Y = tp2.Y And p.Y = tp.Y Then
                                                    Dim mX As Double = (tp.X + tp2.X) / 2
                                                    If (mX > p.X And mX < p2.X) Or (mX > p2.X And mX < p.X) Then
                                                        overlapTube = tubeItem
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' These exits unwind the nested loops one level at a time
                                        ' once a hit has been found, so the search ends completely
                                        ' after the first overlap.
                                        If overlapTube IsNot Nothing Then Exit For
                                    Next
                                    If overlapTube IsNot Nothing Then Exit For
                                Next
                            End If
                            If overlapTube IsNot Nothing Then
                                Exit For
                            End If
                        Next
                        If overlapTube IsNot Nothing Then
                            'エラーを表示する
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管重複, _
                                                        Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 86), ErrorLevelKeys.Exclamation, overlapTube)

                        End If

                        ' li holds the main length item first and is then reused for the
                        ' equivalent length item below.
                        Dim li As PpgGlobalModule.TubingLengthCheckItem = Nothing

                        If Me._tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.メイン配管長) = True Then
                            li = Me._tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.メイン配管長)
                            '主配管長50m超
                            If li.Value > li.MaxValue Then
                                ' checkOk becomes True only when a size-up of the main tube makes
                                ' the extra length acceptable. Otherwise text 7225 is added,
                                ' showing the limit.
                                Dim checkOk As Boolean = False

                                Dim divOk As Boolean = False
                                ' In domestic mode, the two listed 3-way groups never accept a
                                ' size-up, so any main length above the limit is an error for
                                ' them. Other domestic groups and all overseas groups can pass
                                ' through a size-up.
                                If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    If Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_BN1形W3WAY AndAlso
                                       Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                                        divOk = True
                                    End If
                                Else
                                    divOk = True
                                End If
                                '国内場合もPAC_BN1形W3WAY Or  OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル以外の場合は主管がサイズアップされている場合はエラーとしない
                                If divOk = True AndAlso Me._tubingSystem.MainTube IsNot Nothing AndAlso
                               Me._tubingSystem.MainTube.BaseMaster IsNot Nothing AndAlso
                               Me._tubingSystem.MainTube.SizeUpIndex > 0 Then

                                    ' A 2-way main tube needs a larger gas pipe than its base. Any
                                    ' other type needs both a larger gas pipe and a larger
                                    ' discharge pipe.
                                    If Me._tubingSystem.MainTube.Type = TubeTypes._2Way Then
                                        ' Example: a 2-way main tube whose gas size is larger than
                                        ' its base passes. A tube of any other type also needs a
                                        ' larger discharge size than its base.
                                        If Me._tubingSystem.MainTube.Master.GasPipeSize > Me._tubingSystem.MainTube.BaseMaster.GasPipeSize Then
                                            checkOk = True
                                        End If
                                    Else
                                        If Me._tubingSystem.MainTube.Master.GasPipeSize > Me._tubingSystem.MainTube.BaseMaster.GasPipeSize And _
                                           Me._tubingSystem.MainTube.Master.DischargePipeSize > Me._tubingSystem.MainTube.BaseMaster.DischargePipeSize Then
                                            checkOk = True
                                        End If
                                    End If

                                End If

                                If checkOk = False Then
                                    ' The message formats MaxValue, the item's first limit, with
                                    ' the default ToString.
                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.主管50m超,
                                                                    Me._root.TextManager.GetFormattedText(7225, li.MaxValue.ToString()),
                                                                    ErrorLevelKeys.Exclamation, Nothing)
                                End If
                            End If
                        End If


                        '最大配管相当長
                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            ' Overseas mode only. The item must exist. The six listed groups pass
                            ' straight through with no report.
                            If Me._tubingSystem.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.最大配管相当長) = True Then
                                li = Me._tubingSystem.LengthCheckItems(TubingLengthCheckItemKeys.最大配管相当長)

                                ' These overseas groups are never checked for equivalent length.
                                If (Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_miniECO) _
                    And (Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2) _
                    And (Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_SPLIT) _
                    And (Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_Single_PE2_Oceania) _
                    And (Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32) _
                    And (Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_mini_8_10HP_LZ2_R32) Then
                                    ' The equivalent length uses MaxValue2 and SizeUpped. Here,
                                    ' any one of gas, liquid or discharge being larger than the
                                    ' base is enough.
                                    If li.Value > li.MaxValue2 Then
                                        ' Unlike the main length check, this one compares with
                                        ' MaxValue2, tests SizeUpped rather than SizeUpIndex, and
                                        ' accepts any single larger size.
                                        Dim checkOk As Boolean = False

                                        If Me._tubingSystem.MainTube IsNot Nothing AndAlso
                                   Me._tubingSystem.MainTube.BaseMaster IsNot Nothing AndAlso
                                   Me._tubingSystem.MainTube.SizeUpped = True Then

                                            If Me._tubingSystem.MainTube.Type = TubeTypes._2Way Then
                                                If Me._tubingSystem.MainTube.Master.GasPipeSize > Me._tubingSystem.MainTube.BaseMaster.GasPipeSize _
                                Or Me._tubingSystem.MainTube.Master.LiquidPipeSize > Me._tubingSystem.MainTube.BaseMaster.LiquidPipeSize Then
                                                    checkOk = True
                                                End If
                                            Else
                                                If Me._tubingSystem.MainTube.Master.GasPipeSize > Me._tubingSystem.MainTube.BaseMaster.GasPipeSize _
                                Or Me._tubingSystem.MainTube.Master.LiquidPipeSize > Me._tubingSystem.MainTube.BaseMaster.LiquidPipeSize _
                                Or Me._tubingSystem.MainTube.Master.DischargePipeSize > Me._tubingSystem.MainTube.BaseMaster.DischargePipeSize Then
                                                    checkOk = True
                                                End If
                                            End If

                                        End If
                                        If checkOk = False Then
                                            ' Text 7220 is the main message. Text 7221 is appended
                                            ' to its SubMessage with &=, so the return value of
                                            ' Add is kept in ei.
                                            Dim ei As ErrorListItem = Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.相当長90m超,
                                                                                                      Me._root.TextManager.GetText(7220),
                                                                                                      ErrorLevelKeys.Exclamation, Nothing)
                                            ei.SubMessage &= Me._root.TextManager.GetText(7221)
                                        End If

                                    End If
                                End If
                            End If
                        End If

                        ' Items that do not set isOk get no generic report below. Those are the
                        ' first-branch, height and main-length items, the equivalent-length item,
                        ' the concentration items, and the overseas-handled ones.
                        For Each item As PpgGlobalModule.TubingLengthCheckItem In Me._tubingSystem.LengthCheckItems.Values
                            ' isOk starts False. It is set True only by the floor-area and
                            ' discharge items outside overseas mode and by item types that have no
                            ' case of their own. Those items fall through to the generic report.
                            Dim isOk As Boolean = False
                            Select Case item.ItemType
                                Case TubingLengthCheckItemKeys.第一分岐から最長最短
                                    '第一分岐から最長最短50ｍ組
                                    If item.IsError = True Then
                                        Dim str As String = ""
                                        ' The unit label is read from the resource two keys after
                                        ' the item's label key. The text resources must keep that
                                        ' layout for every length item reported this way.
                                        Dim textUnit As String = Me._root.TextManager.GetText(DirectCast((CInt(item.TextKey) + 2), TextResourceKeys))

                                        ' Text 7213 takes the item label, the value and the limit,
                                        ' each followed by the unit text. "#.#" drops trailing
                                        ' zeros, so 52.0 shows as 52.
                                        str = Me._root.TextManager.GetFormattedText(7213, Me._root.TextManager.GetText(item.TextKey),
                                                                                    item.Value.ToString("#.#") & textUnit,
                                                                                    item.MaxValue.ToString("#.#") & textUnit)

                                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                            If (Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _
                                                Me._tubingSystem.OutdoorUnitDivision.PasswordManegement = True) OrElse _
                                            Me._tubingSystem.IsIndoorUnitVerticalInterval30m(Me._tubingSystem.OutdoorUnitDivision) = True Then
                                                ' The height-difference reason is appended only when
                                                ' the limit has already been lowered below 50.
                                                If item.MaxValue < 50 Then
                                                    str &= " (室内間最大高低差が15mを超えているため)"
                                                End If
                                            End If
                                        End If
                                        ' The entry is filed under the first-branch type at
                                        ' Exclamation level, with the height reason appended when
                                        ' it applies.
                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.第一分岐から最長最短,
                                                                        str, ErrorLevelKeys.Exclamation, Nothing)
                                    Else
                                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                            Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                                                ' These domestic groups get no 40 m note. Every
                                                ' other domestic group, and every overseas group,
                                                ' does when its limit is 50.
                                                Case OutdoorUnitGroupKeys.PAC_UX4_2WAY, _
                                                OutdoorUnitGroupKeys.PAC_2WAY_MS3, _
                                                OutdoorUnitGroupKeys.PAC_2WAY_MS3_リニューアル, _
                                                OutdoorUnitGroupKeys.PAC_MINI_RELAY, _
                                                OutdoorUnitGroupKeys.PAC_BUSINESS_MULTI_2WAY, _
                                                OutdoorUnitGroupKeys.PAC_UVP_3WAY_PAC_BN1形W3WAY_HP34_ToHP22, _
                                                OutdoorUnitGroupKeys.PAC_O_LXE3E5形_3WAY, _
                                                OutdoorUnitGroupKeys.PAC_O_LZE3E5形, _
                                                OutdoorUnitGroupKeys.PAC_UVP_VXCoolOnly, _
                                                OutdoorUnitGroupKeys.PAC_UVP_VXHeatPump, _
                                                OutdoorUnitGroupKeys.PAC_UX4_3WAY_PAC_U形_PAC_BN1形W3WAY_HP22_to_HP16, _
                                                OutdoorUnitGroupKeys.PAC_U_ShortMulti, _
                                                OutdoorUnitGroupKeys.PAC_SPLIT_3W2W, _
                                                OutdoorUnitGroupKeys.PAC_SPLIT, _
                                                OutdoorUnitGroupKeys.PACi_2WAY, _
                                                OutdoorUnitGroupKeys.PACi_2WAY_リニューアル, _
                                                OutdoorUnitGroupKeys.PAC_mini_4_5_6HP, _
                                                OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2, _
                                                OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32, _
                                                OutdoorUnitGroupKeys.PAC_mini_8_10HP_LE2, _
                                                OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2_ビルトイン, _
                                                OutdoorUnitGroupKeys.PAC_7Series_MULTI34_AND_5Ton, _
                                                OutdoorUnitGroupKeys.PAC_7Series_TRIPLE_SINGLE, _
                                                OutdoorUnitGroupKeys.PAC_7Series_SINGLE_AND_MULTI, _
                                                OutdoorUnitGroupKeys.PAC_7Series_MULTI34, _
                                                OutdoorUnitGroupKeys.PAC_7Series_MULTI82, _
                                                OutdoorUnitGroupKeys.PAC_7Series_EcoMulti2Way, _
                                                OutdoorUnitGroupKeys.PAC_7Series_EcoMultiWKey2Way, _
                                                OutdoorUnitGroupKeys.PAC_PUY
                                                    'なにもしない
                                                Case Else
                                                    Dim limit50 As Decimal = 50
                                                    Dim limit40 As Decimal = 40
                                                    ' This applies only when the division's first-branch
                                                    ' limit is exactly 50. The item's MaxValue2 is then
                                                    ' overwritten with 40, changing the item itself.
                                                    ' Example: 45 m is under the 50 m error limit, but
                                                    ' it still adds this Check-level note.
                                                    If Me._tubingSystem.OutdoorUnitDivision.MaxFirstBranchLongestShortest = Convert.ToDouble(limit50) Then
                                                        item.MaxValue2 = Convert.ToDouble(limit40)

                                                        If item.Value > item.MaxValue2 Then
                                                            Dim str As String = ""
                                                            str = "第一分岐から最長-最短が 40mを超えています。"
                                                            '第一分岐から主管の最も遠いユニットを結ぶ接続配管のサイズは、一段上げの必要が発生する場合があります。
                                                            str &= "液管、ガス管を１ランクサイズアップする箇所があります。（詳細は空調設備設計資料を参照してください。）"
                                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.第一分岐から最長最短,
                                                                                            str, ErrorLevelKeys.Check, Nothing)
                                                        End If
                                                    End If
                                            End Select
                                        ElseIf Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                            Dim limit50 As Decimal = 50
                                            Dim limit40 As Decimal = 40
                                            ' Overseas mode applies the same 40 m note to every
                                            ' group whose limit is 50, with no exclusion list. The
                                            ' message includes MaxValue2 and the unit text m.
                                            If Me._tubingSystem.OutdoorUnitDivision.MaxFirstBranchLongestShortest = Convert.ToDouble(limit50) Then
                                                item.MaxValue2 = Convert.ToDouble(limit40)

                                                If item.Value > item.MaxValue2 Then
                                                    Dim str As String = ""
                                                    str = "Difference between the minimum and maximum length from the 1st distribution joint exceeds "
                                                    str &= item.MaxValue2.ToString() & Me._root.TextManager.GetText(TextResourceKeys.m) & "." & vbNewLine
                                                    str &= "In this case, it is necessary to increase a longer liquid and gas (suction, discharge) tube tubing by 1 rank. For the details," & vbNewLine
                                                    str &= "refer to the Technical Data."
                                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.第一分岐から最長最短,
                                                                                    str, ErrorLevelKeys.Check, Nothing)
                                                End If
                                            End If
                                        End If

                                    End If

                                Case TubingLengthCheckItemKeys.室外室内高低差

                                    ' This is the same formatted report as the first-branch case,
                                    ' but filed under the height-difference type.
                                    If item.IsError = True Then
                                        Dim str As String = ""
                                        Dim textUnit As String = Me._root.TextManager.GetText(DirectCast((CInt(item.TextKey) + 2), TextResourceKeys))

                                        str = Me._root.TextManager.GetFormattedText(7213, Me._root.TextManager.GetText(item.TextKey),
                                                                                    item.Value.ToString("#.#") & textUnit,
                                                                                    item.MaxValue.ToString("#.#") & textUnit)
                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差,
                                                                        str, ErrorLevelKeys.Exclamation, Nothing)
                                    Else
                                        If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _
                                        Me._tubingSystem.OutdoorUnitDivision.PasswordManegement = True Then
                                            ' A limit of 90 with the second limit exceeded gives
                                            ' an Information note. A domestic limit of -60 with a
                                            ' value below -40 gives another.
                                            If item.MaxValue = Convert.ToDouble(90) AndAlso item.IsError2 = True Then
                                                Dim str As String = ""
                                                Select Case Me._root.ApplicationMode
                                                    Case Root.ApplicationModeKeys.国内
                                                        str = "室外-室内 最大高低差が50mを超えています。"
                                                        str &= "特注対応となりますので、別途お問い合わせください。"
                                                    Case Root.ApplicationModeKeys.海外版
                                                        str = "The height difference in/outdoor units exceeds 50 m. "
                                                        str &= "Consult the dealership because of custom-order."
                                                End Select

                                                'CHECK
                                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)

                                            ElseIf Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _
                                                item.MaxValue = Convert.ToDouble(-60) AndAlso item.Value < -40 Then
                                                ' Domestic mode only. The limit must be -60 and the
                                                ' value must be below -40. Example: -45 with a limit
                                                ' of -60 adds the note. -35 does not.
                                                Dim str As String = "室外-室内 最大高低差が-40mを超えています。"
                                                str &= "特注対応となりますので、別途お問い合わせください。"

                                                'CHECK
                                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)
                                            End If
                                        End If

                                        ' This can add the same 50 m note as the password branch
                                        ' above. When both conditions hold, the item gives two
                                        ' entries.
                                        If isOver70m = True AndAlso item.IsError2 = True Then
                                            Dim str As String = ""
                                            Select Case Me._root.ApplicationMode
                                                Case Root.ApplicationModeKeys.国内
                                                    str = "室外-室内 最大高低差が50mを超えています。"
                                                    str &= "特注対応となりますので、別途お問い合わせください。"

                                                Case Root.ApplicationModeKeys.海外版
                                                    str = "The height difference in/outdoor units exceeds 50 m. "
                                                    str &= "Consult the dealership because of custom-order."
                                            End Select
                                            'CHECK
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)
                                        End If
                                    End If
                                Case TubingLengthCheckItemKeys.室内間高低差

                                    ' An indoor-to-indoor height above the first limit is reported
                                    ' at Exclamation level, like the other items.
                                    If item.IsError = True Then
                                        Dim str As String = ""
                                        Dim textUnit As String = Me._root.TextManager.GetText(DirectCast((CInt(item.TextKey) + 2), TextResourceKeys))

                                        str = Me._root.TextManager.GetFormattedText(7213, Me._root.TextManager.GetText(item.TextKey),
                                                                                    item.Value.ToString("#.#") & textUnit,
                                                                                    item.MaxValue.ToString("#.#") & textUnit)
                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差,
                                                                        str, ErrorLevelKeys.Exclamation, Nothing)

                                    Else
                                        'パスワードは制限か注意

                                        If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _
                                        Me._tubingSystem.OutdoorUnitDivision.PasswordManegement = True AndAlso _
                                        item.IsError2 = True Then
                                            Dim str As String = ""
                                            Select Case Me._root.ApplicationMode
                                                Case Root.ApplicationModeKeys.国内
                                                    ' Domestic password divisions get two entries: a
                                                    ' Check note to size up by hand and an Information
                                                    ' note.
                                                    str = "室内間最大高低差が15mを超える部分は手動で配管を１ランクアップしてください。"

                                                    'CHECK
                                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Check, Nothing)

                                                    str = "室内間最大高低差が15mを超えています。特注対応となりますので、別途お問い合せください。"

                                                    'CHECK
                                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)

                                                Case Root.ApplicationModeKeys.海外版
                                                    str = "In case that the height difference indoor units partly exceeds 15 m, "
                                                    str &= "manually increase the size of the liquid and gas tubes by one rank."

                                                    'CHECK
                                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Check, Nothing)

                                                    str = "The height difference indoor units exceeds 15 m. Consult the dealership because of custom-order."

                                                    'CHECK
                                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)

                                            End Select
                                        End If

                                        ' For divisions with the 30 m interval rule, the Check
                                        ' note is added again.
                                        If Me._tubingSystem.IsIndoorUnitVerticalInterval30m(Me._tubingSystem.OutdoorUnitDivision) = True AndAlso _
                                        item.IsError2 = True Then
                                            Dim str As String = "室内間最大高低差が15mを超える部分は手動で配管を１ランクアップしてください。"
                                            'CHECK
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Check, Nothing)

                                        End If
                                    End If
                                Case TubingLengthCheckItemKeys.室内最低床面積
                                    ' In overseas mode, an error counts only when MaxValue is not
                                    ' 0. Continue For skips the generic report. An item with
                                    ' MaxValue 0 leaves the Select with isOk False and adds
                                    ' nothing.
                                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                        '1kg未満ならエラーにしない
                                        If item.IsError = True AndAlso item.MaxValue <> 0 Then
                                            Dim str As String = "The floor space inside a room is smaller than that of requirement for R32 refrigerant"
                                            'CHECK
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内最低床面積, str, ErrorLevelKeys.Exclamation, Nothing)
                                            Continue For
                                        End If
                                    Else
                                        '海外以外はなにもしない
                                        isOk = True
                                    End If
                                Case TubingLengthCheckItemKeys.吐出管追加冷媒量
                                    ' In overseas mode, an error is reported here with two
                                    ' decimals, followed by Continue For. An item without an error
                                    ' leaves isOk False. Outside overseas mode, the item goes to
                                    ' the generic report with "#.#" formatting.
                                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                        If item.IsError = True Then
                                            Dim str As String = ""
                                            Dim textUnit As String = Me._root.TextManager.GetText(DirectCast((CInt(item.TextKey) + 2), TextResourceKeys))

                                            ' Refrigerant amounts are printed with two decimals,
                                            ' unlike lengths, which use "#.#".
                                            str = Me._root.TextManager.GetFormattedText(7213, Me._root.TextManager.GetText(item.TextKey),
                                                                                        item.Value.ToString("0.00") & textUnit, '吐出管追加冷媒量
                                                                                        item.MaxValue.ToString("0.00") & textUnit) '吐出管追加冷媒量
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差,
                                                                            str, ErrorLevelKeys.Exclamation, Nothing)

                                            Continue For '吐出管追加冷媒量
                                        End If
                                    Else
                                        '海外以外はなにもしない
                                        isOk = True
                                    End If
                                Case TubingLengthCheckItemKeys.メイン配管長
                                    'すでにチェック済み
                                Case TubingLengthCheckItemKeys.最大配管相当長
                                    'すでにチェック済み
                                Case TubingLengthCheckItemKeys.限界濃度, TubingLengthCheckItemKeys.限界濃度_最下階
                                    'エラーしない
                                Case Else
                                    isOk = True
                            End Select

                            ' This is the generic report. It uses the same 7213 format with "#.#"
                            ' and files every item type that reaches it under the
                            ' height-difference type.
                            If isOk = True AndAlso item.IsError = True Then
                                Dim str As String = ""
                                Dim textUnit As String = Me._root.TextManager.GetText(DirectCast((CInt(item.TextKey) + 2), TextResourceKeys))

                                str = Me._root.TextManager.GetFormattedText(7213, Me._root.TextManager.GetText(item.TextKey), item.Value.ToString("#.#") & textUnit, item.MaxValue.ToString("#.#") & textUnit)
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Exclamation, Nothing)

                            End If

                        Next
                        '/////////////////////////////
                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _
                        Me._tubingSystem.IsUXEquipment1600 = True Then
                            ' This runs only for domestic systems with IsUXEquipment1600. The same
                            ' rules are applied to the second item set, except that the
                            ' first-branch item is reported through the generic case.
                            For Each item As TubingLengthCheckItem In Me._tubingSystem.EqLengthCheckItems2.Values
                                ' Each case in this second set reports directly, so no isOk flag
                                ' is needed here. All entries use the same types as the first set.
                                Select Case item.ItemType

                                    Case TubingLengthCheckItemKeys.室外室内高低差
                                        If item.IsError = True Then
                                            Dim str As String = ""
                                            Dim textUnit As String = Me._root.TextManager.GetText(DirectCast((CInt(item.TextKey) + 2), TextResourceKeys))

                                            str = Me._root.TextManager.GetFormattedText(7213, Me._root.TextManager.GetText(item.TextKey),
                                                                                        item.Value.ToString("#.#") & textUnit,
                                                                                        item.MaxValue.ToString("#.#") & textUnit)
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差,
                                                                            str, ErrorLevelKeys.Exclamation, Nothing)
                                        Else
                                            If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _
                                                                            Me._tubingSystem.OutdoorUnitDivision.PasswordManegement = True Then
                                                ' The -60 branch here does not test the mode in its
                                                ' own condition and has an overseas text. The whole
                                                ' loop still runs only in domestic mode.
                                                If item.MaxValue = Convert.ToDouble(90) AndAlso item.IsError2 = True Then
                                                    Dim str As String = ""
                                                    Select Case Me._root.ApplicationMode
                                                        Case Root.ApplicationModeKeys.国内
                                                            str = "室外-室内 最大高低差が50mを超えています。"
                                                            str &= "特注対応となりますので、別途お問い合わせください。"
                                                        Case Root.ApplicationModeKeys.海外版
                                                            str = "The height difference in/outdoor units exceeds 50 m. "
                                                            str &= "Consult the dealership because of custom-order."
                                                    End Select

                                                    'CHECK
                                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)

                                                ElseIf item.MaxValue = Convert.ToDouble(-60) AndAlso item.Value < -40 Then
                                                    Dim str As String = ""
                                                    Select Case Me._root.ApplicationMode
                                                        Case Root.ApplicationModeKeys.国内
                                                            str = "室外-室内 最大高低差が-40mを超えています。"
                                                            str &= "特注対応となりますので、別途お問い合わせください。"
                                                        Case Root.ApplicationModeKeys.海外版
                                                            str = "The height difference in/outdoor units exceeds -40 m. "
                                                            str &= "Consult the dealership because of custom-order."
                                                    End Select

                                                    'CHECK
                                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)
                                                End If
                                            End If

                                            If isOver70m = True AndAlso item.IsError2 = True Then
                                                Dim str As String = ""
                                                Select Case Me._root.ApplicationMode
                                                    Case Root.ApplicationModeKeys.国内
                                                        str = "室外-室内 最大高低差が50mを超えています。"
                                                        str &= "特注対応となりますので、別途お問い合わせください。"


                                                    Case Root.ApplicationModeKeys.海外版
                                                        str = "The height difference in/outdoor units exceeds 50 m. "
                                                        str &= "Consult the dealership because of custom-order."
                                                End Select
                                                'CHECK
                                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Information, Nothing)
                                            End If
                                        End If

                                    Case TubingLengthCheckItemKeys.メイン配管長
                                        'すでにチェック済み

                                    Case TubingLengthCheckItemKeys.最大配管相当長
                                        'すでにチェック済み

                                    Case TubingLengthCheckItemKeys.限界濃度, TubingLengthCheckItemKeys.限界濃度_最下階
                                        'エラーしない

                                    Case Else
                                        ' Every other item type, including the first-branch and
                                        ' floor-area items, is reported with the generic 7213
                                        ' message whenever IsError is set.
                                        If item.IsError = True Then
                                            Dim str As String = ""
                                            Dim textUnit As String = Me._root.TextManager.GetText(DirectCast((CInt(item.TextKey) + 2), TextResourceKeys))

                                            str = Me._root.TextManager.GetFormattedText(7213, Me._root.TextManager.GetText(item.TextKey), item.Value.ToString("#.#") & textUnit, item.MaxValue.ToString("#.#") & textUnit)
                                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管長_据付高低差, str, ErrorLevelKeys.Exclamation, Nothing)
                                        End If
                                End Select
                            Next
                        End If
                        '/////////////////////////////

                    End If 'If Me._TubingSystem.Tubes.Count > 0 Then


                    'GHP追加チェック
                    If Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                        '冷媒配管接続のチェックが正しくできていないので
                        '冷媒配管接続のエラーがない場合だけチェックする

                        Dim flg As Boolean = True
                        ' The GHP checks below run only when no refrigerant-connection error has
                        ' been recorded earlier in this same run. They depend on the connection
                        ' checks above having already added their entries, so those checks must
                        ' stay ahead of this loop. When the system has no tubes, no connection
                        ' error is added and these checks still run.
                        For Each err As ErrorListItem In Me._tubingSystem.ErrorLists
                            If err.ErrorTypeKey = ErrorListTypeKeys.冷媒配管接続 Then
                                flg = False
                                Exit For
                            End If
                        Next

                        If flg = True Then
                            '3WAY必須 4点セット
                            Select Case Me._tubingSystem.OutdoorUnitDivisionID
                                ' The division-ID route and the T-series type route can each call
                                ' the RAP valve kit check. One system can therefore run it twice
                                ' in the same error check.
                                Case OutdoorUnitDivisionKeys.GHP_System2 _
                , OutdoorUnitDivisionKeys.GHP_System3
                                    Me.Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(True)
                                Case OutdoorUnitDivisionKeys.GHP_System2_リニューアル _
                                , OutdoorUnitDivisionKeys.GHP_System3_リニューアル
                                    Me.Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(True)
                            End Select

                            Select Case Me._tubingSystem.GetTseriesMultitType()
                                Case TseriesGHPType.System2
                                    Me.Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(True)
                                Case TseriesGHPType.System3
                                    Me.Check_GHP_SYSTEM2_SYSTEM3_RAPValveKit(True)
                            End Select
                            ' This capacity check runs for every GHP system without a connection
                            ' error, whatever its division or type.
                            Me.Check_GHP_SYSTEM3_IndoorUnitCapacityTotal(True)
                        End If

                        '集合電磁弁モデル選択
                        '集合電磁弁に接続されている室内機の容量が、定格容量を超過した状態
                        For Each solenoid As CompoundSolenoidValve In Me._tubingSystem.CompoundSolenoidValves
                            ' Only the first solenoid valve over its total capacity is reported.
                            If Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(solenoid, False, Nothing) > solenoid.Master.MaxCapacity Then
                                '集合電磁弁に接続されている室内機の容量が $1 kwを超過しています
                                Dim str As String = "集合電磁弁に接続されている室内機の合計容量が制限値(" & solenoid.Master.MaxCapacity.ToString("0") & "kW)を超過しています。"
                                ' MaxCapacity is printed with no decimals. The entry targets the
                                ' valve that is over its total.
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_集合電磁弁接続室内機容量超過,
                                                                str, ErrorLevelKeys.Exclamation, solenoid)
                                Exit For
                            End If
                        Next

                        ' These valve checks run whether or not a connection error exists. Only
                        ' the kit check and the System3 check above depend on flg.
                        For Each solenoid As CompoundSolenoidValve In Me._tubingSystem.CompoundSolenoidValves
                            ' Every solenoid valve is checked. Each one reports its first indoor
                            ' unit over the port capacity.
                            For Each indoor As IndoorUnit In Me._tubingSystem.Connection.GetBottomConnectedIndoorUnits(solenoid)
                                ' The unit's cooling capacity is converted to Double and compared
                                ' with the valve's port limit. The entry targets the indoor unit
                                ' that is over the limit.
                                If Convert.ToDouble(indoor.GetCapacity(CoolHeatKeys.冷房)) > solenoid.Master.PortMaxCapacity Then
                                    '集合電磁弁に接続されている室内機の容量が $1 kwを超過しています
                                    Dim str As String = "集合電磁弁に接続されている室内機の容量が制限値(" & solenoid.Master.PortMaxCapacity.ToString() & "kW)を超過しています。"
                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_集合電磁弁接続室内機容量超過,
                                                                    str, ErrorLevelKeys.Exclamation, indoor)
                                    Exit For
                                End If
                            Next
                        Next

                        'φ6.35配管長15m以下
                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _
                            Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                            For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                                Dim _6mm As Double
                                _6mm = Me._tubingSystem.Connection.GetConnectedLiquidTube6point35Length(indoor)

                                ' Only the first indoor unit whose connected 6.35 liquid run
                                ' exceeds 15 m is reported.
                                If _6mm > 15.0 Then
                                    Dim str As String = "連続したφ6.35の合計配管長が15ｍを超えています。"
                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_リニューアル_室内配管_6_35_15超,
                                                                        str, ErrorLevelKeys.Exclamation, Nothing)
                                    Exit For
                                End If
                            Next

                            ' lstIndoor records the units already handled, either directly or as
                            ' the sibling of an earlier unit.
                            Dim lstIndoor As New List(Of IndoorUnit)
                            For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                                If lstIndoor.Contains(indoor) = False Then
                                    lstIndoor.Add(indoor)
                                    If indoor.InItems.Count > 0 AndAlso _
                                                TypeOf indoor.InItems(0) Is Tube Then
                                        Dim tb As Tube = DirectCast(indoor.InItems(0), Tube)
                                        ' br stays Nothing unless the unit's input tube starts at
                                        ' a Branch. Only splits with exactly two outputs are
                                        ' examined.
                                        Dim br As Branch = Nothing
                                        If tb.InItems.Count > 0 AndAlso _
                                            TypeOf tb.InItems(0) Is Branch Then
                                            br = DirectCast(tb.InItems(0), Branch)
                                        End If
                                        If tb IsNot Nothing AndAlso _
                                            br IsNot Nothing AndAlso _
                                            br.OutItems.Count = 2 Then
                                            Dim anotherTube As Tube = Nothing
                                            ' The branch must have exactly two outputs. If this
                                            ' unit's tube is output 0, the sibling is output 1.
                                            ' Otherwise output 0 is taken as the sibling.
                                            If br.OutItems(0) Is tb AndAlso _
                                                                TypeOf br.OutItems(1) Is Tube Then
                                                anotherTube = DirectCast(br.OutItems(1), Tube)
                                            ElseIf TypeOf br.OutItems(0) Is Tube Then
                                                anotherTube = DirectCast(br.OutItems(0), Tube)
                                            End If
                                            If anotherTube IsNot Nothing Then
                                                Dim anotherIndoor As IndoorUnit = Nothing
                                                ' The sibling tube must end directly at an indoor
                                                ' unit. A sibling tube that leads on to another
                                                ' branch is not measured.
                                                If anotherTube.OutItems.Count > 0 AndAlso _
                                                    TypeOf anotherTube.OutItems(0) Is IndoorUnit Then
                                                    anotherIndoor = DirectCast(anotherTube.OutItems(0), IndoorUnit)
                                                    ' The sibling unit is marked as visited so the same
                                                    ' pair is not measured again from the other side.
                                                    lstIndoor.Add(anotherIndoor)
                                                    ' An elevation of 0 or below is replaced by the
                                                    ' system elevation, so a negative unit elevation is
                                                    ' never used directly.
                                                    Dim ele1 As Double = If(indoor.Elevation > 0, indoor.Elevation, Me._tubingSystem.Elevation)
                                                    Dim ele2 As Double = If(anotherIndoor.Elevation > 0, anotherIndoor.Elevation, Me._tubingSystem.Elevation)
                                                    Dim diff As Double = 0
                                                    ' Either formula gives the same distance. For 3 m
                                                    ' and -2 m, the sum of magnitudes is 5, and so is
                                                    ' the absolute difference. Above 4 m is an error.
                                                    ' Only the first such pair is reported.
                                                    If Math.Sign(ele1) <> Math.Sign(ele2) Then
                                                        diff = Math.Abs(ele1) + Math.Abs(ele2)
                                                    Else
                                                        diff = Math.Abs(ele1 - ele2)
                                                    End If
                                                    If diff > 4 Then
                                                        Dim str As String = ""
                                                        str = "最終分岐後の室内機間高低差が4mを超えています。"
                                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_リニューアル_最終分岐_室内間高低差_4m超, _
                                                                                        str, ErrorLevelKeys.Exclamation, Nothing)
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next


                            'φ6.35に合計容量8kw以下
                            For Each trenewalItem As Tube In Me._tubingSystem.Tubes
                                Dim renewalSize As Decimal = 0
                                ' Only tubes whose renewal liquid size parses to 6.35 are checked.
                                ' Example: three 2.8 kW units downstream total 8.4 kW, which is
                                ' above 8 and an error. Only the first such tube is reported.
                                If Decimal.TryParse(trenewalItem.RenewalLiquidPipe, renewalSize) AndAlso Convert.ToDouble(renewalSize) = 6.35 Then
                                    'リニューアル 室内 φ6.35
                                    Dim bottomIndoorList As List(Of IndoorUnit) = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnits(trenewalItem)
                                    Dim totalCapacity As Decimal = 0
                                    For Each bt As IndoorUnit In bottomIndoorList
                                        totalCapacity = totalCapacity + bt.GetCapacity(CoolHeatKeys.冷房)
                                    Next
                                    If totalCapacity > 8 Then
                                        Dim str As String = "φ6.35配管に接続される室内機合計容量が8.0kWを超えています。"
                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_リニューアル_6_35配管接続室内機合計容量_8kw超,
                                                                            str, ErrorLevelKeys.Exclamation, Nothing)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If

                End If '.操作配管

                If (range = ErrorCheckRangeKeys.All Or range = ErrorCheckRangeKeys.操作配線) Then
                    ' outPinList3 is filled only for domestic non-multi systems. In other cases it
                    ' stays empty and is never read.
                    Dim outPinList3 As New List(Of SdoPoint)
                    '１つの結び点に複数本を結ぶ場合はエラーを表示する

                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _
                Me._tubingSystem.OutdoorUnits.Typical.MasterDivision.IsMulti = False Then
                        '室外
                        For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                            If ou.Shape IsNot Nothing Then
                                outPinList3.Add(ou.Shape.Pin)
                            End If
                        Next
                        '室内
                        For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                            If indoor.Shape IsNot Nothing Then
                                outPinList3.Add(indoor.Shape.Pin)
                            End If
                        Next
                    End If
                    ' Each element of lst exposes a Count and its Tags, which the star-wiring loop
                    ' below reads.
                    Dim lst As New SdoPointAndCountArray
                    For Each cw As ControlWire In Me._tubingSystem.ControlWires
                        ' Control wires whose two ends both sit on outdoor-unit pins are never
                        ' counted for star wiring. outPinList was filled in the first outdoor-unit
                        ' loop for this purpose. For domestic non-multi systems, wires whose two
                        ' ends both sit on any unit pin are also left out.
                        If (outPinList.Contains(cw.Shape.Vertexes.Item(0)) = True And _
                            outPinList.Contains(cw.Shape.Vertexes.Item(cw.Shape.Vertexes.Count - 1)) = True) = False Then
                            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                If Me._tubingSystem.OutdoorUnits.Typical.MasterDivision.IsMulti = False Then
                                    If (outPinList3.Contains(cw.Shape.Vertexes.Item(0)) = True And _
                                        outPinList3.Contains(cw.Shape.Vertexes.Item(cw.Shape.Vertexes.Count - 1)) = True) = False Then
                                        lst.Add(cw.Shape.Vertexes.Item(0), cw)
                                        lst.Add(cw.Shape.Vertexes.Item(cw.Shape.Vertexes.Count - 1), cw)
                                    End If
                                Else
                                    lst.Add(cw.Shape.Vertexes.Item(0), cw)
                                    lst.Add(cw.Shape.Vertexes.Item(cw.Shape.Vertexes.Count - 1), cw)
                                End If

                            ElseIf Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                lst.Add(cw.Shape.Vertexes.Item(0), cw)
                                lst.Add(cw.Shape.Vertexes.Item(cw.Shape.Vertexes.Count - 1), cw)
                            End If

                        End If

                    Next
                    For Each i As IndoorUnit In Me._tubingSystem.IndoorUnits
                        If i.RelayBoard = True Then
                            lst.Add(i.Shape.Pin, i)
                        End If
                    Next
                    For Each i As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                        If i.RelayBoard = True Then
                            lst.Add(i.Shape.Pin, i)
                        End If
                    Next

                    For Each i As LinkSystem In Me._tubingSystem.LinkSystems
                        lst.Add(i.Shape.Vertexes.Item(0), i)
                    Next
                    ' A point reached more than 3 times is reported. Each counted wire adds both
                    ' its end points. A relay-board unit adds its pin, and a link system adds its
                    ' first vertex. Example: four wire ends meeting at one point give a count of
                    ' 4, which is an error. The entry points at the second object counted there.
                    For idx As Integer = 0 To lst.Count - 1
                        ' In domestic mode, text 7248 is formatted with 4 as its figure. Overseas
                        ' mode uses text 7248 without formatting. Tags(1) exists because Count is
                        ' above 3.
                        If lst(idx).Count > 3 Then
                            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.スター配線,
                                                                Me._root.TextManager.GetFormattedText(7248, (4).ToString()),
                                                                ErrorLevelKeys.Exclamation, lst(idx).Tags(1))

                            ElseIf Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.スター配線,
                                                                Me._root.TextManager.GetText(7248),
                                                                ErrorLevelKeys.Exclamation, lst(idx).Tags(1))

                            End If
                        End If
                    Next

                    ' Only the two 3-way groups run Check_GroupControlWire. It runs right before
                    ' the loop that reads each unit's remote-controller and group-wiring states.
                    If Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_BN1形W3WAY OrElse _
               Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then
                        'リモコンエラーチェック
                        Me._tubingSystem.Check_GroupControlWire()
                        For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
                            Select Case indoor.RemoteControllerError
                                Case IndoorUnit.RemoteControllerErrorState.リモコン台数エラー
                                    ' Only the first remote-controller or group-wiring problem
                                    ' among all indoor units is reported.
                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.BN1_3WAY_リモコンエラー,
                                                                    Me._root.TextManager.GetText(7238),
                                                                    ErrorLevelKeys.Exclamation, indoor)
                                    ' Exit For inside a Select Case that sits in a For Each leaves
                                    ' the For Each. One remote-controller entry therefore ends the
                                    ' whole scan, and that unit's group-wiring flag is not read.
                                    Exit For
                                Case IndoorUnit.RemoteControllerErrorState.グループ配線エラー
                                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.BN1_3WAY_リモコンエラー,
                                                                    Me._root.TextManager.GetText(7240),
                                                                    ErrorLevelKeys.Exclamation, indoor)
                                    Exit For
                            End Select
                            ' This line is reached only when the unit has no remote-controller
                            ' state error.
                            If indoor.GroupControlWiringError = True Then
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.BN1_3WAY_リモコンエラー,
                                                                Me._root.TextManager.GetText(7239),
                                                                ErrorLevelKeys.Exclamation, indoor)
                                Exit For
                            End If
                        Next
                    End If
                End If

                'end 操作配線
                If Me._root.PowerWiringSupported Then
                    If (range = ErrorCheckRangeKeys.All Or range = ErrorCheckRangeKeys.電源配線) Then
                        ' The current totals apply to GHP divisions and to multi PAC divisions.
                        ' PowerWiringSupported and the range must also allow this check.
                        If Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP OrElse _
                    (Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.PAC AndAlso Me._tubingSystem.OutdoorUnitDivision.IsMulti = True) Then
                            For Each tm As PowerSwitch In Me._tubingSystem.PowerSwitches
                                ' Only power switches that feed indoor units are checked.
                                If Me._tubingSystem.Connection.GetPowerSupplyWiringBottomConnectedObjectType(tm) = ObjectTypeKeys.室内機 Then
                                    Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
                                        Case OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP, _
                                        OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP, _
                                        OutdoorUnitGroupKeys.GHP_T1シングル, OutdoorUnitGroupKeys.GHP_T1大容量, _
                                        OutdoorUnitGroupKeys.GHP_T2大容量, _
                                        OutdoorUnitGroupKeys.GHP_T1シングル_リニューアル, OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル, _
                                        OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル, _
                                        OutdoorUnitGroupKeys.GHP_U1シングル, OutdoorUnitGroupKeys.GHP_U1大容量, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量, OutdoorUnitGroupKeys.GHP_A1シングル, _
                                        OutdoorUnitGroupKeys.GHP_U1シングル_リニューアル, OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル, _
                                        OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル, OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル, OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル, OutdoorUnitGroupKeys.PAC_UX4_設備用, OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                                            ' The single and large-capacity groups listed here
                                            ' skip the current total. Multi groups fall through to
                                            ' it.
                                            Continue For
                                        ' The listed multi groups, and every group not listed in
                                        ' either case, fall through to the total-current test.
                                        Case OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム, OutdoorUnitGroupKeys.GHP_A1マルチ, _
                                        OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル, OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル, OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                                            'マルチは合計電流をチェックする
                                    End Select
                                    Dim ci As Double
                                    ' The result is compared in amperes, the unit the message
                                    ' uses.
                                    ci = Me._tubingSystem.Connection.GetBottomConnectedTotalElectricCurrent(tm)

                                    ' Above 15 A is an error. Example: 8 A plus 8 A is 16 A, so
                                    ' the error is raised. Only the first switch over the limit is
                                    ' reported.
                                    If ci > 15 Then
                                        Dim str As String = "室内の合計電流が15Aを超えています。" & vbNewLine & _
                                                            "合計電流が15A以下になるように別電源を設けてください。"

                                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内合計電流オーバー,
                                                                        str, ErrorLevelKeys.Exclamation, Nothing)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Else
            ' Text 12 is filed under the outdoor-unit count type at Information level.
            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室外機接続台数,
                                            Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 12),
                                            ErrorLevelKeys.Information, Nothing)

        End If
        If Me._tubingSystem.OutdoorUnits.Count > 0 Then

            Dim f As Boolean = False
            ' This reads entries added earlier in this run. The floor-multi-mix error comes from
            ' Check_GHP_FloorMultiMix, so this block must stay after that call. If that error is
            ' present, the large-indoor-unit rule is not reported as well.
            For Each e As ErrorListItem In Me._tubingSystem.ErrorLists
                If e.ErrorTypeKey = ErrorListTypeKeys.GHP_マルチフロア混在設置_224_280複数 Then
                    f = True
                    Exit For
                End If
            Next
            If f = False Then
                ' The rule depends on the typical outdoor unit's model flag. With only one indoor
                ' unit it cannot apply.
                If Me._tubingSystem.OutdoorUnits.Typical.Master.SingleInstallationLargeIndoorUnit = True AndAlso
                   Me._tubingSystem.IndoorUnits.Count > 1 Then
                    Dim count As Integer = 0
                    For Each i As IndoorUnit In Me._tubingSystem.IndoorUnits
                        ' Units of 22.4 kW or more in cooling are counted. Example: two 22.4 kW
                        ' units give an error. One 22.4 kW unit with a 14.0 kW unit does not.
                        If i.GetCapacity(CoolHeatKeys.冷房) >= 22.4D Then
                            count += 1
                        End If
                    Next
                    ' The message is the division's Text followed by the fixed sentence, with no
                    ' target.
                    If count > 1 Then
                        '大容量室内機単独設置エラー
                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.大容量室内機単独設置,
                                                        Me._tubingSystem.OutdoorUnitDivision.Text & "には22.4kW以上の室内機を複数台設置することはできません。",
                                                        ErrorLevelKeys.Exclamation, Nothing)
                    End If
                End If
            End If
        End If

        If Me._root.RenewalSupported Then
            If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                ' Any count above 0 adds exactly one entry, whatever the number of tubes with a
                ' size problem.
                If Me._tubingSystem.TubingSizeErrorCount > 0 Then
                    '配管径のサイズが範囲外
                    Dim str As String = ""
                    str = "許容範囲外の配管サイズがあります。"
                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.リニューアル判定_配管サイズエラー, str,
                                                    ErrorLevelKeys.Exclamation, Nothing)

                End If
            End If

            If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                '分岐後の主配管サイズは主配管サイズを超えていはいけない
                For Each t As Tube In Me._tubingSystem.Tubes
                    ' The main tube itself is the reference and is never compared.
                    If t Is Me._tubingSystem.MainTube Then
                        Continue For
                    End If
                    'ｍｕｌｔｉ室外２台以上の場合は分岐された主配管（ヘッダー間）
                    If Me._tubingSystem.OutdoorUnits.Count > 1 And t.InItems.Count > 0 _
                        AndAlso TypeOf t.InItems(0) Is OutdoorUnit Then
                        Continue For
                    End If
                    '室内機に接続されている配管である場合
                    If t.OutItems.Count = 0 _
                        OrElse TypeOf t.OutItems(0) Is IndoorUnit Then
                        ' Tubes with no output, or that end at an indoor unit, are skipped. Only
                        ' tubes that feed further branching are compared.
                        Continue For
                    End If

                    ' GetInsideTube gives the tube that t is compared against. When it returns
                    ' Nothing, t is skipped.
                    Dim pt As Tube = Me._tubingSystem.Connection.GetInsideTube(t)
                    '主配管からみてサイズが大きい場合はNG
                    If pt IsNot Nothing Then
                        Dim t_gas As Decimal
                        Dim t_liq As Decimal
                        Dim pt_gas As Decimal
                        Dim pt_liq As Decimal
                        ' The sizes are strings. All four gas and liquid sizes must parse as
                        ' Decimal, or the tube is skipped.
                        If Decimal.TryParse(t.RenewalGazPipe, t_gas) = True AndAlso _
                            Decimal.TryParse(t.RenewalLiquidPipe, t_liq) = True AndAlso _
                           Decimal.TryParse(pt.RenewalGazPipe, pt_gas) = True AndAlso _
                           Decimal.TryParse(pt.RenewalLiquidPipe, pt_liq) = True Then
                            Dim t_dis As Decimal
                            Dim pt_dis As Decimal
                            Dim errflg As Boolean = False
                            ' Discharge sizes are compared only when both tubes' values parse.
                            ' Otherwise only gas and liquid are compared. Example: a 12.7 gas pipe
                            ' below a 9.52 upstream pipe is an error. Tubes with an unparseable
                            ' gas or liquid size are skipped. Only the first error is reported.
                            If Decimal.TryParse(t.RenewalDischargePipe, t_dis) = True AndAlso _
                           Decimal.TryParse(pt.RenewalDischargePipe, pt_dis) = True Then
                                If t_gas > pt_gas OrElse t_liq > pt_liq OrElse t_dis > pt_dis Then
                                    errflg = True
                                End If
                            Else
                                '旧データなどの場合、液ガスの判定を行う
                                If t_gas > pt_gas OrElse t_liq > pt_liq Then
                                    errflg = True
                                End If
                            End If
                            If errflg = True Then
                                '分岐後の冷媒配管サイズが主配管を超えています。
                                Dim str As String = "分岐後の主配管サイズが主配管サイズを超えています。"
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.リニューアル判定_分岐後の主配管径エラー, str,
                                                    ErrorLevelKeys.Exclamation, Nothing)
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If Me._root.HRBoxSupported Then
            If Me._tubingSystem.HRBoxes.Count > 0 Then
                Me.ErrorCheck_HRBoxConnectIndoorUnitCapacity()
            End If
        End If
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' This check runs for every domestic system, before the solenoid length check.
            GHP_U13way_BranchedUnderSolenoid()

            ' Domestic mode only. The system needs at least one solenoid valve and a division
            ' outside the two 3-way groups.
            If Me._tubingSystem.SolenoidValves.Count > 0 AndAlso
               Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _
               Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_BN1形W3WAY AndAlso _
               Me._tubingSystem.OutdoorUnitDivision.GroupKey <> OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then

                '電磁弁-室内機が30m超
                Dim maxDt As Double = 0
                For Each o As Object In Me._tubingSystem.IndoorUnits
                    ' The longest tube run from any indoor unit up to a solenoid valve is kept.
                    Dim dt As Double = Me._tubingSystem.Connection.GetTopConnectedTubeLength(o, ObjectTypeKeys.電磁弁, False)
                    ' maxDt starts at 0 and only grows, so a unit whose length is 0 or less leaves
                    ' it unchanged.
                    If dt > maxDt Then
                        maxDt = dt
                    End If
                Next
                If maxDt > 30 Then
                    Dim str As String = "電磁弁-室内機が $1mです(電磁弁-室内機上限値 30m)"
                    ' The length is printed at full precision. Example: 31.25 m shows as "31.25".
                    str = Replace(str, "$1", maxDt.ToString())
                    Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.電磁弁_室内機_30m超, str, ErrorLevelKeys.Exclamation, Nothing)
                End If
            End If


            ' Each of the four values, DB and WB for summer and winter, is checked on its own and
            ' adds its own entry.
            Dim maxT As Temperature = Me._tubingSystem.GetMaxTemperature
            Dim minT As Temperature = Me._tubingSystem.GetMinTemperature()
            ' Both bounds are inclusive, so a value equal to the minimum or maximum is accepted.
            If Me._tubingSystem.Temperature.DB.Summer < minT.DB.Summer Or Me._tubingSystem.Temperature.DB.Summer > maxT.DB.Summer Then
                ' The message shows both bounds with the default formatting, joined by a wave
                ' dash.
                Dim str As String = "系統プロパティの外気条件(夏季DB)が範囲外です。 " & minT.DB.Summer & " ～ " & maxT.DB.Summer & " の範囲で入力してください。"
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.外気条件_夏季DBエラー, str, ErrorLevelKeys.Exclamation, Nothing)
            End If
            If Me._tubingSystem.Temperature.DB.Winter < minT.DB.Winter Or Me._tubingSystem.Temperature.DB.Winter > maxT.DB.Winter Then
                Dim str As String = "系統プロパティの外気条件(冬季DB)が範囲外です。 " & minT.DB.Winter & " ～ " & maxT.DB.Winter & " の範囲で入力してください。"
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.外気条件_冬季DBエラー, str, ErrorLevelKeys.Exclamation, Nothing)
            End If
            If Me._tubingSystem.Temperature.WB.Summer < minT.WB.Summer Or Me._tubingSystem.Temperature.WB.Summer > maxT.WB.Summer Then
                Dim str As String = "系統プロパティの外気条件(夏季WB)が範囲外です。 " & minT.WB.Summer & " ～ " & maxT.WB.Summer & " の範囲で入力してください。"
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.外気条件_夏季WBエラー, str, ErrorLevelKeys.Exclamation, Nothing)
            End If
            If Me._tubingSystem.Temperature.WB.Winter < minT.WB.Winter Or Me._tubingSystem.Temperature.WB.Winter > maxT.WB.Winter Then
                Dim str As String = "系統プロパティの外気条件(冬季WB)が範囲外です。 " & minT.WB.Winter & " ～ " & maxT.WB.Winter & " の範囲で入力してください。"
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.外気条件_冬季WBエラー, str, ErrorLevelKeys.Exclamation, Nothing)
            End If


            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                '安全しゃ断弁キットを共有する室内機のトータル容量
                For Each i As SafetyShutoffValveKit In Me._tubingSystem.SafetyShutoffValveKits
                    Dim n As Integer = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnits(i).Count
                    ' Kits feeding exactly one indoor unit are exempt. Otherwise, a total above 16
                    ' kW is an error, reported per kit.
                    If n <> 1 Then
                        Dim t As Double = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(i, False, Nothing)
                        ' Example: two 8.5 kW units give 17.0, which is above 16, so an entry
                        ' targeting the kit is added. A single 20 kW unit on its own kit is
                        ' exempt.
                        If t > 16 Then
                            Dim str As String = "安全しゃ断弁キットを共有して接続する室内機のトータル容量が、16.0kWを超えています。"
                            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.安全しゃ断弁キットエラー, str, ErrorLevelKeys.Exclamation, i)
                        End If
                    End If
                Next
            End If
        End If
        ' These checks run only in floor-plan mode. They run whatever the range and whether or not
        ' a division is selected.
        If Me._tubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
            ' The floor-plan checks run in this order, starting with CheckFloorSelected and ending
            ' with the floor checks for outdoor units and ice thermal storage units.
            Me.CheckFloorSelected()
            Me.CheckBranchConnectedTubeHeight()
            Me.CheckRiserConnectedTube()
            Me.CheckRiserPair()
            Me.CheckUpDownConnectedTube()
            Me.CheckRiserHeight()

            Me.CheckOutdoorUnitsInstalledFloor()
            Me.CheckIceThermalStorageUnitInstalledFloor()
        End If

    End Sub


#End Region

End Class
End Namespace
