' Opens the application's modal dialogs for a shared root object. Each instance Show method builds
' one dialog from the held root, shows it modally, disposes it and returns its DialogResult.
' ShowPrintDialog first requires an active printer name. ShowEditTextShapeDialog is Shared and
' takes all its input as arguments instead of from the root. Dispose and the finalizer only clear
' the root reference.
Imports Belnedex.DrawingObjects

Namespace DialogObjects
Public Class Dialogs
    Implements IDisposable

    Protected _root As Root = Nothing

    Public Sub New(ByVal root As Root)
        _root = root
    End Sub

    ''' <summary>
    ''' The finalizer reuses Dispose, which releases nothing beyond the root reference.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _root = Nothing
    End Sub

    Public Function ShowAboutDialog() As DialogResult
        Dim dialog As New AboutDialog(_root)
        ' Only the About dialog is given the main window as explicit owner. The other dialogs call
        ' ShowDialog without one, so Windows Forms uses the currently active window.
        Dim result As DialogResult = dialog.ShowDialog(_root.MainWindow)
        ' A form shown with ShowDialog is hidden, not disposed, when it closes, so each Show
        ' method disposes it once the result has been read.
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowComment() As DialogResult
        Dim dialog As New CommentSettingsDialog(_root)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowFilePropertyDialog() As DialogResult
        Dim dialog As New filePropertyDialog(_root, False)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowOptionDialog() As DialogResult
        Dim dialog As New Option_Dialog(_root)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowTextExportDialog() As DialogResult
        Dim dialog As New TextExportDialog(_root)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowTextImportDialog() As DialogResult
        Dim dialog As New TextImportDialog(_root)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowPrintOption() As DialogResult
        Dim dialog As New printDialog(_root)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowTableEdit() As DialogResult
        Dim dialog As New tableEditDialog(_root)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    Public Function ShowPrintDialog() As DialogResult
        Dim result As DialogResult = DialogResult.Cancel

        ' With an empty printer name no dialog is built. The warning is shown and the initial
        ' Cancel is returned, so callers see the same result as a user cancel.
        If (_root.ActivePrinterName.Length <> 0) Then

            Dim dialog As New printDialog(_root)
            result = dialog.ShowDialog()
            dialog.Dispose()
        Else

            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_印刷, TestResourceOffsetKeys.Message, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return result
    End Function

    Public Function ShowActualCapacityDialog() As DialogResult
        Dim dialog As New actualCapacity_Dialog(_root)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function

    ''' <summary>
    ''' Being Shared, this needs no Dialogs instance or root. The text shape, location and both
    ''' flags go straight to the dialog.
    ''' </summary>
    Public Shared Function ShowEditTextShapeDialog(ByVal textShape As SdoTextShape, ByVal location As Point, ByVal isNew As Boolean, ByVal editUndoAdd As Boolean) As DialogResult
        Dim dialog As New TextShapeEditDialog(textShape, location, isNew, editUndoAdd)
        Dim result As DialogResult = dialog.ShowDialog()
        dialog.Dispose()
        Return result
    End Function
End Class
End Namespace
