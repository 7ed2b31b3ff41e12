' Holds one controller address: an optional link to an indoor unit, plus zone, group, system and
' indoor-unit numbers and a unit name, from which Address derives a flat number. Addresses live in
' a ControllerAddresses list owned by a controller. The indoor unit is saved not as an object but
' as a pair of keys, TubingSystemKey and IndoorUnitKey. AppendXml writes these keys from the
' unit's owner collection, and LoadXml resolves them back through the document's TubingSystems.
' Import copies the numbers, the name and the indoor unit reference from another address.
Option Explicit On 

Namespace DocumentObjects
    ''' <summary>
    ''' 制御機器宛先
    ''' </summary>
    <Serializable()> _
    Public Class ControllerAddress
        Inherits SpgDocumentCountKeyObjectItemBase(Of ControllerAddresses, ControllerAddress)


#Region "デフォルトパラメータ"

        ''' <summary>
        ''' Linked indoor unit. When it is Nothing, AppendXml writes no keys, and
        ''' ControllerAddresses.Contains and Search skip this address.
        ''' </summary>
        Private _indoorUnit As IndoorUnit = Nothing
        Private _zoneNumber As Integer = 0
        Private _groupNumber As Integer = 0
        Private _unitName As String = ""
        Private _tenant As Integer = 0
        Private _devide As Integer = 0
        Private _systemNumber As Integer = 0
        Private _indoorUnitNumber As Integer = 0
#End Region

#Region "オブジェクト作成、初期化"

        Sub New(ByVal ownerCollection As ControllerAddresses, ByVal key As Integer)

            MyBase.New(ownerCollection, key)

        End Sub

#End Region

#Region "プロパティ、メソッド"

        Public Overloads Overrides Sub Import(ByVal item As ControllerAddress)
            MyBase.Import(item)
            ' The indoor unit is shared by reference with the source address.
            _indoorUnit = item.IndoorUnit
            _zoneNumber = item.ZoneNumber
            _groupNumber = item.GroupNumber
            _systemNumber = item.SystemNumber
            _indoorUnitNumber = item.IndoorUnitNumber
            _unitName = item.UnitName
        End Sub

        Public Property IndoorUnit() As IndoorUnit
            Get
                Return _indoorUnit
            End Get
            Set(ByVal value As IndoorUnit)
                _indoorUnit = value
            End Set
        End Property

        Public ReadOnly Property Address() As Integer
            Get
                ' Sixteen groups per zone, with zones counted from 1. Zone 2, group 3 gives
                ' (2-1)*16+3 = 19, and zone 1, group 0 gives 0. The default zone 0 with group 5
                ' gives -11.
                Return (_zoneNumber - 1) * 16 + _groupNumber
            End Get
        End Property

        Public Property ZoneNumber() As Integer
            Get
                Return _zoneNumber
            End Get
            Set(ByVal value As Integer)
                _zoneNumber = value
            End Set
        End Property

        Public Property GroupNumber() As Integer
            Get
                Return _groupNumber
            End Get
            Set(ByVal value As Integer)
                _groupNumber = value
            End Set
        End Property

        Public Property SystemNumber() As Integer
            Get
                Return _systemNumber
            End Get
            Set(ByVal value As Integer)
                _systemNumber = value
            End Set
        End Property

        Public Property IndoorUnitNumber() As Integer
            Get
                Return _indoorUnitNumber
            End Get
            Set(ByVal value As Integer)
                _indoorUnitNumber = value
            End Set
        End Property

        ''' <summary>接続する室内機の群名称 </summary>
        Public Property UnitName() As String
            Get
                Return _unitName
            End Get
            Set(ByVal value As String)
                _unitName = value
            End Set
        End Property

        ''' <summary>槽</summary>
        Public Property Devide() As Integer
            Get
                Return _devide
            End Get
            Set(ByVal value As Integer)
                _devide = value
            End Set
        End Property

        Public Property Tenant() As Integer
            Get
                Return _tenant
            End Get
            Set(ByVal value As Integer)
                _tenant = value
            End Set
        End Property

        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)

            MyBase.LoadXml(parent)

            Dim key As Integer
            key = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "TubingSystemKey"))
            Dim key2 As Integer
            key2 = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "IndoorUnitKey"))

            ' The link is restored only when both the tubing system and its indoor unit exist;
            ' otherwise IndoorUnit keeps its current value. AndAlso skips the indoor unit lookup
            ' when the tubing system is missing.
            If _ownerCollection.Document.TubingSystems.Contains(key) AndAlso _
               _ownerCollection.Document.TubingSystems.Item(key).IndoorUnits.Contains(key2) Then
                _indoorUnit = _ownerCollection.Document.TubingSystems.Item(key).IndoorUnits.Item(key2)
            End If

            ' Numbers are read through ConvertValue.ToInt, and the name is taken as the raw string
            ' value.
            _zoneNumber = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "ZoneNumber"))
            _groupNumber = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "GroupNumber"))
            _systemNumber = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "SystemNumber"))
            _indoorUnitNumber = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "IndoorUnitNumber"))
            _unitName = Utilitys.XmlTools.GetValue(parent, "UnitName")
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)

            If _indoorUnit IsNot Nothing Then
                ' The system key comes from the indoor unit's owner collection, so the unit must
                ' belong to a collection that has a tubing system.
                Utilitys.XmlTools.AppendValue(parent, "TubingSystemKey", _indoorUnit.OwnerCollection.TubingSystem.Key.ToString)
                Utilitys.XmlTools.AppendValue(parent, "IndoorUnitKey", _indoorUnit.Key.ToString)
            End If

            Utilitys.XmlTools.AppendValue(parent, "ZoneNumber", _zoneNumber.ToString)
            Utilitys.XmlTools.AppendValue(parent, "GroupNumber", _groupNumber.ToString)
            Utilitys.XmlTools.AppendValue(parent, "SystemNumber", _systemNumber.ToString)
            Utilitys.XmlTools.AppendValue(parent, "IndoorUnitNumber", _indoorUnitNumber.ToString)
            Utilitys.XmlTools.AppendValue(parent, "UnitName", _unitName.ToString)
        End Sub


#End Region

    End Class
End Namespace
