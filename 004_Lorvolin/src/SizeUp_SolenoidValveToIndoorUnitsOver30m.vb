' For each indoor unit, measures the piping back to the nearest 電磁弁 and, when it exceeds 30 m,
' enlarges the gas side of those connectors. IsTarget limits the rule to PAC_3WAY_MF3 systems in
' 海外版 mode. SizeUp collects the chain with _asu.GetTubeListUpToSpecifiedObjectType and sizes the
' valve through ts.SetSolenoidValveSize. The valve's Master capacity then decides whether the
' connector just upstream of the valve joins the enlarged set, although that connector counts
' toward the length in either case. The result is true if any indoor unit triggered the rule.
Imports Lorvolin.DocumentObjects

''' <summary>
''' 電磁弁-室内機間の配管長が30mを超えていた場合のサイズアップをする
''' </summary>
''' <remarks>
''' 電磁弁上流部をサイズアップする、特殊なサイズアップ考慮です。
''' i板「配管長による注意メッセージ」を参照
''' </remarks>
Public Class SizeUp_SolenoidValveToIndoorUnitsOver30m
    Inherits SizeUpItemBase

    ''' <summary>
    ''' 制限長さです。
    ''' </summary>
    Const _limitLength As Decimal = 30D

    Public Sub New(asu As AutoSizeUp, sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    ''' <summary>
    ''' 対象となる空気調和機かどうかを判定します。
    ''' </summary>
    ''' <param name="ts">対象</param>
    ''' <returns>Trueなら対象</returns>
    Public Overloads Overrides Function IsTarget(ts As TubingSystem) As Boolean
        Dim result As Boolean = False
        If _asu.Root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 Then
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_3WAY_MF3
                    result = True
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' サイズアップ処理をします。
    ''' </summary>
    ''' <remarks>処理の終了後、配管系統図上に再配置をお願いします。</remarks>
    Public Overloads Overrides Function SizeUp(ts As TubingSystem) As Boolean
        Dim result As Boolean = False
        For Each obj As AbstructionObject In (From a As AbstructionBase In _asu.Datas.Values Where a.ObjectType = PpgGlobalModule.ObjectTypeKeys.室内機)
            ' Only the first incoming connector of an indoor unit starts the walk, and units with
            ' no incoming connector are skipped.
            If obj.InConnectors.Count > 0 Then
                Dim mainConnector As AbstructionConnector = obj.InConnectors(0)
                Dim ts2 As New List(Of AbstructionConnector)
                If _asu.GetTubeListUpToSpecifiedObjectType(mainConnector,
                                                        PpgGlobalModule.ObjectTypeKeys.電磁弁, ts2) = True Then
                    Dim LastMasterExit As Boolean = False
                    If ts2.Count > 0 Then
                        Dim conn As AbstructionConnector = ts2.Last
                        If conn.InObject IsNot Nothing AndAlso conn.InObject.ObjectType = PpgGlobalModule.ObjectTypeKeys.電磁弁 Then
                            Dim svObj As AbstructionObject = conn.InObject
                            If svObj.RelatedObject IsNot Nothing AndAlso TypeOf svObj.RelatedObject Is Lorvolin.DocumentObjects.SolenoidValve Then
                                Dim sv As Lorvolin.DocumentObjects.SolenoidValve = svObj.RelatedObject
                                ' The valve size is set before its capacity is read, so the Master
                                ' checked below reflects that call.
                                ts.SetSolenoidValveSize(sv)
                                ' At a capacity of 16.0 or more, the connector feeding the valve
                                ' is appended to the chain, so it is both measured and enlarged.
                                If sv.Master IsNot Nothing AndAlso sv.Master.Capacity >= 16.0 Then
                                    If svObj.InConnectors.Count > 0 Then
                                        '電磁弁手前のコネクタ
                                        ts2.Add(svObj.InConnectors(0))
                                        LastMasterExit = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Chain connectors contribute GetTotalLength, while the upstream connector
                    ' added below contributes only its Length.
                    Dim total As Double = ts2.Sum(Function(a) a.GetTotalLength)

                    ' Below 16.0, the upstream connector is counted in the total but stays out of
                    ' ts2, so it is not enlarged. Example: chain lengths of 12 m and 14 m plus a 6
                    ' m upstream connector give 32 m, which exceeds 30, so only the two chain
                    ' connectors are enlarged.
                    If LastMasterExit = False Then
                        Dim conn As AbstructionConnector = ts2.Last
                        If conn.InObject IsNot Nothing AndAlso conn.InObject.ObjectType = PpgGlobalModule.ObjectTypeKeys.電磁弁 Then
                            Dim svObj As AbstructionObject = conn.InObject
                            If svObj.InConnectors.Count > 0 Then
                                Dim conn2 As AbstructionConnector = svObj.InConnectors(0)
                                total += conn2.Length
                            End If
                        End If
                    End If

                    If total > _limitLength Then
                        For Each connb As AbstructionConnector In ts2
                            ' Each connector in the chain is enlarged for its full length, not
                            ' only for the part beyond 30 m.
                            connb.SizeUpReasons.Add(_sizeUpType)
                            Dim info As New SizeUpInfoPipeSet()
                            info.Gas = True
                            info.Liquid = False
                            info.Length = connb.Length
                            connb.Add(info)
                        Next
                        result = True
                    End If
                End If
            End If
        Next
        If result = True Then
            If _asu.Root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                _sizeUpMessage = "電磁弁から室内機までの配管長が30mを超えています。" & vbCrLf _
                    & "電磁弁上流側配管をサイズアップします。"
            Else
                _sizeUpMessage = "The length of piping from the " _
                    & "solenoid valve to the indoor unit exceeds 30m." & vbCrLf _
                    & "Increase the size of the upstream piping of the solenoid valve."
            End If
        End If
        Return result
    End Function

End Class
