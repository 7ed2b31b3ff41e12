' Shows a selected SdoShape in one property grid and the object held in its Tag in a second grid.
' The constructor stores the root and active document, builds the controls, and restores a saved
' size and position before the first item is assigned. On Load the designed size becomes the
' minimum and the main window's cursor is reset. On close the bounds are saved and a message is
' posted to the main window.
Imports Belnedex.DrawingObjects
Namespace DialogObjects
Public Class DebugInformationForm

    Const WM_USER As Integer = &H400
    ''' <summary>
    ''' Evaluates to &amp;H402 (1026), a private message number in the WM_USER range.
    ''' </summary>
    Const WM_RELEASE_DEBUGINFORMATIONWINDOW As Integer = WM_USER + &H2

    <Runtime.InteropServices.DllImport("user32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, _
                ByVal Msg As UInt32, ByVal wParam As IntPtr, _
                ByVal lParam As IntPtr) As Boolean
    End Function

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>
    ''' Designed size captured before any saved size is restored; Load applies it as the minimum so
    ''' the form cannot shrink below its designed size.
    ''' </summary>
    Private _saveSize As Size = Nothing

    Public Sub New(ByVal root As Root, ByVal shape As SdoShape)
        MyBase.New()
        '=== 最初に呼要更新
        _root = root
        _document = _root.ActiveDocument
        InitializeComponent()
        ' Must follow InitializeComponent, because it reads the Size and FormBorderStyle that the
        ' designer code sets.
        InitializeForm()
        If shape IsNot Nothing Then
            Me.SelectedItem = shape
        End If

    End Sub

    Public Property SelectedItem() As Object
        Get
            Return Me.shapePropertyGrid.SelectedObject
        End Get
        Set(ByVal value As Object)
            Try
                Me.shapePropertyGrid.SelectedObject = value
                ' A value that is not an SdoShape changes only the shape grid; the tag grid keeps
                ' whatever it showed before.
                If TypeOf (value) Is SdoShape Then
                    Dim tagobj As Object = CType(value, SdoShape).Tag
                    If tagobj Is Nothing Then
                        Me.tagPropertyGrid.SelectedObject = Nothing
                    Else
                        Me.tagPropertyGrid.SelectedObject = tagobj
                    End If
                End If
            Catch ex As Exception
                ' Any exception during assignment clears both grids instead of leaving one of them
                ' updated.
                Me.shapePropertyGrid.SelectedObject = Nothing
                Me.tagPropertyGrid.SelectedObject = Nothing
            End Try

        End Set
    End Property

    Public Sub Clear()
        Me.shapePropertyGrid.SelectedObject = Nothing
        Me.tagPropertyGrid.SelectedObject = Nothing
    End Sub
    '---この画面の初期処理
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            Me.MinimumSize = _saveSize
            ' back cursor
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Public Sub InitializeForm()
        If Not Me.DesignMode Then
            ' save minimum size
            _saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
            ' unless fixed
            If Me.FormBorderStyle = FormBorderStyle.Sizable _
            OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                ' Example: a form designed at 400x300 and saved at 600x450 opens at 600x450, while
                ' _saveSize stays 400x300.
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If Me.FormBorderStyle = FormBorderStyle.Sizable _
        OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            ' Uses the same style test as InitializeForm, so bounds are saved only for forms whose
            ' size is restored.
            _root.AppConfig.SetFormBounds(Me)
        End If
        ' PostMessage queues the message and returns at once, so the main window handles it after
        ' this handler ends; the Boolean it returns is not checked.
        PostMessage(_root.MainWindow.Handle, WM_RELEASE_DEBUGINFORMATIONWINDOW, CType(0, IntPtr), CType(0, IntPtr))
    End Sub

    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        Else
            ' Passing Nothing makes the overload fall back to the root's active document.
            Return InitializeOfDialog(Nothing)
        End If
    End Function

    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean
        If Me.DesignMode Then
            Return False

        Else
            Dim ret As Boolean = False
            If _root.MainWindow IsNot Nothing Then
                _root.BeginWaitCursor()
                _document = document
                If _document Is Nothing Then
                    _document = _root.ActiveDocument
                End If
                ' サイズ制限
                Me.MinimumSize = Me.Size
                ret = True
            End If

            Return ret

        End If
    End Function
End Class
End Namespace
