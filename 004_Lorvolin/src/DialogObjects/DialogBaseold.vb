' Form base that binds a dialog to the application root and its active document, restores a saved
' size and screen position, and saves the bounds when it closes. Only the constructor that takes a
' root sets the wait cursor and attaches the Load and FormClosed handlers. Load turns the recorded
' designed size into the minimum and resets the cursor. InitializeForm must be called once the
' controls exist, because it reads the designed size and border style.
Namespace DialogObjects
Public Class DialogBaseold

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>
    ''' Remains (0, 0) unless InitializeForm runs, so Load would then set a minimum that imposes no
    ''' limit.
    ''' </summary>
    Private _saveSize As Size = Nothing

    ''' <summary>
    ''' Stores no root and attaches no handlers, so Load and FormClosed do none of this class's work
    ''' for forms built this way.
    ''' </summary>
    Public Sub New()
        ' パラメータのないコンストラクタは作らない
        ' コントロールの作成とLoadイベントに関連性がない
    End Sub

    Public Sub New(ByVal _root As Root)
        MyBase.New()
        '=== 最初に呼要更新
        _root.MainWindow.Cursor = Cursors.WaitCursor
        ' The parameter shares the field's name, so Me is needed to reach the field.
        Me._root = _root
        _document = _root.ActiveDocument
        AddHandler Load, AddressOf this_Load
        AddHandler FormClosed, AddressOf this_FormClosed
    End Sub

    Public Sub InitializeForm()
        If Not Me.DesignMode Then
            ' save minimum size
            _saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
            ' unless fixed
            If Me.FormBorderStyle = FormBorderStyle.Sizable _
            OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.DesignMode Then
            Me.MinimumSize = _saveSize
            ' back cursor
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If Me.FormBorderStyle = FormBorderStyle.Sizable _
        OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        Else
            ' Passing Nothing makes the overload use the root's active document.
            Return InitializeOfDialog(Nothing)
        End If
    End Function

    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean
        If Me.DesignMode Then
            Return False
        Else
            Dim ret As Boolean = False
            ' Without a main window nothing is changed and False is returned.
            If _root.MainWindow IsNot Nothing Then
                ' MousCursor
                _root.BeginWaitCursor()
                ' Root => frm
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
