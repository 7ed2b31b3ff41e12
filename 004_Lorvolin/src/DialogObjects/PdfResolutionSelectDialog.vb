' Modal dialog offering PDF resolutions from 300 down to 100 DPI in steps of 50; the caller reads
' the choice back through DPI after the OK or Cancel handler sets DialogResult and hides the form.
' Each combo entry is a QualityItem that pairs a label with its DPI, and the combo displays the
' label through ToString. The label text and the combo font switch between Japanese and English
' according to Root.ApplicationMode.
Namespace DialogObjects
Public Class PdfResolutionSelectDialog
    Public Sub New(ByVal root As Root)
        InitializeComponent()

        root.TextManager.InitializeWindow(Me)

        _qualityComboBox.Font = New Font(If(root.ApplicationMode = Root.ApplicationModeKeys.国内, "MS ゴシック", "MS Gothic"), 9)
        _qualityComboBox.Items.Clear()
        ' Produces 300, 250, 200, 150 and 100. Only 300, 200 and 100 get a quality suffix, so 250
        ' is shown as "250 DPI ".
        For dpi As Integer = 300 To 100 Step -50
            Dim text As String = dpi.ToString & " DPI "
            Select Case dpi
                Case 300
                    text = text & If(root.ApplicationMode = Root.ApplicationModeKeys.国内, "(高品質)", "(High Quality)")
                Case 200
                    text = text & If(root.ApplicationMode = Root.ApplicationModeKeys.国内, "(中品質)", "(Middle Quality)")
                Case 100
                    text = text & If(root.ApplicationMode = Root.ApplicationModeKeys.国内, "(低品質)", "(Low Quality)")
            End Select
            _qualityComboBox.Items.Add(New QualityItem(text, dpi))
            ' 150 is the fourth item added, so the default selection is index 3.
            If dpi = 150 Then _qualityComboBox.SelectedIndex = _qualityComboBox.Items.Count - 1
        Next
    End Sub

    Public Property DPI As Integer
        Get
            ' Relies on an item being selected, which the constructor sets to 150.
            Return CType(_qualityComboBox.SelectedItem, QualityItem).Dpi
        End Get
        Set(ByVal value As Integer)
            ' A value that is not in the list leaves the current selection unchanged; for example,
            ' 120 keeps 150 selected.
            For Each item As QualityItem In _qualityComboBox.Items
                If item.Dpi = value Then
                    _qualityComboBox.SelectedItem = item
                    Exit Property
                End If
            Next
        End Set
    End Property

#Region " EVENT PROCODURES"


    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

#End Region

    Private Class QualityItem
        Public _text As String = ""
        Public _dpi As Integer = 0
        Public Sub New(ByVal text As String, ByVal dpi As Integer)
            _text = text
            _dpi = dpi
        End Sub
        Public ReadOnly Property Dpi() As Integer
            Get
                Return _dpi
            End Get
        End Property
        Public ReadOnly Property Text() As String
            Get
                Return _text
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return _text
        End Function
    End Class

End Class
End Namespace
