' Declares the designer half of a form that holds three C1 tree views, a help text box, a warning
' label, toolbar buttons and a context menu, along with private document state and a private
' window message. Dispose releases the designer components before the base form. PostMessage
' imitates the Win32 call by queuing a synthetic message on the form's own UI thread, so a message
' such as WM_REFRESH_RESULT reaches WndProc after the caller has returned.
Imports System.Runtime.InteropServices
Imports C1.Win.TreeView
Imports Lorvolin.DocumentObjects
Imports Belnedex.DrawingObjects
Imports Belnedex.Utilities
Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CentralizedControlEquipmentDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form still releases its handle and child controls even if
        ' disposing the component container throws.
        Try
            ' When disposing is False, the call comes from the finalizer and other managed objects
            ' may already be collected, so the container is disposed only on the explicit path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers bind to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents classC1TreeView As C1.Win.TreeView.C1TreeView
    Friend WithEvents instanceC1TreeView As C1.Win.TreeView.C1TreeView
    Friend WithEvents howToUseTextBox As TextBox
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents systemC1TreeView As C1.Win.TreeView.C1TreeView
    Friend WithEvents popupContextMenuStrip As ContextMenuStrip
    Friend WithEvents addNewLineToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents deleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents addLineToolStripButton As ToolStripButton
    Friend WithEvents C1SuperTooltip1 As C1.Win.C1SuperTooltip.C1SuperTooltip
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents expandSystemNodeToolStripButton As ToolStripButton
    Friend WithEvents _previewButton As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents moveUpToolStripButton As ToolStripButton
    Friend WithEvents moveDownToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents moveUpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents moveDownToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents _annotationToolStripLabel As ToolStripLabel
    Friend WithEvents expandSystemNodeToolStripSeparator As ToolStripSeparator
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents WarningMessageLabel As Label

#Region " Private Member Settings "
    Private _root As Root
    Private _document As Document
    Private _imageList As ImageList

    Private Const WM_USER As Integer = &H400&
    ''' <summary>
    ''' This evaluates to &amp;H401 (1025), inside the range Windows reserves for
    ''' application-defined messages, so it does not clash with system message numbers.
    ''' </summary>
    Private Const WM_REFRESH_RESULT As Integer = WM_USER + 1&
#End Region

    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        ' Mono has no user32.dll: the message is queued on the window's own message loop instead.
        Dim target As CentralizedControlEquipmentDialog = DirectCast(Control.FromHandle(hWnd), CentralizedControlEquipmentDialog)
        ' BeginInvoke returns at once and runs WndProc later on the thread that owns the handle,
        ' which matches PostMessage's non-blocking queueing. If hWnd belongs to no control,
        ' FromHandle yields Nothing and this line throws.
        target.BeginInvoke(New MethodInvoker(Sub() target.WndProc(Message.Create(hWnd, CInt(Msg), wParam, lParam))))
        ' The result is always True and says nothing about whether the message was delivered.
        Return True
    End Function

End Class
End Namespace
