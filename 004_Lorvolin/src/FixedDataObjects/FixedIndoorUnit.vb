' Holds the fixed master data for indoor unit models and indoor unit divisions, each filled from
' one row of an Excel master database record by its ReadField method. Many columns are read only
' in the 国内 mode or only in the 海外版 mode, so which fields hold data depends on
' FixedDatas.Root.ApplicationMode at load time. FixedIndoorUnit answers capacity and branch-key
' queries, choosing between its maximum values and its 50Hz/60Hz values from the outdoor unit and
' the document's cycle. FixedIndoorUnitDivision lists the outdoor unit divisions an indoor
' division may pair with, and Usable decides whether it fits a tubing system. Both ReadField
' methods look keys up in FixedDatas.OutdoorUnitDivisions, and the division one also in
' FixedDatas.OutdoorUnits, so those must be loaded first or the keys are dropped.
Imports System.Math
Imports PpgGlobalModule
Imports Lorvolin.DocumentObjects
Imports Lorvolin.BaseCollections

Namespace FixedDataObjects
#Region "室内機機種"

    ''' <summary>
    ''' One indoor unit model keyed by an Integer, owned by a FixedIndoorUnits collection; its
    ''' public fields stay at their defaults until ReadField is called.
    ''' </summary>
    <Serializable()> Public Class FixedIndoorUnit
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedIndoorUnits, Integer, FixedIndoorUnit)

        ''' <summary>
        ''' ReadField stores only DivisionKey, so this reference must be assigned elsewhere before
        ''' CadImageName can fall back to the division's image.
        ''' </summary>
        Public Division As FixedIndoorUnitDivision
        Public DivisionKey As Integer
        Public Order As Integer

        Public ImageKey As String = ""
        Private _cadImageName As String = ""
        Public ReadOnly Property CadImageName As String
            Get
                Dim value As String = _cadImageName
                ' The model's own CAD image wins; an empty one falls back to the division's name,
                ' and with no division assigned the result stays an empty string.
                If value = "" AndAlso Division IsNot Nothing Then
                    value = Division.CadImageName
                End If
                Return value
            End Get
        End Property

        Public GenerationKey As IndoorUnitGenerationKeys = IndoorUnitGenerationKeys.First
        Public FrequencyKey As Integer = 0
        ''' <summary>
        ''' ReadField derives this from the cooling capacity when the cell holds 0.
        ''' </summary>
        Public UnitSize As Integer 'インチ 

        Public HorsePower As Decimal

        '冷房
        Public Cool50Hz As Decimal 'KW
        Public Cool50Hz_SH As Decimal 'ｼｪﾙ熱量
        Public Cool60Hz As Decimal 'KW
        Public Cool60Hz_SH As Decimal 'ｼｪﾙ熱量

        'MINI-Eco
        Public CoolMax As Decimal 'KW #M
        ''' <summary>
        ''' Read only in the 国内 mode; a non-zero CoolMax or CoolMax2 makes GetCapacity return a
        ''' maximum value instead of a 50Hz/60Hz value.
        ''' </summary>
        Public CoolMax2 As Decimal 'KW #M


        Public Hot50Hz As Decimal 'KW
        Public Hot50Hz_SH As Decimal 'ｼｪﾙ熱量
        Public Hot60Hz As Decimal  'KW
        Public Hot60Hz_SH As Decimal  'ｼｪﾙ熱量
        ''' <summary>
        ''' Read from text in the 国内 mode; in the 海外版 mode it keeps False.
        ''' </summary>
        Public UseHotCapa As Boolean = False

        Public HotMax As Decimal 'KW #M
        Public HotMax2 As Decimal 'KW #M

        ''' <summary>
        ''' The AddBranchKey fields are read in both modes; the AddNewBranchKey fields below only in
        ''' the 国内 mode, where 0 means no alternative and the GetAddBranchKey functions fall back to
        ''' the AddBranchKey value.
        ''' </summary>
        Public AddBranchKey11 As Integer = 0
        Public AddBranchKey12 As Integer = 0
        Public AddBranchKey21 As Integer = 0
        Public AddBranchKey22 As Integer = 0

        Public AddNewBranchKey11 As Integer = 0
        Public AddNewBranchKey12 As Integer = 0
        Public AddNewBranchKey21 As Integer = 0
        Public AddNewBranchKey22 As Integer = 0

        Public RAPValveKey1 As Integer = 0
        Public RAPValveKey2 As Integer = 0

        Public HideFlg As Boolean = False '#M(商品化前段階で提示する機種を非表示とする操作)

        '海外向け----------------------------------
        Public HighFreshFlg As Boolean = False       'High Fresh｡
        Public MainTubeSizeUp As Decimal 'メインチューブ増し代（海外向け）
        '------------------------------------------
        Public GasPipeSize As Decimal
        Public LiquidPipeSize As Decimal
        Public HeaterCapacity As Decimal

        'ツイン専用（ＵＴＲ２用）
        Public TwinOnly As Boolean = False

        '電源入力
        Public PowerSupplyKey As PowerWireTypeKeys = PowerWireTypeKeys.単相
        Public PowerSwitchSizeText As String = "" 'パワーリレー項目
        Public ELBSizeText As String = ""
        Public PowerSupplyWiringTypeID As Integer = 0


        ''' <summary>
        ''' Four slots, indexes 0 to 3, filled by ReadField only in the 国内 mode from columns In1 to
        ''' In4; in the 海外版 mode every slot stays Nothing.
        ''' </summary>
        Public PowerSupplyWiringItem(3) As IndoorUnitPowerWiringItem
        ''' <summary>
        ''' Wiring sizes for one power supply line; a cell that is DBNull leaves its slot Nothing,
        ''' so readers must expect missing entries.
        ''' </summary>
        <Serializable()> Public Class IndoorUnitPowerWiringItem
            Public [MinWidth] As String
            ''' <summary>
            ''' Six slots filled from the columns InNLength1 to InNLength6, while Width_mm2 takes
            ''' its six from InNWidth1 to InNWidth6.
            ''' </summary>
            Public Width(5) As String

            Public MinWidth_mm2 As String 'mm2単位のものを追加.
            Public Width_mm2(5) As String
        End Class

        '運転音 2003.04.12
        'TOM 寸法表用 内外機音データxx.xxの表示用サイズ／最大値（全周波数中の最大値）を空気調和ｿﾌﾄにて計算
        Public MaxElectricCurrent50Hz As Double = 0
        Public MaxElectricCurrent60Hz As Double = 0

        ''' <summary>
        ''' Nothing until ReadField runs, then an empty dictionary that only the 海外版 mode fills with
        ''' division key and display text.
        ''' </summary>
        Private _unSelectableOutdoorUnitDivisions As Dictionary(Of Integer, String) = Nothing
        Public EcoNaviSendor As EcoNaviSensorKeys = EcoNaviSensorKeys.空白

        '電源内訳図
        Public PowerInfoImageName As String = ""

        '海外向け----------------------------------
        Public VoltInformation As String = ""
        Public AmpereInformation As String = ""

        Public ShcAirVolume As Double = 0 '風量（Max)
        Public ShcAirVolumeRatio As Double = 0 '風量比
        Public ShcRelativeHumidity As Double = 0 '相対湿度
        '------------------------------------------

        '閉店システム用機器
        Public IndoorUnitReducerCode As Integer = 0

        Public InstallationNotes As String = ""     '海外向け注意書き

        ''' <summary>
        ''' Stays Nothing in the 国内 mode; only the 海外版 mode creates the list.
        ''' </summary>
        Public RmPanelTypes As List(Of Integer) = Nothing

        Public Sub New(ByVal ownerCollection As FixedIndoorUnits, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub
        ''' <summary>
        ''' Each assignment relies on implicit conversion of the cell value, so a DBNull cell in a
        ''' column that is not checked for DBNull makes the conversion throw; only the wiring
        ''' columns are tested.
        ''' </summary>
        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            DivisionKey = dr("DivisionKey")
            Order = dr("Order")
            ' _text is what the ModelName property returns.
            _text = dr("ModelName")
            UnitSize = dr("UnitSize")

            ' ToString turns a DBNull cell into an empty string, and the names are stored
            ' lower-cased.
            ImageKey = dr("ImageName").ToString.ToLower
            _cadImageName = dr("CadImageName").ToString.ToLower
            HorsePower = dr("HorsePower")
            Cool50Hz = dr("Cool50Hz")
            Cool60Hz = dr("Cool60Hz")
            Hot50Hz = dr("Hot50Hz")
            Hot60Hz = dr("Hot60Hz")

            If UnitSize = 0 Then
                ' A missing size is derived from the 50Hz cooling capacity, or from the 60Hz one
                ' when that is 0, times ten and floored: Cool50Hz 2.8 gives 28, Cool50Hz 0 with
                ' Cool60Hz 3.6 gives 36, and both 0 leaves 0.
                UnitSize = If(Cool50Hz > 0, Math.Floor(Cool50Hz * 10), Math.Floor(Cool60Hz * 10))
            End If

            AddBranchKey11 = dr("AddBranchKey11")
            AddBranchKey12 = dr("AddBranchKey12")
            AddBranchKey21 = dr("AddBranchKey21")
            AddBranchKey22 = dr("AddBranchKey22")

            RAPValveKey1 = dr("RAPValveKey1")
            RAPValveKey2 = dr("RAPValveKey2")

            GasPipeSize = dr("GasPipeSize")
            LiquidPipeSize = dr("LiquidPipeSize")
            HeaterCapacity = dr("HeaterCapa")
            ' Created in both modes so UnSelectableOutdoorUnitDivisions is never Nothing after
            ' ReadField.
            _unSelectableOutdoorUnitDivisions = New Dictionary(Of Integer, String)
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    UseHotCapa = dr("UseHotCapa").ToString

                    CoolMax = dr("CoolMax1")
                    CoolMax2 = dr("CoolMax2")
                    HotMax = dr("HotMax1")
                    HotMax2 = dr("HotMax2")

                    AddNewBranchKey11 = dr("AddNewBranchKey11")
                    AddNewBranchKey12 = dr("AddNewBranchKey12")
                    AddNewBranchKey21 = dr("AddNewBranchKey21")
                    AddNewBranchKey22 = dr("AddNewBranchKey22")

                    'ホテル向け ツイン専用
                    TwinOnly = dr("TwinOnly").ToString

                    ' A cell value of 1 means 単相; every other number gives 三相.
                    PowerSupplyKey = If(CInt(dr("PowerSupplyKey")) = 1, PowerWireTypeKeys.単相, PowerWireTypeKeys.三相)

                    PowerSwitchSizeText = dr("PowerSwitchSizeText")

                    ELBSizeText = dr("ELBSizeText")

                    PowerSupplyWiringTypeID = dr("PowerSupplyWiringTypeID")

                    ' num runs 1 to 4 for the column prefixes In1 to In4 and writes to slot num -
                    ' 1.
                    For num = 1 To 4
                        PowerSupplyWiringItem(num - 1) = New IndoorUnitPowerWiringItem()

                        Dim colname As String = "In" + num.ToString
                        If TypeOf (dr(colname & "MinWidth")) IsNot DBNull Then
                            PowerSupplyWiringItem(num - 1).MinWidth = dr(colname & "MinWidth")
                        End If
                        For length = 1 To 6
                            If TypeOf (dr(colname & "Length" & length.ToString)) IsNot DBNull Then
                                PowerSupplyWiringItem(num - 1).Width(length - 1) = dr(colname & "Length" & length.ToString)
                            End If
                        Next

                        If TypeOf (dr(colname & "MinWidth_mm2")) IsNot DBNull Then
                            PowerSupplyWiringItem(num - 1).MinWidth_mm2 = dr(colname & "MinWidth_mm2")
                        End If
                        For length_mm2 = 1 To 6
                            If TypeOf (dr(colname & "Width" & length_mm2.ToString)) IsNot DBNull Then
                                PowerSupplyWiringItem(num - 1).Width_mm2(length_mm2 - 1) = dr(colname & "Width" & length_mm2.ToString)
                            End If
                        Next

                    Next

                    MaxElectricCurrent50Hz = dr("MaxElectricCurrent50Hz")
                    MaxElectricCurrent60Hz = dr("MaxElectricCurrent60Hz")

                    HideFlg = dr("HideFlg").ToString
                    ' -1 in the cell stands for no sensor and maps to 空白; any other number is
                    ' taken as an EcoNaviSensorKeys value.
                    If CInt(dr("EcoNaviKey")) <> -1 Then
                        EcoNaviSendor = dr("EcoNaviKey")
                    Else
                        EcoNaviSendor = EcoNaviSensorKeys.空白
                    End If

                    FrequencyKey = dr("FrequencyKey")


                Case Root.ApplicationModeKeys.海外版

                    CoolMax = dr("CoolMax")
                    HotMax = dr("HotMax")

                    ' Empty pieces from a blank cell or a trailing comma are skipped, but any
                    ' other non-numeric piece makes CInt throw, and a key given twice makes
                    ' Dictionary.Add throw.
                    Dim keys() As String = Split(dr.Item("UnSelectableOutdoorUnitDivisionKeys").ToString, ",")
                    For Each kstr In keys
                        If kstr.Length > 0 Then
                            Dim key As Integer = CInt(kstr)
                            ' Keys of 0 or below and keys unknown to
                            ' FixedDatas.OutdoorUnitDivisions are dropped without error.
                            If key > 0 AndAlso FixedDatas.OutdoorUnitDivisions.Contains(key) Then
                                _unSelectableOutdoorUnitDivisions.Add(key, FixedDatas.OutdoorUnitDivisions(key).Text)
                            End If
                        End If
                    Next

                    HighFreshFlg = dr("HighFreshFlg") 'High Fresh｡
                    MainTubeSizeUp = dr("MainTubeSizeUp")

                    Cool50Hz_SH = dr("ShcCool50Hz")
                    Cool60Hz_SH = dr("ShcCool60Hz")

                    ' Same parsing as the division list above: empty pieces are skipped, values of
                    ' 0 or below are dropped, and repeated values are kept.
                    Dim sn() As String = Split(dr.Item("RmPanelTypes").ToString, ",")
                    RmPanelTypes = New List(Of Integer)
                    For Each s In sn
                        If s.Length > 0 Then
                            Dim i As Integer = CInt(s)
                            If i > 0 Then
                                RmPanelTypes.Add(i)
                            End If
                        End If
                    Next

            End Select

            PowerInfoImageName = dr("PowerInfoImageName").ToString.ToLower
            ' These columns are read only in the 海外版 mode, so in the 国内 mode the fields keep their
            ' empty or zero defaults.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                VoltInformation = dr("VoltInformation")
                AmpereInformation = dr("AmpereInformation")
                ShcAirVolume = dr("ShcAirVolume")
                ShcAirVolumeRatio = dr("ShcAirVolumeRatio")
                ShcRelativeHumidity = dr("ShcRelativeHumidity")
            End If

            '閉店システム用機器
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                IndoorUnitReducerCode = dr("IndoorUnitReducerCode")
            End If

            ' Read in both modes, so every master sheet must carry this column.
            InstallationNotes = dr("InstallationNotes")
        End Sub

        Public ReadOnly Property ModelName As String
            Get
                Return _text
            End Get
        End Property


        Public ReadOnly Property UnSelectableOutdoorUnitDivisions As Dictionary(Of Integer, String)
            Get
                Return _unSelectableOutdoorUnitDivisions
            End Get
        End Property

        ''' <summary>
        ''' With no outdoor unit the 50Hz nominal value is returned. Otherwise a model counts as
        ''' having maximums when CoolMax or CoolMax2 (HotMax or HotMax2 for heating) is positive in
        ''' the 国内 mode, or only CoolMax (HotMax) in the 海外版 mode. It then returns the first maximum
        ''' for an IsSuperEspacio master division and the second for any other. Without maximums the
        ''' document's cycle picks the 50Hz or 60Hz value. Example: CoolMax 0, CoolMax2 5.6 and a
        ''' division that is not IsSuperEspacio gives 5.6.
        ''' </summary>
        Public Function GetCapacity(ByVal reidan As CoolHeatKeys, ByVal ou As OutdoorUnit) As Decimal
            If ou Is Nothing Then
                If reidan = CoolHeatKeys.冷房 Then
                    Return Cool50Hz
                Else
                    Return Hot50Hz
                End If
            Else
                If reidan = CoolHeatKeys.冷房 Then
                    Dim flag As Boolean = False
                    ' An application mode other than these two leaves flag False, so only the
                    ' cycle decides.
                    Select Case FixedDatas.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            flag = CoolMax > 0 Or CoolMax2 > 0
                        Case Root.ApplicationModeKeys.海外版
                            flag = CoolMax > 0
                    End Select

                    If flag Then
                        If ou.MasterDivision.IsSuperEspacio Then
                            Return CoolMax
                        Else
                            Return CoolMax2
                        End If

                    ElseIf ou.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50 Then
                        Return Cool50Hz
                    Else
                        Return Cool60Hz
                    End If
                Else
                    Dim flag As Boolean = False
                    Select Case FixedDatas.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            flag = HotMax > 0 Or HotMax2 > 0
                        Case Root.ApplicationModeKeys.海外版
                            flag = HotMax > 0
                    End Select

                    '2004.01.29 Twine W Triple時の 処理変更. 4x4排他
                    If flag Then
                        If ou.MasterDivision.IsSuperEspacio Then
                            Return HotMax
                        Else
                            Return HotMax2
                        End If
                    ElseIf ou.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50 Then
                        Return Hot50Hz
                    Else
                        Return Hot60Hz
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Follows the same choice as GetCapacity; when the model has maximum values it returns the
        ''' same CoolMax or HotMax figures, and only the 50Hz/60Hz paths use the _SH fields.
        ''' </summary>
        Public Function GetCapacity_SH(ByVal reidan As CoolHeatKeys, ByVal ou As OutdoorUnit) As Decimal
            If ou Is Nothing Then
                If reidan = CoolHeatKeys.冷房 Then
                    Return Cool50Hz_SH
                Else
                    Return Hot50Hz_SH
                End If
            Else
                If reidan = CoolHeatKeys.冷房 Then
                    Dim flag As Boolean = False
                    Select Case FixedDatas.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            flag = CoolMax > 0 Or CoolMax2 > 0
                        Case Root.ApplicationModeKeys.海外版
                            flag = CoolMax > 0
                    End Select
                    If flag Then
                        If ou.MasterDivision.IsSuperEspacio Then
                            Return CoolMax
                        Else
                            Return CoolMax2
                        End If
                    ElseIf ou.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50 Then
                        Return Cool50Hz_SH
                    Else
                        Return Cool60Hz_SH
                    End If
                Else
                    Dim flag As Boolean = False
                    Select Case FixedDatas.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            flag = HotMax > 0 Or HotMax2 > 0
                        Case Root.ApplicationModeKeys.海外版
                            flag = HotMax > 0
                    End Select

                    If flag Then
                        If ou.MasterDivision.IsSuperEspacio Then
                            Return HotMax
                        Else
                            Return HotMax2
                        End If
                    ElseIf ou.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50 Then
                        Return Hot50Hz_SH
                    Else
                        Return Hot60Hz_SH
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' The four GetAddBranchKey functions share one rule: with newBranchFlag set and a non-zero
        ''' new key, the new key is returned, otherwise the old one. Example: newBranchFlag True,
        ''' AddNewBranchKey11 0 and AddBranchKey11 7 gives 7. In the 海外版 mode the new keys stay 0,
        ''' so the old key always comes back.
        ''' </summary>
        Function GetAddBranchKey11(ByVal newBranchFlag As Boolean) As Integer
            If newBranchFlag AndAlso AddNewBranchKey11 <> 0 Then
                Return AddNewBranchKey11
            Else
                Return AddBranchKey11
            End If
        End Function

        Function GetAddBranchKey12(ByVal newBranchFlag As Boolean) As Integer
            If newBranchFlag AndAlso AddNewBranchKey12 <> 0 Then
                Return AddNewBranchKey12
            Else
                Return AddBranchKey12
            End If
        End Function

        Function GetAddBranchKey21(ByVal newBranchFlag As Boolean) As Integer
            If newBranchFlag AndAlso AddNewBranchKey21 <> 0 Then
                Return AddNewBranchKey21
            Else
                Return AddBranchKey21
            End If
        End Function

        Function GetAddBranchKey22(ByVal newBranchFlag As Boolean) As Integer
            If newBranchFlag AndAlso AddNewBranchKey22 <> 0 Then
                Return AddNewBranchKey22
            Else
                Return AddBranchKey22
            End If
        End Function

    End Class
#End Region

#Region "室内機区分"

    ''' <summary>
    ''' One indoor unit division keyed by an Integer: it records the outdoor unit divisions it may
    ''' pair with, the outdoor units hidden from it, and wiring, image and remote controller
    ''' settings read by ReadField.
    ''' </summary>
    <Serializable()> Public Class FixedIndoorUnitDivision
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedIndoorUnitDivisions, Integer, FixedIndoorUnitDivision)

        Public Type As EnergyTypes
        Public Order As Integer
        Public ShortDivisionName As String = ""
        Public AllowWirelessRemocon As Boolean = False          'ワイヤレスリモコンの使用を許可するか否かのフラグ
        Public DefaultRemoteControllerKey As RemoteControllerKeys = RemoteControllerKeys.標準リモコン
        Public CategoryKey As IndoorUnitCategoryKeys = IndoorUnitCategoryKeys.None          'Top or Floor
        Public TwinOutdoorUnit As Boolean = False
        Public SemisenFlg As Boolean = False                '準専業フラグ
        Public HighFreshFlg As Boolean = False              'High Fresh｡
        Public ActualCapacityCancelFlg As Boolean = False   '実容量解除フラグ改善対策

        Public PowerSupplyWiringTypeID As Integer = 0
        Public IsOldGHP As Boolean = False

        ''' <summary>
        ''' Nothing until ReadField runs; Usable reads it without a check, so ReadField must come
        ''' first.
        ''' </summary>
        Public _outdoorUnitDivisions As Dictionary(Of Integer, String) = Nothing
        ''' <summary>
        ''' Created with the object and never cleared, so a second ReadField call adds to it; it
        ''' stays empty in the 海外版 mode.
        ''' </summary>
        Public _hideOutdoorUnitKeys As New List(Of Integer)

        Public ImageKey As String = ""
        Public CadImageName As String = ""
        Public DefaultMainRemoconKey As Integer = 0             'ＴＯＭ自動配管機能に使用 2003.04.04

        '電気配線用コード
        Public WireTerminal1 As String = ""
        Public WireTerminal2 As String = ""
        Public WireTerminal3 As String = ""
        Public WireTerminal4 As String = ""
        '電源内訳図
        Public PowerInfoImageName As String = ""

        '海外向け----------------------------------
        Public AHUkitFlg As Boolean = False               'Ｓｈｐコーナー用ＡＨＵキット確認フラグ（鬼）
        '------------------------------------------

        Public NXSeriesFlag As Boolean = False

        Public RmPanelTypes As List(Of Integer) = Nothing

        Public Sub New(ByVal ownerCollection As FixedIndoorUnitDivisions, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub
        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            _text = dr.Item("DivisionName")
            Type = dr("Type")
            Order = dr("Order")

            ShortDivisionName = dr.Item("ShortDivisionName")

            CategoryKey = dr("CategoryKey")
            DefaultRemoteControllerKey = dr("DefaultRemoconKey")
            AllowWirelessRemocon = dr("AllowWirelessRemocon")

            TwinOutdoorUnit = dr("TwinOutdoorUnit")

            SemisenFlg = dr.Item("SemisenFlg")

            HighFreshFlg = dr.Item("HighFreshFlg")               'High Fresh｡

            ActualCapacityCancelFlg = dr.Item("ActualCapacityCancelFlg")  '実容量解除フラグ改善対策

            ImageKey = dr.Item("ImageName").ToString.ToLower
            CadImageName = dr.Item("CadImageName").ToString.ToLower

            ' A blank cell gives one empty piece. Empty pieces are skipped and every other piece is
            ' converted to Integer, so the column must hold only numbers separated by commas.
            Dim keys() As String = Split(dr.Item("OutdoorUnitDivisionKeys").ToString, ",")
            _outdoorUnitDivisions = New Dictionary(Of Integer, String)
            For Each kstr As String In keys
                If kstr.Length = 0 Then Continue For
                Dim key As Integer = CInt(kstr)
                ' Keys of 0 or below and keys unknown to FixedDatas.OutdoorUnitDivisions are
                ' dropped, so Usable can never match an outdoor division ID of 0.
                If key > 0 AndAlso FixedDatas.OutdoorUnitDivisions.Contains(key) Then
                    _outdoorUnitDivisions.Add(key, FixedDatas.OutdoorUnitDivisions(key).Text)
                End If
            Next

            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    IsOldGHP = dr.Item("IsOldGHP")
                    PowerSupplyWiringTypeID = dr.Item("PowerSupplyWiringTypeID")
                    Dim keystrs() As String = Split(dr.Item("HideOutdoorUnitKeys").ToString, ",")
                    For Each skey As String In keystrs
                        Dim ikey As Integer = 0
                        ' Unlike the division keys, these use TryParse, so a non-numeric piece is
                        ' skipped instead of throwing; keys missing from FixedDatas.OutdoorUnits
                        ' are dropped as well, and repeated keys are kept.
                        If Integer.TryParse(skey, ikey) AndAlso ikey > 0 AndAlso FixedDatas.OutdoorUnits.Contains(ikey) Then
                            _hideOutdoorUnitKeys.Add(ikey)
                        End If
                    Next
                    DefaultMainRemoconKey = dr.Item("DefaultMainRemoconKey")
                Case Root.ApplicationModeKeys.海外版

            End Select

            ' The first two codes come from the indoor terminal columns and the last two from the
            ' remote controller terminal columns.
            WireTerminal1 = dr.Item("WireTerminalIndoor1")
            WireTerminal2 = dr.Item("WireTerminalIndoor2")
            WireTerminal3 = dr.Item("WireTerminalRemoCon1")
            WireTerminal4 = dr.Item("WireTerminalRemoCon2")

            PowerInfoImageName = dr.Item("PowerInfoImageName").ToString.ToLower

            ' AHUkitFlg and NXSeriesFlag keep False in the 国内 mode.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                AHUkitFlg = dr.Item("AHUkitFlag")
                NXSeriesFlag = dr.Item("NXSeriesFlag")
            End If

            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' Empty pieces are skipped, values of 0 or below are dropped, and a non-numeric
                ' piece makes CInt throw; in the 国内 mode the list stays Nothing.
                Dim sn() As String = Split(dr.Item("RmPanelTypes").ToString, ",")
                RmPanelTypes = New List(Of Integer)
                For Each s In sn
                    If s.Length > 0 Then
                        Dim i As Integer = CInt(s)
                        If i > 0 Then
                            RmPanelTypes.Add(i)
                        End If
                    End If
                Next

            End If

        End Sub

        Public ReadOnly Property OutdoorUnitDivisions As Dictionary(Of Integer, String)
            Get
                Return _outdoorUnitDivisions
            End Get
        End Property

        Public ReadOnly Property HideOutdoorUnits As List(Of Integer)
            Get
                Return _hideOutdoorUnitKeys
            End Get
        End Property


        ''' <summary>
        ''' In the 国内 mode the tubing system's outdoor division must be positive and listed for this
        ''' division. The outdoor unit checked is the one set on the system, or the master of its
        ''' only unit; with several units and none set there is nothing to check and the result is
        ''' True. A found unit whose key is in the hidden list gives False. Example: division 3
        ''' listed, two units, none set, gives True. The 海外版 mode checks only the division, and any
        ''' other mode returns False.
        ''' </summary>
        Public Function Usable(ByVal ts As TubingSystem) As Boolean
            Dim ok As Boolean = False
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内

                    If ts.OutdoorUnitDivisionID > 0 AndAlso _outdoorUnitDivisions.ContainsKey(ts.OutdoorUnitDivisionID) Then
                        Dim ou As FixedOutdoorUnit = Nothing
                        If ts.SetOutdoorUnit IsNot Nothing Then
                            ou = ts.SetOutdoorUnit
                        ElseIf ts.OutdoorUnits.Count = 1 Then
                            ou = ts.OutdoorUnits.Typical.Master
                        End If
                        If ou IsNot Nothing Then
                            If _hideOutdoorUnitKeys.Contains(ou.Key) = False Then
                                ok = True
                            End If
                        Else
                            ok = True
                        End If
                    End If
                Case Root.ApplicationModeKeys.海外版
                    ok = _outdoorUnitDivisions.ContainsKey(ts.OutdoorUnitDivisionID)
            End Select

            Return ok
        End Function

    End Class
#End Region

End Namespace
