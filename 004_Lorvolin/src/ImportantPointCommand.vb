' Provides an always-enabled command, labelled in Japanese or English by application mode, that
' opens a notes text file beside the executable and shows a warning with the error text if opening
' fails.
Imports System.Diagnostics

''' <summary>
''' 背景図取込時の注意をテキストで表示します。
''' </summary>
Public Class ImportantPointCommand
    Inherits CommandBase
    Sub New(ByVal root As Lorvolin.Root, ByVal image As System.Drawing.Image)
        MyBase.New(root, image)
    End Sub
    Public Overrides ReadOnly Property Text() As String
        Get
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                Return "背景図インポート時の注意点"
            Else
                Return "Points to note when importing background images"
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property ToolTipText() As String
        Get
            Return Text
        End Get
    End Property
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides Sub Click()
        Dim importantPointPath As String = Application.StartupPath & "\important_point.txt"
        Try
            ' The path is handed to the shell, so the file opens in whatever program is associated
            ' with its extension.
            Process.Start(importantPointPath)
        Catch ex As Exception
            ' The looked-up message receives the path as its first placeholder argument, and the
            ' exception message is appended below it.
            Dim msg As String = _root.TextManager.GetFormattedText(27409, importantPointPath)
            MessageBox.Show(msg & Environment.NewLine & Environment.NewLine & ex.Message, Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
