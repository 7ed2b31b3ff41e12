Imports Lorvolin.DocumentObjects

Namespace TextExportObjects

    ''' <summary>系統一覧: one row per tubing system under a header row.</summary>
    Public Class TextExportTubingSystems
        Inherits TextExportObjectBase

        Public Sub New(ByVal root As Root, ByVal fileName As String)
            MyBase.New(root, fileName)
        End Sub

        Public Overrides Function Export() As Boolean
            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表
            Try
                _row = 1
                ' Column 1's heading comes from another resource group. Columns 2 to 5 take the
                ' entries of KEY that match their column number, 2 to 5.
                SetData(_row, 1, _root.TextManager.GetText(TextResourceKeys.画面_一覧編集, TestResourceOffsetKeys.Spread, 1))
                For col As Integer = 2 To 5
                    SetData(_row, col, _root.TextManager.GetText(KEY, TestResourceOffsetKeys.Base, col))
                Next
                For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
                    _row += 1
                    ' IndexOf counts from 0 and is shown from 1 with at least two digits, so index
                    ' 4 gives "[05]" and index 99 gives "[100]".
                    SetData(_row, 1, "[" & (ts.IndexOf + 1).ToString("00") & "]")
                    SetData(_row, 2, ts.Text)
                    ' Both unit counts are written as plain whole numbers, and a system with no
                    ' units shows "0".
                    SetData(_row, 3, ts.OutdoorUnits.Count.ToString("0"))
                    SetData(_row, 4, ts.IndoorUnits.Count.ToString("0"))
                    ' The value indexed by CoolHeatKeys.冷房 is written with format "0", so any
                    ' fraction is rounded away: 12.6 would give "13".
                    SetData(_row, 5, ts(CoolHeatKeys.冷房).ToString("0"))
                Next
                Return Save()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        End Function

    End Class
End Namespace
