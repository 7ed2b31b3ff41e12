' Size-up rule for systems where indoor units differ too much in piped distance. When the lengths
' measured for the indoor units differ by more than 40, the pipes leading to each far unit are
' enlarged for a limited length. IsTarget filters by application mode and GroupKey. SizeUp
' measures every indoor unit with ts.Connection.GetTopConnectedTubeLength. For each unit more than
' 40 beyond the shortest, it collects the unit's connector chain with _asu.GetTopConnectedTubeList
' and enlarges the first part of that chain. The length enlarged is a threshold of 12, 20 or 28,
' picked from the summed cooling capacity returned by GetTopConnectedIndoorUnitCapacity.
Imports Lorvolin.DocumentObjects

Public Class SizeUp_DeltaL40m
    Inherits SizeUpItemBase

    Public Sub New(ByVal asu As AutoSizeUp, ByVal sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    ' 該当するシステムであるかを返す。 - 戻り値... 該当する -> True, 該当しない -> False
    Public Overrides Function IsTarget(ByVal ts As TubingSystem) As Boolean
        Dim isTargetSystem As Boolean = False

        If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' In the 国内 mode the target set is PAC_UX4_2WAY plus every GroupKey whose underlying
            ' value lies from 83 to 97 inclusive.
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY,
                     CType(83, PpgGlobalModule.OutdoorUnitGroupKeys) To CType(97, PpgGlobalModule.OutdoorUnitGroupKeys)
                    isTargetSystem = True
            End Select

        Else
            ' Outside the 国内 mode only this fixed list of group keys is a target.
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way,
                        PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2,
                        PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_8_10HP,
                        PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3,
                        PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32,
                        PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_8_10HP_LZ2_R32,
                        PpgGlobalModule.OutdoorUnitGroupKeys.PAC_3WAY_MF3
                    isTargetSystem = True
            End Select
        End If

        Return isTargetSystem
    End Function

    ' サイズアップ処理
    Public Overrides Function SizeUp(ByVal ts As TubingSystem) As Boolean
        Dim isSizeUp As Boolean = False
        Dim sizeUpThresholdCapacity As Decimal  ' サイズアップ処理に用いる容量閾値

        ' 初期化
        sizeUpThresholdCapacity = 0


        ' If no object sits at the outflow end of the main connector, nothing is measured and
        ' False is returned.
        If _asu.MainConnector.OutObject IsNot Nothing Then
            Dim outound As Object = _asu.MainConnector.OutObject.RelatedObject

            Dim deltaLengthDic As New Dictionary(Of AbstructionObject, Double)
            ' Starting min at Double.MaxValue and max at 0 means that, with no indoor units, max
            ' minus min is negative. The 40 test then fails and nothing is enlarged.
            Dim minLength As Double = Double.MaxValue
            Dim maxLength As Double = 0

            ' 容量サイズアップリデューサー許容量の取得に必要な第一分岐から最も長い配管長さを取得
            For Each item As AbstructionObject In _asu.Datas.Values.Where(Function(x) x.ObjectType = PpgGlobalModule.ObjectTypeKeys.室内機)
                With item
                    Dim length As Double

                    ' Each indoor unit's length is measured against outound and stored in
                    ' deltaLengthDic for the per-unit test below.
                    length = ts.Connection.GetTopConnectedTubeLength(CType(.RelatedObject, IndoorUnit), outound, False, Nothing)

                    If minLength > length Then minLength = length
                    If maxLength < length Then maxLength = length
                    deltaLengthDic.Add(item, length)
                End With
            Next

            ' 規定長さを超えているかを確認
            If maxLength - minLength > _limitLength Then
                ' サイズアップ対象のオブジェクトをリストアップ
                For Each item In deltaLengthDic
                    ' A unit qualifies only if its own length exceeds the shortest by more than
                    ' 40. With lengths 10, 35 and 55 the spread is 45, but only the 55 unit
                    ' qualifies, since 35 minus 10 is 25.
                    If item.Value - minLength > _limitLength Then   ' Item.Value はその室内機の第一分岐と接続している配管の最も長い配管からの長さ
                        ' サイズアップが必要な室内機であることが判明
                        Dim o As AbstructionObject

                        o = item.Key    ' 室内機のAO

                        ' 第一分岐からその室内機への配管長を取得するため、分岐－分岐接続配管上の末端配管（つまり分岐と室内機を直接つなぐ配管）を取得
                        If o.InConnectors.Count > 0 Then
                            Dim endInConnector As AbstructionConnector  ' 末端接続配管 - 室内機を分岐に繋ぐ配管
                            Dim connectorList As New List(Of AbstructionConnector)

                            ' Only the unit's first in-connector starts the chain. A unit with no
                            ' in-connectors is skipped.
                            endInConnector = o.InConnectors(0)

                            ' connectorList is filled with the connectors between endInConnector
                            ' and the main connector. If the list comes back empty, this unit is
                            ' left unchanged.
                            Call _asu.GetTopConnectedTubeList(endInConnector, _asu.MainConnector, connectorList, False)

                            If connectorList.Count > 0 Then
                                Dim chainedCapacity As Double   ' 接続室内機容量
                                Dim predictLengthOfConnected As Double  ' 予定配管長

                                ' Reversing makes the loop below walk the chain in the opposite
                                ' order to the one GetTopConnectedTubeList produced. The length
                                ' budget is therefore spent from that end of the chain.
                                connectorList.Reverse()
                                connectorList.First()

                                ' サイズアップのきっかけとなる容量閾値を取得
                                If ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                                    ' 容量充足時に閾値はリデューサーサイズアップを行った配管長が計算に加わる 2WAYMS3

                                    chainedCapacity = Me.GetTopConnectedIndoorUnitCapacity(o.InConnectors(0), _asu.MainConnector)

                                    ' 容量閾値・最大長の決定
                                    If chainedCapacity < 22.5 Then
                                        ' For PAC_2WAY_MS3 the capacity bands end at 22.5 and
                                        ' 47.5, so a summed capacity of 12.7 gives 12, 30 gives 20
                                        ' and 50 gives 28. The chosen value is then used as a
                                        ' length of pipe to enlarge, not as a capacity.
                                        sizeUpThresholdCapacity = 12

                                    ElseIf chainedCapacity < 47.5 Then
                                        sizeUpThresholdCapacity = 20

                                    Else
                                        sizeUpThresholdCapacity = 28
                                    End If
                                Else
                                    'PAC_7Seriesを含んだ他のシステムの指定長の決定

                                    chainedCapacity = Me.GetTopConnectedIndoorUnitCapacity(o.InConnectors(0), _asu.MainConnector)

                                    ' 容量閾値・最大長の決定
                                    If chainedCapacity < 22.4 Then
                                        ' Other group keys use bands ending at 22.4 and 52.4. A
                                        ' summed capacity of 50 therefore gives 20 here, but 28
                                        ' for PAC_2WAY_MS3.
                                        sizeUpThresholdCapacity = 12

                                    ElseIf chainedCapacity < 52.4 Then
                                        sizeUpThresholdCapacity = 20

                                    Else
                                        sizeUpThresholdCapacity = 28
                                    End If
                                End If

                                ' 容量閾値が決まればその値に応じて配管長さの指定をおこなう
                                predictLengthOfConnected = 0
                                ' predictLengthOfConnected is the length already walked. Whole
                                ' connectors are enlarged while they fit within the threshold, and
                                ' the first connector that overshoots is enlarged only for the
                                ' part that fits.
                                For Each ac As AbstructionConnector In connectorList
                                    ' With threshold 12 and connector lengths 5, 4 and 6, the
                                    ' first two are enlarged in full for a running total of 9. The
                                    ' third gets an entry of length 3, and then the loop stops.
                                    If predictLengthOfConnected + ac.Length <= sizeUpThresholdCapacity Then   ' 越えない場合指定配管長をサイズアップ
                                        Dim info As SizeUpInfoPipeSet   ' サイズアップ指定配管長

                                        info = New SizeUpInfoPipeSet
                                        info.Gas = True
                                        info.Liquid = True
                                        info.Length = ac.Length

                                        ' Chains of different far units can share connectors, so
                                        ' the reason is recorded only once per connector. A
                                        ' SizeUpInfoPipeSet is still added on every pass that
                                        ' reaches the connector.
                                        If Not ac.SizeUpReasons.Contains(_sizeUpType) Then
                                            ' UpdateView() でサイズアップフラグを設定するためにサイズアップ情報を纏めておく
                                            ac.SizeUpReasons.Add(_sizeUpType)

                                        End If
                                        ac.Add(info)

                                        isSizeUp = True
                                        ' Landing exactly on the threshold ends the walk. For
                                        ' example, lengths 5 and 7 with threshold 12 enlarge both
                                        ' connectors and then stop.
                                        If predictLengthOfConnected + ac.Length = sizeUpThresholdCapacity Then
                                            Exit For
                                        End If

                                    Else
                                        ' あまり（サイズアップしない領域）がある場合はその領域をサイズアップ
                                        If predictLengthOfConnected + ac.Length - sizeUpThresholdCapacity > 0 Then
                                            Dim info As SizeUpInfoPipeSet   ' サイズアップ指定配管長
                                            Dim leftTubeLength As Double

                                            info = New SizeUpInfoPipeSet
                                            info.Gas = True
                                            info.Liquid = True
                                            ' The partial length is the threshold minus the length
                                            ' already walked. The rest of the overshooting
                                            ' connector beyond the threshold keeps its size.
                                            leftTubeLength = CType(sizeUpThresholdCapacity - CDec(predictLengthOfConnected), Double)
                                            info.Length = leftTubeLength

                                            If Not ac.SizeUpReasons.Contains(_sizeUpType) Then
                                                ' UpdateView() でサイズアップフラグを設定するためにサイズアップ情報を纏めておく
                                                ac.SizeUpReasons.Add(_sizeUpType)

                                            End If
                                            ac.Add(info)

                                            isSizeUp = True

                                            ' Exit For skips the running-total update and ends the
                                            ' walk for this unit.
                                            Exit For
                                        End If
                                    End If
                                    ' Reached only after a connector was enlarged in full without
                                    ' hitting the threshold exactly.
                                    predictLengthOfConnected += ac.Length
                                Next

                            End If
                        End If

                    End If
                Next
            End If

        End If

        ' The message is set only when at least one connector was enlarged for some unit.
        If isSizeUp Then
            If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                _sizeUpMessage = "第一分岐から最長-最短が40ｍを超えています。" & vbCrLf _
                               & "第一分岐接続配管をサイズアップします。"
            Else
                _sizeUpMessage = "The ""Longest-Shortest from Primary Branch"" exceeds 40m." & vbCrLf _
                               & "Size up the primary branch connected pipe."
            End If
        End If

        Return isSizeUp
    End Function

    'メインコネクターから対象の室内機までの全室内機能力を足し上げる
    'それらの能力を足し上げたものを利用して計画配管長を求める
    'この時自身の室内機能力も含める必要があることに注意
    Private Function GetTopConnectedIndoorUnitCapacity(ByVal startAC As AbstructionConnector, ByVal endAC As AbstructionConnector) As Double
        ' Returns 0 when startAC is already endAC, has no InObject, or its InObject has no
        ' in-connectors. An object type other than the four handled below also adds nothing and
        ' stops the climb.
        Dim capacity As Double = 0

        ' 親がメインコネクターであればそこで終わる
        If startAC Is endAC Then
            Return capacity
        End If

        ' メインコネクターでないのでInObjectから上流分岐を辿る。inObjectを探していくと分岐にあたる。
        Dim connectorInObject = startAC.InObject
        If connectorInObject Is Nothing Then
            Return capacity
        End If
        If connectorInObject.InConnectors.Count = 0 Then
            Return capacity
        End If

        Select Case connectorInObject.ObjectType

            'ある配管(AC)→分岐→配管(sAC)→室内機の場合、ACが一段目であれば再計算は行わん
            Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                ' At a branch whose first in-connector is endAC, the climb stops without counting
                ' that branch's units. Units hanging directly on the first branch are therefore
                ' never summed.
                If connectorInObject.InConnectors(0) Is endAC Then
                    Return capacity
                Else
                    ' Otherwise the cooling capacity of every indoor unit on this branch's
                    ' out-connectors is added, which includes the unit the climb started from. For
                    ' example, a unit of 5.6 sharing a second-level branch with one of 7.1 gives
                    ' 12.7, and the first branch above it then adds 0.
                    For Each sAC As AbstructionConnector In connectorInObject.OutConnectors
                        Dim sAOut As AbstructionObject = _asu.GetConnectorOutObject(sAC)

                        If sAOut.ObjectType = PpgGlobalModule.ObjectTypeKeys.室内機 Then
                            Dim unit As IndoorUnit
                            unit = CType(sAOut.RelatedObject, IndoorUnit)
                            capacity += CType(unit.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房), Double)

                        End If

                    Next
                End If

                ' The recursion continues through the branch's first in-connector toward endAC,
                ' adding each upper branch's direct units.
                capacity += GetTopConnectedIndoorUnitCapacity(connectorInObject.InConnectors(0), endAC)

            ' Valves, headers and HRBox objects are passed through without adding capacity of
            ' their own.
            Case PpgGlobalModule.ObjectTypeKeys.電磁弁,
                    PpgGlobalModule.ObjectTypeKeys.ヘッダー,
                    PpgGlobalModule.ObjectTypeKeys.HRBox
                capacity += GetTopConnectedIndoorUnitCapacity(connectorInObject.InConnectors(0), endAC)

        End Select

        Return capacity
    End Function


    ''' <summary>
    ''' Compared with the Double lengths from GetTopConnectedTubeLength, matching the 40m in the
    ''' message.
    ''' </summary>
    Private Const _limitLength As Decimal = 40    ' 規制配管長 - 40ｍ
End Class
