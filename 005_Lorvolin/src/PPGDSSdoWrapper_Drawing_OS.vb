' OS drawing wrapper that adds nothing beyond requiring a Root_OS.
Imports PPGDS.Kernel

Public Class PPGDSSdoWrapper_Drawing_OS
    Inherits PPGDSSdoWrapper_Drawing
    Public Sub New(ByVal root As Root_OS)
        MyBase.New(root)
    End Sub
End Class
