' Gathers unit conversions for temperature, power, heat and length in one module so output units
' can be changed in one place. Every function except ConvertKiloCalorie and GetTubingSizeText
' returns its input unchanged.
Option Explicit On
Option Strict On

Public Module Localize

    '=========================== 温度 ========================

    '温度は時に海外版で華氏表記にすることも？その場合はconvertを変更する

    '指定温度をそのまま返す
    Public Function GetTemperature(ByVal temp As Double) As Double
        Return temp
    End Function

    '摂氏温度から海外版用表記に変換
    Public Function ConvTemperatureF(ByVal temp As Double) As Double
        Return temp
    End Function

    '=========================== 消費電力 ========================

    'kWを指定単位に変換
    Public Function ConvertKiloWatt(ByVal value As Double) As Double
        '----------------------------------------------------
        '機能：kW値のローカライズ
        '戻値：kW値
        '引数：value
        '　　：特に処理はないがローカライズはここで一括管理する
        '--- 備考 --------------------------------------------
        '--- 履歴 --------------------------------------------
        '初版2009.08.21
        '----------------------------------------------------
        Return value
    End Function

    'kcalを指定単位に変換
    Public Function ConvertKiloCalorie(ByVal value As Double) As Double
        ' Multiplies by a fixed 860; for example, 2.5 becomes 2150.
        Return value * 860
    End Function

    '=========================== 距離 ========================

    'ｍをフィートに変換
    Public Function ConvertFeet(ByVal value As Double) As Double
        Return value
    End Function

    'メートル値を指定単位に変換
    Public Function GetMeter(ByVal value As Double) As Double
        Return value
    End Function

    'サイズテキスト
    Public Function GetTubingSizeText(ByVal size As Double) As String
        ' Formats to two decimal places, but the format string passes through
        ' PpgGlobalModule.ConvertFormat first, so the final pattern depends on that call.
        Return size.ToString(PpgGlobalModule.ConvertFormat("0.00"))
    End Function

    Public Class v
    End Class
End Module
