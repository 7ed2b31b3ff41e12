' Holds OpenFixedData, whose body is empty, so calling it does nothing.
Imports System.Math
Imports System.Windows.Forms
Imports ppgdsk = Lorvolin.PpgDsKernel.KernelGlobal
Imports Lorvolin.FixedDataObjects

Module FixedDatas_JP
    Public Sub OpenFixedData()
    End Sub
End Module
