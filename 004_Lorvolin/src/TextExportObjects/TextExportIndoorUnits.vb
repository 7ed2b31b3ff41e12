Imports Lorvolin.DocumentObjects

Namespace TextExportObjects

    ''' <summary>室内機一覧: system, connection number, drawing number, room, division and model.</summary>
    Public Class TextExportIndoorUnits
        Inherits TextExportObjectBase

        Public Sub New(ByVal root As Root, ByVal fileName As String)
            MyBase.New(root, fileName)
        End Sub

        Public Overrides Function Export() As Boolean
            Try
                ' Row 1 holds the header. Each data row first increments _row, so unit rows start
                ' at 2.
                _row = 1
                SetData(_row, 1, _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 26))
                For col As Integer = 2 To 6
                    ' Header columns 2 to 6 take entries 37 + col, so column 2 gets entry 39 and
                    ' column 6 gets entry 43.
                    SetData(_row, col, _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 37 + col))
                Next
                For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
                    For Each iu As IndoorUnit In ts.IndoorUnits
                        _row += 1
                        SetData(_row, 1, ts.Text)
                        ' IndexOf counts from 0 and is shown from 1 in parentheses, so index 0
                        ' gives "(1)".
                        SetData(_row, 2, "(" & (iu.IndexOf + 1).ToString() & ")")
                        SetData(_row, 3, iu.DrawingNumber)
                        SetData(_row, 4, iu.RoomName)
                        ' Without a division or a master, the cell is never set, and Save writes
                        ' it empty, so the row keeps all six columns.
                        If iu.MasterDivision IsNot Nothing Then SetData(_row, 5, iu.MasterDivision.ShortDivisionName)
                        If iu.Master IsNot Nothing Then SetData(_row, 6, iu.Master.ModelName)
                    Next
                Next
                Return Save()
            Catch ex As Exception
                ' A failure while collecting or while writing the file is shown to the user, and
                ' Export returns False.
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        End Function

    End Class
End Namespace
