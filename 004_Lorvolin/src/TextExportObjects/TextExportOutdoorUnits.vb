Imports Lorvolin.DocumentObjects

Namespace TextExportObjects

    ''' <summary>室外機一覧: system, drawing number and model of every outdoor unit.</summary>
    Public Class TextExportOutdoorUnits
        Inherits TextExportObjectBase

        Public Sub New(ByVal root As Root, ByVal fileName As String)
            MyBase.New(root, fileName)
        End Sub

        Public Overrides Function Export() As Boolean
            Try
                _row = 1
                ' The header uses entries 26, 28 and 29. Column 1 shares entry 26 with the first
                ' column of the indoor-unit list.
                SetData(_row, 1, _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 26))
                SetData(_row, 2, _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 28))
                SetData(_row, 3, _root.TextManager.GetText(TextResourceKeys.印刷_機器一覧表, TestResourceOffsetKeys.Base, 29))
                For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
                    For Each ou As OutdoorUnit In ts.OutdoorUnits
                        ' There is one row per outdoor unit, grouped by system. A system with no
                        ' outdoor units adds no row.
                        _row += 1
                        SetData(_row, 1, ts.Text)
                        SetData(_row, 2, ou.DrawingNumber)
                        ' With no master, the model cell stays unset, and Save writes it as an
                        ' empty field.
                        If ou.Master IsNot Nothing Then SetData(_row, 3, ou.Master.ModelName)
                    Next
                Next
                Return Save()
            Catch ex As Exception
                ' Any exception, including one from Save writing the file, is shown to the user,
                ' and Export returns False.
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        End Function

    End Class
End Namespace
