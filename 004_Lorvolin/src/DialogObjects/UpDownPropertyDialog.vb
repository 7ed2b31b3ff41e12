' Shows a modal dialog that edits an 立上り/立下がり setting: a starting point (upstream or downstream),
' a direction, and a height typed as a positive magnitude. The caller sets and reads the three
' public properties, and the height's sign is carried by the direction radio buttons rather than
' by the text. The constructor taking a Root restores the saved form size and position and
' localizes the window. OK is refused while the height is zero; OK and Cancel hide the form with a
' DialogResult set.
Namespace DialogObjects
Public Class UpDownPropertyDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Two decimal places, so 1.5 is shown as "1.50".
    ''' </summary>
    Private Const _formatText As String = "#0.00"

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>
    ''' The designer size is captured before AppConfig restores a saved size, and it becomes the
    ''' minimum size on Load.
    ''' </summary>
    Private _saveSize As Size = New Size()

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' root must be non-null, since ActiveDocument, AppConfig and TextManager are read from it.
    ''' InitializeForm must run after InitializeComponent so that it reads the designer's size.
    ''' </summary>
    Public Sub New(ByVal root As Root)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        Me._root = root
        Me._document = root.ActiveDocument

        InitializeForm()
        _root.TextManager.InitializeWindow(Me)

    End Sub
    ''' <summary>
    ''' Any value other than 上流起点 checks the downstream button.
    ''' </summary>
    Public Property UpDownStreamStartingPoint() As PpgGlobalModule.UpDownStreamStartingPointKeys
        Get
            If Me.UpStreamRadioButton.Checked Then
                Return PpgGlobalModule.UpDownStreamStartingPointKeys.上流起点
            Else
                Return PpgGlobalModule.UpDownStreamStartingPointKeys.下流起点
            End If
        End Get
        Set(ByVal Value As PpgGlobalModule.UpDownStreamStartingPointKeys)
            If Value = PpgGlobalModule.UpDownStreamStartingPointKeys.上流起点 Then
                Me.UpStreamRadioButton.Checked = True
            Else
                Me.DownStreamRadioButton.Checked = True
            End If
        End Set
    End Property

    Public Property UpDownType() As PpgGlobalModule.UpDownTypeKeys
        Get
            If Me.upRadioButton.Checked Then
                Return PpgGlobalModule.UpDownTypeKeys.立上り
            Else
                Return PpgGlobalModule.UpDownTypeKeys.立下がり
            End If
        End Get
        Set(ByVal Value As PpgGlobalModule.UpDownTypeKeys)
            If Value = PpgGlobalModule.UpDownTypeKeys.立上り Then
                Me.upRadioButton.Checked = True
            Else
                Me.downRadioButton.Checked = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The text holds only the magnitude, and the getter applies the sign from UpDownType. For
    ''' example, "2.50" with 立下がり gives -2.50. Empty or unparsable text yields 0.
    ''' </summary>
    Public Property UpDownHeight() As Decimal
        Get
            Dim value As Decimal = 0D

            Decimal.TryParse(Me.heightTextBox.Text, value)

            Return CDec(If(Me.UpDownType = PpgGlobalModule.UpDownTypeKeys.立上り, 1, -1)) * value
        End Get
        Set(ByVal Value As Decimal)

            ' A negative value selects 立下がり and stores its absolute value, so -3 becomes 立下がり with
            ' "3.00". Zero selects 立上り.
            Me.UpDownType = If(Value < 0, PpgGlobalModule.UpDownTypeKeys.立下がり, PpgGlobalModule.UpDownTypeKeys.立上り)
            Me.heightTextBox.Text = Math.Abs(Value).ToString(_formatText)

        End Set
    End Property

    Private Sub textBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles heightTextBox.KeyPress
        ' Only digits, backspace and "." reach the box; any other key is swallowed.
        If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack And e.KeyChar <> "." Then
            e.Handled = True
        End If

    End Sub
    Public Sub InitializeForm()
        ' The DesignMode guard keeps the designer from touching _root, which is Nothing there.
        If Not Me.DesignMode Then
            'デザイナーで設定したフォームサイズを退避
            Me._saveSize = New Size(Me.Size.Width, Me.Size.Height)

            If Me.FormBorderStyle = FormBorderStyle.Sizable _
                OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then

                'フォーム初期表示位置復元
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The user can enlarge the form but not shrink it below its designed size.
        If Not Me.DesignMode Then
            'フォームサイズ変更を可能にする
            Me.MinimumSize = Me._saveSize

            'カーソルを戻す
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Bounds are persisted only for resizable border styles, matching the restore in
        ' InitializeForm.
        If Me.FormBorderStyle = FormBorderStyle.Sizable _
            OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then

            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' A zero height, including empty or unparsable text, keeps the dialog open because
        ' DialogResult is None and focus returns to the box.
        If Me.UpDownHeight = 0 Then
            '管理寸法が０の場合
            Me.heightTextBox.Focus()
            MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.画面_立上り立下り管理, 7), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DialogResult = DialogResult.None

        Else
            Me.DialogResult = DialogResult.OK
            ' The form is hidden rather than disposed, so the caller can still read the properties
            ' afterwards.
            Me.Hide()
        End If
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click

        '戻り値にキャンセルを設定
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()

    End Sub

    Private Sub updownRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles downRadioButton.CheckedChanged, upRadioButton.CheckedChanged

        ' Focusing the box triggers GotFocus, which selects the text so the user can retype the
        ' height at once.
        Me.heightTextBox.Focus()
        Return
    End Sub

    Private Sub heightTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles heightTextBox.GotFocus

        Me.heightTextBox.SelectAll()

    End Sub

    ''' <summary>
    ''' Focus is given to the box each time the form is activated.
    ''' </summary>
    Private Sub UpDownPropertyDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'フォーカスをテキストボックスへ設定
        Me.heightTextBox.Focus()
    End Sub


End Class
End Namespace
