' Stores a room's name and the floor it belongs to, with Text as a second name for RoomName.
' Import copies the name and floor reference from another room. LoadXml reads the name and
' resolves a stored FloorKey against the document's floors, while AppendXml adds only the name
' after the base data.
Option Strict Off
Option Explicit On 

Namespace DocumentObjects
    <Serializable()>
    Public Class Room
        Inherits SpgDocumentCountKeyObjectItemBase(Of Rooms, Room)

        Private _root As Root = Nothing
        Private _RoomName As String
        Public Property RoomName As String
            Get
                Return _RoomName
            End Get
            Set(ByVal Value As String)
                _RoomName = Value
            End Set
        End Property

        ''' <summary>
        ''' No owner collection is set here, and LoadXml reads through OwnerCollection, so a room
        ''' made this way needs an owner before it is loaded.
        ''' </summary>
        Public Sub New()
            MyBase.New(Nothing, 0)
            Me.RoomName = ""
        End Sub

        Public Sub New(ByVal ownerCollection As Rooms, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            Me.RoomName = ""
        End Sub

        Public Property Text() As String
            Get
                Return RoomName
            End Get
            Set(ByVal Value As String)
                Me.RoomName = Value
            End Set
        End Property

        Public Overrides Sub Import(ByVal item As Room)
            MyBase.Import(item)
            Me.RoomName = item.RoomName

            ' Floor is a reference type, so the copy points to the same floor object as the source
            ' room.
            Me.Floor = item.Floor
        End Sub

        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)

            Me.RoomName = Utilitys.XmlTools.GetValue(parent, "RoomName")
            Dim fKey As Integer = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "FloorKey"))
            ' A key not among the document's floors leaves Floor unchanged.
            If Me.OwnerCollection.Document.Floors.Contains(fKey) Then
                Me.Floor = Me.OwnerCollection.Document.Floors(fKey)
            End If
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            Utilitys.XmlTools.AppendValue(parent, "RoomName", Me.RoomName)
        End Sub
    End Class
End Namespace
