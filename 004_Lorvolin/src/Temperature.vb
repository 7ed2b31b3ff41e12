' Holds dry-bulb, wet-bulb and relative-humidity values, each as a summer/winter pair, and moves
' them to and from XML. Both constructors create fresh pairs. Import and LoadXml then write into
' those existing pairs field by field instead of replacing them. LoadXml and AppendXml use the
' same six element names, dbSummer through rhWinter, so each saved value reads back into the same
' slot.
Option Strict On
Option Explicit On

Imports System.Xml
Imports Lorvolin.Utilitys

<Serializable()> Public Class Temperature
    '温度
    Private _db As PpgGlobalModule.TemperaturePair = Nothing '乾球
    Private _wb As PpgGlobalModule.TemperaturePair = Nothing '湿球
    Private _rh As PpgGlobalModule.TemperaturePair = Nothing '相対湿度

    '----------------------------------------------------
    '機能：コンストラクタ
    '戻値：
    '引数：なし
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '初版 2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Public Sub New()
        ' All six values start at zero, for callers that fill them later through Import, LoadXml
        ' or the properties.
        _db = New PpgGlobalModule.TemperaturePair(0.0, 0.0)
        _wb = New PpgGlobalModule.TemperaturePair(0.0, 0.0)
        _rh = New PpgGlobalModule.TemperaturePair(0.0, 0.0)
    End Sub

    '----------------------------------------------------
    '機能：コンストラクタ
    '戻値：
    '引数：dbS - 乾球温度(冷房時)
    '　　：dbW - 乾球温度(暖房時)
    '　　：wbS - 湿球温度(冷房時)
    '　　：wbW - 湿球温度(暖房時)
    '　　：rhS - 相対湿度(冷房時)
    '　　：rhW - 相対湿度(暖房時)
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '初版 2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Public Sub New(ByVal dbS As Double, ByVal dbW As Double, _
                    ByVal wbS As Double, ByVal wbW As Double, _
                    ByVal rhS As Double, ByVal rhW As Double)
        ' Arguments pair up per quantity, summer before winter: New(27, 20, 19, 14, 50, 40) gives
        ' DB 27/20, WB 19/14 and RH 50/40.
        _db = New PpgGlobalModule.TemperaturePair(dbS, dbW)
        _wb = New PpgGlobalModule.TemperaturePair(wbS, wbW)
        _rh = New PpgGlobalModule.TemperaturePair(rhS, rhW)
    End Sub

    '----------------------------------------------------
    '機能：乾球温度
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '初版 2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Public Property DB() As PpgGlobalModule.TemperaturePair
        Get
            Return _db
        End Get
        Set(ByVal Value As PpgGlobalModule.TemperaturePair)
            ' The setter stores the given pair as is, and later calls to Import and LoadXml write
            ' into whatever pair is held here.
            _db = Value
        End Set
    End Property

    '----------------------------------------------------
    '機能：湿球温度
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '初版 2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Public Property WB() As PpgGlobalModule.TemperaturePair
        Get
            Return _wb
        End Get
        Set(ByVal Value As PpgGlobalModule.TemperaturePair)
            _wb = Value
        End Set
    End Property

    '----------------------------------------------------
    '機能：相対湿度
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '初版 2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Public Property RH() As PpgGlobalModule.TemperaturePair
        Get
            Return _rh
        End Get
        Set(ByVal Value As PpgGlobalModule.TemperaturePair)
            _rh = Value
        End Set
    End Property

    '----------------------------------------------------
    '機能：設定(インポート)
    '戻値：
    '引数：item - 設定元(温度)
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '初版 2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Friend Sub Import(ByVal item As Lorvolin.Temperature)
        ' Reads the source through its properties and copies all six numbers into the pairs this
        ' object already holds. The pair fields themselves are not replaced.
        _db.Summer = item.DB.Summer
        _db.Winter = item.DB.Winter
        _wb.Summer = item.WB.Summer
        _wb.Winter = item.WB.Winter
        _rh.Summer = item.RH.Summer
        _rh.Winter = item.RH.Winter
    End Sub

    '----------------------------------------------------
    '機能：自動計算
    '戻値：
    '引数：なし
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '初版 2007.02.07 自動計算に違いがあった不具合修正　管理№Ｅ－０００２１
    '----------------------------------------------------
    Private Sub AutoCalc()
    End Sub

    '----------------------------------------------------
    '機能：ロード(XMLから)
    '戻値：
    '引数：parent - ロード元(XML)
    '機能説明　　：XMLファイルから{Temperature}に必要な
    '　　　　　　：データを読み出す
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '　　2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Public Sub LoadXml(ByVal parent As XmlElement)
        ' CDbl parses with the current culture, and AppendXml writes with Double.ToString under
        ' the current culture. A file where 26.5 was written as 26,5 therefore reads back
        ' correctly only under a culture with the same decimal separator.
        _db.Summer = CDbl(XmlTools.GetValue(parent, "dbSummer"))
        _db.Winter = CDbl(XmlTools.GetValue(parent, "dbWinter"))
        _wb.Summer = CDbl(XmlTools.GetValue(parent, "wbSummer"))
        _wb.Winter = CDbl(XmlTools.GetValue(parent, "wbWinter"))
        _rh.Summer = CDbl(XmlTools.GetValue(parent, "rhSummer"))
        _rh.Winter = CDbl(XmlTools.GetValue(parent, "rhWinter"))
    End Sub

    '----------------------------------------------------
    '機能：追加(XMLに)
    '戻値：
    '引数：parent - 保存先(XML)
    '--- 備考 --------------------------------------------
    '--- 履歴 --------------------------------------------
    '2007.01.20 気流分布の影響で夏期・冬期の温度が異なる値になったための対応
    '----------------------------------------------------
    Public Sub AppendXml(ByVal parent As XmlElement)
        ' LoadXml reads these same six names, so renaming one here requires the matching change
        ' there.
        XmlTools.AppendValue(parent, "dbSummer", _db.Summer.ToString)
        XmlTools.AppendValue(parent, "dbWinter", _db.Winter.ToString)
        XmlTools.AppendValue(parent, "wbSummer", _wb.Summer.ToString)
        XmlTools.AppendValue(parent, "wbWinter", _wb.Winter.ToString)
        XmlTools.AppendValue(parent, "rhSummer", _rh.Summer.ToString)
        XmlTools.AppendValue(parent, "rhWinter", _rh.Winter.ToString)
    End Sub

End Class
