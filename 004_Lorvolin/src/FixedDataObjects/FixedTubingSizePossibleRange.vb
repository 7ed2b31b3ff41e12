' Loads a table of usable tube size ranges into a dictionary keyed by division and position, then
' uses it to judge renewal piping. For a tube in a tubing system, GetPossibleRange gets a
' DivisionEnum from GetDivision, classifies the tube's position from what it connects to, works
' out a capacity, and picks a row from the sorted list for that key. GetAddOilQuty and
' GetPipeErrorCounts both call GetPossibleRange for each tube. The first sums the lengths of tubes
' at or above the added-oil minimum size into a quantity; the second counts tubes whose renewal
' sizes fall outside the row's limits. The constructor fills the dictionary once, and after that
' the shown code only reads it.
Namespace FixedDataObjects
''' <summary>
''' Holds the parsed table rows along with the lookup and judging methods; an instance can be used
''' as soon as the constructor returns.
''' </summary>
Public Class FixedTubingSizePossibleRange

    Private Const _tableName As String = "TubeUsableRange" '←定数（共通マスター名）CSVから取得用

#Region "仮 Enum"
    ''' <summary>
    ''' These values come from each row's Division column and form the thousands part of every
    ''' lookup key. GetDivision never returns gcdPAC_multi, gcdGHP_Aseries_multi or
    ''' gcdGHP_Aseries_Wmulti, so rows with those divisions are loaded but GetPossibleRange never
    ''' reaches them.
    ''' </summary>
    Public Enum DivisionEnum
        none = 0
        gcdPAC_multi = 1
        gcdGHP_multi = 2
        gcdGHP_Wmulti = 3
        gcdPAC_GreenMulti = 4
        gcdGHP_Renewal3Way = 5
        PAC設備用 = 6
        PAC既設UL = 7
        PAC_multi_UX5 = 8
        PAC_UXE3_Renewal3way = 9
        gcdGHP_Aseries_multi = 10
        gcdGHP_Aseries_Wmulti = 11
    End Enum

    '思案中
    Public Structure DivisionType
        Public Position() As PositionType

    End Structure

    ''' <summary>
    ''' Position values form the lower part of the lookup key and must stay below 1000 so that div *
    ''' 1000 + pos cannot collide. The first four members get 1 to 4 by implicit numbering, so
    ''' gcp室内機 is 3 and gcp室内機sp is 4. The GHP3way, PAC設備用 and PAC3way groups start at 10, 20 and
    ''' 30.
    ''' </summary>
    Public Enum PositionEnum
        none = 0
        gcp主管 '室外機or電磁弁を含む
        gcp分岐後
        gcp室内機
        gcp室内機sp
        GHP3way_室外機接続 = 10
        GHP3way_主配管 = 11
        GHP3way_分岐to電磁弁 = 12
        GHP3way_電磁弁to室内機 = 13
        GHP3way_分岐to集合電磁弁 = 14
        GHP3way_集合電磁弁to室内機 = 15
        GHP3way_電磁弁to分岐or分岐to分岐2WAY = 16
        PAC設備用_主管or室外機接続 = 20
        PAC設備用_室外間接続 = 21
        PAC設備用_室内機接続 = 22
        PAC3way_室外機接続 = 30
        PAC3way_分岐to分岐 = 31
        PAC3way_分岐to電磁弁 = 32
        PAC3way_電磁弁to室内機 = 33
        PAC3way_分岐to電磁弁2 = 34
        PAC3way_電磁弁to分岐 = 35
        PAC3way_分岐to室内機 = 36

    End Enum
    '思案中
    Public Structure PositionType
        Public Spec() As SpecType
        Public count As Integer

    End Structure

    ''' <summary>
    ''' One table row: the size limits for one division, position and capacity step.
    ''' GetPossibleRange returns an empty SpecType, with every number zero, when no row applies, so
    ''' callers then see GasMax and LiquidMax of 0.
    ''' </summary>
    Public Structure SpecType
        Public Division As DivisionEnum
        Public Position As PositionEnum
        ''' <summary>
        ''' Read from the Capacity column and used as the sort key inside each list; lookups compare
        ''' the tube's computed capacity against it.
        ''' </summary>
        Public Spec As Double
        Public GasMin As Double
        Public GasMax As Double
        Public LiquidMin As Double
        Public LiquidMax As Double
        ''' <summary>
        ''' These Over90m values replace the minimum gas and liquid sizes in GetPipeErrorCounts when
        ''' a tube has been sized up.
        ''' </summary>
        Public GasOver90m As Double
        Public LiquidOver90m As Double
        Public DischargeOver90m As Double
        ''' <summary>
        ''' GetAddOilQuty counts a tube only when this value is above zero and the tube's renewal
        ''' gas size reaches it.
        ''' </summary>
        Public AddOilMinSize As Double
        ''' <summary>
        ''' DischargeMin and DischargeMax are filled only for gcdGHP_Renewal3Way and
        ''' PAC_UXE3_Renewal3way rows and stay zero for every other division.
        ''' </summary>
        Public DischargeMin As Double
        Public DischargeMax As Double
    End Structure


#End Region

    ''' <summary>
    ''' Maps Division * 1000 + Position to that pair's rows, sorted by ascending Spec; for example,
    ''' Division 5 with Position 13 is stored under key 5013.
    ''' </summary>
    Private _specDic As New Dictionary(Of Integer, SortedList(Of Double, SpecType))

    ''' <summary>
    ''' Returns the same dictionary instance, so anything changed through it also changes the
    ''' lookups this class makes.
    ''' </summary>
    Public ReadOnly Property SpecDic() As Dictionary(Of Integer, SortedList(Of Double, SpecType))
        Get
            Return _specDic
        End Get
    End Property

    '----------------------------------------------------------------------
    '	Func		: デフォルトコンストラクタ
    '	Date		: 2015.04.02
    '	Update		:
    '----------------------------------------------------------------------
    Public Sub New(ByVal table As ExcelMasterDatabase.Table)
        ' The whole table is read here once; none of the shown code reloads it later.
        ReadData(table)
    End Sub

    '----------------------------------------------------------------------
    '	Func		:
    '	Date		: 2015.04.02
    '	Update		:
    '----------------------------------------------------------------------
    Private Sub ReadData(ByVal table As ExcelMasterDatabase.Table)

        ' Rows whose Division or Position is DBNull are skipped entirely. CInt on a non-numeric
        ' Division or Position throws InvalidCastException and aborts construction.
        For Each rec As ExcelMasterDatabase.Record In table.RecordSet
            If Not IsDBNull(rec.Item("Division")) AndAlso Not IsDBNull(rec.Item("Position")) Then
                Dim div As Integer = CInt(rec.Item("Division"))
                Dim pos As Integer = CInt(rec.Item("Position"))
                ' For example, Division 9 with Position 33 gives key 9033.
                Dim hs = div * 1000 + pos

                Dim sr As New SpecType
                sr.Division = div
                sr.Position = pos
                ' DoubleConv turns DBNull or non-numeric cells into 0, so a missing Capacity
                ' becomes Spec 0 and sorts first in its list.
                sr.Spec = DoubleConv(rec.Item("Capacity"))
                sr.GasMin = DoubleConv(rec.Item("GasMin"))
                sr.GasMax = DoubleConv(rec.Item("GasMax"))
                sr.LiquidMin = DoubleConv(rec.Item("LiquidMin"))
                sr.LiquidMax = DoubleConv(rec.Item("LiquidMax"))
                sr.GasOver90m = DoubleConv(rec.Item("GasOver90m"))
                sr.LiquidOver90m = DoubleConv(rec.Item("LiquidOver90m"))
                sr.DischargeOver90m = DoubleConv(rec.Item("DischargeOver90m"))
                sr.AddOilMinSize = DoubleConv(rec.Item("AddOilMinSize"))
                If sr.Division = DivisionEnum.gcdGHP_Renewal3Way OrElse sr.Division = DivisionEnum.PAC_UXE3_Renewal3way Then
                    sr.DischargeMin = DoubleConv(rec.Item("DischargeMin"))
                    sr.DischargeMax = DoubleConv(rec.Item("DischargeMax"))
                End If

                ' The list for a key is created the first time a row with that key arrives, so a
                ' list in the dictionary always holds at least one row.
                If Not _specDic.ContainsKey(hs) Then
                    _specDic.Add(hs, New SortedList(Of Double, SpecType))
                End If
                ' SortedList.Add throws ArgumentException when the key is already present, so two
                ' rows with the same Division, Position and Capacity stop the load.
                _specDic(hs).Add(sr.Spec, sr)

            End If
        Next
    End Sub

    '----------------------------------------------------------------------
    '	Func		:
    '	Date		: 2015.04.02
    '	Update		:
    '----------------------------------------------------------------------
    Private Sub ReadData_old(ByVal cn As OleDb.OleDbConnection)
    End Sub

#Region "判定メソッド"

    ''' <summary>
    ''' Returns 0 for DBNull or for anything IsNumeric rejects, such as "abc"; "12.7" becomes 12.7.
    ''' GetAddOilQuty and GetPipeErrorCounts also use it to read pipe size strings.
    ''' </summary>
    Private Function DoubleConv(ByVal ob As Object) As Double
        Dim result As Double = 0
        If Not IsDBNull(ob) AndAlso IsNumeric(ob) Then
            result = CDbl(ob)
        End If
        Return result

    End Function

    ''' <summary>対象tubesysの区域を返します。</summary>
    ''' <param name="TbSys"></param>
    ''' <returns></returns>
    ''' <remarks>DivisionEnum.none 以外で返しますが、false扱いとなるのは
    ''' DivisionEnum.none　以外を継続対応とする時点で再検討</remarks>
    Public Function GetDivision(TbSys As Lorvolin.DocumentObjects.TubingSystem) As DivisionEnum
        ' Maps the system's outdoor unit group key to a DivisionEnum. A missing division, or any
        ' group not listed below, yields none, which makes GetPossibleRange return an empty
        ' SpecType. Several GHP groups choose between gcdGHP_multi and gcdGHP_Wmulti based on the
        ' units actually placed.
        Dim dvs As DivisionEnum = DivisionEnum.none
        If TbSys.OutdoorUnitDivision Is Nothing Then
            Return dvs
        End If
        Select Case TbSys.OutdoorUnitDivision.GroupKey
            Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル
                ' All seven of these PAC group keys share the gcdPAC_GreenMulti rows.
                dvs = DivisionEnum.gcdPAC_GreenMulti

            Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル
                dvs = DivisionEnum.PAC_multi_UX5

            Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                dvs = DivisionEnum.PAC設備用

            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP
                dvs = DivisionEnum.gcdGHP_multi

            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル
                dvs = DivisionEnum.gcdGHP_Wmulti

            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル
                ' The first outdoor unit whose Master.MaxOutdoorUnits is 1 or 2 decides; units
                ' with other values are skipped. If no unit has 1 or 2, or no units are placed,
                ' the result stays none.
                If TbSys.OutdoorUnits.Count > 0 Then
                    For Each ou As DocumentObjects.OutdoorUnit In TbSys.OutdoorUnits
                        If ou.Master.MaxOutdoorUnits = 1 Then
                            dvs = DivisionEnum.gcdGHP_multi
                            Exit For
                        ElseIf ou.Master.MaxOutdoorUnits = 2 Then
                            dvs = DivisionEnum.gcdGHP_Wmulti
                            Exit For
                        End If
                    Next
                End If


            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル
                ' Same scan with the limits shifted: MaxOutdoorUnits 2 means gcdGHP_multi and 4
                ' means gcdGHP_Wmulti, so a unit reporting 1 does not decide the division here.
                If TbSys.OutdoorUnits.Count > 0 Then
                    For Each ou As DocumentObjects.OutdoorUnit In TbSys.OutdoorUnits
                        If ou.Master.MaxOutdoorUnits = 2 Then
                            dvs = DivisionEnum.gcdGHP_multi
                            Exit For
                        ElseIf ou.Master.MaxOutdoorUnits = 4 Then
                            dvs = DivisionEnum.gcdGHP_Wmulti
                            Exit For
                        End If
                    Next
                End If

            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1シングル_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2シングル_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1シングル_リニューアル,
                 PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル
                dvs = DivisionEnum.gcdGHP_multi

            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル
                dvs = DivisionEnum.gcdGHP_Renewal3Way

            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル
                ' Decided by the number of placed units, not by the master: exactly two give
                ' gcdGHP_Wmulti, while one, three or none all give gcdGHP_multi.
                If TbSys.OutdoorUnits.Count = 2 Then
                    dvs = DivisionEnum.gcdGHP_Wmulti
                Else
                    dvs = DivisionEnum.gcdGHP_multi
                End If
                '2016.01.12 追加ここから---------------------------------------
            Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル
                ' PAC_UL4_標準ビル用マルチ_リニューアル has its own division, PAC既設UL. It is distinct from
                ' PAC_UL4_標準ビル用マルチ, which goes to gcdPAC_GreenMulti.
                dvs = DivisionEnum.PAC既設UL
            Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル
                dvs = DivisionEnum.PAC_UXE3_Renewal3way
                '2016.01.12 追加ここまで-------------------------------------------------------

            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1マルチ_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル
                ' Same rule as the S3 groups: the first unit with MaxOutdoorUnits 1 or 2 decides.
                If TbSys.OutdoorUnits.Count > 0 Then
                    For Each ou As DocumentObjects.OutdoorUnit In TbSys.OutdoorUnits
                        If ou.Master.MaxOutdoorUnits = 1 Then
                            dvs = DivisionEnum.gcdGHP_multi
                            Exit For
                        ElseIf ou.Master.MaxOutdoorUnits = 2 Then
                            dvs = DivisionEnum.gcdGHP_Wmulti
                            Exit For
                        End If
                    Next
                End If
            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
                ' Same rule as the other 大容量 groups: 2 gives gcdGHP_multi and 4 gives
                ' gcdGHP_Wmulti.
                If TbSys.OutdoorUnits.Count > 0 Then
                    For Each ou As DocumentObjects.OutdoorUnit In TbSys.OutdoorUnits
                        If ou.Master.MaxOutdoorUnits = 2 Then
                            dvs = DivisionEnum.gcdGHP_multi
                            Exit For
                        ElseIf ou.Master.MaxOutdoorUnits = 4 Then
                            dvs = DivisionEnum.gcdGHP_Wmulti
                            Exit For
                        End If
                    Next
                End If
            Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル
                dvs = DivisionEnum.gcdGHP_multi
        End Select
        Return dvs
    End Function


    ''' <summary>
    ''' Returns the row of size limits for Tb. It takes the division from GetDivision, a
    ''' PositionEnum from how the tube is connected, and a capacity, then chooses a row for key div
    ''' * 1000 + pos by comparing that capacity with Spec. Separate rules apply to
    ''' GHP_T1_3Wayマルチ_リニューアル, to PAC_UXE3_3WAY_リニューアル, and to every other group. When no row fits,
    ''' the all-zero SpecType created at the start is returned.
    ''' </summary>
    Friend Function GetPossibleRange(ByVal TbSys As DocumentObjects.TubingSystem, ByVal Tb As DocumentObjects.Tube) As SpecType
        Dim res As New SpecType
        Dim div As DivisionEnum = DivisionEnum.none
        Dim pos As PositionEnum = PositionEnum.none
        Dim cap As Double = 0

        ' A tube that is not connected at both ends gets no range, and no division lookup is made
        ' for it.
        If Tb.OutItems.Count = 0 OrElse Tb.InItems.Count = 0 Then Return res

        div = GetDivision(TbSys)
        ' After this check TbSys.OutdoorUnitDivision is known to be set, because GetDivision
        ' returns none when it is Nothing.
        If div = DivisionEnum.none Then Return res

        Dim outObType = PpgGlobalModule.ObjectTypeKeys.None
        Dim inObType = PpgGlobalModule.ObjectTypeKeys.None
        Dim outCon As DocumentObjects.Tube = Tb
        Dim inCon As DocumentObjects.Tube = Tb
        ' outObType, outCon, inObType and inCon start as None and Tb, are passed to this call, and
        ' are read afterwards as the object types at the tube's two ends and the tubes at those
        ' ends, with up/down and riser pieces passed over.
        TbSys.Connection.GetTubeConnectObject_exclusionUpdownandRiser(Tb, outObType, outCon, inObType, inCon)

        '2015.04.15 変更　v1.0.1.0 GHPリニューアル　３way以下GHPリニューアル用

        If TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル Then

            ' Select Case True takes the first case whose condition holds, so order matters. A
            ' tube connected to an outdoor unit, or marked main, wins over every fitting test. Any
            ' tube whose inObType is 電磁弁 becomes GHP3way_分岐to電磁弁, whatever its outObType. Only the
            ' outdoor/main case uses the outdoor units' capacity; every other case uses the
            ' capacity of the indoor units connected below.
            Select Case True
                Case Tb.IsConnectOutdoorUnit OrElse Tb.IsMainTube
                    '以下の場合
                    '1.室外機or主管から繋がっている
                    pos = PositionEnum.GHP3way_室外機接続
                    cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)
                Case inObType = PpgGlobalModule.ObjectTypeKeys.電磁弁
                    '以下の場合
                    '1.分岐から分岐する
                    pos = PositionEnum.GHP3way_分岐to電磁弁
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.電磁弁 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.室内機
                    '1.分岐から分岐する
                    pos = PositionEnum.GHP3way_電磁弁to室内機
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                ' A 集合電磁弁 on the in side is given the main-run position GHP3way_主配管.
                Case inObType = PpgGlobalModule.ObjectTypeKeys.集合電磁弁
                    pos = PositionEnum.GHP3way_主配管
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.集合電磁弁 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.室内機
                    pos = PositionEnum.GHP3way_電磁弁to室内機
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.室内機
                    '室内機に接続する２WAY分岐菅は3WAY宣言時には主配管と同じバルブを使用する
                    pos = PositionEnum.GHP3way_電磁弁to室内機
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.電磁弁 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.分岐菅
                    '1.電磁弁から分岐する
                    pos = PositionEnum.GHP3way_電磁弁to分岐or分岐to分岐2WAY
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso Tb.Type = PpgGlobalModule.TubeTypes._2Way
                    '1.電磁弁から分岐する
                    pos = PositionEnum.GHP3way_電磁弁to分岐or分岐to分岐2WAY
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case Else
                    ' Any combination not matched above falls back to GHP3way_主配管, with indoor
                    ' capacity below.
                    pos = PositionEnum.GHP3way_主配管
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)

            End Select

            ' Takes the first row, in ascending Spec order, whose Spec is at least cap. With Specs
            ' 22.4, 28.0 and 33.5, cap 25 selects 28.0 and cap 28.0 selects 28.0 itself; cap 40
            ' matches nothing, so the empty SpecType is returned.
            Dim key As Integer = div * 1000 + pos
            If _specDic.ContainsKey(key) = True Then
                For Each sp As SpecType In _specDic(key).Values
                    If cap <= sp.Spec Then
                        res = sp
                        Exit For
                    End If
                Next
            End If

        ElseIf TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル Then   'PAC_UXE3 3way'
            '以下の場合PAC20150629 更新
            '1.室外機or主管から繋がっている　PAC3way_室外機接続
            '2-1.レデュースから分岐からのシステムの分岐or電磁弁or室内機 PAC3way_分岐to分岐
            '2-2.分岐から分岐している　PAC3way_分岐to分岐
            '3-1-1.分岐菅から電磁弁からの分岐 
            '3-1-2.分岐菅から電磁弁から室内機 PAC3way_分岐to電磁弁
            '3-2.電磁弁から分岐している、電磁弁から室内機  PAC3way_電磁弁to室内機
            Select Case True
                ' As in the GHP 3way rules, the first true case wins, so outdoor/main tubes are
                ' classified before any fitting test.
                Case Tb.IsConnectOutdoorUnit OrElse Tb.IsMainTube
                    pos = PositionEnum.PAC3way_室外機接続
                    cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.レデューサー AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.分岐菅
                    Dim preTb As DocumentObjects.Tube
                    ' Assumes the first InItems of outCon (the tube reached past any riser or
                    ' up/down) is a Reducer whose first InItems is a Tube; CType throws
                    ' InvalidCastException otherwise. A reducer fed from an
                    ' outdoor-connected or main tube still counts as the outdoor connection.
                    preTb = CType(CType(outCon.InItems(0), DocumentObjects.Reducer).InItems(0), DocumentObjects.Tube)
                    If preTb.IsConnectOutdoorUnit OrElse preTb.IsMainTube Then
                        ' Both outcomes of the reducer test match the rest of this Select: the
                        ' outdoor connection uses outdoor capacity above, and the branch-to-branch
                        ' case uses indoor capacity below.
                        pos = PositionEnum.PAC3way_室外機接続
                        cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)
                    Else
                        pos = PositionEnum.PAC3way_分岐to分岐
                        cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                    End If
                Case outObType = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.レデューサー
                    pos = PositionEnum.PAC3way_分岐to分岐
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                ' Between two branch pipes, a 2Way tube is PAC3way_電磁弁to分岐 and any other tube type
                ' is PAC3way_分岐to分岐. Both reducer combinations are tested before this case.
                Case inObType = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso outObType = PpgGlobalModule.ObjectTypeKeys.分岐菅
                    If Tb.Type = PpgGlobalModule.TubeTypes._2Way Then
                        pos = PositionEnum.PAC3way_電磁弁to分岐
                    Else
                        pos = PositionEnum.PAC3way_分岐to分岐
                    End If
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.電磁弁 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.分岐菅
                    pos = PositionEnum.PAC3way_電磁弁to分岐
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.室内機
                    pos = PositionEnum.PAC3way_分岐to室内機
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case outObType = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.電磁弁
                    '2017.04.17 UC/UXの集合電磁弁で2WAY接続の5馬力で発生
                    Dim scbk As DocumentObjects.SolenoidValve = CType(inCon.OutItems(0), DocumentObjects.SolenoidValve)
                    If scbk.OutItems.Count > 0 AndAlso TypeOf scbk.OutItems(0) Is DocumentObjects.Tube Then
                        Dim scctb As DocumentObjects.Tube = CType(scbk.OutItems(0), DocumentObjects.Tube)
                        If TbSys.Connection.CheckTubeConnectObject_exclusionUpdownandRiser(scctb, True) = PpgGlobalModule.ObjectTypeKeys.室内機 Then

                            pos = PositionEnum.PAC3way_分岐to電磁弁
                        ElseIf TbSys.Connection.CheckTubeConnectObject_exclusionUpdownandRiser(scctb, True) = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then

                            pos = PositionEnum.PAC3way_分岐to電磁弁2
                        End If
                        cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                    End If


                Case outObType = PpgGlobalModule.ObjectTypeKeys.電磁弁 AndAlso inObType = PpgGlobalModule.ObjectTypeKeys.室内機
                    pos = PositionEnum.PAC3way_電磁弁to室内機
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                Case Else
                    ' Any combination not matched above is treated as PAC3way_分岐to電磁弁2, with
                    ' indoor capacity below.
                    pos = PositionEnum.PAC3way_分岐to電磁弁2
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
            End Select

            Dim key As Integer = div * 1000 + pos

            ' Each position group picks its row differently, walking the Specs in ascending order.
            ' For PAC3way_室外機接続 it keeps the largest Spec not above cap, or the first row when
            ' even that one exceeds cap: with Specs 22.4, 28.0 and 33.5, cap 30 gives 28.0, cap 20
            ' gives 22.4 and cap 40 gives 33.5. For 分岐to分岐, 分岐to電磁弁2 and 電磁弁to分岐, Spec must be
            ' strictly above cap, so cap 28.0 gives 33.5. All other positions take the first Spec
            ' at or above cap.
            If _specDic.ContainsKey(key) = True Then
                ' Values(0) cannot fail here, because ReadData creates a list only when adding a
                ' row to it.
                Dim spec As SpecType = _specDic(key).Values(0)
                For Each sp As SpecType In _specDic(key).Values

                    Select Case True
                        Case pos = PositionEnum.PAC3way_室外機接続

                            If sp.Spec <= cap Then
                                spec = sp
                                res = spec  '↓2016.05.17 追加
                            Else
                                res = spec
                                Exit For
                            End If
                        Case pos = PositionEnum.PAC3way_分岐to分岐 OrElse pos = PositionEnum.PAC3way_分岐to電磁弁2 OrElse pos = PositionEnum.PAC3way_電磁弁to分岐
                            If cap < sp.Spec Then
                                res = sp
                                Exit For
                            End If
                        Case Else
                            If cap <= sp.Spec Then
                                res = sp
                                Exit For
                            End If
                    End Select


                Next
            End If
        Else                 'PAC_UXE3 3way以下'

            Dim gcuCode As Integer

            ' gcuCode holds the group key as an Integer so that the Select below can compare it
            ' with the group key constants.
            gcuCode = TbSys.OutdoorUnitDivision.GroupKey

            ' This Select mostly sets pos; only the PAC_UX4_設備用_リニューアル case also sets cap.
            ' Capacity for the other groups is worked out after the Select.
            Select Case gcuCode
                '室内機に接続する主管の場合の特殊条件があるので適用する
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP
                    pos = PositionEnum.gcp分岐後
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP
                    ' For the 60HP W multi group, a tube whose first OutItems is an indoor unit is
                    ' treated as after the branch, and any other tube as the main.
                    If TypeOf Tb.OutItems(0) Is DocumentObjects.IndoorUnit Then
                        pos = PositionEnum.gcp分岐後
                    Else
                        pos = PositionEnum.gcp主管
                    End If

                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル,
                    PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル
                    ' With two placed units, every tube is gcp分岐後. With four, the first OutItems
                    ' decides as for 60HP. Any other count leaves pos at none, and key div * 1000
                    ' is looked up.
                    If TbSys.OutdoorUnits.Count = 2 Then
                        pos = PositionEnum.gcp分岐後
                    ElseIf TbSys.OutdoorUnits.Count = 4 Then
                        If TypeOf Tb.OutItems(0) Is DocumentObjects.IndoorUnit Then
                            pos = PositionEnum.gcp分岐後
                        Else
                            pos = PositionEnum.gcp主管
                        End If
                    End If

                ' 2020.03.09 -->
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    ' A tube counts as the main run here if it is marked main itself, or if its
                    ' first input is a reducer whose first input is a main tube. In that case cap
                    ' is the set outdoor unit's cooling capacity for the document's 50 Hz or 60 Hz
                    ' cycle; without a set unit, it is the sum of every placed outdoor unit's
                    ' cooling capacity.
                    Dim bln As Boolean = Tb.IsMainTube
                    If bln = False AndAlso Tb.InItems.Count > 0 AndAlso TypeOf Tb.InItems(0) Is DocumentObjects.Reducer Then
                        Dim rdc As DocumentObjects.Reducer = CType(Tb.InItems(0), DocumentObjects.Reducer)
                        If rdc.InItems.Count > 0 AndAlso TypeOf rdc.InItems(0) Is DocumentObjects.Tube Then
                            Dim itb As DocumentObjects.Tube = CType(rdc.InItems(0), DocumentObjects.Tube)
                            bln = itb.IsMainTube
                        End If
                    End If
                    If bln Then
                        pos = PositionEnum.PAC設備用_主管or室外機接続
                        If TbSys.SetOutdoorUnit IsNot Nothing Then
                            If TbSys.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50 Then
                                cap = TbSys.SetOutdoorUnit.Cool50Hz
                            Else
                                cap = TbSys.SetOutdoorUnit.Cool60Hz
                            End If
                        Else
                            For Each ou As DocumentObjects.OutdoorUnit In TbSys.OutdoorUnits
                                cap += ou.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)
                            Next
                        End If
                    ElseIf Tb.InItems.Count = 1 AndAlso TypeOf Tb.InItems(0) Is DocumentObjects.OutdoorUnit Then
                        ' A tube fed directly by a single outdoor unit gets the same position,
                        ' with the capacity of the outdoor units connected above it.
                        pos = PositionEnum.PAC設備用_主管or室外機接続
                        cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)
                    ElseIf Tb.OutItems.Count = 1 AndAlso TypeOf Tb.OutItems(0) Is DocumentObjects.IndoorUnit Then
                        ' Only indoor unit sizes 850, 1120 and 1400 get PAC設備用_室内機接続, whose
                        ' capacity is set after this Select; any other size is treated as the main
                        ' connection, with the outdoor capacity above.
                        Select Case CType(Tb.OutItems(0), DocumentObjects.IndoorUnit).Master.UnitSize
                            Case 850, 1120, 1400
                                pos = PositionEnum.PAC設備用_室内機接続
                            Case Else
                                pos = PositionEnum.PAC設備用_主管or室外機接続
                                cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)
                        End Select
                    Else
                        ' Every remaining tube is PAC設備用_室外間接続, and its capacity is also set after
                        ' this Select.
                        pos = PositionEnum.PAC設備用_室外間接続
                    End If
                ' 2020.03.09 -->

                Case Else

                    ' For all other groups, a tube joined to an outdoor unit or marked main is
                    ' gcp主管; otherwise its outgoing items are searched for an indoor unit.
                    If Tb.IsConnectOutdoorUnit = True Then
                        pos = PositionEnum.gcp主管
                    ElseIf Tb.IsMainTube = True Then
                        pos = PositionEnum.gcp主管
                    Else
                        If pos = PositionEnum.none Then

                            ' A Riser with a paired ConnectedRiser is followed one step: the item
                            ' inspected becomes the first OutItems of the tube leaving the upper
                            ' riser, so an indoor unit beyond the riser pair still counts as
                            ' directly fed.
                            For Each ofobj In Tb.OutItems
                                If TypeOf (ofobj) Is DocumentObjects.Riser Then
                                    Dim Riser As DocumentObjects.Riser = CType(ofobj, DocumentObjects.Riser)

                                    If Not Riser.ConnectedRiser Is Nothing Then
                                        Dim UpperRiser As DocumentObjects.Riser = Riser.ConnectedRiser

                                        If UpperRiser.OutItems.Count > 0 Then
                                            If TypeOf (UpperRiser.OutItems(0)) Is DocumentObjects.Tube Then
                                                Dim FukiTube As DocumentObjects.Tube = CType(UpperRiser.OutItems(0), DocumentObjects.Tube)
                                                If FukiTube.OutItems.Count > 0 Then
                                                    ofobj = FukiTube.OutItems(0)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Only the first indoor unit found decides the position; the loop
                                ' exits right after it.
                                If TypeOf (ofobj) Is DocumentObjects.IndoorUnit Then

                                    ' 2020.03.09 PAC設備用
                                    If TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                                        Select Case CType(ofobj, DocumentObjects.IndoorUnit).Master.UnitSize
                                            Case 850, 1120, 1400
                                                pos = PositionEnum.gcp室内機sp
                                            Case Else
                                                pos = PositionEnum.gcp室内機
                                        End Select
                                        Exit For
                                        ' 2020.03.09 -->
                                    Else
                                        '(候補)
                                        '分岐を含んだ２つ以上の系列の分岐管で、
                                        '一番上が室内機、室内機が２つのサイズは室内機、主管つなきは主管にする
                                        '判断に迷うのを避けるため。
                                        Dim isMain = False
                                        ' An indoor-connected tube is still gcp主管 when one of its
                                        ' inputs is a reducer fed by a main tube; otherwise it is
                                        ' gcp室内機.
                                        For Each itb In Tb.InItems
                                            If TypeOf (itb) Is DocumentObjects.Reducer Then
                                                For Each itb2 In CType(itb, DocumentObjects.Reducer).InItems
                                                    If TypeOf (itb2) Is DocumentObjects.Tube AndAlso CType(itb2, DocumentObjects.Tube).IsMainTube Then
                                                        isMain = True
                                                    End If
                                                Next
                                            End If
                                        Next
                                        If isMain Then
                                            pos = PositionEnum.gcp主管
                                        Else
                                            pos = PositionEnum.gcp室内機
                                        End If
                                        Exit For
                                    End If

                                End If
                            Next
                        End If
                        ' When no indoor unit is found among the outgoing items, the tube is taken
                        ' to sit after a branch, so it is gcp分岐後.
                        If pos = PositionEnum.none Then

                            pos = PositionEnum.gcp分岐後
                        End If
                    End If

            End Select

            ' 2017/01/30 追加ここから-------------------------------------------------------

            ''主配管だったら（頻出データに移行）
            If div = DivisionEnum.PAC設備用 Then
                ' For PAC設備用, the main position keeps the capacity set in the Select above. 室外間接続
                ' takes the outdoor capacity above the tube, and 室内機接続 takes the indoor capacity
                ' below it.
                If pos = PositionEnum.PAC設備用_主管or室外機接続 Then    '主管のみ代理ポジション指定 2020.03.09
                    '2016.06.14 提案　追加ここから-------------------------------------------
                ElseIf pos = PositionEnum.PAC設備用_室外間接続 Then
                    cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)
                ElseIf pos = PositionEnum.PAC設備用_室内機接続 Then
                    cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                    '2016.06.14 追加ここまで---------------------------------------------------------------------------
                End If
            Else

                ' isPacMulti marks the PAC renewal 2WAY groups, which are eligible for the
                ' main-tube promotion below.
                Dim isPacMulti As Boolean = False
                Select Case TbSys.OutdoorUnitDivision.GroupKey
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル
                        isPacMulti = True
                End Select

                '全台それぞれの冷房能力を合算してくる。
                If pos = PositionEnum.gcp主管 OrElse (pos = PositionEnum.gcp分岐後 And Tb.IsMainTube = True) Then
                    '2021.07.14 変更の場合
                    '2019.05.21 総合テス
                    If Tb.IsMainTube Then
                        ' cap is still 0 on entry here. A tube marked main takes the set outdoor
                        ' unit's cooling capacity for the document's cycle. If there is no set
                        ' unit, the value is zero, or the tube is only outdoor-connected, the
                        ' capacity of the outdoor units connected above is used instead.
                        If TbSys.SetOutdoorUnit IsNot Nothing Then
                            If Tb.Document.Properties.Cycle = DocumentObjects.CycleKeys.Hz50 Then
                                cap = TbSys.SetOutdoorUnit.Cool50Hz
                            Else
                                cap = TbSys.SetOutdoorUnit.Cool60Hz
                            End If
                        End If
                    End If
                    '2021.07.14 
                    If cap = 0 Then
                        cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)
                    End If

                ElseIf isPacMulti _
                     AndAlso TbSys.MainTube IsNot Nothing AndAlso
                     pos = PositionEnum.gcp分岐後 And Tb.BaseMaster Is TbSys.MainTube.BaseMaster Then

                    ' A PAC multi tube classed gcp分岐後 but sharing the system main tube's
                    ' BaseMaster is looked up as gcp主管, with the outdoor capacity above it.
                    pos = PositionEnum.gcp主管
                    cap = TbSys.Connection.GetTopConnectedOutdoorUnitsCapacity(Tb)

                Else

                    '増設用追加　2019.05.23 変更前コメント
                    '現在のサイズアップ判定の元となるものがこのサイズアップ判定の最大能力なのと
                    'このメソッドを使って最小サイズでもサイズアップ判定で使ってしまうので室外機の能力ではなく実動作能力で
                    'GHP増設でのデータ未作成品の判定を実施.
                    'でここでやってしまうと最大能力が増設能力になってしまう。
                    'GHP増設台数が3台以上に対応するには仕切りなおし推奨

                    If TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP OrElse
                         TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP Then
                        '32HP/60HP対応
                        If TbSys.IndoorUnits.Count = 1 Then
                            ' For the 32HP and 60HP groups with exactly one indoor unit, cap is
                            ' half that unit's cooling capacity for the cycle; for example,
                            ' Cool60Hz 56.0 gives 28.0. With more indoor units, or a cycle other
                            ' than Hz50 or Hz60, cap stays 0, and the lookup takes the first row
                            ' whose Spec is zero or more.
                            Dim cycle As DocumentObjects.CycleKeys = TbSys.Document.Properties.Cycle
                            Select Case cycle
                                Case DocumentObjects.CycleKeys.Hz50
                                    cap = TbSys.IndoorUnits.ItemAt(0).Master.Cool50Hz / 2
                                Case DocumentObjects.CycleKeys.Hz60
                                    cap = TbSys.IndoorUnits.ItemAt(0).Master.Cool60Hz / 2
                            End Select
                        End If
                    ElseIf TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル OrElse
                             TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル OrElse
                             TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル OrElse
                             TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル OrElse
                             TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル Then
                        '大容量対応 2台増設対応20190011
                        If TbSys.IndoorUnits.Count = 1 Then
                            ' The 大容量 groups use the same halving when there is one indoor unit;
                            ' otherwise cap stays 0.
                            Select Case TbSys.Document.Properties.Cycle
                                Case DocumentObjects.CycleKeys.Hz50
                                    cap = TbSys.IndoorUnits.ItemAt(0).Master.Cool50Hz / 2
                                Case DocumentObjects.CycleKeys.Hz60
                                    cap = TbSys.IndoorUnits.ItemAt(0).Master.Cool60Hz / 2
                            End Select
                        End If
                    Else
                        ' All remaining groups use the capacity of the indoor units connected
                        ' below the tube.
                        cap = TbSys.Connection.GetBottomConnectedIndoorUnitsCapacity(Tb)
                    End If

                End If

            End If

            ' 2017/01/30 追加ここまで-------------------------------------------------------

            Dim key As Integer = div * 1000 + pos
            ' Takes the first row whose Spec is at least cap; a cap above the largest Spec leaves
            ' the empty SpecType.
            If _specDic.ContainsKey(key) = True Then
                For Each sp As SpecType In _specDic(key).Values
                    If cap <= sp.Spec Then
                        res = sp
                        Exit For
                    End If
                Next
            End If
        End If
        Return res
    End Function

    ''' <summary>接続されている室内機の合計能力を計算する</summary>
    ''' <param name="tb"></param>
    ''' <param name="cycle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalcTotalCapa(ByVal tb As DocumentObjects.Tube, cycle As DocumentObjects.CycleKeys) As Double
        ' Walks OutItems recursively. An indoor unit adds Master.Cool60Hz when cycle is Hz60, and
        ' Cool50Hz for any other cycle. A Branch, HeaderJoint, TripleBranch or Reducer passes on
        ' to each Tube leaving it. Any other item, such as a riser or valve, ends the walk on that
        ' path, so units beyond it are not counted. For example, a tube into a Branch that feeds
        ' units of 28.0 and 22.4 returns 50.4.
        Dim Capa As Double = 0
        For Each ot In tb.OutItems
            Select Case True
                Case TypeOf ot Is DocumentObjects.IndoorUnit
                    Dim iu As DocumentObjects.IndoorUnit = CType(ot, DocumentObjects.IndoorUnit)
                    Capa += If(cycle = DocumentObjects.CycleKeys.Hz60, iu.Master.Cool60Hz, iu.Master.Cool50Hz)
                Case TypeOf ot Is DocumentObjects.Branch
                    Dim bc As DocumentObjects.Branch = CType(ot, DocumentObjects.Branch)
                    For Each ott In bc.OutItems
                        If TypeOf ott Is DocumentObjects.Tube Then
                            Dim tb2 As DocumentObjects.Tube = CType(ott, DocumentObjects.Tube)
                            Capa += CalcTotalCapa(tb2, cycle)
                        End If
                    Next
                Case TypeOf ot Is DocumentObjects.HeaderJoint
                    Dim bc As DocumentObjects.HeaderJoint = CType(ot, DocumentObjects.HeaderJoint)
                    For Each ott In bc.OutItems
                        If TypeOf ott Is DocumentObjects.Tube Then
                            Dim tb2 As DocumentObjects.Tube = CType(ott, DocumentObjects.Tube)
                            Capa += CalcTotalCapa(tb2, cycle)
                        End If
                    Next
                Case TypeOf ot Is DocumentObjects.TripleBranch
                    Dim bc As DocumentObjects.TripleBranch = CType(ot, DocumentObjects.TripleBranch)
                    For Each ott In bc.OutItems
                        If TypeOf ott Is DocumentObjects.Tube Then
                            Dim tb2 As DocumentObjects.Tube = CType(ott, DocumentObjects.Tube)
                            Capa += CalcTotalCapa(tb2, cycle)
                        End If
                    Next
                Case TypeOf ot Is DocumentObjects.Reducer
                    Dim bc As DocumentObjects.Reducer = CType(ot, DocumentObjects.Reducer)
                    For Each ott In bc.OutItems
                        If TypeOf ott Is DocumentObjects.Tube Then
                            Dim tb2 As DocumentObjects.Tube = CType(ott, DocumentObjects.Tube)
                            Capa += CalcTotalCapa(tb2, cycle)
                        End If
                    Next
            End Select
        Next
        Return Capa
    End Function

    ''' <summary>渡されたシステムの冷媒追加量を返す</summary>
    ''' <param name="TbSys">冷媒を計算するシステム</param>
    ''' <returns>冷媒追加量</returns>
    ''' <remarks>クラスを分けたほうがいいくらいしりまくりなので不完全ロジック</remarks>
    Friend Function GetAddOilQuty(ByVal TbSys As DocumentObjects.TubingSystem, Optional dispNumber As Integer = 1) As Double
        ' For renewal divisions, tubes whose range has AddOilMinSize above 0 and whose renewal gas
        ' size reaches it are grouped by their gas and liquid size strings. Lengths are summed per
        ' group, and each group then adds a quantity. A system whose division is missing or not
        ' Renewal gets 0 from this first part.
        Dim aol As Double = 0
        Dim res As New SpecType
        ' Keys are RenewalGazPipe followed directly by RenewalLiquidPipe; each value is the summed
        ' length of the tubes with that pair.
        Dim XsizeTubes As New Dictionary(Of String, Double)
        Dim XpsizeTubes As String = ""
        If TbSys.OutdoorUnitDivision IsNot Nothing AndAlso TbSys.OutdoorUnitDivision.Renewal Then
            Select Case TbSys.DrawingMode
                Case DocumentObjects.DrawingModeKeys.系統図
                    ' In 系統図 mode, every tube with both renewal sizes filled in is checked as it
                    ' is.
                    For Each tb As DocumentObjects.Tube In TbSys.Tubes
                        If tb.RenewalGazPipe.Length > 0 AndAlso tb.RenewalLiquidPipe.Length > 0 Then
                            res = GetPossibleRange(TbSys, tb)
                            If res.AddOilMinSize > 0 AndAlso DoubleConv(tb.RenewalGazPipe) >= res.AddOilMinSize Then
                                XpsizeTubes = tb.RenewalGazPipe & tb.RenewalLiquidPipe

                                ' Whether or not the dictionary is empty, the result is the same:
                                ' the length is added to an existing size pair, or a new pair
                                ' starts with it.
                                If XsizeTubes.Count > 0 Then
                                    If XsizeTubes.ContainsKey(XpsizeTubes) = True Then
                                        XsizeTubes(XpsizeTubes) += tb.Length
                                    Else
                                        XsizeTubes.Add(XpsizeTubes, tb.Length)
                                    End If
                                Else
                                    XsizeTubes.Add(XpsizeTubes, tb.Length)
                                End If
                            End If
                        End If
                    Next
                Case DocumentObjects.DrawingModeKeys.平面図
                    For Each tb As DocumentObjects.Tube In TbSys.Tubes
                        If tb.InItems.Count > 0 AndAlso tb.OutItems.Count > 0 Then
                            ' In 平面図 mode, tubes whose first input is a Riser or UpDown are
                            ' skipped. The rest go through ConvertVirtualTube, and the virtual
                            ' tube's sizes and length are used in the same check.
                            If Not TypeOf tb.InItems(0) Is DocumentObjects.Riser AndAlso Not TypeOf tb.InItems(0) Is DocumentObjects.UpDown Then
                                Dim VTb As DocumentObjects.Tube = TbSys.ConvertVirtualTube(tb)
                                If VTb.RenewalGazPipe.Length > 0 AndAlso VTb.RenewalLiquidPipe.Length > 0 Then
                                    res = GetPossibleRange(TbSys, VTb)
                                    If res.AddOilMinSize > 0 AndAlso DoubleConv(VTb.RenewalGazPipe) >= res.AddOilMinSize Then
                                        XpsizeTubes = VTb.RenewalGazPipe & VTb.RenewalLiquidPipe

                                        If XsizeTubes.Count > 0 Then
                                            If XsizeTubes.ContainsKey(XpsizeTubes) = True Then
                                                XsizeTubes(XpsizeTubes) += VTb.Length
                                            Else
                                                XsizeTubes.Add(XpsizeTubes, VTb.Length)
                                            End If
                                        Else
                                            XsizeTubes.Add(XpsizeTubes, VTb.Length)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
            End Select
            ' l10over is the total qualifying length across all size pairs; it decides the
            ' fixed-amount rule below.
            Dim l10over As Double = 0
            For Each ilen As KeyValuePair(Of String, Double) In XsizeTubes
                l10over += ilen.Value
            Next
            If XsizeTubes.Count > 0 Then
                For Each ilen As KeyValuePair(Of String, Double) In XsizeTubes
                    If ilen.Value > 0 Then
                        ' PAC renewal groups add 30 per unit of length for each size pair, so
                        ' pairs of 4 and 5 give 270. Other groups add a fixed 1000 for each size
                        ' pair with positive length when the total is 10 or less, so pairs of 4
                        ' and 5 give 2000. Above a total of 10 they add 100 per unit of length, so
                        ' pairs of 6 and 8 give 1400.
                        If (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル) OrElse
                            (TbSys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル) Then

                            aol += (ilen.Value * 30)
                        Else
                            If l10over <= 10 Then
                                aol += 1000
                            Else
                                aol += (ilen.Value * 100)
                            End If
                        End If
                    End If
                Next
            End If
        End If


        ' For IsUXEquipment1600 renewal systems, the earlier result is discarded and recomputed
        ' from Eq1600Tubes1, or from Eq1600Tubes2 when dispNumber is 2; any other value uses the
        ' first set. Every qualifying length is charged at 30, whatever the total.
        If TbSys.IsUXEquipment1600 AndAlso TbSys.OutdoorUnitDivision.Renewal Then
            aol = 0
            XsizeTubes.Clear()
            Dim eq1600tubes As DocumentObjects.Tubes = TbSys.Eq1600Tubes1
            If dispNumber = 2 Then eq1600tubes = TbSys.Eq1600Tubes2
            For Each tb As DocumentObjects.Tube In eq1600tubes
                If tb.RenewalGazPipe.Length > 0 AndAlso tb.RenewalLiquidPipe.Length > 0 Then
                    res = GetPossibleRange(TbSys, tb)

                    If res.AddOilMinSize > 0 AndAlso DoubleConv(tb.RenewalGazPipe) >= res.AddOilMinSize Then
                        XpsizeTubes = tb.RenewalGazPipe & tb.RenewalLiquidPipe

                        If XsizeTubes.Count > 0 Then
                            If XsizeTubes.ContainsKey(XpsizeTubes) = True Then
                                XsizeTubes(XpsizeTubes) += tb.Length
                            Else
                                XsizeTubes.Add(XpsizeTubes, tb.Length)
                            End If
                        Else
                            XsizeTubes.Add(XpsizeTubes, tb.Length)
                        End If
                    End If
                End If
            Next

            Dim smallSizeL As Double = 0
            For Each ilen As KeyValuePair(Of String, Double) In XsizeTubes
                smallSizeL += ilen.Value
            Next

            If XsizeTubes.Count > 0 Then
                For Each ilen As KeyValuePair(Of String, Double) In XsizeTubes
                    If ilen.Value > 0 Then
                        'againｓupは無条件30s/m
                        aol += (ilen.Value * 30)
                    End If
                Next
            End If
        End If

        Return aol
    End Function

    ''' <summary>渡されたシステムのリニューアル新旧管サイズ不具合の数を返す</summary>
    ''' <param name="TbSys"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2019.10.24 カウント対象に２系統の判定ルーチン追加
    ''' </history>
    Friend Function GetPipeErrorCounts(ByVal TbSys As DocumentObjects.TubingSystem) As Integer
        ' Counts tubes whose renewal gas, liquid or, for 3Way tubes, discharge size falls outside
        ' the range from GetPossibleRange; each tube adds at most one. The minimum sizes start at
        ' GasMin and LiquidMin and are raised to the Over90m values for sized-up tubes when the
        ' system calls for size-up.
        Dim ErrCount As Integer = 0
        Dim range As New SpecType
        ' RefreshResult runs only when LengthCheckItems is empty; otherwise the existing results
        ' are used as they are.
        If TbSys.LengthCheckItems.Count = 0 Then TbSys.RefreshResult()

        Dim L50Over As Boolean
        ' L50Over is true when ErrorCheck_EquivTubingLength(False) returns False.
        L50Over = Not TbSys.ErrorCheck_EquivTubingLength(False)
        Dim SizeUpMain As Boolean = TbSys.Check_MainLength50mOver
        Dim fsu As New DocumentObjects.AutoSizeUp(FixedDatas.Root)
        ' SizeUpDelta asks the デルタL40m超 size-up rule, built on an AutoSizeUp over FixedDatas.Root,
        ' whether this system is a target.
        Dim SizeUpDelta = (New SizeUp_DeltaL40m(fsu, DocumentObjects.SizeUpTypes.デルタL40m超)).IsTarget(TbSys)
        For Each tb As DocumentObjects.Tube In TbSys.Tubes
            range = GetPossibleRange(TbSys, tb)


            Dim chkTubeSize As Double = 0
            'ガスサイズ
            Dim gp As Double = range.GasMin
            Dim lp As Double = range.LiquidMin
            ' Only the first true flag applies, in the order L50Over, SizeUpMain, SizeUpDelta.
            ' Under SizeUpMain, a tube sized up by the delta rule raises both minimums, while a
            ' tube sized up otherwise raises only the gas minimum.
            If L50Over Then
                If tb.SizeUpped Then
                    gp = range.GasOver90m
                    lp = range.LiquidOver90m
                End If
            ElseIf SizeUpMain Then
                If tb.SizeUpedByDelta Then
                    If tb.SizeUpped Then
                        gp = range.GasOver90m
                        lp = range.LiquidOver90m
                    End If
                Else
                    If tb.SizeUpped Then
                        gp = range.GasOver90m
                    End If
                End If
            ElseIf SizeUpDelta Then
                If tb.SizeUpped Then
                    gp = range.GasOver90m
                    lp = range.LiquidOver90m
                End If
            End If

            'この条件の時はサイズダウンしても
            If TbSys.OutdoorUnitDivision.GroupKey <> PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                ' Outside PAC_UX4_設備用_リニューアル, a tube feeding an indoor unit directly is judged
                ' again. If it is longer than 30 and sized up, each minimum is raised only when
                ' its Over90m value is larger. Otherwise both minimums return to GasMin and
                ' LiquidMin, undoing any raise above. For example, with GasMin 12.7 and GasOver90m
                ' 15.88, a sized-up length of 35 gives gp 15.88, and a length of 25 gives 12.7.
                If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is DocumentObjects.IndoorUnit Then

                    If tb.Length > 30 AndAlso tb.SizeUpped Then
                        If range.GasMin < range.GasOver90m Then
                            gp = range.GasOver90m
                        End If

                        If range.LiquidMin < range.LiquidOver90m Then
                            lp = range.LiquidOver90m
                        End If
                    Else
                        gp = range.GasMin
                        lp = range.LiquidMin
                    End If
                End If
            End If

            ' A tube missing either renewal size is an error. Gas is checked first against the
            ' range gp to GasMax, then liquid against lp to LiquidMax. When no row applied, GasMax
            ' is 0, so any positive gas size counts as an error.
            Dim IsErr As Boolean = False
            If tb.RenewalGazPipe.Length > 0 AndAlso tb.RenewalLiquidPipe.Length > 0 Then
                chkTubeSize = DoubleConv(tb.RenewalGazPipe)
                If chkTubeSize > range.GasMax OrElse chkTubeSize < gp Then
                    IsErr = True
                Else
                    chkTubeSize = DoubleConv(tb.RenewalLiquidPipe)
                    If chkTubeSize > range.LiquidMax OrElse chkTubeSize < lp Then
                        IsErr = True
                    End If
                End If
            Else
                IsErr = True
            End If

            ' 3Way tubes also need a discharge size between DischargeMin and DischargeMax. Only
            ' the two 3way divisions load these limits, so in other divisions they stay 0 and any
            ' positive discharge size is an error.
            If tb.Type = PpgGlobalModule.TubeTypes._3Way Then
                If tb.RenewalDischargePipe.Length > 0 Then
                    chkTubeSize = DoubleConv(tb.RenewalDischargePipe)
                    If (chkTubeSize > range.DischargeMax OrElse chkTubeSize < range.DischargeMin) AndAlso Not IsErr Then
                        IsErr = True
                    End If
                Else
                    If Not IsErr Then
                        IsErr = True
                    End If
                End If
            End If

            If IsErr Then
                ErrCount += 1

            End If
        Next

        Return ErrCount
    End Function
#End Region

    Private Function GetTubePosition(ByVal Tbsys As DocumentObjects.TubingSystem, ByVal Tb As DocumentObjects.Tube) As PositionEnum
        ' Classifies a tube from its connections alone, with no capacity or table lookup. With no
        ' outdoor units placed, the result is none. In the 60HP group, and in the 大容量 groups with
        ' four units, only a tube with exactly one OutItems is classified, as gcp分岐後 when it feeds
        ' an indoor unit and gcp主管 otherwise.
        Dim res As PositionEnum = PositionEnum.none
        If Tbsys.OutdoorUnits.Count = 0 Then
            Return res
        End If

        If Tbsys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP Then
            res = PositionEnum.gcp分岐後
        ElseIf Tbsys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP Then
            If Tb.OutItems.Count = 1 Then
                If TypeOf Tb.OutItems(0) Is DocumentObjects.IndoorUnit Then
                    res = PositionEnum.gcp分岐後
                Else
                    res = PositionEnum.gcp主管
                End If
            End If
        ElseIf Tbsys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル OrElse
            Tbsys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル OrElse
            Tbsys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル OrElse
            Tbsys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル OrElse
            Tbsys.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル Then
            ' Two placed 大容量 units make every tube gcp分岐後; any count other than two or four leaves
            ' none.
            If Tbsys.OutdoorUnits.Count = 2 Then
                res = PositionEnum.gcp分岐後
            ElseIf Tbsys.OutdoorUnits.Count = 4 Then
                If Tb.OutItems.Count = 1 Then
                    If TypeOf Tb.OutItems(0) Is DocumentObjects.IndoorUnit Then
                        res = PositionEnum.gcp分岐後
                    Else
                        res = PositionEnum.gcp主管
                    End If
                End If
            End If
        Else
            ' Other groups classify only tubes with exactly one input and one output; any other
            ' tube stays none.
            If Tb.InItems.Count = 1 AndAlso Tb.OutItems.Count = 1 Then
                ' With a single outdoor unit, a tube fed by the outdoor unit is gcp主管, one feeding
                ' an indoor unit is gcp室内機, and any other is gcp分岐後.
                If Tbsys.OutdoorUnits.Count = 1 Then
                    If TypeOf Tb.InItems(0) Is DocumentObjects.OutdoorUnit Then
                        res = PositionEnum.gcp主管
                    ElseIf TypeOf Tb.OutItems(0) Is DocumentObjects.IndoorUnit Then
                        res = PositionEnum.gcp室内機
                    Else
                        res = PositionEnum.gcp分岐後
                    End If
                Else
                    ' With several outdoor units the default is gcp分岐後. A tube fed by an outdoor
                    ' unit whose Key is not 0 becomes gcp主管. A tube leading into a Branch,
                    ' HeaderJoint, TripleBranch or Reducer becomes gcp主管 only when it is also
                    ' connected to an outdoor unit.
                    res = PositionEnum.gcp分岐後
                    If TypeOf Tb.InItems(0) Is DocumentObjects.OutdoorUnit Then
                        If CType(Tb.InItems(0), DocumentObjects.OutdoorUnit).Key <> 0 Then
                            res = PositionEnum.gcp主管
                        End If
                    Else
                        Dim hantei As Boolean = False
                        Select Case True

                            Case TypeOf Tb.OutItems(0) Is DocumentObjects.Branch
                                hantei = True

                            Case TypeOf Tb.OutItems(0) Is DocumentObjects.HeaderJoint
                                hantei = True

                            Case TypeOf Tb.OutItems(0) Is DocumentObjects.TripleBranch
                                hantei = True

                            Case TypeOf Tb.OutItems(0) Is DocumentObjects.Reducer
                                hantei = True

                        End Select
                        If hantei AndAlso Tb.IsConnectOutdoorUnit Then
                            res = PositionEnum.gcp主管
                        End If
                    End If
                End If
            End If
        End If
        Return res
    End Function

End Class
End Namespace
