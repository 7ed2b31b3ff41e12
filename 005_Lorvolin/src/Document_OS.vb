''' <summary>
''' Document subclass that passes its collection, key and wrapper unchanged to the base constructor.
''' </summary>
Public Class Document_OS
    Inherits DocumentObjects.Document

    Public Sub New(ByVal documents As DocumentObjects.Documents, ByVal key As Integer, ByVal wrapper As PPGDSSdoWrapper)
        MyBase.New(documents, key, wrapper)
    End Sub
End Class
