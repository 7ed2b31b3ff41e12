'------------------------------------------------------------------------------
' The overseas edition's Properties.Resources, strongly typed as the resource generator writes them.
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace Properties

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Class Resources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lorvolin.Properties.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property exclamation() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("exclamation"), System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
