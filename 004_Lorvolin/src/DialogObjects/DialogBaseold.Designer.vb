Namespace DialogObjects
Partial Class DialogBaseold
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        '=== 最後に破棄要更新
        _root = Nothing
        _document = Nothing
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'DialogBase
        '
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Name = "DialogBase"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
