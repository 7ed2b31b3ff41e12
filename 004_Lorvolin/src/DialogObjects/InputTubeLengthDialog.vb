' Modal dialog that collects a tube length, or the choice to skip direct input, and hands both
' back through TubeLength and CancelDirectInput after the OK or Cancel handler sets DialogResult
' and hides the form. The length is kept only as text in tubeLengthTextBox. KeyPress limits which
' keys are accepted, the property parses the text on every read, and OK rejects a zero length
' unless skipping is checked.
Namespace DialogObjects
Public Class InputTubeLengthDialog

    Private Const _formatText As String = "#0.00"

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Stores the Root and its active document. The designer uses the parameterless overload, which
    ''' leaves _root Nothing.
    ''' </summary>
    Public Sub New(ByVal root As Root)

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        _root = root
        _document = root.ActiveDocument
        _root.TextManager.InitializeWindow(Me)

    End Sub

#End Region

#Region "Properties"

    Public Property TubeLength() As Double
        Get
            Dim length As Double = 0.0
            ' A failed parse leaves length at 0.0, so empty or malformed text such as "1.2.3"
            ' reads as zero and is then caught by the OK check.
            Double.TryParse(Me.tubeLengthTextBox.Text, length)
            Return length
        End Get
        Set(ByVal value As Double)
            ' The format gives at least one integer digit and two decimals, so 3.456 is shown as
            ' "3.46".
            Me.tubeLengthTextBox.Text = value.ToString(_formatText)
        End Set
    End Property

 
    Private Sub textBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tubeLengthTextBox.KeyPress
        ' 入力チェック
        ' 数字と小数点、deleteキー押下以外の時は、イベントをキャンセルする
        If ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And (e.KeyChar <> ControlChars.Back) And (e.KeyChar <> "."c) Then
            ' イベントをキャンセル
            e.Handled = True
        Else
            ' そのまま
        End If
    End Sub

    Public ReadOnly Property CancelDirectInput() As Boolean
        Get
            Return Me.cancelDirectInputCheckBox.Checked
        End Get
    End Property

#End Region

#Region "EVENT PROCEDURES"

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        If Not CancelDirectInput AndAlso TubeLength = 0.0 Then
            tubeLengthTextBox.Focus()
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_配管長の長さの入力, 6), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Setting None keeps the modal dialog open so the user can correct the entry.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub heightTextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tubeLengthTextBox.GotFocus
        ' Selecting everything on focus lets typing replace the old value instead of appending to
        ' it.
        Me.tubeLengthTextBox.SelectAll()
    End Sub

    Private Sub this_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Skipped in the designer, where _root is Nothing.
        If Me.DesignMode = False Then
            Me.MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

#End Region

#Region "MEMBER VARIABLES"

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    Private _saveSize As Size = Nothing

#End Region


End Class
End Namespace
