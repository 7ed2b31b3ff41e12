' Holds one outdoor unit division read from the OutdoorUnitDivision master sheet, along with the
' collection that loads every row of that sheet. FixedOutdoorUnitDivisions walks the sheet's
' records in "Order" sequence, creates an item for each "Key" and calls ReadField on it. Which
' columns ReadField reads depends on FixedDatas.Root.ApplicationMode, so fields belonging to the
' other mode keep their declared defaults. Once loaded, the items answer derived questions:
' GlobalCategory, isUseChangeBranchFlg, and whether the division can be used for an existing
' TubingSystem through Usable.
Imports Lorvolin.BaseCollections
Imports Lorvolin.Utilitys
Imports System.Linq

Namespace FixedDataObjects
<Serializable>
Public Class FixedOutdoorUnitDivision
    Inherits DataFixedKeyObjectItemBase(Of FixedOutdoorUnitDivisions, Integer, FixedOutdoorUnitDivision)

    ''' <summary>
    ''' A value of 0 turns off the frequency check in Usable. ReadField does not set this field.
    ''' </summary>
    Public FrequencyKey As Integer = 0
    Public Type As EnergyTypes
    Public Is3way As Boolean = False
    Public IsMulti As Boolean = False
    ''' <summary>
    ''' Read only under 国内. Under any other mode it stays False.
    ''' </summary>
    Public IsSuperEspacio As Boolean = False '室内機日本国内専用である為MultiかSuperEspacioのみ
    Public Order As Integer = 0
    Public TubingTableKey As Integer = 0
    Public MaxOutdoorUnits As Integer = 0 'Cycle(Key=29)の時の台数
    Public SetFlg As Boolean = False
    Public ImageKey As String = ""
    Public IceThermalStorageUnitBitFlg As Integer = 0
    Public IceThemalStorageUnitModeKey As Integer = 0
    ''' <summary>
    ''' Read through ConvertValue.ToInt on the cell's text, not by direct conversion as most other
    ''' columns are.
    ''' </summary>
    Public BranchGroupKey As Integer
    Public BranchGroupKey2 As Integer
    'ADD-S 合併ヘッダー追加　SATA
    Public HeaderBranchGroupKey As Integer = 0
    'ADD-E 合併ヘッダー追加　SATA
    Public SolenoidValveGroupKey As Integer = 0
    Public CompoundSolenoidValveGroupKey As Integer = 0
    Public SafetyShutoffValveKitGroupKey As Integer = 0
    Public BallValveGroupKey As Integer
    Public AllowTriple As Boolean = False
    Public GroupKey As OutdoorUnitGroupKeys
    Public ActualCapacityLayoutKey As LayoutKeys = LayoutKeys.旧レイアウト
    Public ActualCapacityCancel As Boolean = False
    Public FrostHeatRevisionCategoryKey As Integer = 0
    Public CalcPatternKey As CalcPatternKeys = CalcPatternKeys.一般
    Public CoolOnly As Boolean = False
    Public AddChargeIndex As Integer = 0   '基本冷媒量インデックス
    ' ADD (A) 2016/06/01-----------------------------------
    Public IsInverter As Boolean = False
    ' ADD (A) ---------------------------------------------------------
    Public HideFlg As Boolean = False
    Public ShowTubingLengthOver90mMessage As Boolean = False
    Public GHPTempCalcPatternID As CalcPatternKeys                           'G3
    ''' <summary>
    ''' Index 0 is filled from the GHPLC…1 column and index 1 from the GHPLH…1 column. The Under90
    ''' array below is filled the same way from the …2 columns.
    ''' </summary>
    Public GHP_PipeCalcPatternID_Over90(1) As Integer
    Public GHP_PipeCalcPatternID_Under90(1) As Integer
    ''' <summary>
    ''' Stays Nothing until ReadField runs. After that, each component starts at Double.MinValue and
    ''' is overwritten only by nonzero sheet cells.
    ''' </summary>
    Public MinTemperature As Temperature = Nothing
    ''' <summary>
    ''' Stays Nothing until ReadField runs. After that, each component starts at Double.MaxValue and
    ''' is overwritten only by nonzero sheet cells.
    ''' </summary>
    Public MaxTemperature As Temperature = Nothing

    Public MainUnitKey As Integer = 0
    Public BalancePipeSize As String = ""
    Public IndoorUnitCorrectionRefrigerantAmountPatternKey As Integer ' 管理項目8 ↓'
    '制約値
    Public AttachedBranchIndex As Integer = 0

    Public AttachedRAPValveIndex As Integer = 0
    Public MaxMainTubeLength As Double = 0
    Public MaxFirstBranchLongestShortest As Double = 0
    Public AlertFirstBranchLongestShortest As Double = 0
    Public MaxBranchToIndoor As Double = 0
    Public MaxLimitDensity As Double = 0
    Public DoubleTwinGasPipeSize As Decimal
    Public DoubleTwinLiquidPipeSize As Decimal
    ''' <summary>
    ''' Declared with four slots, indices 0 to 3. The constructor shrinks it to three slots under
    ''' 海外版, matching the three columns read in that mode.
    ''' </summary>
    Public MaxRefrigerantAmount(3) As Double
    Public IsOldProducts As Boolean = False
    Public AutoCreationReducer As Boolean = False
    Public AutoGrouping As Boolean = False '商品ごとの運転グループフラグ
    Public Renewal As Boolean = False
    Public WaterHeatSource As Boolean = False      '熱源水 '管理項目8 ↓
    '制約値
    '海外向
    Public MaxOutdoorPipingLongestShortest As Integer = 0
    ''' <summary>
    ''' Stays Nothing unless an ExtraData cell under 海外版 parses as version 1. Callers must allow for
    ''' Nothing.
    ''' </summary>
    Public SystemAddChargeList As System.Collections.Generic.Dictionary(Of Integer, Decimal) = Nothing
    Public HRBoxGroupKey As Integer = 0 '# ADD 2018/07/18 交換

    Public RefrigerantType As RefrigerantTypeKeys = RefrigerantTypeKeys.None
    '2019.07.18増設ウィンドウの表示確認　START
    Public FolderName As String = ""
    '2019.07.18増設ウィンドウの表示確認　END
    '2023/11/07 画面確認対応
    Public ForbidAloneIndoorUnit As Boolean = False
    'fix max solenoid point to indoor point
    Public MaxSolenoidToIndoorUnit As Double = 0
    '2024/05/02 起動時パスワード解除 Start
    Public PasswordManegement As Boolean = False
    Public NewBranchFlag As Boolean = False
    Public MainTubeLengthCheckCancelFlg As Boolean = False
    Public LimitDensityDisableFlag As Boolean = False
    Public CadImageName As String = ""
    Public WireTerminal1 As String = ""
    Public WireTerminal2 As String = ""
    Public WireTerminal3 As String = ""
    Public WireTerminal4 As String = ""
    Public PowerInfoImageName As String = ""
    Public RAPValveNotAutoFlg As Boolean = False

    '2024/05/02 起動時パスワード解除 E
    Public NXSeriesFlag As Boolean = False

    ''' <summary>
    ''' Runs before ReadField. The ReDim must happen here so that the 海外版 loop in ReadField writes
    ''' into a three-slot array, while 国内 keeps the declared four slots for its four columns.
    ''' </summary>
    Public Sub New(ownerCollection As FixedOutdoorUnitDivisions, key As Integer)
        MyBase.New(ownerCollection, key)
        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            ReDim MaxRefrigerantAmount(2)
        End If
    End Sub

    ''' <summary>
    ''' Change branch availability
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property isUseChangeBranchFlg() As Boolean
        Get
            ' True only for the GHP_A1マルチ group key. Every other group returns False.
            If Me.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Copies one master record into this item's fields. Columns are read only for the application
    ''' mode they belong to, so a field from the other mode keeps its declared default. Most cells
    ''' are assigned through implicit conversion, so a cell that cannot convert to the field's type
    ''' throws. The ExtraData parse is the only part guarded by a Try.
    ''' </summary>
    Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
        Dim s As Double
        Me.Type = dr("Type") 'テーブル結合が不要になったので
        Me.Is3way = dr("Is3Way")
        Me.IsMulti = dr("IsMulti")
        ' IsSuperEspacio and IsOldProducts exist only in the 国内 sheet layout.
        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            Me.IsSuperEspacio = dr("IsSuperEspacio")
            Me.IsOldProducts = dr("IsOldProducts")
        End If
        Me.Order = dr("Order")
        Me._text = dr("DivisionName")
        Me.TubingTableKey = dr("TubingTableKey")

        Me.MaxOutdoorUnits = dr("MaxOutdoorUnits")

        Me.SetFlg = dr("SetFlg")

        Me.MainUnitKey = ConvertValue.ToInt(dr("MainUnitKey").ToString)

        ' Lower-cased so that later image lookups do not depend on the sheet's letter case.
        Me.ImageKey = dr("ImageName").ToString.ToLower
        '2024/05/02 起動時パスワード解除 S
        Me.CadImageName = dr("CadImageName").ToString.ToLower
        '2024/05/02 起動時パスワード解除 E
        Me.BranchGroupKey = ConvertValue.ToInt(dr("BranchGroupKey").ToString)
        Me.BranchGroupKey2 = ConvertValue.ToInt(dr("BranchGroupKey2").ToString)
        '  ADD-S 合併ヘッダー 
        Me.HeaderBranchGroupKey = dr("HeaderBranchGroupKey")
        '  ADD-E 合併ヘッダー 
        Me.SolenoidValveGroupKey = dr("SVGroupKey")
        Me.CompoundSolenoidValveGroupKey = dr("CSVGroupKey")
        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            Me.SafetyShutoffValveKitGroupKey = dr("SSVGroupKey")
        End If
        Me.BallValveGroupKey = dr("BallvalveGroupKey")
        Me.AllowTriple = dr("AllowTriple")
        Me.GroupKey = dr("GroupKey")

        ' An empty cell selects 新レイアウト. A row that lacks a value therefore does not keep the
        ' field's declared default of 旧レイアウト.
        If TypeOf dr("ActualCapacityLayout") Is System.DBNull Then
            Me.ActualCapacityLayoutKey = LayoutKeys.新レイアウト
        Else
            Me.ActualCapacityLayoutKey = dr("ActualCapacityLayout")
        End If

        Me.ActualCapacityCancel = dr("ActualCapacityCancelFlg")

        Me.FrostHeatRevisionCategoryKey = dr("FrostHeatRevisionCategoryKey")

        Me.CalcPatternKey = dr("CalcPatternKey")
        Me.CoolOnly = dr("CoolOnly")
        Me.IsInverter = dr("InverterFlg")
        Me.HideFlg = dr("HideFlg")

        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            Me.MaxOutdoorPipingLongestShortest = dr("MaxOutdoorPipingLongestShortest")
            '2019.07.18増設ウィンドウの表示確認　START
            Me.FolderName = dr("FolderName").ToString
            '2019.07.18増設ウィンドウの表示確認　END
        End If
        Me.MaxMainTubeLength = dr("MaxMainTubeLength")
        Me.MaxFirstBranchLongestShortest = dr("MaxFirstBranchLongestShortest")
        Me.MaxBranchToIndoor = dr("MaxBranchToIndoor")      '(A) 追加
        Me.ShowTubingLengthOver90mMessage = dr("ShowTubingLengthOver90mMessage")
        Me.AttachedBranchIndex = dr("AttachedBranchIndex")
        Me.AttachedRAPValveIndex = dr("AttachedRAPValveIndex")  '2_③既設対応(既設Reducer追加対応)

        ' A sheet value of "0" means there is no balance pipe, and it is stored as an empty
        ' string.
        If Not dr("BalancePipeSize").ToString() = "0" Then
            Me.BalancePipeSize = dr("BalancePipeSize").ToString()
        Else
            Me.BalancePipeSize = ""
        End If

        ' Each cell is applied only when nonzero, so a 0 in the sheet reads as unset and leaves
        ' the extreme bound in place. For example, Min_sDB = 0 keeps DB.Summer at Double.MinValue,
        ' while Min_sDB = -5 sets it to -5.
        Me.MinTemperature = New Temperature(Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
        With Me.MinTemperature
            s = dr("Min_sDB") : If s <> 0 Then .DB.Summer = s
            s = dr("Min_sWB") : If s <> 0 Then .WB.Summer = s
            s = dr("Min_sRH") : If s <> 0 Then .RH.Summer = s
            s = dr("Min_wDB") : If s <> 0 Then .DB.Winter = s
            s = dr("Min_wWB") : If s <> 0 Then .WB.Winter = s
            s = dr("Min_wRH") : If s <> 0 Then .RH.Winter = s
        End With
        ' Mirrors the minimum block. A zero cell leaves the component at Double.MaxValue, so that
        ' side has no upper limit.
        Me.MaxTemperature = New Temperature(Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MaxValue)
        With Me.MaxTemperature
            s = dr("Max_sDB") : If s <> 0 Then .DB.Summer = s
            s = dr("Max_sWB") : If s <> 0 Then .WB.Summer = s
            s = dr("Max_sRH") : If s <> 0 Then .RH.Summer = s
            s = dr("Max_wDB") : If s <> 0 Then .DB.Winter = s
            s = dr("Max_wWB") : If s <> 0 Then .WB.Winter = s
            s = dr("Max_wRH") : If s <> 0 Then .RH.Winter = s
        End With
        Me.AddChargeIndex = dr("AddChargeIndex") '基本冷媒量インデックス
        ' After this shift, a sheet value of 1 becomes 0, the first list entry. Only a sheet value
        ' of 0 is treated as an empty index and replaced by the default below.
        If Not Me.AddChargeIndex = 0 Then
            ' DB:1〜 -> List:0〜
            Me.AddChargeIndex -= 1
        End If
        ' Several columns exist only for one mode. 国内 reads four MaxRefrigerantAmount columns into
        ' indices 0 to 3, which the four-slot array from the declaration can hold.
        Select Case FixedDatas.Root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                Me.Renewal = dr("Renewal")
                Me.WaterHeatSource = dr("WaterHeatSource") '熱源水 '管理項目8 ↓
                ' Maps sheet columns MaxRefrigerantAmount1 to MaxRefrigerantAmount4 onto array
                ' indices 0 to 3.
                For i As Integer = 1 To 4
                    Me.MaxRefrigerantAmount(i - 1) = dr("MaxRefrigerantAmount" & i.ToString)
                Next
                Me.RefrigerantType = dr("RefrigerantType")
                ' An empty cell leaves ForbidAloneIndoorUnit at False instead of failing the
                ' conversion.
                If TypeOf (dr("ForbidAloneIndoorUnit")) IsNot System.DBNull Then
                    Me.ForbidAloneIndoorUnit = dr("ForbidAloneIndoorUnit")
                End If
                '2024/05/02 起動時パスワード解除 S
                Me.PasswordManegement = dr("PasswordManegement")
                Me.NewBranchFlag = dr("NewBranchFlag")
                Me.MainTubeLengthCheckCancelFlg = dr("MainTubeLengthCheckCancelFlg")
                Me.LimitDensityDisableFlag = dr("LimitDensityDisableFlag")
                '2024/05/02 起動時パスワード解除 E
            Case Root.ApplicationModeKeys.海外版
                Me.MaxLimitDensity = dr("MaxLimitDensity")
                Me.RAPValveNotAutoFlg = dr("RAPValveNotAutoFlg")
                '2_③既設対応（初期表示の漏れ対応）
        End Select
        '2020.12.11仕様変更納品 v1.8.0.5　どちらのアプリケーションモードか判定できない場合の処理追加 START
        If CInt(dr("AddChargeIndex")) = 0 Then
            If Me.Type = EnergyTypes.GHP Then
                Me.AddChargeIndex = 4
            Else
                If Me.IsMulti = False Then
                    Me.AddChargeIndex = 2
                Else
                    Me.AddChargeIndex = 4
                End If
            End If
        End If
        '2020.12.11仕様変更納品 v1.8.0.5　どちらのアプリケーションモードか判定できない場合の処理追加 E N D
        Me.AutoGrouping = dr("AutoGrouping")

        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            'INS-S
            If FixedDatas.Root.RenewalSupported Then
                ' Renewal is read under 海外版 only when RenewalSupported is set. Otherwise it stays
                ' False. Under 国内 it is always read.
                Me.Renewal = dr("Renewal")
            End If
            'INS-E
            For i As Integer = 1 To 3
                Me.MaxRefrigerantAmount(i - 1) = dr("MaxRefrigerantAmount" & i.ToString)
            Next
            'Add 2015/12/18 冷媒量は法規対応
            Me.AutoCreationReducer = dr("AutoCreationReducer")
        End If

        Me.IceThermalStorageUnitBitFlg = dr("IceThermalStorageUnitBitFlg")
        Me.IceThemalStorageUnitModeKey = dr("IceThemalStorageUnitModeKey")

        Me.GHPTempCalcPatternID = dr("GHPTempCalcPatternKey")
        Me.GHP_PipeCalcPatternID_Over90(0) = dr("GHPLCCalcPatternKey1")
        Me.GHP_PipeCalcPatternID_Under90(0) = dr("GHPLCCalcPatternKey2")
        Me.GHP_PipeCalcPatternID_Over90(1) = dr("GHPLHCalcPatternKey1")
        Me.GHP_PipeCalcPatternID_Under90(1) = dr("GHPLHCalcPatternKey2")

        Me.DoubleTwinGasPipeSize = dr("DoubleTwinGasPipeSize")
        Me.DoubleTwinLiquidPipeSize = dr("DoubleTwinLiquidPipeSize")

        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            Me.IndoorUnitCorrectionRefrigerantAmountPatternKey = dr("IndoorUnitCorrectionRefrigerantAmountPatternKey")
        End If

        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            '# INS 2018/07/18 交換機対応 START
            Try
                ' ExtraData is a comma-separated list. The first item is a version number,
                ' followed by key/value pairs. For example, "1,10,2.5,20,3.0" gives the dictionary
                ' {10: 2.5, 20: 3.0}. The loop bound Length - 2 stops before an unpaired trailing
                ' item, so "1,10,2.5,20" keeps only key 10. Versions other than 1, and lists with
                ' a single item, leave SystemAddChargeList as Nothing.
                If dr("ExtraData").ToString.Length > 0 Then
                    Dim itemList() As String = dr("ExtraData").ToString.Split(","c)
                    If itemList.Length > 1 AndAlso IsNumeric(itemList(0)) Then
                        Dim extraDataVersion As Integer = CInt(itemList(0))
                        If extraDataVersion = 1 Then '交換対応が追加された段階をVersion:1と定義しておく
                            Me.SystemAddChargeList = New System.Collections.Generic.Dictionary(Of Integer, Decimal)
                            ' If a conversion fails or a key is repeated, an exception leaves the
                            ' loop through the empty Catch. The dictionary then keeps only the
                            ' pairs added before the failure.
                            For k As Integer = 1 To itemList.Length - 1 - 1 Step 2 '先頭データ(Version)はスキップ
                                '# リストの2要素で1つの内容を表す
                                Me.SystemAddChargeList.Add(CInt(itemList(k)), CDec(itemList(k + 1)))
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            ' HRBoxGroupKey is read only when the HR box feature is enabled. Otherwise it stays 0.
            If FixedDatas.Root.HRBoxSupported Then
                Me.HRBoxGroupKey = dr("HRBoxGroupKey")
            End If
            '# INS 2018/07/18 交換機対応 END
            Me.RefrigerantType = dr("RefrigerantType")

            '2024/06/17 起動時パスワード解除 S
            Me.PasswordManegement = dr("PasswordManegement")
            '2024/06/17 起動時パスワード解除 E
        End If
        '2024/06/04 配線端子 M
        Me.WireTerminal1 = dr("WireTerminalOutdoor1")
        ' Terminals 1 and 2 come from the outdoor columns, and terminals 3 and 4 come from the
        ' indoor columns.
        Me.WireTerminal2 = dr("WireTerminalOutdoor2")
        Me.WireTerminal3 = dr("WireTerminalIndoor1")
        Me.WireTerminal4 = dr("WireTerminalIndoor2")
        '2024/06/04 配線端子 M E
        Me.PowerInfoImageName = dr("PowerInfoImageName").ToString.ToLower
        If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            Me.NXSeriesFlag = dr("NXSeriesFlag")
        End If
    End Sub

    ''' <summary>
    ''' Every non-PAC type, not only GHP, maps to GHP_Multi. PAC splits into PAC_Multi or
    ''' PAC_Espacio by IsMulti.
    ''' </summary>
    Public ReadOnly Property GlobalCategory() As GlobalCategoryKeys
        Get
            Dim result As GlobalCategoryKeys = GlobalCategoryKeys.None
            If Me.Type = EnergyTypes.PAC Then
                If Me.IsMulti Then
                    result = GlobalCategoryKeys.PAC_Multi
                Else
                    result = GlobalCategoryKeys.PAC_Espacio
                End If
            Else
                result = GlobalCategoryKeys.GHP_Multi
            End If
            Return result
        End Get
    End Property
    ''' <summary>
    ''' このタイプはこのダミーデータで使用可能か
    ''' </summary>
    ''' <param name="ts"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' ★区分を変えてのやり直し時に使用
    ''' </remarks>
    Public Function Usable(ByVal ts As DocumentObjects.TubingSystem) As Boolean
        ' Rejects the division when it is tied to a frequency that differs from the document's
        ' Cycle. A FrequencyKey of 0 accepts any cycle.
        If Me.FrequencyKey > 0 AndAlso Me.FrequencyKey <> ts.OwnerCollection.Document.Properties.Cycle Then Return False '周波数の判定
        ' The division-key match runs only when the tubing system already has a division. Under
        ' 国内, each listed pair of keys counts as interchangeable: a system on either key of a pair
        ' accepts both keys of that pair and nothing else. Any other key must match exactly. 海外版
        ' always requires an exact match.
        If Not ts.OutdoorUnitDivision Is Nothing Then
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    Select Case ts.OutdoorUnitDivisionID
                        Case 10018, 10026 'CHANGE 2017/04/16 ALBサイズ変更対応
                            If Me.Key <> 10018 AndAlso Me.Key <> 10026 Then Return False
                        Case 15008, 15015 'GHP空冷
                            If Me.Key <> 15008 AndAlso Me.Key <> 15015 Then Return False
                        Case 10031, 10032
                            If Me.Key <> 10031 AndAlso Me.Key <> 10032 Then Return False
                        Case 15020, 15021
                            If Me.Key <> 15020 AndAlso Me.Key <> 15021 Then Return False
                        Case Else
                            If ts.OutdoorUnitDivisionID <> Me.Key Then Return False
                    End Select
                Case Root.ApplicationModeKeys.海外版
                    If ts.OutdoorUnitDivisionID <> Me.Key Then Return False
            End Select
        End If

        ' A tubing system with no indoor units is usable once the checks above pass.
        Dim isUsable As Boolean = True
        If ts.IndoorUnits.Count > 0 Then
            Dim divKey As Integer = Me._key
            ' For a set division, the compatibility check uses the division of the first matching
            ' outdoor unit's SetOutdoorUnits(1) entry. If no outdoor unit of this division has set
            ' units, the division's own key is kept.
            If Me.SetFlg Then
                For Each fODU As FixedOutdoorUnit In FixedDatas.OutdoorUnits
                    If fODU.DivisionKey = Me.Key _
                        AndAlso fODU.SetOutdoorUnits.Count > 0 Then
                        divKey = CType(fODU.SetOutdoorUnits(1), FixedOutdoorUnit).DivisionKey
                        Exit For
                    End If
                Next
            End If

            ' Every indoor unit whose MasterDivision is set must list divKey among its allowed
            ' outdoor divisions. Units with no MasterDivision are skipped. The first failing unit
            ' ends the scan with False.
            For Each iu As DocumentObjects.IndoorUnit In ts.IndoorUnits
                If Not iu.MasterDivision Is Nothing _
                    AndAlso Not iu.MasterDivision.OutdoorUnitDivisions.ContainsKey(divKey) Then
                    isUsable = False
                    Exit For
                End If
            Next
        End If

        Return isUsable

    End Function


End Class

Public Class FixedOutdoorUnitDivisions
    Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedOutdoorUnitDivisions, Integer, FixedOutdoorUnitDivision)

    Private Const _tableName As String = "OutdoorUnitDivision"

    Public Sub New(ByVal table As ExcelMasterDatabase.Table)
        ' Records are added in ascending "Order", so iterating the collection follows the sheet's
        ' display order rather than key order.
        For Each dr As ExcelMasterDatabase.Record In From rec In table.RecordSet Order By rec("Order") Select rec
            ' Add returns the item for the record's "Key", and ReadField fills it straight away.
            ' Each item is fully populated before the next record is read.
            Me.Add(dr.Fields("Key")).ReadField(dr)
        Next
    End Sub

    ''' <summary>
    ''' Builds items with this collection as their owner. The owner is passed to the item's base
    ''' constructor.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As Integer) As Object
        Return New FixedOutdoorUnitDivision(Me, key)
    End Function

End Class

End Namespace
