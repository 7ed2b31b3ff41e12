' Starts the program: Main runs on a single-threaded apartment thread and hands control to a new
' MainWindow through the Windows Forms message loop.
Imports System.Security
Imports System.Threading
Imports Belnedex
Imports Belnedex.MathUtility
Imports Belnedex.StringUtility
Imports Lorvolin.DrawingObjects
Imports Lorvolin.Gui
Imports Lorvolin.Sdom
Imports Lorvolin.UpdateCheck
Imports Lorvolin.Gui.C1

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

  Private WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator

  '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  ' Attributes
  '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

#Region "Attributes"

#End Region

  '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
  ' Essentials
  '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

#Region "Application Entry Point"
  ''' <summary>
  ''' アプリケーションのエントリーポイント
  ''' </summary>
  <STAThread()>
  Public Shared Sub Main()
    ' Application.Run shows this form and pumps its messages on the calling thread, returning only
    ' after the form closes. The STAThread attribute is needed because Windows Forms clipboard,
    ' drag-and-drop and common dialogs require a single-threaded apartment.
    Application.Run(New MainWindow(Nothing, ""))
  End Sub

#End Region

End Class
