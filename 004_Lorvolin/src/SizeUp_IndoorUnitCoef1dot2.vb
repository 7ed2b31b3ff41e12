' Enlarges the liquid piping when the indoor-unit coefficients reached through the main connector
' add up to more than 1.2. IsTarget accepts a system only in 海外版 mode and only when its outdoor
' unit group is PAC_mini_8_10HP. SizeUp then uses the private TotalValueMainTubeSizeUp property to
' sum each connected indoor unit's Master.MainTubeSizeUp. Above the limit, it adds a liquid
' size-up entry to the main connector and to every other connector that shares its Master. The
' code relies on the shared AutoSizeUp state in _asu (MainConnector, Datas and Root) being
' prepared first, and it sets _sizeUpMessage only when something was enlarged.
Imports Lorvolin.DocumentObjects

''' <summary>
''' 室内機容量係数が1.2を超えている場合の配管のサイズアップをする
''' </summary>
''' <remarks>
''' メイン配管だけでなく、メイン配管に接続する一次分岐の液管をサイズアップする
''' </remarks>
Public Class SizeUp_IndoorUnitCoef1dot2
    Inherits SizeUpItemBase

    ''' <summary>
    ''' 制限値です。
    ''' </summary>
    Const _limitValue As Decimal = 1.2D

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
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_8_10HP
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

        ' The comparison is strict. Coefficients of 0.7 and 0.5 total exactly 1.2 and leave the
        ' piping unchanged, while 0.7 and 0.6 total 1.3 and trigger the size-up.
        If ts.OutdoorUnitDivision IsNot Nothing AndAlso TotalValueMainTubeSizeUp(ts) > _limitValue Then
            '-----ここから'
            Dim info As New SizeUpInfoPipeSet()
            info.Liquid = True
            ' The entry covers the whole connector length, so the full main run is enlarged rather
            ' than only a part of it.
            info.Length = _asu.MainConnector.Length
            _asu.MainConnector.Add(info)

            For Each row As AbstructionBase In _asu.Datas.Values
                ' Connectors are matched by an equal Master, not by their position in the graph.
                ' The main connector is skipped here because it already received its entry above.
                If row IsNot _asu.MainConnector AndAlso TypeOf row Is AbstructionConnector Then
                    Dim conn As AbstructionConnector = row
                    If conn.Master IsNot Nothing Then
                        If _asu.MainConnector.Master.Equals(conn.Master) Then
                            Dim info2 As New SizeUpInfoPipeSet()
                            info2.Liquid = True
                            info2.Length = conn.Length
                            conn.Add(info2)
                        End If
                    End If
                End If
            Next
            '-------ここまで'
            result = True
        End If

        If result = True Then
            _sizeUpMessage = "The total value of connected indoor units exceeds 1.200." & vbCrLf _
                & "The size of piping is enlarged."
        End If
        Return result
    End Function

    ''' <summary>
    ''' メイン配管と１次分岐接続部のIndoorUnitCoef値をすべて足し合わせた合計を返す
    ''' </summary>
    Private ReadOnly Property TotalValueMainTubeSizeUp(ts As TubingSystem) As Double
        Get
            Dim total As Double = 0
            'メイン配管に接続される室内機を探す'

            Dim indoorUnitList As New List(Of IndoorUnit)
            If _asu.MainConnector IsNot Nothing Then
                ' Both branches start from the last related object of the main connector and count
                ' it only if it is a Tube. They differ only in the third flag passed to
                ' EnumBottomConnectedIndoorUnits, which follows NeedReducer.
                If _asu.MainConnector.NeedReducer Then
                    Dim mainTube As Tube
                    If TypeOf _asu.MainConnector.RelatedObjects(_asu.MainConnector.RelatedObjects.Count - 1) Is Tube Then
                        mainTube = CType(_asu.MainConnector.RelatedObjects(_asu.MainConnector.RelatedObjects.Count - 1), Tube)
                        ts.Connection.EnumBottomConnectedIndoorUnits(mainTube, indoorUnitList, False, False)
                    End If
                Else
                    Dim mainTube As Tube
                    If TypeOf _asu.MainConnector.RelatedObjects(_asu.MainConnector.RelatedObjects.Count - 1) Is Tube Then
                        mainTube = CType(_asu.MainConnector.RelatedObjects(_asu.MainConnector.RelatedObjects.Count - 1), Tube)
                        ts.Connection.EnumBottomConnectedIndoorUnits(mainTube, indoorUnitList, True, False)
                    End If
                End If
            End If
            For Each ui As IndoorUnit In indoorUnitList
                ' Indoor units without a Master contribute nothing to the total.
                If ui.Master IsNot Nothing Then
                    total += ui.Master.MainTubeSizeUp
                End If
            Next
            Return total
        End Get
    End Property

End Class
