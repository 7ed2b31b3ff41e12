' Converts between dry-bulb temperature, wet-bulb temperature and relative humidity using a
' psychrometric model whose pressures share the scale of the 760 constant. GetWB and GetRH take
' Celsius values and shift them by _absoluteZero. They then drive private routines that pass
' results only through instance fields: the caller sets A, DB_PWS leaves the saturation pressure
' at A in PWSF, and DB_PWF builds on that to leave the vapour pressure implied by the wet-bulb
' depression in PWF. Each public call overwrites all of this state.
Namespace DocumentObjects

Friend Class CalcTemperature

    Const SHF = 1
    ''' <summary>
    ''' Added to every Celsius input and subtracted from the returned wet bulb, so all private
    ''' routines work on the shifted scale.
    ''' </summary>
    Private _absoluteZero As Double = 273.0#
    Private _db As Double = 0.0#
    Private _wb As Double = 0.0#
    Private _rh As Double = 0.0#
    Private A As Double = 0.0#
    Private PW As Double = 0.0#
    Private PWF As Double = 0.0#
    Private PWD As Double = 0.0#
    Private PWSF As Double = 0.0#
    Private x As Double = 0.0#
    Private B As Double = 0.0#
    Private C As Double = 0.0#
    Private D As Double = 0.0#
    Private E As Double = 0.0#
    Private F As Double = 0.0#
    Private PWS As Double = 0.0#
    Private XS As Double = 0.0#
    Private HA As Double = 0.0#
    Private HB As Double = 0.0#
    Private X9 As Double = 0.0#
    Private LoopSW1 As Integer = 0
    Private PWH As Double = 0.0#
    Private WBH As Double = 0.0#
    Private y As Double = 0.0#
    Private DPF As Double = 0.0#
    Private LoopSW2 As Integer = 0
    Private DELPW As Double = 0.0#
    Private DPH As Double = 0.0#
    Private DELT As Double = 0.0#

    '湿球温度を求める関数（　DB=乾球温度,RH=相対湿度　）
    Public Function GetWB(ByVal DB As Double, ByVal WB As Double, ByVal RH As Double) As Double

        _db = DB + _absoluteZero
        _wb = WB + _absoluteZero

        _rh = RH
        A = _db
        Call DB_PWF()
        PW = PWSF * (0.01 * _rh)
        PWD = PW '!. PW->PWDをセーブ
        If (760 - PW) = 0 Then
            x = 0
        Else
            x = 0.622 * PW / (760 - PW)   'x ... 絶対湿度
        End If

        ' DEW_Point only reads _wb, so the returned wet bulb is the value DB_WB left.
        Call DB_WB()
        Call DEW_Point()

        Return _wb - _absoluteZero

    End Function

    ''' <summary>
    ''' The first DB_PWF pass, with A at the wet bulb, yields PWF, the vapour pressure implied by
    ''' the wet-bulb depression. The second pass, with A at the dry bulb, yields the saturation
    ''' pressure PWSF. RH is their ratio in percent, so 10 over 20 gives 50. The method returns 0
    ''' when PWSF is 0 and Double.MaxValue when the ratio overflows.
    ''' </summary>
    Public Function GetRH(ByVal DB As Double, ByVal WB As Double) As Double

        _db = DB + _absoluteZero
        _wb = WB + _absoluteZero
        A = _wb
        Call DB_PWF()
        PW = PWF
        PWD = PW
        A = _db
        Call DB_PWF()
        If PWSF = 0 Then
            _rh = 0
        ElseIf PW / PWSF * 100.0# > Double.MaxValue Then
            _rh = Double.MaxValue
        Else
            _rh = PW / PWSF * 100.0#
        End If


        Return _rh

    End Function

    ''' <summary>
    ''' Sums the terms B to E, each built from A, raises 10 to that sum and scales by 760 into PWSF.
    ''' When A is 0, B, C and E are zeroed to avoid dividing by A, so only D remains.
    ''' </summary>
    Private Sub DB_PWS()


        'FUNCTION  0 乾球温度より飽和水蒸気圧を求める
        '乾球温度　Ａ.

        'B...  乾球温度　(autoとmanualの計算に必要な係数)
        'C...  乾球温度　（autoとmanualの計算に必要な係数）
        'D...  乾球温度　（autoとmanualの計算に必要な係数）
        'E...  乾球温度　（autoとmanualの計算に必要な係数）
        'F...  乾球温度　（autoとmanualの計算に必要な係数）
        'PWSF..乾球温度　における飽和水蒸気圧(Pws)
        If A = 0 Then
            B = 0
            C = 0
        Else
            B = -7.9 * (373.0# / A - 1.0#)
            C = 5.028 * (Math.Log(373.0# / A) / Math.Log(10.0#))
        End If

        D = -0.000000138 * (10.0# ^ (11.344 * (1.0# - A / 373.0#)) - 1.0#)

        If A = 0 Then
            E = 0
        Else
            E = 0.00813 * (10.0# ^ (-3.491 * (373.0# / A - 1.0#)) - 1.0#)
        End If
        F = B + C + D + E
        PWSF = 760.0# * (10.0# ^ (F))


    End Sub

    ''' <summary>
    ''' Requires A to be set and reads _db and _wb for the depression. It takes the saturation
    ''' humidity XS at A, subtracts the sensible term HA divided by the latent term HB, and converts
    ''' the resulting X9 back to a pressure. A wet bulb below 0 °C adds 79.7 plus half the Celsius
    ''' wet bulb to HB. Clamping X9 at 0 keeps PWF non-negative.
    ''' </summary>
    Private Sub DB_PWF()

        'FUNCTION  1 乾球温度，湿球温度より水蒸気圧を求める
        '壇球温度　Ａに飽和水蒸気圧PWSFを入れる  原文=対象温度における。
        DB_PWS()
        PWS = PWSF
        If (760.0# - PWS) = 0 Then
            XS = 0
        Else
            XS = 0.622 * PWS / (760.0# - PWS)
        End If
        '絶対湿度　XS=対象温度での。  飽和時。
        '顕熱項　HA=比エンタルピー差,自重量の顕熱 （　飽和水蒸気のものか。
        HA = (0.24 + 0.441 * XS) * (_db - _wb)
        '潜熱項　HB=蒸発熱　比エンタルピー
        HB = 597.3 + 0.441 * (_db - _wb)
        If (_wb - _absoluteZero) < 0 Then
            HB = HB + 79.7 + 0.5 * (_wb - _absoluteZero)
        End If

        If HB = 0 Then
            X9 = 0
        Else
            X9 = XS - HA / HB
        End If
        '絶対湿度　X9=飽和水蒸気を絶対湿度にしたもの。
        If X9 < 0.0# Then
            X9 = 0.0#
        End If
        If (0.622 + X9) = 0 Then
            PWF = 0
        Else
            PWF = 760.0# * X9 / (0.622 + X9)
        End If
        '求めた絶対湿度より水蒸気圧PWF(この場合は飽和水蒸気圧)に戻す。　飽和時の水蒸気圧。

    End Sub

    ''' <summary>
    ''' Steps _wb down from _db by 1 while the PWF at the current _wb exceeds the target PWD. It
    ''' then interpolates between the previous pressure PWH and the current one. For example, PWH
    ''' 12, PW 8 and PWD 10 give y = 0.5, which places _wb half a degree above the last step. An
    ''' exact match stops with no interpolation.
    ''' </summary>
    Private Sub DB_WB()


        'FUNCTION  2 乾球温度、相対湿度より、湿球温度を求める

        '絶対湿度を水蒸気圧に変換。
        If (0.622 + x) = 0 Then
            PWD = 0
        Else
            PWD = 760.0# * x / (0.622 + x)
        End If
        _wb = _db

        Do
            LoopSW1 = 0
            Call DB_PWF()
            PWH = PW
            PW = PWF
            If PW <> PWD Then
                If PW > PWD Then
                    _wb = _wb - 1
                    A = _wb
                    LoopSW1 = 1
                Else
                    WBH = _wb + 1.0#
                    If (PWH - PW) = 0 Then
                        y = 0.0#
                    Else
                        y = (PWD - PW) / (PWH - PW)
                    End If
                    _wb = WBH - 1.0# + y

                End If
            End If
        Loop While (LoopSW1 = 1)

    End Sub

    ''' <summary>
    ''' Steps DPF down from _db by 1, with A following, until PWSF at A drops below PWD minus DELPW,
    ''' then interpolates against the step above, as DB_WB does. If a step takes DPF + 100 below 0,
    ''' DPF is set to -100 and the loop ends. The result stays in DPF.
    ''' </summary>
    Private Sub DEW_Point()

        '   FUNCTION  3 乾球温度、相対湿度より、露点温度を求める

        A = _db
        DPF = _db
        If (0.622 + x) = 0 Then
            PWD = 0
        Else
            PWD = 760.0# * x / (0.622 + x)
        End If

        Do

            LoopSW2 = 0
            Call DB_PWF()
            PWS = PWSF
            If (PWD - PWS) = 0.0# Then
                DPF = PWD
            Else
                DELTA_PW()
                If ((PWD - DELPW) - PWS) <= 0 Then
                    DPF = DPF - 1.0#
                    If (DPF + 100) >= 0.0# Then
                        A = DPF
                        LoopSW2 = 1
                    Else
                        DPF = -100
                    End If
                Else
                    DPH = DPF + 1.0#
                    A = DPH
                    DB_PWS()
                    PWH = PWSF
                    DELTA_PW()
                    If (PWH - PWS) = 0 Then
                        y = 0
                    Else
                        y = (PWD - DELPW - PWS) / (PWH - PWS)

                    End If
                    DPF = DPH - 1.0# + y
                End If
            End If
        Loop While (LoopSW2 = 1)

    End Sub

    ''' <summary>
    ''' Derives x from the gap between _db and the current A and turns it into the pressure DELPW.
    ''' This overwrites the shared x that GetWB computed.
    ''' </summary>
    Private Sub DELTA_PW()

        DELT = _db - A
        If ((597.3 + 0.441 * DELT) = 0) Then
            x = 0
        Else
            x = 0.24 * DELT * 0 / (597.3 + 0.441 * DELT) / 1
        End If

        If (0.622 + x) = 0 Then
            DELPW = 0
        Else
            DELPW = 760.0# * x / (0.622 + x)
        End If

    End Sub

End Class

End Namespace
