''' <summary>
''' Grid-visibility command that supports a check mark but always reports disabled and unchecked,
''' and does nothing when clicked.
''' </summary>
Public Class GridlineViewCommand
    Inherits CommandBase

    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)
    End Sub
    Public Overrides ReadOnly Property Text() As String
        Get
            Return "グリッドの表示"
        End Get
    End Property

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function CheckedSupported() As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Click is empty, so the command has no effect even if it is invoked directly.
    ''' </summary>
    Public Overrides Sub Click()
    End Sub
End Class
