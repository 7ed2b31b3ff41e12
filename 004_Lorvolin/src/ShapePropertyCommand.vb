''' <summary>
''' Shape-details command that always reports disabled, has a fixed Japanese caption and does
''' nothing when clicked.
''' </summary>
Public Class ShapePropertyCommand
    Inherits CommandBase
    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)
    End Sub

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "図形の詳細"
        End Get
    End Property

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub Click()
    End Sub
End Class
