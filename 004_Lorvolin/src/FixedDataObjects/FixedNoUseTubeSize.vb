' Holds one gas pipe size row from a master record. The key and order are always read, while the
' pipe size and the forced size-up flag are read only when a size is present.
Namespace FixedDataObjects

    ''' <summary>
    ''' ガス配管軽量サイズ固定値格納クラス
    ''' </summary>
    Public Class FixedNoUseTubeSize

        Public TableKey As Integer
        Public Order As Integer
        Public GasPipeSize As Double
        Public SizeUpFlg As Boolean

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="dr">レコード</param>
        Public Sub New(ByVal dr As ExcelMasterDatabase.Record)
            ' Defaults are set first, so a row with no gas pipe size keeps GasPipeSize at 0 and
            ' SizeUpFlg at False.
            Me.TableKey = 0
            Me.Order = 0
            Me.GasPipeSize = 0
            Me.SizeUpFlg = False

            Me.TableKey = CInt(dr.Item("TableKey"))
            Me.Order = CInt(dr.Item("Order"))
            ' A DBNull size returns early, so CompulsionSizeUpFlg is never read for that row.
            If TypeOf dr.Item("GasPipeSize") Is DBNull Then
                Return
            End If
            Dim pipeSize = CDbl(dr.Item("GasPipeSize"))
            Me.GasPipeSize = pipeSize
            Me.SizeUpFlg = CBool(dr.Item("CompulsionSizeUpFlg"))

        End Sub

    End Class

End Namespace
