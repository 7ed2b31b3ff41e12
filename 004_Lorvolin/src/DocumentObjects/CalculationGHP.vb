' Derives GHP capacity correction factors by interpolating in grids and coefficient tables read
' from the parent tubing system's master data, and looks up indoor unit heating capacities in a
' table indexed by cooling capacity. A caller stores inputs with SetParameter and then runs
' CalcMain, which computes the temperature/humidity, indoor/outdoor ratio and equivalent length
' factors in that order and keeps their rounded product. The properties expose these results until
' Reset zeroes them. Calc_1 and Calc_3 share one path: CalcHokan reloads the three axis grids into
' mX through GetInitialData, brackets each input with Search_Idx, fetches corner values with
' GetTable and blends them with ComplementY. The heating capacity table is built once in the
' constructor, so master data changed later is not seen by GetHotCapacity.
Namespace DocumentObjects
''' <summary>計算クラス</summary>
Public Class CalculationGHP

    ''' <summary>文字列フォーマット</summary>
    Private Const mcFormat As String = "0.00"

    ''' <summary>DB 接続</summary>
    Private _cn As OleDb.OleDbConnection = Nothing
    Private _cn_open_myself As Boolean = False
    ''' <summary>ホット能力値テーブル</summary>
    Private Structure HotCapaTable
        Dim Key As Integer
        ''' <summary>
        ''' Cooling capacity of the row; it is also the row's key in _hotCapaTables.
        ''' </summary>
        Dim Cool As Double
        ''' <summary>
        ''' Heating capacities for the standard, calculated and catalogue types, chosen by
        ''' GetHotCapacity.
        ''' </summary>
        Dim HotBasic As Double
        Dim HotCalc As Double
        Dim HotCatalog As Double
    End Structure
    ''' <summary>
    ''' Filled by ReadHotCapaTable; because it is keyed by Double, a lookup finds a row only on an
    ''' exact match with Cool.
    ''' </summary>
    Private _hotCapaTables As SortedDictionary(Of Double, HotCapaTable) = Nothing

    ''' <summary>計算を行うパラメータ</summary>
    Private mParam As GHP_CalcParameterType

    ''' <summary>補間する項目(3項目)</summary>
    Private mX(2) As Xdatastruct

    ''' <summary>温度補正係数</summary>
    Private mOndoHoseiKeisuu As Double

    ''' <summary>室内外能力補正係数</summary>
    Private mShitunaigaiHoseiKeisuu As Double

    ''' <summary>相当長補正係数</summary>
    Private mSoutoutyouHoseiKeisuu As Double

    ''' <summary>補正係数(全[3]体)</summary>
    Private mHoseiKeisuu As Double

    ''' <summary>親システム</summary>
    Private _ts As TubingSystem = Nothing

    ''' <summary>コンストラクタ</summary>
    Public Sub New(ByVal ts As TubingSystem, Optional ByVal cn As OleDb.OleDbConnection = Nothing)
        ' Each axis gets a fixed 22-slot grid that GetInitialData fills from index 0, counting
        ' entries in dnum, so an axis can hold at most 22 grid points; a 23rd matching record
        ' would fail the write.
        For ii As Integer = 0 To mX.Length - 1
            mX(ii).dval = New Double(21) {}
        Next

        ' The parent system is the only route to master data and application mode, so it must be
        ' set before ReadHotCapaTable runs.
        Me._ts = ts

        ReadHotCapaTable()

    End Sub

    Private Sub ReadHotCapaTable()
        ' Rebuilds the lookup from every row of the master table, keyed by the Cool column; two
        ' rows with the same Cool value make SortedDictionary.Add throw, so Cool must be unique.
        _hotCapaTables = New SortedDictionary(Of Double, HotCapaTable)

        Dim t As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Table = _ts.Document.Root.MasterData.Tables("GHP_Hot_Capa_Table")
        For Each r As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Record In t.RecordSet
            Dim x As HotCapaTable

            x.Cool = CDbl(r.Item("Cool"))
            x.HotBasic = CDbl(r.Item("HotBasic"))
            x.HotCalc = CDbl(r.Item("HotCalc"))
            x.HotCatalog = CDbl(r.Item("HotCatalog"))

            _hotCapaTables.Add(x.Cool, x)
        Next
    End Sub

    ''' <summary>
    ''' Returns a heating capacity for the indoor unit by using its rated cooling capacity as the
    ''' table key, taken from GetCapacity for 潜熱 or GetCapacity_SH for 顕熱; a key that is not in the
    ''' table gives 0.
    ''' </summary>
    Public Function GetHotCapacity(ByVal iu As IndoorUnit, ByVal CapacityType As IndoorUnitHotCapacityTypeEnum, Optional ByVal ratedCapacityType As RatedCapacityTypes = RatedCapacityTypes.潜熱) As Double
        Dim c As Double = 0
        Dim cCoolHeatKey As Double = 0

        Select Case ratedCapacityType
            Case RatedCapacityTypes.潜熱
                cCoolHeatKey = CDbl(iu.GetCapacity(CoolHeatKeys.冷房))
            Case RatedCapacityTypes.顕熱
                cCoolHeatKey = CDbl(iu.GetCapacity_SH(CoolHeatKeys.冷房))
        End Select

        ' Exact Double equality: a cooling capacity of 5.6 finds only a row whose Cool is 5.6, and
        ' nearby values are neither rounded nor interpolated.
        If _hotCapaTables.ContainsKey(cCoolHeatKey) Then
            With _hotCapaTables(cCoolHeatKey)
                Select Case CapacityType
                    Case IndoorUnitHotCapacityTypeEnum.gciuhct標準
                        Select Case _ts.Document.Root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                ' In domestic mode a master flagged UseHotCapa bypasses the table
                                ' and returns the unit's own heating capacity with the same rating
                                ' type as the key, but only once the cooling capacity has been
                                ' found in the table.
                                If iu.Master.UseHotCapa Then
                                    Select Case ratedCapacityType
                                        Case RatedCapacityTypes.潜熱
                                            c = CDbl(iu.GetCapacity(CoolHeatKeys.暖房))
                                            Return c
                                        Case RatedCapacityTypes.顕熱
                                            c = CDbl(iu.GetCapacity_SH(CoolHeatKeys.暖房))
                                            Return c
                                    End Select

                                Else
                                    c = .HotBasic
                                End If
                            ' Overseas mode ignores UseHotCapa and uses HotBasic for the standard
                            ' type.
                            Case Root.ApplicationModeKeys.海外版
                                c = .HotBasic
                        End Select

                    Case IndoorUnitHotCapacityTypeEnum.gciuhct計算
                        c = .HotCalc

                    Case IndoorUnitHotCapacityTypeEnum.gciuhctカタログ
                        c = .HotCatalog
                End Select
            End With
        End If

        GetHotCapacity = c

    End Function

    ''' <summary>補正係数を算出する</summary>
    Friend Function CalcMain() As Boolean

        ' All three factors read mParam, so SetParameter must come first. Each factor is already
        ' rounded to two places and the product is rounded again; Calc_2 is a percentage, so 0.95
        ' × 80 × 0.98 gives 74.48.
        mOndoHoseiKeisuu = Calc_1()
        mShitunaigaiHoseiKeisuu = Calc_2()
        mSoutoutyouHoseiKeisuu = Calc_3()

        mHoseiKeisuu = Math.Round(mOndoHoseiKeisuu * mShitunaigaiHoseiKeisuu * mSoutoutyouHoseiKeisuu, 2, MidpointRounding.AwayFromZero)

    End Function

    '学習版温湿度補正係数計算関数
    ''' <summary>
    ''' 学習版温湿度補正係数計算関数
    ''' </summary>
    ''' <param name="Youryouhi100PercentFlg">容量比が100%の計算も行う場合</param>
    Public Function Calc_1(Optional ByVal Youryouhi100PercentFlg As Boolean = False) As Double
        ' Builds the three inputs (capacity ratio in percent, IN_TEMP, OUT_TEMP) for the
        ' temperature/humidity table. The ratio is IN_CAP / OUT_CAP × 100, e.g. 28 / 20 gives 140.
        ' A zero OUT_CAP, which tests as False, gives 0, and the flag forces 100 whatever the
        ' capacities.
        Dim youryouhi As Double
        Dim xinp(2) As Double

        If Youryouhi100PercentFlg Then
            youryouhi = 100
        Else
            If mParam.OUT_CAP Then
                youryouhi = mParam.IN_CAP / mParam.OUT_CAP * 100
            Else
                youryouhi = 0
            End If
        End If
        ' Domestic cooling with coefficient pattern 1, 3 or 4 caps the ratio at 130, so the 140
        ' above is looked up as 130; every other case relies only on the grid clamp in Search_Idx.
        If _ts.Document.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            If (mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房) _
            And (mParam.GHPIndoorCoefPattern = 1 OrElse mParam.GHPIndoorCoefPattern = 3 OrElse mParam.GHPIndoorCoefPattern = 4) _
            AndAlso (youryouhi >= 130) Then
                youryouhi = 130
            End If
        End If

        xinp(0) = youryouhi
        xinp(1) = mParam.IN_TEMP
        xinp(2) = mParam.OUT_TEMP
        ' Rounded to two places, away from zero, before it is stored or multiplied.
        Calc_1 = Math.Round(CalcHokan(CalcTargetEnum.gcct温湿度条件補正値, xinp), 2, MidpointRounding.AwayFromZero)

    End Function

    '学習版室内外能力比補正係数計算関数
    ''' <summary>
    ''' 室内外能力比補正係数計算関数
    ''' </summary>
    Public Function Calc_2() As Double
        ' Returns the outdoor-to-indoor capacity ratio as a percentage rather than a fraction,
        ' e.g. OUT_CAP 20 and IN_CAP 25 give 80. A zero IN_CAP gives 0 instead of dividing, and no
        ' table is read.
        If mParam.IN_CAP Then
            Calc_2 = Math.Round(mParam.OUT_CAP / mParam.IN_CAP * 100, 2, MidpointRounding.AwayFromZero)
        Else
            Calc_2 = 0
        End If
    End Function

    '学習版相当長補正係数計算関数
    ''' <summary>
    ''' 相当長補正係数計算関数
    ''' </summary>
    Public Function Calc_3() As Double
        Dim xinp(2) As Double

        ' The first axis here has only the fixed points 0 and 1, so input 0 brackets as (0, 1)
        ' with weight 0 and the result equals the layer matched to Dummy 1.
        xinp(0) = 0
        ' PIPE_LEN_L goes on x1 (the GHP_Length grid) and PIPE_LEN_H on x2 (the GHP_Up_Down grid,
        ' matched to ElevDifference in GetTable).
        xinp(1) = mParam.PIPE_LEN_L
        xinp(2) = mParam.PIPE_LEN_H
        Calc_3 = Math.Round(CalcHokan(CalcTargetEnum.gcct相当長補正値, xinp), 2, MidpointRounding.AwayFromZero)

    End Function

    '１次元補間（比例計算）関数
    Private Function ComplementY(ByVal SrcX As Double, ByVal SrcX0 As Double, ByVal SrcX1 As Double, ByVal Y0 As Double, ByVal y1 As Double) As Double
        Dim Retval As Double

        ' Straight-line interpolation: the fraction of the way from SrcX0 to SrcX1 scales the step
        ' from Y0 to y1, e.g. SrcX 25 between 20 and 30 with Y0 1.0 and y1 1.2 gives 0.5 × 0.2 +
        ' 1.0 = 1.1. Equal SrcX0 and SrcX1 divide by zero, so grid points must be distinct. No
        ' clamping happens here; Search_Idx does that first.
        Retval = ((((SrcX - SrcX0) / (SrcX1 - SrcX0)) * (y1 - Y0)) + Y0)
        ComplementY = Retval
    End Function

    '３次元補間計算関数 
    Private Function CalcHokan(ByVal CalcTarget As CalcTargetEnum, ByVal xinp() As Double) As Double
        ' Trilinear interpolation over the grid chosen by CalcTarget: blend along x1, then x2, for
        ' the lower x0 layer, repeat for the upper layer, and finally blend along x0. Grids are
        ' reloaded on every call, so the mode and pattern in mParam at call time pick the rows.
        Dim ix, iy, ii As Integer
        Dim yout() As Double = New Double(4) {}
        Dim Ret1, Ret2, Ret2_w, Ret2_x As Double
        Dim Y_Idx(2, 2) As Integer

        '初期データ取得
        GetInitialData(CalcTarget)

        '１．補間の全パターンを得る為に 各軸の補間するデータ用添字を求める
        For ix = 0 To 2
            ' Search_Idx takes xinp(ix) ByRef and clamps it in place, so the later ComplementY
            ' calls see the clamped value and an input outside the grid yields the edge value
            ' instead of an extrapolation. Each axis needs at least two points; with one, the
            ' lower index would be -1.
            Search_Idx(xinp(ix), mX(ix).dval, mX(ix).dnum - 1, Y_Idx(ix, 0), Y_Idx(ix, 1))
        Next

        '２．１で得られた条件から３次元内の８点の一次元配列を求める
        ii = 0
        For ix = 0 To 1
            For iy = 0 To 1
                ' With ix outer and iy inner, yout(0..3) are the corners (x1 low, x2 low), (x1
                ' high, x2 low), (x1 low, x2 high) and (x1 high, x2 high) at the lower x0 index.
                yout(ii) = GetTable(CalcTarget, Y_Idx(0, 0), Y_Idx(1, iy), Y_Idx(2, ix))
                ii = ii + 1
            Next
        Next

        '３．yout(0～3)に対する比例計算を行う
        'yout(0～3)は   x0軸=0         x1軸=0,1     x2軸=0,1
        'yout(4～7)は   x0軸=1         x1軸=0,1     x2軸=0,1　の配列
        'x1軸 対する比例計算：Ret1  x0軸=0    x2軸=0,1
        'x1軸 対する比例計算：Ret2  x0軸=1    x2軸=0,1

        Ret1 = ComplementY(xinp(1), mX(1).dval(Y_Idx(1, 0)), mX(1).dval(Y_Idx(1, 1)), yout(0), yout(1))
        ' Ret1 and Ret2 are the x1 blends at the low and high x2 points; blending them along x2
        ' gives Ret2_w for the lower x0 layer.
        Ret2 = ComplementY(xinp(1), mX(1).dval(Y_Idx(1, 0)), mX(1).dval(Y_Idx(1, 1)), yout(2), yout(3))

        '4.比例計算を行う
        'x2軸 対する比例計算：Ret2_w   x0軸=0     x1軸=0,1
        'x2軸 対する比例計算：Ret2_x   x0軸=1     x1軸=0,1

        Ret2_w = ComplementY(xinp(2), mX(2).dval(Y_Idx(2, 0)), mX(2).dval(Y_Idx(2, 1)), Ret1, Ret2)

        '２．１で得られた条件から３次元内の８点の一次元配列を求める
        ii = 0
        For ix = 0 To 1
            For iy = 0 To 1
                ' The same four corners again at the upper x0 index Y_Idx(0, 1); yout is
                ' overwritten, so the lower layer survives only in Ret2_w.
                yout(ii) = GetTable(CalcTarget, Y_Idx(0, 1), Y_Idx(1, iy), Y_Idx(2, ix))
                ii = ii + 1
            Next
        Next

        '３．yout(0～3)に対する比例計算を行う
        'yout(0～3)は   x0軸=0         x1軸=0,1     x2軸=0,1
        'yout(4～7)は   x0軸=1         x1軸=0,1     x2軸=0,1　の配列
        'x1軸 対する比例計算：Ret1  x0軸=0    x2軸=0,1
        'x1軸 対する比例計算：Ret2  x0軸=1    x2軸=0,1

        Ret1 = ComplementY(xinp(1), mX(1).dval(Y_Idx(1, 0)), mX(1).dval(Y_Idx(1, 1)), yout(0), yout(1))
        Ret2 = ComplementY(xinp(1), mX(1).dval(Y_Idx(1, 0)), mX(1).dval(Y_Idx(1, 1)), yout(2), yout(3))

        '4.比例計算を行う
        'x2軸 対する比例計算：Ret2_w   x0軸=0     x1軸=0,1
        'x2軸 対する比例計算：Ret2_x   x0軸=1     x1軸=0,1

        Ret2_x = ComplementY(xinp(2), mX(2).dval(Y_Idx(2, 0)), mX(2).dval(Y_Idx(2, 1)), Ret1, Ret2)

        '5.比例計算を行う
        '答　:  Ret2_w(x軸) = 0   Ret2_x(x軸) =1   x0軸計算
        CalcHokan = ComplementY(xinp(0), mX(0).dval(Y_Idx(0, 0)), mX(0).dval(Y_Idx(0, 1)), Ret2_w, Ret2_x)

        ' Example: with an x0 bracket of 100 to 130 and input 115, the result is the midpoint of
        ' Ret2_w and Ret2_x.
        Return CalcHokan
    End Function

    '温度補正値データ読み込み関数
    Private Sub GetInitialData(ByVal CalcTarget As CalcTargetEnum)
        ' Fills mX(0..2) with grid values sorted by the Order column, and sets dnum to the number
        ' of rows kept; slots past dnum may hold values from earlier calls, but they are never
        ' read. For the indoor/outdoor ratio target nothing is loaded and the grids keep their
        ' previous contents.
        Select Case CalcTarget
            Case CalcTargetEnum.gcct温湿度条件補正値
                Dim idx As Integer = 0
                mX(0).dnum = 0
                ' The capacity ratio axis takes every record of GHP_Capa_Ratio, with no pattern or
                ' mode filter.
                For Each wk In From rec In _ts.Document.Root.MasterData.Tables("GHP_Capa_Ratio").RecordSet Order By rec.Item("Order") Select rec
                    mX(0).dnum += 1
                    mX(0).dval(idx) = wk.Item("Value")
                    idx += 1
                Next
                idx = 0
                mX(1).dnum = 0
                For Each wk In From rec In _ts.Document.Root.MasterData.Tables("GHP_Indoor_Coef").RecordSet Order By rec.Item("Order") Select rec
                    Select Case _ts.Document.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            ' In domestic mode, GHPIndoorCoefPattern maps to PatternKey 1 → 2, 2 →
                            ' 1, 3 → 3 and 4 → 4, and rows must also match the operate mode, 1 for
                            ' cooling and 2 otherwise; any other pattern value keeps every row.
                            Select Case mParam.GHPIndoorCoefPattern
                                Case 1 '２．標準空調機　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 2 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                                Case 2 '１．寒冷地・ロングライフ・低外温空調機　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 1 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                                Case 3 '３．冷房専用冷水　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 3 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                                Case 4 '４．マルチエコKD　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 4 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                            End Select
                        Case Root.ApplicationModeKeys.海外版
                            ' Overseas mode filters on operate mode only and ignores PatternKey.
                            Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                            If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                    End Select
                    mX(1).dnum += 1
                    mX(1).dval(idx) = wk.Item("Value")
                    idx += 1
                Next
                idx = 0
                mX(2).dnum = 0
                ' The outdoor temperature axis applies the same pattern and mode filters as the
                ' indoor axis, here to GHP_Outside_Temp.
                For Each wk In From rec In _ts.Document.Root.MasterData.Tables("GHP_Outside_Temp").RecordSet Order By rec.Item("Order") Select rec
                    Select Case _ts.Document.Root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            Select Case mParam.GHPIndoorCoefPattern
                                Case 1 '２．標準空調機　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 2 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                                Case 2 '１．寒冷地・ロングライフ・低外温空調機　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 1 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                                Case 3 '３．冷房専用冷水　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 3 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                                Case 4 '４．マルチエコKD　パターン
                                    Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                                    If CInt(wk.Item("PatternKey")) <> 4 Then Continue For
                                    If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                            End Select
                        Case Root.ApplicationModeKeys.海外版
                            Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)
                            If CInt(wk.Item("OperateMode")) <> OperateMode Then Continue For
                    End Select

                    mX(2).dnum += 1
                    mX(2).dval(idx) = wk.Item("Value")
                    idx += 1
                Next
            Case CalcTargetEnum.gcct相当長補正値
                ' The length table has no measured first axis; the fixed two-point grid 0, 1 lets
                ' the three-axis routine be reused and matches Dummy 1 and 2 in GetTable.
                mX(0).dnum = 2
                mX(0).dval(0) = 0
                mX(0).dval(1) = 1
                Dim idx As Integer = 0
                mX(1).dnum = 0
                For Each wk In From rec In _ts.Document.Root.MasterData.Tables("GHP_Length").RecordSet Order By rec.Item("Order") Select rec
                    ' Length and height grids are filtered by PipeCalcPatternID alone; operate
                    ' mode plays no part here, unlike in GetTable.
                    If CInt(wk.Item("PatternKey")) = mParam.PipeCalcPatternID Then
                        mX(1).dnum += 1
                        mX(1).dval(idx) = wk.Item("Value")
                        idx += 1
                    End If
                Next
                idx = 0
                mX(2).dnum = 0
                For Each wk In From rec In _ts.Document.Root.MasterData.Tables("GHP_Up_Down").RecordSet Order By rec.Item("Order") Select rec
                    If CInt(wk.Item("PatternKey")) = mParam.PipeCalcPatternID Then
                        mX(2).dnum += 1
                        mX(2).dval(idx) = wk.Item("Value")
                        idx += 1
                    End If
                Next
            Case CalcTargetEnum.gcct室内外能力比補正値
                Exit Select
            Case Else
                Exit Select
        End Select

    End Sub

    '温度補正値データ取り出し関数
    Private Function GetTable(ByVal CalcTarget As CalcTargetEnum, ByVal x0num As Integer, ByVal x1num As Integer, ByVal x2num As Integer) As Double
        ' Returns one corner value for 0-based grid indices. The record is matched on 1-based
        ' positions (index + 1) in its key columns, and the x1 index picks the value column by
        ' name. The first matching record wins; no match, or a target without a table, gives 0,
        ' which is then interpolated like any other value.
        Dim retval As Double = 0

        Select Case CalcTarget
            Case CalcTargetEnum.gcct温湿度条件補正値
                With _ts.Document.Root.MasterData.Tables("GHP_Temp_Coef")
                    For Each wk In .RecordSet
                        Dim OperateMode1 As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)

                        ' UnitSize holds ten times OUT_CAP_TRUE, e.g. 2.5 matches 25. PatternKey
                        ' is compared with CalcPatternKey, not with the indoor coefficient pattern
                        ' that chose the grids.
                        If CInt(wk.Item("PatternKey")) = CInt(mParam.CalcPatternKey) _
                        AndAlso CInt(wk.Item("UnitSize")) = (mParam.OUT_CAP_TRUE * 10) _
                        AndAlso CInt(wk.Item("OperateMode")) = OperateMode1 _
                        AndAlso CInt(wk.Item("CapacityRatio")) = (x0num + 1) _
                        AndAlso CInt(wk.Item("OutdoorTemp")) = (x2num + 1) Then
                            Select Case _ts.Document.Root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房 Then
                                        ' For domestic cooling with pattern 1, 3 or 4, the first
                                        ' three indoor grid points read MediumValue1..3 and later
                                        ' points continue at Value1, e.g. x1num 4 reads Value2.
                                        ' Pattern 2 reads ValueN directly, and any other pattern
                                        ' leaves 0 while still ending the scan.
                                        Select Case mParam.GHPIndoorCoefPattern
                                            Case 1
                                                If x1num < 3 Then
                                                    retval = wk.Item("MediumValue" & (x1num + 1).ToString)
                                                Else
                                                    retval = wk.Item("Value" & (x1num + 1 - 3).ToString)
                                                End If
                                            Case 2
                                                retval = wk.Item("Value" & (x1num + 1).ToString)
                                            Case 3
                                                If x1num < 3 Then
                                                    retval = wk.Item("MediumValue" & (x1num + 1).ToString)
                                                Else
                                                    retval = wk.Item("Value" & (x1num + 1 - 3).ToString)
                                                End If
                                            Case 4
                                                If x1num < 3 Then
                                                    retval = wk.Item("MediumValue" & (x1num + 1).ToString)
                                                Else
                                                    retval = wk.Item("Value" & (x1num + 1 - 3).ToString)
                                                End If
                                        End Select
                                    Else
                                        ' Domestic heating and overseas mode read Value(x1num + 1)
                                        ' directly, e.g. x1num 0 reads Value1.
                                        retval = wk.Item("Value" & (x1num + 1).ToString)
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    retval = wk.Item("Value" & (x1num + 1).ToString)
                            End Select
                            Exit For
                        End If
                    Next
                End With
            Case CalcTargetEnum.gcct相当長補正値
                With _ts.Document.Root.MasterData.Tables("GHP_Length_Coef")
                    For Each wk In .RecordSet
                        Dim OperateMode As Integer = If(mParam.UNTEN_MODE = CalcUntenModeEnum.gcum冷房, 1, 2)

                        ' Matches PatternKey, operate mode, Dummy (x0 position 1 or 2) and
                        ' ElevDifference (x2 position); the x1 position picks the ValueN column.
                        If CInt(wk.Item("PatternKey")) = mParam.PipeCalcPatternID _
                        AndAlso CInt(wk.Item("OperateMode")) = OperateMode _
                        AndAlso CInt(wk.Item("Dummy")) = (x0num + 1) _
                        AndAlso CInt(wk.Item("ElevDifference")) = (x2num + 1) Then
                            retval = wk.Item("Value" & (x1num + 1).ToString)
                            Exit For
                        End If
                    Next
                End With
            Case CalcTargetEnum.gcct室内外能力比補正値
                Exit Select
            Case Else
                Exit Select
        End Select

        GetTable = retval
    End Function

#Region " プロパティ "

    ''' <summary>補正係数</summary>
    Public ReadOnly Property HoseiKeisuu() As Double
        Get
            ' Zero until CalcMain has run, and again after Reset.
            HoseiKeisuu = Me.mHoseiKeisuu
        End Get
    End Property

    ''' <summary>温度補正係数</summary>
    Public ReadOnly Property OndoHoseiKeisuu() As Double
        Get
            ' Updated only through CalcMain; calling Calc_1 directly does not change it.
            OndoHoseiKeisuu = Me.mOndoHoseiKeisuu
        End Get
    End Property

    ''' <summary>設定されているパラメータを返す</summary>
    Public Function GetParam() As GHP_CalcParameterType
        Return Me.mParam
    End Function

    '計算関連の算出結果値をリセットする
    Public Sub Reset()
        ' Clears only the results; mParam and the loaded grids are kept, so CalcMain can run again
        ' with the same parameters.
        mOndoHoseiKeisuu = 0
        mShitunaigaiHoseiKeisuu = 0
        mSoutoutyouHoseiKeisuu = 0
        mHoseiKeisuu = 0
    End Sub

    '温度補正値データ添字取得関数
    Private Sub Search_Idx(ByRef SrcData As Double, ByRef Xarg() As Double, ByVal Xargnum As Integer, ByRef idx0 As Integer, ByRef idx1 As Integer)
        Dim ix As Integer

        ' Clamps SrcData into the grid range, writing back to the caller, then returns the first
        ' bracket whose upper point is strictly above it. With grid 20, 25, 30: 22 gives (0, 1);
        ' 25 gives (1, 2) at its lower point; 35 becomes 30 and falls through to (1, 2); 10
        ' becomes 20 and gives (0, 1). Xargnum is the last index, dnum - 1, and the grid must
        ' ascend.
        If SrcData < Xarg(0) Then
            SrcData = Xarg(0)
        ElseIf SrcData > Xarg(Xargnum) Then
            SrcData = Xarg(Xargnum)
        End If

        For ix = 1 To Xargnum
            If SrcData < Xarg(ix) Then
                idx0 = ix - 1
                idx1 = ix
                Exit Sub
            End If
        Next ix
        ' Reached when the value equals the last grid point, so the last interval is used at its
        ' upper end.
        idx0 = Xargnum - 1
        idx1 = Xargnum

    End Sub

    ''' <summary>計算パラメータをセットする</summary>
    Public Sub SetParameter(ByVal param As GHP_CalcParameterType)

        ' Must be called before CalcMain, any Calc_ function or GetParam, since all of them read
        ' mParam; the values are not checked here.
        Me.mParam = param

    End Sub

    ''' <summary>室内外能力比補正係数</summary>
    Public ReadOnly Property ShitunaigaiHoseiKeisuu() As Double
        Get
            ' A percentage such as 80, set only by CalcMain from Calc_2.
            ShitunaigaiHoseiKeisuu = Me.mShitunaigaiHoseiKeisuu
        End Get
    End Property

    ''' <summary>相当長補正係数</summary>
    Public ReadOnly Property SoutoutyouHoseiKeisuu() As Double
        Get
            ' Set only by CalcMain from Calc_3.
            SoutoutyouHoseiKeisuu = Me.mSoutoutyouHoseiKeisuu
        End Get
    End Property

#End Region '  プロパティ 

End Class
End Namespace
