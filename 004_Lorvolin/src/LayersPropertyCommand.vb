''' <summary>
''' レイヤーの設定. Like the grid commands beside it, it is listed in Commands but offered
''' nowhere, so it stays disabled.
''' </summary>
Public Class LayersPropertyCommand
    Inherits CommandBase
    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)
    End Sub

    Public Overrides ReadOnly Property Text() As String
        Get
            Return "レイヤーの設定"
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
