' Holds the fixed master data for one outdoor unit model, filled from one row of the Excel master
' database and kept in its owning FixedOutdoorUnits collection. The global FixedDatas.Root
' settings (ApplicationMode, GHPSupport, PowerWiringSupported) are shared by the constructor and
' ReadField and decide both the array sizes and which columns are read. The required order is:
' construct, call ReadField, then call RelationSetStockNumber once every unit is in the owner
' collection, because it turns the set-product keys gathered by ReadField into unit references.
' CadImageName and Is3Way read from Division, which ReadField does not assign.
Imports Lorvolin.BaseCollections

Namespace FixedDataObjects

    ''' <summary>
    ''' 室外機クラス
    ''' </summary>
    <Serializable()>
    Public Class FixedOutdoorUnit
        Inherits DataFixedKeyObjectItemBase(Of FixedOutdoorUnits, Integer, FixedOutdoorUnit)


        ''' <summary>所属区分オブジェクト</summary>
        Public Division As FixedOutdoorUnitDivision = Nothing

        ''' <summary>所属区分キー</summary>
        Public DivisionKey As Integer

        ''' <summary>所属区分キー</summary>
        Public GroupKey As OutdoorUnitGroupKeys = CType(0, OutdoorUnitGroupKeys)

        ''' <summary>品種区分キー</summary>
        Public Type As Integer

        ''' <summary>順位</summary>
        Public Order As Integer

        ''' <summary>冷媒配管サイズテーブルキー</summary>
        Public TubingTableKey As Integer

        ''' <summary>最大台数・・・Max_Sets</summary>
        Public MaxOutdoorUnits As Integer = 0

        ''' <summary>室内機最大台数</summary>
        Public MaxIndoorUnits As Integer

        ''' <summary>蓄熱ユニット必要台数</summary>
        Public NeedIceThermalUnits As Integer = 0

        ''' <summary>単一設置フラグ(True:単一設置、False:マルチ設置)</summary>
        Public SetFlg As Boolean

        '*** 以下　Excelから直接読み込むフラグ ***

        ''' <summary>周波数区分キー</summary>
        Public FrequencyKey As Integer = 0

        ''' <summary>単位 nkd </summary>
        Public UnitSize As Integer

        ''' <summary>馬力</summary>
        Public HorsePower As Double

        ''' <summary>冷房能力 50Hz</summary>
        Public Cool50Hz As Decimal

        ''' <summary>冷房能力 60Hz</summary>
        Public Cool60Hz As Decimal

        ''' <summary>暖房能力 50Hz</summary>
        Public Hot50Hz As Decimal

        ''' <summary>暖房能力 60Hz</summary>
        Public Hot60Hz As Decimal

        ''' <summary>能力補正計数</summary>
        Public UnitCoef As Decimal

        ''' <summary>ガス冷媒配管径</summary>
        Public GasPipeSize As Decimal = 0

        ''' <summary>ガス冷媒配管径１ 50m超え (海外版用)</summary>
        Public GasPipeSizeOver50m As Decimal = 0

        ''' <summary>ガス冷媒配管径２ 30m以上 50m未満 (海外版用)</summary>
        Public GasPipeSizeOver30m As Decimal = 0

        ''' <summary>吐出し冷媒配管径</summary>
        Public DischargePipeSize As Decimal = 0

        ''' <summary>液冷媒配管径</summary>
        Public LiquidPipeSize As Decimal = 0

        ''' <summary>ガス冷媒 減径後配管径</summary>
        Public ReducerGasPipeSize As Decimal = 0

        ''' <summary>吐出し冷媒 減径後配管径</summary>
        Public ReducerDischargePipeSize As Decimal = 0

        ''' <summary>液冷媒 減径後配管径</summary>
        Public ReducerLiquidPipeSize As Decimal = 0

        '*** Excelから直接読み込むフラグ *** 

        ''' <summary>取り合い能力</summary>
        Public LimitedCapacity As Integer = 0

        ''' <summary>取り付け可能室内機最大能力</summary>
        Public MaxIndoorUnitCapacity As Integer = 0

        ''' <summary>初期スタート冷媒量</summary>
        Public InitialCharge As Double = 0.0

        ''' <summary>基本冷媒量(1台毎)</summary>
        Public AdditionalChargeEveryOutdoorUnit As Double = 0.0

        ''' <summary>追加冷媒量 (海外版用)</summary>
        Public AdditionalCharge As Double = 0.0

        ''' <summary>追加冷媒量 1号線50m超え (海外版用)</summary>
        Public AdditionalChargeOver50m As Double = 0.0

        ''' <summary>未充填配管長 (海外版用)</summary>
        Public NonFillupLength As Double = 0.0

        ''' <summary>ベース冷媒量</summary>
        Public BasicRefrigerant As Double = 0.0

        ''' <summary>追加冷媒量</summary>
        Public AddRefrigerant As Double = 0.0

        ''' <summary>配管長さ量シングル</summary>
        Public ChargelessRefrigerantSingle As Integer = 0

        ''' <summary>配管長さ量ツイン</summary>
        Public ChargelessRefrigerantTwin As Integer = 0

        ''' <summary>配管長さ量トリプルオーバー</summary>
        Public ChargelessRefrigerantOverTriple As Integer = 0

        ''' <summary>追加冷媒量(1ユニット毎) (海外版用)</summary>
        Public AddChargePerUnit As Double = 0.0

        '*** Excelから直接読み込むフラグ ***

        ''' <summary>最大配管長</summary>
        Public MaxTubeLength As Double = 0.0

        ''' <summary>最大配管長2</summary>
        Public MaxTubeLength2 As Double = 0.0

        ''' <summary>最大分岐～室内機間 </summary>
        Public MaxBranchToIndoor As Double = 0.0

        ''' <summary>最大総配管長影響時の最大距離</summary>
        Public MaxTotalTubeLength As Double = 0.0

        ''' <summary>ＳＳＶ＿ＩＵ間配管長制限値 (国内専用)</summary>
        Public Max_SSV_IU_TubeLength As Double = 0.0

        ''' <summary>最小相当管長</summary>
        Public MinEquivLength As Double = 0.0

        ''' <summary>最大相当管長</summary>
        Public MaxEquivLength As Double = 0.0

        ''' <summary>上2分割以降～室内機間最大長さ</summary>
        Public MaxUpper2ndBranchToIndoorUnit As Double = 0.0

        ''' <summary>最小高低差</summary>
        Public MinElevation As Double = 0.0

        ''' <summary>最大高低差</summary>
        Public MaxElevation As Double = 0.0

        ''' <summary>最大高低差モード</summary>
        Public MaxElevationMode As MaxElevationModeKeys = MaxElevationModeKeys.直接

        ''' <summary>室内室外ユニット間最大高低差</summary>
        Public MaxIndoorUnitsElevation As Double = 0.0

        ''' <summary>適用室内機最小能力比 (海外版用)</summary>
        Public MinCapacityRatio As Integer = 0

        ''' <summary>適用室内機最大能力比 (海外版用)</summary>
        Public MaxCapacityRatio As Integer = 0

        ''' <summary>GHP適用液ガス高低差計算パターンID</summary>
        Public GHPTempCalcPatternID As CalcPatternKeys

        'GHP化に伴い追加　遅い方が過半数の場合、GHP_PipeCalcPatternID_Under90(0),他が過半数の場合はGHP_PipeCalcPatternID_Over90(0)
        ''' <summary>高低差90%以上 (海外版用)</summary>
        Public GHP_PipeCalcPatternID_Over90(1) As Integer

        'GHP化に伴い追加　遅い方が過半数の場合、GHP_PipeCalcPatternID_Under90(1),他が過半数の場合はGHP_PipeCalcPatternID_Over90(1)
        ''' <summary>高低差90%未満 (海外版用)</summary>
        Public GHP_PipeCalcPatternID_Under90(1) As Integer

        '*** Excelから直接読み込むフラグ *** 

        ''' <summary>単体不可フラグ (海外版用)</summary>
        Public ForbidStandAlone As Boolean = False

        ''' <summary>初期ウォーターフロー風量 (海外版用)</summary>
        Public InitialWaterFlow As Double = 0

        ''' <summary>未選択フラグ</summary>
        Public Unselect As Boolean = False

        ''' <summary>コメント (海外版用)</summary>
        Public Comment As String = ""


        ''' <summary>最大充填可能冷媒量</summary>
        Public MaxRefrigerantAmount(3) As Double

        'GHP 
        ''' <summary>計算レイアウトモード (海外版用)</summary>
        Public CalcLayoutMode As CalcLayoutModeKeys = CalcLayoutModeKeys.Normal

        'GHP 
        ''' <summary> 特殊フラグ </summary>
        Public SpecialActionKey As OutdoorUnitSpecialActionKeys = OutdoorUnitSpecialActionKeys.None

        'GHP 
        ''' <summary>冷房運転時消費電力(KW)</summary>
        Public CoolInput As Decimal = 0

        'GHP 
        ''' <summary>冷房高圧圧力</summary>
        Public CoolHighPressure As Decimal = 0

        'GHP 
        ''' <summary>冷房低圧圧力</summary>
        Public CoolLowPressure As Decimal = 0

        'GHP 
        ''' <summary>冷房風量(CMM)</summary>
        Public CoolFanCount As Integer = 0

        'GHP 
        ''' <summary>冷房ファンモーター(W)</summary>
        Public CoolFanRPM As Decimal = 0

        'GHP 
        ''' <summary>最大圧力</summary>
        Public MaxPressure As Decimal = 0

        'GHP 
        ''' <summary>暖房運転時消費電力(KW)</summary>
        Public HeatInput As Decimal = 0

        'GHP 
        ''' <summary>暖房高圧圧力</summary>
        Public HeatHighPressure As Decimal = 0

        'GHP 
        ''' <summary>暖房低圧圧力</summary>
        Public HeatLowPressure As Decimal = 0

        'GHP 
        ''' <summary>暖房風量(CMM)</summary>
        Public HeatFanCount As Integer

        'GHP 
        ''' <summary>暖房ファンモーター(W)</summary>
        Public HeatFanRPM As Decimal = 0

        'GHP 
        ''' <summary>暖房インバータ定格周波数 (海外版用)</summary>
        Public HeatInvCompRatedCycle As Decimal = 0

        'GHP 
        ''' <summary>暖房インバータ最大周波数 (海外版用)</summary>
        Public HeatInvCompMaxCycle As Decimal = 0

        'GHP 
        ''' <summary>暖房インバータ定格ベース排除能力 (海外版用)</summary>
        Public HeatInvExclusionCapacity As Decimal = 0

        'GHP 
        ''' <summary>暖房定常速度排除能力1 (海外版用)</summary>
        Public HeatFixedVelocityExclusionCapacity1 As Decimal = 0

        'GHP 
        ''' <summary>暖房定常速度排除能力2 (海外版用)</summary>
        Public HeatFixedVelocityExclusionCapacity2 As Decimal = 0

        'GHP 
        ''' <summary>暖房定格時余剰エネルギー(kW) (海外版用)</summary>

        Public ToRatedCapacitySurplusEnergy50Hz As Decimal = 0

        'GHP 
        ''' <summary>暖房定格時余剰エネルギー(kW) (海外版用)</summary>

        Public ToRatedCapacitySurplusEnergy60Hz As Decimal = 0

        'GHP
        ''' <summary>50Hz定格循環量(l/min) (海外版用)</summary>
        Public RatedCirculation50Hz As Decimal = 0

        'GHP
        ''' <summary>50Hz最大循環量(l/min) (海外版用)</summary>
        Public MaxCirculation50Hz As Decimal = 0

        'GHP
        ''' <summary>60Hz定格循環量(l/min) (海外版用)</summary>
        Public RatedCirculation60Hz As Decimal = 0

        'GHP
        ''' <summary>60Hz最大循環量(l/min) (海外版用)</summary>
        Public MaxCirculation60Hz As Decimal = 0

        ''' <summary>πレシオ</summary>
        Public PiRatio As Decimal = 130

        ''' <summary>πレシオ(暖房)</summary>
        Public PiRatioH As Decimal = 0

        ''' <summary>最大電流(A) (海外版用)</summary>
        Public MaxElectricCurrent As Double = 0

        ''' <summary>最大圧縮機容量 (海外版用)</summary>
        Public MaxCompressorCapa As Double = 0

        ''' <summary>電源スイッチサイズ (海外版用)</summary>
        Public PowerSwitchSizeText As String = ""

        ''' <summary>ELBサイズ (海外版用)</summary>
        Public ELBSizeText As String = ""

        ''' <summary>電源線最小径 (海外版用)</summary>
        Public PowerSourceMinWidth As String = ""

        ''' <summary>電源線推奨径 (海外版用)</summary>
        Public PowerSourceWidth(5) As String

        ''' <summary>電源線種別キー (海外版用)</summary>
        Public PowerSupplyKey As PowerWireTypeKeys = CType(PowerWireTypeKeys.単相, PowerWireTypeKeys)

        ''' <summary>電源線最小径 (海外版用)</summary>
        Public PowerSourceMinWidth_mm2 As String = ""

        ''' <summary>電源線推奨径 (海外版用)</summary>
        Public PowerSourceWidth_mm2(5) As String
        ''' <summary>マッチできなかった世代キーのリスト</summary>
        Public NoMatchGenerationKeys As List(Of IndoorUnitGenerationKeys) = Nothing

        ''' <summary>チャージレス冷媒選択可能フラグ (内部保持用)</summary>
        Private _isValidChargelessRerigerant As Boolean = False

        ''' <summary>イメージキー (海外版用)</summary>
        Public ImageKey As String

        ''' <summary>SV 1/2、2750m3/h型エアコンArFlon6肢分岐器用 ガス 25.4（国内専用）</summary>
        Public LiquidPipe_635_Permissible As Boolean = False

        ''' <summary>CADイメージ名称</summary>
        Protected _cadImageName As String = ""

        ''' <summary>上段コンプレッサ台数</summary>
        Public TopRowUnitCount As Integer

        ''' <summary>同梱品(セット製品)オブジェクトコレクション</summary>
        Public SetOutdoorUnits As Hashtable = Nothing

        ''' <summary>セット製品在庫管理番号リスト文字列(最後にAccessから読み込んだ時点の値)</summary>
        Protected _setNumbers As String = ""

        ''' <summary>大能力室内機１台単体接続可</summary>
        Public SingleInstallationLargeIndoorUnit As Boolean = False

        ''' <summary>クリーンレス配管キット</summary>
        Public CleanlessPipingKit As String = ""

        ''' <summary>最大T1比率 ＯＰ・ＩＮツインシステム配管長計算用</summary>
        Public T1MaxRatioSystem1 As Integer = 0

        ''' <summary>最大T1比率 ＯＰ・ＩＮツインシステム配管長計算用</summary>
        Public T1MaxRatioSystem2 As Integer = 0

        ''' <summary>最大T1比率 ＯＰ・ＩＮツインシステム配管長計算用</summary>
        Public T1MaxRatioSystem3 As Integer = 0

        ''' <summary>最大T1比率 ＯＰ・ＩＮツインシステム配管長計算用</summary>
        Public T1MaxRatioSystem6 As Integer = 0

        ''' <summary>最大T1比率 ＯＰ・ＩＮツインシステム配管長計算用</summary>
        Public T1MaxRatioSystem7 As Integer = 0

        ''' <summary>ＰAC・SPAC　テーブルキー(国内専用)</summary>
        Public PAC_SPAC_TableKey As Integer = 0

        ''' <summary>ＰAC・FHRタイプキー(国内専用)</summary>
        Public PAC_FHR_TypeKey As Integer = 0

        ''' <summary>ＰAC・Tube計算パターンキー１(国内専用)</summary>
        Public PAC_Tube_CalcPatternKey1 As Integer = 0

        ''' <summary>ＰAC・Tube計算パターンキー１(国内専用)</summary>
        Public PAC_Tube_CalcPatternKey2 As Integer = 0

        ''' <summary>ツイン接続時追加冷媒(国内専用)</summary>
        Public AddChargeTwin As Integer = 0

        ''' <summary>トリプル接続時追加冷媒(国内専用)</summary>
        Public AddChargeTriple As Integer = 0

        ''' <summary>１段式多段配管時追加冷媒(国内専用)</summary>
        Public AddChargeDT1st As Integer = 0

        ''' <summary>２段式多段配管時追加冷媒(国内専用)</summary>
        Public AddChargeDT2nd As Integer = 0

        ''' <summary>GHPIndoorCoef作成用パターン</summary>
        Public GHPIndoorCoefPattern As Integer = 0

        ''' <summary>最大室内湿度</summary>
        Public MaxSummerDB As Double = Double.MaxValue

        ''' <summary>電源情報シャートの表示されるイメージ名</summary>
        Public PowerInfoImageName As String = ""

        ''' <summary>電源情報表示（国内専用）</summary>
        Public VoltInformation As String = ""

        ''' <summary>電源情報表示（国内専用）</summary>
        Public AmpereInformation As String = ""


        ''' <summary>室外機の減径後サイズより大きな配管配管径細い配管禁止キー</summary>
        Public OutdoorUnitReducerCode As Integer = 0

        ''' <summary>取付時の注意事項</summary>
        Public InstallationNotes As String = ""

        ''' <summary>
        ''' CADイメージ名称 (未設定の場合は所属区分の値)
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property CadImageName() As String
            Get
                ' The unit's own value comes first; ReadField stores it lowercased from the
                ' CadImageName column in both application modes, so an empty cell is what triggers
                ' the fallback.
                Dim imageName As String = Me._cadImageName
                ' AndAlso short-circuits, so Division is not dereferenced when it is Nothing; in
                ' that case the empty own value is returned unchanged.
                If imageName = "" AndAlso Me.Division IsNot Nothing Then
                    imageName = Me.Division.CadImageName
                End If
                Return imageName
            End Get
        End Property

        ''' <summary>
        ''' The owner collection and integer key are passed to the base item; RelationSetStockNumber
        ''' later looks up sibling units through that same owner collection.
        ''' </summary>
        Public Sub New(ownerCollection As FixedOutdoorUnits, key As Integer)
            MyBase.New(ownerCollection, key)

            ' This must run before ReadField, because the 海外版 branch there fills exactly three
            ' slots of MaxRefrigerantAmount.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' ReDim with upper bound 2 replaces the declared four-element array with a
                ' three-element one. In other modes the declared bound of 3 stays, giving the four
                ' slots that the 国内 branch of ReadField fills.
                ReDim MaxRefrigerantAmount(2)
            End If

        End Sub

        ''' <summary>
        ''' Copies one Excel record into the fields in a fixed order, reading some columns in every
        ''' mode and others only for the active ApplicationMode or feature flag. Any field that the
        ''' active mode never reads keeps its declared initializer, for example PiRatioH stays 0 and
        ''' MaxSummerDB stays Double.MaxValue under 海外版. Only 国内 and 海外版 are handled in the Select
        ''' blocks, so for any other mode only the common columns are read.
        ''' </summary>
        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            'Read Field contents from excel
            Me.DivisionKey = dr.Item("DivisionKey")
            ' GroupKey is read only when GHP support is on; otherwise the field keeps its initial
            ' value of 0 cast to OutdoorUnitGroupKeys.
            If FixedDatas.Root.GHPSupport Then
                ' This local GroupKey shadows the field of the same name, so the field must be
                ' written through Me.GroupKey in the lines below.
                Dim GroupKey As Integer = dr.Item("GroupKey")
                ' A zero or negative sheet value becomes enum value 0. For example, -1 stores 0,
                ' and 3 stores OutdoorUnitGroupKeys value 3.
                If GroupKey > 0 Then
                    Me.GroupKey = CType(GroupKey, OutdoorUnitGroupKeys)
                Else
                    Me.GroupKey = CType(0, OutdoorUnitGroupKeys)
                End If
            End If
            Me.Type = dr.Item("Type")
            Me.Order = dr.Item("Order")
            ' The model name goes into the base class's _text, which the ModelName property
            ' returns.
            Me._text = dr.Item("ModelName")
            Me.UnitSize = dr.Item("UnitSize")   '冷房能力50ないし60Hzだけではなく、馬力から計算する場合も有り。
            'Horspower、冷房能力,暖房能力
            Me.TubingTableKey = dr.Item("TubingSizeTableKey")
            Me.MaxIndoorUnits = dr.Item("MaxIndoorUnits")
            ' The value passes through CDec and is then stored in a Double field, so it is
            ' converted twice.
            Me.HorsePower = CDec(dr.Item("HorsePower"))
            Me.NeedIceThermalUnits = dr.Item("NeedIceThermalUnits")
            Me.Cool50Hz = dr.Item("Cool50Hz")
            Me.Cool60Hz = dr.Item("Cool60Hz")
            Me.Hot50Hz = dr.Item("Hot50Hz")
            Me.Hot60Hz = dr.Item("Hot60Hz")
            ' A UnitSize of 0 in the sheet means the size is derived from cooling capacity, and
            ' this has to come after both Cool values are read. The derivation is ten times the
            ' capacity, rounded down. For example, Cool50Hz 22.4 gives Floor(224.0) = 224. If
            ' Cool50Hz is 0 and Cool60Hz is 25.05, it gives Floor(250.5) = 250. If both are 0, the
            ' size stays 0.
            If Me.UnitSize = 0 Then
                ' Cool60Hz is used only when Cool50Hz is not positive. The Floor result is a
                ' Decimal, which is implicitly converted to the Integer field.
                Me.UnitSize = If(Me.Cool50Hz > 0, Math.Floor(Me.Cool50Hz * 10), Math.Floor(Me.Cool60Hz * 10))
            End If
            Me.FrequencyKey = dr.Item("FrequencyKey")

            Me.GasPipeSize = dr.Item("GasPipeSize")
            ' The two length-banded gas pipe sizes are read only under 海外版; in other modes they
            ' stay 0.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Me.GasPipeSizeOver50m = dr.Item("GasPipeSizeOver50")
                Me.GasPipeSizeOver30m = dr.Item("GasPipeSizeOver30")
            End If
            Me.DischargePipeSize = dr.Item("DischargePipeSize")
            Me.LiquidPipeSize = dr.Item("LiquidPipeSize")
            Me.UnitCoef = dr.Item("UnitCoef")
            Me.LimitedCapacity = dr.Item("LimitedCapacity")
            Me.MaxIndoorUnitCapacity = dr.Item("MaxIndoorUnitCapacity")
            Me.InitialCharge = dr.Item("InitialCharge")
            ' Under 海外版, SpecialActionKey is read here; the 国内 branch reads the same column later,
            ' so in both modes it is set exactly once.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Me.SpecialActionKey = CType(dr.Item("SpecialActionKey"), OutdoorUnitSpecialActionKeys)
            End If
            ' AdditionalCharge, NonFillupLength and BasicRefrigerant are read in every mode, while
            ' AddChargeOver50 is read only under 海外版.
            Me.AdditionalCharge = dr.Item("AddCharge")
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Me.AdditionalChargeOver50m = dr.Item("AddChargeOver50")
            End If
            Me.NonFillupLength = dr.Item("NonFillupLength")
            Me.BasicRefrigerant = dr.Item("BasicRefrigerant")
            ' The reducer sizes for gas and liquid are loaded only under 海外版;
            ' ReducerDischargePipeSize is not assigned anywhere in ReadField and stays 0.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Me.AddChargePerUnit = dr.Item("AddChargePerUnit")
                Me.ReducerGasPipeSize = dr.Item("ReducerGasPipeSize")
                Me.ReducerLiquidPipeSize = dr.Item("ReducerLiquidPipeSize")
            End If
            Me.MaxTubeLength = dr.Item("MaxTubeLength")
            Me.MaxTubeLength2 = dr.Item("MaxTubeLength2")
            Me.MaxBranchToIndoor = dr.Item("MaxBranchToIndoor")
            Me.MaxTotalTubeLength = dr.Item("MaxTotalTubeLength")
            ' This tubing limit exists only for 国内 and stays 0 otherwise.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                Me.Max_SSV_IU_TubeLength = dr.Item("Max_SSV_IU_TubeLength")
            End If
            Me.MaxEquivLength = dr.Item("MaxEquivLength")
            Me.MinEquivLength = dr.Item("MinEquivLength")
            ' The field name and the column name differ here: the column is
            ' Upper2ndBranchToIndoorUnit.
            Me.MaxUpper2ndBranchToIndoorUnit = dr.Item("Upper2ndBranchToIndoorUnit")
            Me.MinElevation = dr.Item("MinElevation")
            Me.MaxElevation = dr.Item("MaxElevation")
            ' The raw item is assigned to the enum field without an explicit CType, relying on
            ' implicit conversion.
            Me.MaxElevationMode = dr.Item("MaxElevationMode")
            Me.MaxIndoorUnitsElevation = dr.Item("MaxIndoorUnitsElevation")
            Me.MinCapacityRatio = dr.Item("MinCapacityRatio")
            Me.MaxCapacityRatio = dr.Item("MaxCapacityRatio")
            ' Index 0 of the two GHP pattern arrays is filled from the LC columns and index 1 from
            ' the LH columns. Key1 always goes to the Over90 array and key2 to the Under90 array.
            Me.GHPTempCalcPatternID = CType(dr.Item("GHPTempCalcPatternKey"), CalcPatternKeys)
            Me.GHP_PipeCalcPatternID_Over90(0) = dr.Item("GHPLCCalcPatternKey1")
            Me.GHP_PipeCalcPatternID_Under90(0) = dr.Item("GHPLCCalcPatternKey2")
            Me.GHP_PipeCalcPatternID_Over90(1) = dr.Item("GHPLHCalcPatternKey1")
            Me.GHP_PipeCalcPatternID_Under90(1) = dr.Item("GHPLHCalcPatternKey2")
            Me.InitialWaterFlow = dr.Item("InitialWaterFlow")
            Me.Comment = dr.Item("Comment")
            ' This is the first of three mode switches; it handles image names, set-product keys
            ' and the per-mode count of refrigerant limits.
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' A fresh empty list is created in both branches, so NoMatchGenerationKeys
                    ' stays Nothing only when neither mode applies.
                    Me.NoMatchGenerationKeys = New List(Of IndoorUnitGenerationKeys)
                    Me.ImageKey = dr.Item("ImageName").ToString.ToLower 'イメージファイル名
                    Me._cadImageName = dr.Item("CadImageName").ToString.ToLower 'CADイメージ
                    Me.TopRowUnitCount = dr.Item("TopRowUnitCount")
                    ' The reset makes the set-number string reflect only this call, even if
                    ' ReadField is run again on the same object.
                    Me._setNumbers = ""
                    ' Builds a comma list of positive set keys from SetKey1 to SetKey6, skipping
                    ' DBNull cells and keys that are 0 or negative. For example, the cells 12,
                    ' DBNull, 0 and 15 produce "12,15", which RelationSetStockNumber later
                    ' resolves.
                    For i As Integer = 1 To 6
                        If Not TypeOf (dr.Item("SetKey" & i.ToString)) Is DBNull Then
                            Dim iSetKey As Integer = dr.Item("SetKey" & i.ToString)
                            If iSetKey > 0 Then
                                ' A comma is added only before the second and later keys, so the
                                ' string never starts or ends with a separator.
                                If Me._setNumbers.Length > 0 Then
                                    Me._setNumbers &= ","
                                End If
                                Me._setNumbers &= iSetKey
                            End If
                        End If
                    Next i 'セット製品
                    ' Fills all four slots, which matches the undimensioned declared bound of 3
                    ' kept by the constructor in this mode.
                    For i As Integer = 1 To 4
                        Me.MaxRefrigerantAmount(i - 1) = dr.Item("MaxRefrigerantAmount" & i.ToString)
                    Next i

                Case Root.ApplicationModeKeys.海外版
                    ' Fills the three slots left by the constructor's ReDim; reading a fourth
                    ' column here would exceed the array.
                    For i As Integer = 1 To 3
                        Me.MaxRefrigerantAmount(i - 1) = dr.Item("MaxRefrigerantAmount" & i.ToString)
                    Next i
                    Me.CalcLayoutMode = CType(dr.Item("CalcLayoutMode"), CalcLayoutModeKeys)
            End Select

            ' The GHP cooling, heating, inverter, surplus-energy and circulation figures below are
            ' read in every mode.
            Me.CoolInput = dr.Item("CoolInput")
            Me.CoolHighPressure = dr.Item("CoolHighPressure")
            Me.CoolLowPressure = dr.Item("CoolLowPressure")
            Me.CoolFanCount = dr.Item("CoolFanCount")
            Me.CoolFanRPM = dr.Item("CoolFanRPM")

            Me.HeatInput = dr.Item("HeatInput")
            Me.HeatHighPressure = dr.Item("HeatHighPressure")
            Me.HeatLowPressure = dr.Item("HeatLowPressure")
            Me.HeatFanCount = dr.Item("HeatFanCount")
            Me.HeatFanRPM = dr.Item("HeatFanRPM")
            Me.HeatInvCompRatedCycle = dr.Item("HeatInvCompRatedCycle")
            Me.HeatInvCompMaxCycle = dr.Item("HeatInvCompMaxCycle")
            Me.HeatInvExclusionCapacity = dr.Item("HeatInvExclusionCapacity")
            Me.HeatFixedVelocityExclusionCapacity1 = dr.Item("HeatFixedVelocityExclusionCapacity1")
            Me.HeatFixedVelocityExclusionCapacity2 = dr.Item("HeatFixedVelocityExclusionCapacity2")

            Me.ToRatedCapacitySurplusEnergy50Hz = dr.Item("ToRatedCapacitySurplusEnergy50Hz")
            Me.ToRatedCapacitySurplusEnergy60Hz = dr.Item("ToRatedCapacitySurplusEnergy60Hz")

            Me.RatedCirculation50Hz = dr.Item("RatedCirculation50Hz")
            Me.MaxCirculation50Hz = dr.Item("MaxCirculation50Hz")
            Me.RatedCirculation60Hz = dr.Item("RatedCirculation60Hz")
            Me.MaxCirculation60Hz = dr.Item("MaxCirculation60Hz")

            Me.MaxPressure = dr.Item("MaxPressure")

            ' PiRatio is read for every mode, but a 0 in the sheet is replaced with 130 inside
            ' both mode branches below.
            Me.PiRatio = dr.Item("PiRatio")

            ' This second mode switch covers refrigerant charge details, electrical wiring data
            ' and the selection flags.
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' AddRefrigerant, MaxOutdoorUnits, AddChargeEveryOutdoorUnit and the three
                    ' chargeless lengths are read only for 国内; in other modes they keep their 0
                    ' initializers.
                    Me.AddRefrigerant = dr.Item("AddRefrigerant")
                    Me.MaxOutdoorUnits = dr.Item("MaxOutdoorUnits")
                    Me.AdditionalChargeEveryOutdoorUnit = dr.Item("AddChargeEveryOutdoorUnit")
                    Me.ChargelessRefrigerantSingle = dr.Item("ChargelessRefrigerantSingle")
                    Me.ChargelessRefrigerantTwin = dr.Item("ChargelessRefrigerantTwin")
                    Me.ChargelessRefrigerantOverTriple = dr.Item("ChargelessRefrigerantOverTriple")
                    ' Decides whether chargeless refrigerant can be offered. Any non-zero length,
                    ' such as Single 0, Twin 5, Triple 0, makes it valid.
                    If Me.ChargelessRefrigerantSingle = 0 AndAlso Me.ChargelessRefrigerantTwin = 0 AndAlso Me.ChargelessRefrigerantOverTriple = 0 Then
                        'すべて0の場合には、すべてのカラムがNULLの場合のみ有効
                        If Not dr.IsNull("ChargelessRefrigerantSingle") AndAlso _
                            Not dr.IsNull("ChargelessRefrigerantTwin") AndAlso Not dr.IsNull("ChargelessRefrigerantOverTriple") Then
                            Me._isValidChargelessRerigerant = True
                        End If
                    Else
                        'どれかに0以外のデータがある場合有効
                        Me._isValidChargelessRerigerant = True
                    End If

                    ' Under 国内, SpecialActionKey is read here rather than in the earlier
                    ' overseas-only read.
                    Me.SpecialActionKey = CType(dr.Item("SpecialActionKey"), OutdoorUnitSpecialActionKeys)

                    ' The heating ratio is read from the column spelled PiRatioh and is not given
                    ' the 130 fallback.
                    Me.PiRatioH = dr.Item("PiRatioh")
                    ' Worked case: a sheet value of 0 gives PiRatio 130, and 95 stays 95. The same
                    ' rule is repeated in the 海外版 branch.
                    If Me.PiRatio = 0 Then
                        Me.PiRatio = 130
                    End If

                    Me.Unselect = dr.Item("Unselect")

                    '電気配線
                    Me.MaxElectricCurrent = dr.Item("MaxElectricCurrent")
                    ' The electrical wiring fields are read unconditionally under 国内, whereas 海外版
                    ' reads them only when PowerWiringSupported is set.
                    Me.MaxCompressorCapa = dr.Item("MaxCompressorCapa")
                    Me.PowerSwitchSizeText = dr.Item("PowerSwitchSizeText")
                    Me.ELBSizeText = dr.Item("ELBSizeText")
                    ' A DBNull cell leaves the minimum width at its "" initializer instead of
                    ' assigning DBNull to the string.
                    If Not TypeOf (dr.Item("PowerSourceMinWidth")) Is DBNull Then
                        Me.PowerSourceMinWidth = dr.Item("PowerSourceMinWidth")
                    End If
                    ' Columns PowerSourceWidth1 to PowerSourceWidth6 go into array slots 0 to 5. A
                    ' DBNull cell leaves its slot Nothing, since the array elements have no
                    ' initializer.
                    For i As Integer = 1 To 6
                        If Not TypeOf (dr.Item("PowerSourceWidth" & i.ToString)) Is DBNull Then
                            Me.PowerSourceWidth(i - 1) = dr.Item("PowerSourceWidth" & i.ToString)
                        End If
                    Next
                    If Not TypeOf (dr.Item("PowerSourceMinWidth_mm2")) Is DBNull Then
                        Me.PowerSourceMinWidth_mm2 = dr.Item("PowerSourceMinWidth_mm2")
                    End If
                    ' The mm² widths are filled the same way, from columns named
                    ' PowerSourceWidthN_mm2, and only in this 国内 branch.
                    For i As Integer = 1 To 6
                        If Not TypeOf (dr.Item("PowerSourceWidth" & i.ToString & "_mm2")) Is DBNull Then
                            Me.PowerSourceWidth_mm2(i - 1) = dr.Item("PowerSourceWidth" & i.ToString & "_mm2")
                        End If
                    Next
                    Me.PowerSupplyKey = dr.Item("PowerSupplyKey")

                    ' The cell is converted to text before CBool, so both "True"/"False" and
                    ' numeric text such as "1" or "0" convert.
                    Me.SingleInstallationLargeIndoorUnit = CBool(dr.Item("SingleInstallationLargeIndoorUnit").ToString)
                    Me.CleanlessPipingKit = dr.Item("CleanlessPipingKit")
                Case Root.ApplicationModeKeys.海外版

                    If Me.PiRatio = 0 Then
                        Me.PiRatio = 130
                    End If

                    ' ForbidStandAlone is read only under 海外版 and stays False in other modes.
                    Me.ForbidStandAlone = dr.Item("ForbidStandAlone")
                    Me.Unselect = dr.Item("Unselect")

                    ' With the PowerWiringSupported flag off, the current, switch, ELB and wire
                    ' fields keep their declared defaults, and PowerSupplyKey stays 単相.
                    If FixedDatas.Root.PowerWiringSupported Then
                        Me.MaxElectricCurrent = dr.Item("MaxElectricCurrent")
                        Me.MaxCompressorCapa = dr.Item("MaxCompressorCapa")
                        Me.PowerSwitchSizeText = dr.Item("PowerSwitchSizeText")
                        Me.ELBSizeText = dr.Item("ELBSizeText")
                        If Not TypeOf (dr.Item("PowerSourceMinWidth")) Is DBNull Then
                            Me.PowerSourceMinWidth = dr.Item("PowerSourceMinWidth")
                        End If
                        For i As Integer = 1 To 6
                            If Not TypeOf (dr.Item("PowerSourceWidth" & i.ToString)) Is DBNull Then
                                Me.PowerSourceWidth(i - 1) = dr.Item("PowerSourceWidth" & i.ToString)
                            End If
                        Next
                        Me.PowerSupplyKey = dr.Item("PowerSupplyKey")
                    End If

                    ' This repeats the 国内 set-key collection, but without reading CadImageName
                    ' here; under 海外版 that column is read in the third switch instead.
                    Me.NoMatchGenerationKeys = New List(Of IndoorUnitGenerationKeys)
                    Me.ImageKey = dr.Item("ImageName").ToString.ToLower 'イメージファイル名
                    Me.TopRowUnitCount = dr.Item("TopRowUnitCount")
                    Me._setNumbers = ""
                    ' The same rule as the 国内 loop applies: positive, non-null keys only,
                    ' comma-joined, for RelationSetStockNumber.
                    For i As Integer = 1 To 6
                        If Not TypeOf (dr.Item("SetKey" & i.ToString)) Is DBNull Then
                            Dim iSetKey As Integer = dr.Item("SetKey" & i.ToString)
                            If iSetKey > 0 Then
                                If Me._setNumbers.Length > 0 Then
                                    Me._setNumbers &= ","
                                End If
                                Me._setNumbers &= iSetKey
                            End If
                        End If
                    Next i 'セット製品

                    Me.SingleInstallationLargeIndoorUnit = CBool(dr.Item("SingleInstallationLargeIndoorUnit").ToString)
            End Select


            ' The five T1 ratio columns, for systems 1, 2, 3, 6 and 7, are read in every mode.
            Me.T1MaxRatioSystem1 = dr.Item("T1MaxRatioSystem1")
            Me.T1MaxRatioSystem2 = dr.Item("T1MaxRatioSystem2")
            Me.T1MaxRatioSystem3 = dr.Item("T1MaxRatioSystem3")
            Me.T1MaxRatioSystem6 = dr.Item("T1MaxRatioSystem6")
            Me.T1MaxRatioSystem7 = dr.Item("T1MaxRatioSystem7")

            ' The third mode switch ends each branch with Return, so nothing after this Select
            ' runs for 国内 or 海外版.
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    Me.PAC_SPAC_TableKey = dr.Item("PAC_SPAC_TableKey")
                    Me.PAC_FHR_TypeKey = dr.Item("PAC_FHR_TypeKey")
                    Me.PAC_Tube_CalcPatternKey1 = dr.Item("PAC_Tube_CalcPatternKey1")
                    Me.PAC_Tube_CalcPatternKey2 = dr.Item("PAC_Tube_CalcPatternKey2")
                    Me.AddChargeTwin = dr.Item("AddChargeTwin")
                    Me.AddChargeTriple = dr.Item("AddChargeTriple")
                    Me.AddChargeDT1st = dr.Item("AddChargeDT1st")
                    Me.AddChargeDT2nd = dr.Item("AddChargeDT2nd")
                    ' A 0 in Max_sDB means there is no limit: the field keeps Double.MaxValue. Any
                    ' other value, such as 32, replaces it.
                    Dim wMaxSummerDB As Double = dr.Item("Max_sDB")
                    If wMaxSummerDB <> 0 Then Me.MaxSummerDB = wMaxSummerDB
                    ' A DBNull cell leaves the pattern at 0.
                    If Not TypeOf (dr.Item("GHPIndoorCoefPattern")) Is DBNull Then
                        Me.GHPIndoorCoefPattern = dr.Item("GHPIndoorCoefPattern")
                    End If
                    Me.PowerInfoImageName = dr.Item("PowerInfoImageName").ToString.ToLower 'イメージファイル名
                    Me.InstallationNotes = dr.Item("InstallationNotes")
                    ' CBool is applied to the raw item here, unlike the ToString conversion used
                    ' for SingleInstallationLargeIndoorUnit.
                    Me.LiquidPipe_635_Permissible = CBool(dr.Item("LiquidPipe_635_Permissible"))
                    Return

                Case Root.ApplicationModeKeys.海外版
                    ' Under 海外版, the voltage and ampere texts, OutdoorUnitReducerCode and the CAD
                    ' image name are read only here; under 国内, VoltInformation, AmpereInformation
                    ' and OutdoorUnitReducerCode keep their defaults.
                    Me.PowerInfoImageName = dr.Item("PowerInfoImageName").ToString.ToLower 'イメージファイル名
                    Me.VoltInformation = dr.Item("VoltInformation")
                    Me.AmpereInformation = dr.Item("AmpereInformation")
                    Me._cadImageName = dr.Item("CadImageName").ToString.ToLower 'CADイメージ
                    Me.OutdoorUnitReducerCode = dr.Item("OutdoorUnitReducerCode")
                    Me.InstallationNotes = dr.Item("InstallationNotes")
                    ' The four PAC keys are read in both branches, but this branch reads no
                    ' AddCharge values, so they stay 0 under 海外版.
                    Me.PAC_SPAC_TableKey = dr.Item("PAC_SPAC_TableKey")
                    Me.PAC_FHR_TypeKey = dr.Item("PAC_FHR_TypeKey")
                    Me.PAC_Tube_CalcPatternKey1 = dr.Item("PAC_Tube_CalcPatternKey1")
                    Me.PAC_Tube_CalcPatternKey2 = dr.Item("PAC_Tube_CalcPatternKey2")
                    Return
            End Select

        End Sub

        ''' <summary>
        ''' 仮のModelNameプロパティ
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property ModelName() As String
            Get
                ' Returns the text that ReadField copied from the ModelName column.
                Return Me._text
            End Get
        End Property

        ''' <summary>
        ''' 3wayかどうか
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property Is3Way() As Boolean
            Get
                ' Delegates to the division, so Division must be assigned by the caller before
                ' this is read; ReadField stores only DivisionKey.
                Return Me.Division.Is3way
            End Get
        End Property

        ''' <summary>
        ''' セット製品の関連付け
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RelationSetStockNumber()
            '管理番号が存在しない時点でダミーデータが作成されていないことが担保されている
            SetOutdoorUnits = New Hashtable
            ' Resolves the comma list that ReadField built into unit objects taken from the owner
            ' collection, so every referenced key must already be loaded there. For example,
            ' "12,15" gives a table of {1: unit 12, 2: unit 15}, keyed by a 1-based position
            ' rather than by the stock number.
            If Me._setNumbers.Length <> 0 Then
                ' Split yields one string per key. Because ReadField writes only positive
                ' integers, each piece passes CInt.
                Dim vnStockNumber() As String = Split(Me._setNumbers, ",")
                For i As Integer = 1 To vnStockNumber.Length
                    Dim FixedOutdoorUnits As FixedOutdoorUnit = Me._ownerCollection(CInt(vnStockNumber(i - 1)))
                    ' Hashtable.Add with the loop counter as key cannot collide, since each
                    ' position is used once per call.
                    Me.SetOutdoorUnits.Add(i, FixedOutdoorUnits)
                Next
                ' After clearing, a later call finds an empty string. Because the Hashtable is
                ' recreated before the check, that later call leaves SetOutdoorUnits empty.
                Me._setNumbers = "" '2度読まない
            End If
        End Sub

        ''' <summary>
        ''' チャージレス冷媒選択可能フラグ (読み込み専用)
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property IsValidChargelessRerigerant() As Boolean
            Get
                ' This stays False unless the 国内 branch of ReadField has set it, so under 海外版 it
                ' is always False.
                Return Me._isValidChargelessRerigerant
            End Get
        End Property

    End Class
End Namespace
