' Ties a connection object to one tubing system, keeping that system and its root in protected
' fields that derived classes can read.
Namespace DocumentObjects
Partial Public Class TubingSystemConnection

#Region " Member Variable(s) "
    Protected _tubingSystem As TubingSystem = Nothing
    Protected _root As Root = Nothing
    Protected _tubingLengthDigits As Integer = 1
#End Region ' Member Variable(s)

    Public Sub New(ByVal ts As TubingSystem)
        _tubingSystem = ts
        ' Root is copied once, so a later change to the system's Root is not seen here; passing
        ' Nothing for ts throws on this line.
        _root = _tubingSystem.Root
    End Sub

#Region " Package Routine(s) "
#End Region ' Package Routine(s)

#Region " Package Routine(s) "
#End Region ' Package Routine(s)

End Class
End Namespace
