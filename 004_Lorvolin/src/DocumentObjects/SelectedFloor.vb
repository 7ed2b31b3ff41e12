' A Floor subtype that adds no state: each member only forwards to Floor, so it imports, loads and
' saves exactly like a Floor while remaining a separate type; the Import overload accepts only
' another SelectedFloor.
Option Strict Off
Option Explicit On 

Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    Public Class SelectedFloor
        Inherits Floor

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal ownerCollection As Floors, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        Public Overloads Sub Import(ByVal item As SelectedFloor)
            MyBase.Import(item)
        End Sub

        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
        End Sub
    End Class
End Namespace
