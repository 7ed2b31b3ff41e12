' Sizes up pipes around HR boxes that are fed from a 分岐菅. For each such box it walks every indoor
' unit below it and tags each tube on a path longer than 30 m, counting the box's feed connector
' in that length. It also sizes up the feeder of a two-outlet split when either outlet's path is
' too long. Finally it sizes up the box's feed connector when the cooling capacity of the over-30
' m units reaches half the box capacity. SizeUp returns True when a path tube or a root feed
' connector was tagged.
Imports Lorvolin.DocumentObjects

Public Class SizeUp_HRBoxConnectedIndoorUnitsCapaOver50Per
    Inherits SizeUpItemBase

    Public Sub New(asu As AutoSizeUp, sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    ''' <summary>
    ''' Any tubing system whose HRBoxes is not Nothing qualifies, even if that collection is empty;
    ''' SizeUp then finds no root boxes and returns False.
    ''' </summary>
    Public Overrides Function IsTarget(ts As TubingSystem) As Boolean

        Dim ret = False
        If ts.HRBoxes IsNot Nothing Then
            ret = True
        End If
        Return ret

    End Function

    Public Overrides Function SizeUp(ts As TubingSystem) As Boolean

        'HRBOXの接続容量からサイズアップを行う

        Dim ret = False

        ' Only paths strictly longer than this count; a path of exactly 30 m does not.
        Dim limitLength As Double = 30

        Dim houses As New List(Of HRBox)

        ' Root boxes are HRBox objects whose first in-connector is not the main connector and
        ' whose upstream object is a 分岐菅; boxes with no in-connector are skipped.
        Dim rootHRBoxes As New List(Of AbstructionObject)
        For Each ab As AbstructionBase In _asu.Datas.Values
            If ab.ObjectType = PpgGlobalModule.ObjectTypeKeys.HRBox Then
                Dim hrBoxObject = CType(ab, AbstructionObject)
                If hrBoxObject.InConnectors.Count > 0 Then
                    Dim inCnct = hrBoxObject.InConnectors(0)
                    If inCnct IsNot _asu.MainConnector AndAlso inCnct.InObject.ObjectType = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                        rootHRBoxes.Add(hrBoxObject)
                    End If
                End If
            End If
        Next

        If rootHRBoxes.Count = 0 Then
            Return ret
        End If

        For Each rootHRBox In rootHRBoxes

            ' rootCnct is the box's feed connector. Its length is added to every path measured
            ' below, and it is the connector sized up by the capacity test at the end.
            Dim rootCnct = rootHRBox.InConnectors(0)

            'サイズアップ情報を消す
            If rootCnct.NeedReducer = False Then
                ' When the connector needs a reducer, its earlier reasons and pipe-set additions
                ' are kept, so this reset applies only to connectors without one.
                rootCnct.SizeUpReasons.Clear()
                rootCnct.AdditionalTubeInformations.Clear()
            End If

            Dim totalCapacity As Decimal = 0

            If rootHRBox.OutConnectors.Count > 0 Then

                Dim connectedIndoorUnits As New List(Of AbstructionObject)
                Dim tmpBranchHRBoxes As New List(Of AbstructionConnector)

                ' Maps the merge-branch in-connector on an already walked path to its parallel
                ' in-connector, so the second can later copy the first's length and size-up index.
                Dim tmpDictionary As New Dictionary(Of AbstructionConnector, AbstructionConnector)

                'HRボックス2個から2本の分岐管の一本を削除
                '能力計算にも反映

                For Each connectedIndoorUnit In _asu.GetBottomConnectedIndoorUnits(rootHRBox, ts)

                    ' A unit seen before was reached again through the other inlet of a two-inlet
                    ' 分岐菅. It is not recounted in capacity or re-tagged; it is only recorded in
                    ' tmpDictionary.
                    If connectedIndoorUnits.Contains(connectedIndoorUnit) Then

                        '2本の分岐配管からの室内機に接続されている場合高さを分けた場合などは複数の室内機パスを取得する
                        'かぶった場合パス管を消す
                        If connectedIndoorUnit.InConnectors(0).InObject.ObjectType = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                            Dim bdk = connectedIndoorUnit.InConnectors(0).InObject
                            ' Only a branch with exactly two in-connectors is handled. Whichever
                            ' in-connector lies on the unit's top path toward rootHRBox becomes
                            ' the key, and the other becomes the value.
                            If bdk.InConnectors.Count = 2 Then
                                Dim hd1 = bdk.InConnectors(0)
                                Dim hd2 = bdk.InConnectors(1)
                                Dim tubesHs = _asu.GetTopConnectedTubes(connectedIndoorUnit, rootHRBox, ts)
                                If tubesHs.Contains(hd1) Then
                                    tmpDictionary.Add(hd1, hd2)
                                ElseIf tubesHs.Contains(hd2) Then
                                    tmpDictionary.Add(hd2, hd1)
                                End If
                            End If
                        End If
                    Else

                        ' Example of the length test below: a 22 m path from the unit up to
                        ' rootCnct plus a 10 m rootCnct gives 32 m. That is over 30 m, so the
                        ' unit's cooling capacity joins totalCapacity and every tube on its path
                        ' is tagged.
                        connectedIndoorUnits.Add(connectedIndoorUnit)

                        'HRBOXから室内機パスの長さを取得
                        Dim tubeLength = _asu.GetTopConnectedTubeLength(connectedIndoorUnit, rootCnct, ts, Nothing) + rootCnct.Length

                        'HRBOXから室内機パスの長さが30mを超える場合
                        If tubeLength > limitLength Then
                            '室内機の能力をプラスする
                            totalCapacity += CType(connectedIndoorUnit.RelatedObject, IndoorUnit).GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)
                        End If

                        '室内機に接続されている直近のHRBOXを取得
                        If connectedIndoorUnit.InConnectors.Count > 0 Then
                            ' A 分岐菅 with one inlet and two outlets directly above the unit marks a
                            ' split. Its inlet connector is stored once, so the split can be
                            ' checked after all units are walked.
                            If connectedIndoorUnit.InConnectors(0).InObject.ObjectType = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                                Dim tmpBranch = connectedIndoorUnit.InConnectors(0).InObject
                                If tmpBranch.InConnectors.Count = 1 AndAlso tmpBranch.OutConnectors.Count = 2 Then
                                    If tmpBranchHRBoxes.Contains(tmpBranch.InConnectors(0)) = False Then
                                        tmpBranchHRBoxes.Add(tmpBranch.InConnectors(0))
                                    End If
                                End If
                            End If
                        End If

                        'HRBOXから室内機パスの長さが30mを超える場合
                        For Each connectedTube In _asu.GetTopConnectedTubes(connectedIndoorUnit, rootHRBox, ts)
                            ' The test is per unit, so every tube on an over-limit path is tagged,
                            ' including tubes shared with other units. Clearing first leaves this
                            ' rule's reason as the only one on them.
                            If tubeLength > limitLength Then
                                '親にサイズアップ情報がある場合はクリア
                                connectedTube.SizeUpReasons.Clear()

                                connectedTube.SizeUpReasons.Add(_sizeUpType)

                                Dim pipeSetInfo As New SizeUpInfoPipeSet

                                pipeSetInfo.Gas = True
                                pipeSetInfo.Liquid = True
                                If ts.OutdoorUnitDivision.Is3way Then
                                    pipeSetInfo.Discharge = True
                                End If
                                pipeSetInfo.Length = connectedTube.Length
                                connectedTube.Add(pipeSetInfo)
                                ret = True

                            End If
                        Next

                    End If

                Next


                ' This runs after every unit is walked, so both outlets of each recorded split are
                ' known. The feeder is sized up when either outlet's path plus rootCnct exceeds 30
                ' m, for example outlets at 25 m and 31 m.
                If tmpBranchHRBoxes.Count > 0 Then
                    For Each tmpBranchHRBox In tmpBranchHRBoxes
                        If tmpBranchHRBox.OutObject.ObjectType = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                            Dim tmpBDK = tmpBranchHRBox.OutObject
                            If tmpBDK.OutConnectors.Count = 2 Then
                                Dim tube1Length As Double = _asu.GetTopConnectedTubeLength(tmpBDK.OutConnectors(0), rootCnct, ts, Nothing) + rootCnct.Length
                                Dim tube2Length As Double = _asu.GetTopConnectedTubeLength(tmpBDK.OutConnectors(1), rootCnct, ts, Nothing) + rootCnct.Length
                                If tube1Length > limitLength OrElse tube2Length > limitLength Then
                                    'サイズアップ情報を消す
                                    tmpBranchHRBox.SizeUpReasons.Clear()

                                    tmpBranchHRBox.SizeUpReasons.Add(_sizeUpType)
                                    Dim pipeSetInfo As New SizeUpInfoPipeSet

                                    pipeSetInfo.Gas = True
                                    pipeSetInfo.Liquid = True
                                    If ts.OutdoorUnitDivision.Is3way Then
                                        pipeSetInfo.Discharge = True
                                    End If
                                    pipeSetInfo.Length = tmpBranchHRBox.Length
                                    tmpBranchHRBox.Add(pipeSetInfo)
                                End If
                            End If
                        End If
                    Next

                End If

                '分岐情報を移し終わった旧パスの親管のサイズアップ情報を更新
                If tmpDictionary.Count > 0 Then
                    ' For each parallel pair, the value connector first loses its size-up index.
                    ' It then takes the key's length on both connector and tube, and takes the key
                    ' tube's SizeUpIndex only if that tube is SizeUpped.
                    For Each kvp In tmpDictionary
                        CType(kvp.Value.RelatedObject, Tube).SizeUpIndex = 0

                        '長さが違う場合長さだけを合わせる
                        If kvp.Key.Length <> kvp.Value.Length Then
                            kvp.Value.Length = kvp.Key.Length
                            CType(kvp.Value.RelatedObject, Tube).Length = CType(kvp.Key.RelatedObject, Tube).Length
                        End If
                        If CType(kvp.Key.RelatedObject, Tube).SizeUpped = True Then
                            CType(kvp.Value.RelatedObject, Tube).SizeUpIndex = CType(kvp.Key.RelatedObject, Tube).SizeUpIndex
                        End If
                    Next
                End If

                '接続する室内機の合計能力/HRBOXの能力を比較
                '室内機容量／HRBox容量≧0.5の場合サイズアップ

                Dim calc As Double = 0
                ' With Master.SetFlag the box capacity is used as is; otherwise it is multiplied
                ' by Master.IndoorUnits. A zero denominator leaves calc at 0, so no size-up
                ' happens.
                Dim masterCapa As Double = CType(rootHRBox.RelatedObject, HRBox).Master.Capacity
                If CType(rootHRBox.RelatedObject, HRBox).Master.SetFlag Then
                    If masterCapa <> 0 Then
                        calc = totalCapacity / masterCapa
                    End If
                Else
                    If masterCapa * CType(rootHRBox.RelatedObject, HRBox).Master.IndoorUnits <> 0 Then
                        calc = totalCapacity / (masterCapa * CType(rootHRBox.RelatedObject, HRBox).Master.IndoorUnits)
                    End If
                End If

                ' Example: SetFlag off, Capacity 2.8 and IndoorUnits 4 give 11.2. Over-limit units
                ' totalling 5.6 give exactly 0.5, which still triggers the size-up.
                If calc >= 0.5 Then
                    'サイズアップ情報を消す
                    rootCnct.SizeUpReasons.Clear()

                    rootCnct.SizeUpReasons.Add(_sizeUpType)
                    Dim pipeSetInfo As New SizeUpInfoPipeSet

                    pipeSetInfo.Gas = True
                    pipeSetInfo.Liquid = True
                    If ts.OutdoorUnitDivision.Is3way Then
                        pipeSetInfo.Discharge = True
                    End If
                    pipeSetInfo.Length = rootCnct.Length
                    rootCnct.Add(pipeSetInfo)
                    ret = True

                End If

            End If

        Next

        If ret Then
            _sizeUpMessage = ""
        End If
        Return ret

    End Function

End Class
