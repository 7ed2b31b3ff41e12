' A dialog for choosing the power supply wiring type, with two distance radio buttons plus a
' wiring group of two-wire and four-wire buttons. The PowerSupplyWiringTypeKey property converts
' between the checked buttons and a wiring-type key. AllowTriple disables the three-wire and
' four-wire choices. The constructor shows a wait cursor, and this_Load restores it.
' InitializeOfDialog should run before the dialog is shown, because this_Load applies _saveSize as
' the minimum size.
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Partial Friend Class PowerSupplyWiringTypeSelectDialog
    Inherits Form

    Protected _root As Root = Nothing
    Protected _document As Document = Nothing

    ''' <summary>
    ''' Stays 0 by 0 until InitializeOfDialog stores the form size, so loading without that call
    ''' leaves no effective minimum size.
    ''' </summary>
    Private _saveSize As Size = New Size

    ''' <summary>
    ''' Load and FormClosed handlers are attached here rather than through Handles clauses.
    ''' </summary>
    Public Sub New(ByVal root As Root)
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument

        AddHandler Load, AddressOf Me.this_Load
        AddHandler FormClosed, AddressOf Me.this_FormClosed

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Protected _allowTriple As Boolean = True

    ''' <summary>
    ''' Turning this off also moves any selection that is now disabled: a checked under80 button
    ''' becomes over80, and a checked four-wire button becomes two-wire.
    ''' </summary>
    Public Property AllowTriple() As Boolean
        Get
            Return _allowTriple
        End Get
        Set(ByVal value As Boolean)
            _allowTriple = value
            Me.under80meterRadioButton.Enabled = _allowTriple
            Me.fourWireRadioButton.Enabled = _allowTriple

            If Not _allowTriple And Me.under80meterRadioButton.Checked Then
                Me.over80meterRadioButton.Checked = True
            End If

            If Not _allowTriple And Me.fourWireRadioButton.Checked Then
                Me.twoWireRadioButton.Checked = True
            End If
        End Set
    End Property

    Public Property PowerSupplyWiringTypeKey() As PpgGlobalModule.PowerSupplyWiringTypeKeys
        Get
            ' The under-80 button wins over the wiring group, and with over-80 chosen and two-wire
            ' not checked, the result is 4線式.
            If Me.under80meterRadioButton.Checked Then
                Return PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線3線式
            ElseIf Me.twoWireRadioButton.Checked Then
                Return PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線2線式
            Else
                Return PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線4線式
            End If
        End Get
        Set(ByVal value As PpgGlobalModule.PowerSupplyWiringTypeKeys)
            ' Only meterRadioButton_Click changes wiringTypeGroupBox.Enabled, so this setter
            ' leaves the group's enabled state as it was.
            Select Case value
                Case PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線3線式
                    Me.under80meterRadioButton.Checked = True
                Case PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線2線式
                    Me.over80meterRadioButton.Checked = True
                    Me.twoWireRadioButton.Checked = True
                Case PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線4線式
                    Me.over80meterRadioButton.Checked = True
                    Me.fourWireRadioButton.Checked = True
            End Select
        End Set
    End Property

    Private Sub meterRadioButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles under80meterRadioButton.Click, over80meterRadioButton.Click
        ' The wiring group is enabled only after the over-80 button is clicked; clicking under-80
        ' disables it.
        Me.wiringTypeGroupBox.Enabled = sender Is Me.over80meterRadioButton
    End Sub

    Private Sub this_Load(sender As Object, e As EventArgs)
        If Not Me.DesignMode Then
            Me.MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs)
        If Me.FormBorderStyle = FormBorderStyle.Sizable Or Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    Public Function InitializeOfDialog() As Boolean
        If DesignMode Then
            Return False
        End If

        Return Me.InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' 各パラメータを初期化する処理(ダイアログ起動用)
    ''' </summary>
    ''' <param name="document">ドキュメント</param>
    ''' <returns>初期化成否</returns>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If DesignMode Then
            Return False
        End If

        Dim result As Boolean = False
        If _root.MainWindow Is Nothing Then
        Else
            _root.BeginWaitCursor()

            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If

            ' Both the saved size and the minimum size take the current size, so this_Load keeps
            ' the dialog from shrinking below it.
            _saveSize = Me.Size
            Me.MinimumSize = Me.Size

            result = True
        End If
        Return result
    End Function

End Class
End Namespace
