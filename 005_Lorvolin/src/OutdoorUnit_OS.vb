' Adds a UnitNumber to the base outdoor unit's copying and XML persistence. Import copies it after
' the base import, LoadXml reads it after the base load, and AppendXml writes it after the base
' fields. The value therefore survives both copying and a save-and-load round trip.
Imports Lorvolin.DocumentObjects
Imports System.Xml
Imports Lorvolin.Utilitys

<Serializable()> _
Public Class OutdoorUnit_OS
    Inherits DocumentObjects.OutdoorUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ownerCollection As OutdoorUnits, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
    End Sub

    Public Overrides Overloads Sub Import(ByVal item As OutdoorUnit, Optional ByVal shapeImport As Boolean = False)
        MyBase.Import(item, shapeImport)

        Me.UnitNumber = item.UnitNumber
    End Sub

    ''' <summary>
    ''' XMLデータからオブジェクトのプロパティに設定
    ''' </summary>
    ''' <param name="parent">親輪郭要素</param>
    ''' <remarks></remarks>
    Public Overrides Overloads Sub LoadXml(ByVal parent As System.Xml.XmlElement)
        MyBase.LoadXml(parent)

        ' The stored text goes through ConvertValue.ToInt, the reverse of the ToString used by
        ' AppendXml.
        Me.UnitNumber = ConvertValue.ToInt(XmlTools.GetValue(parent, "UnitNumber"))
    End Sub

    ''' <summary>
    ''' オブジェクトのプロパティから新規XML要素を追加
    ''' </summary>
    ''' <param name="parent">親輪郭要素</param>
    ''' <remarks></remarks>
    Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
        MyBase.AppendXml(parent)

        XmlTools.AppendValue(parent, "UnitNumber", Me.UnitNumber.ToString())
    End Sub
End Class
