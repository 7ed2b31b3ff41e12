' A dialog for editing a drawing page's paper type, orientation, width/height and scale. The
' constructor fills the controls from an SdoPage through LoadData. Changing the paper combo or an
' orientation radio button re-runs LoadPaperOrientationAndSize, so the size boxes and their
' editability follow the selection. OK runs IsValidate and keeps the form open when it fails.
' SaveProperties copies the controls back into a page, and the fixed button, after a confirmation,
' stores the same values through AppConfig.
Imports Belnedex.Utilities
Imports Belnedex.DrawingObjects.BaseCollections
Imports Lorvolin.AppConfig
Imports Belnedex.DrawingObjects

Namespace DialogObjects
Public Class DrawingPaperSizeDialog

    ''' <summary>
    ''' Upper bound for the scale: sample scales above it are left out of the list, and IsValidate
    ''' rejects a typed scale above it.
    ''' </summary>
    Private Const _maxScaleValue As Integer = 500

    ''' <summary>
    ''' Source of the message texts and of AppConfig, used by the validation and fixed-button
    ''' handlers; set once in the constructor.
    ''' </summary>
    Protected _root As Root = Nothing

    Public Sub New(ByVal root As Root, _
                   ByVal page As SdoPage, _
                   ByVal isEditScale As Boolean, _
                   ByVal isVisibleFixedButton As Boolean)

        InitializeComponent()

        _root = root
        _root.TextManager.InitializeWindow(Me)

        _scaleComboBox.Enabled = isEditScale
        _fixedButton.Visible = isVisibleFixedButton

        LoadData(page)

    End Sub

    ''' <summary>
    ''' Works on SdoPage rather than the dialog's own state, so it must run after
    ''' InitializeComponent has created the controls.
    ''' </summary>
    Private Sub LoadData(ByVal page As SdoPage)

        Me._paperComboBox.Items.Clear()
        For Each paper As SdoPaper In SdoConstants.Papers
            Me._paperComboBox.Items.Add(paper)
        Next
        Me._paperComboBox.SelectedItem = page.Paper

        ' The SelectedItem assignment above can already raise SelectedIndexChanged while the radio
        ' buttons and size boxes are still unset, so this call reapplies the page's real
        ' orientation and stored size.
        Me.LoadPaperOrientationAndSize(page.Paper, page.PaperOrientation, page.PaperOriginalSize)

        Dim scaleList As New SortedList(Of Integer, String)
        For Each item As String In SdoConstants.PaperScaleSamples
            If IsNumeric(item) AndAlso CInt(item) <= _maxScaleValue Then
                ' Integer keys make the SortedList order the scales numerically: "50", "200" and
                ' the added "150" list as 50, 150, 200 rather than in text order.
                scaleList.Add(CInt(item), item)
            End If
        Next
        scaleList.Add(150, "150")
        For Each scale As String In scaleList.Values
            Me._scaleComboBox.Items.Add(scale)
        Next
        ' Setting Text instead of SelectedItem lets a page scale that is not in the list still
        ' appear.
        _scaleComboBox.Text = page.PaperScale.ToString()

    End Sub

    Private Sub LoadPaperOrientationAndSize(ByVal paper As SdoPaper, ByVal paperOrientation As SdoPaperOrientations, ByVal paperOriginalSize As Size)

        ' The Original key is the user-defined size: orientation does not apply, and the width and
        ' height come from the stored size and can be edited.
        If paper.Key = SdoPaperKeys.Original Then

            Me._paperOrientationLandscapeRadioButton.Enabled = False
            ' With both buttons unchecked, GetPaperOrientation falls back to Landscape, and that
            ' is the value saved for an Original paper.
            Me._paperOrientationLandscapeRadioButton.Checked = False
            Me._paperOrientationPortraitRadioButton.Enabled = False
            Me._paperOrientationPortraitRadioButton.Checked = False

            _paperWidthTextBox.ReadOnly = False
            _paperWidthTextBox.Text = paperOriginalSize.Width.ToString()
            _paperHeightTextBox.ReadOnly = False
            _paperHeightTextBox.Text = paperOriginalSize.Height.ToString()

        Else

            If paperOrientation = SdoPaperOrientations.Landscape Then

                ' Checking a radio button raises CheckedChanged, whose handler calls this method
                ' again with the same paper; that nested call completes before the code below
                ' runs.
                If Not Me._paperOrientationLandscapeRadioButton.Checked Then
                    Me._paperOrientationLandscapeRadioButton.Checked = True
                End If

            Else

                If Not Me._paperOrientationPortraitRadioButton.Checked Then
                    Me._paperOrientationPortraitRadioButton.Checked = True
                End If
            End If

            Me._paperOrientationLandscapeRadioButton.Enabled = True
            Me._paperOrientationPortraitRadioButton.Enabled = True

            Me._paperWidthTextBox.ReadOnly = True
            Me._paperHeightTextBox.ReadOnly = True

            ' Landscape swaps the paper's dimensions: for a paper whose Width is 210 and Height
            ' 297, the boxes show width 297 and height 210.
            If paperOrientation = SdoPaperOrientations.Landscape Then
                ' 横置き
                Me._paperWidthTextBox.Text = paper.Height.ToString()
                Me._paperHeightTextBox.Text = paper.Width.ToString()
            Else
                ' 縦置き
                Me._paperWidthTextBox.Text = paper.Width.ToString()
                Me._paperHeightTextBox.Text = paper.Height.ToString()
            End If

        End If

    End Sub

    Private Function GetPaper() As SdoPaper
        Return CType(_paperComboBox.SelectedItem, SdoPaper)
    End Function

    ''' <summary>
    ''' Only a checked portrait button gives Portrait; any other state, including neither button
    ''' checked, gives Landscape.
    ''' </summary>
    Private Function GetPaperOrientation() As SdoPaperOrientations
        Dim paperOrientation As SdoPaperOrientations = SdoPaperOrientations.Landscape
        If _paperOrientationPortraitRadioButton.Checked Then paperOrientation = SdoPaperOrientations.Portrait
        Return paperOrientation
    End Function

    Private Function GetPaperOriginalSize() As Size
        Return New Size(ConvertValue.ToInt(_paperWidthTextBox.Text), ConvertValue.ToInt(_paperHeightTextBox.Text))
    End Function

    Private Function GetPaperScale() As Double
        Return ConvertValue.ToDouble(_scaleComboBox.Text)
    End Function

    ''' <summary>
    ''' Writes the dialog's values into the page, then raises the page's paper-info-changed
    ''' notification once all fields are set.
    ''' </summary>
    Public Sub SaveProperties(ByVal page As SdoPage)

        page.PaperKey = GetPaper().Key
        page.PaperOrientation = GetPaperOrientation()
        ' The custom size is written only for Original, so saving a standard paper leaves the
        ' page's stored custom size unchanged.
        If page.PaperKey = SdoPaperKeys.Original Then
            page.PaperOriginalSize = GetPaperOriginalSize()
        End If
        page.PaperScale = GetPaperScale()

        page.OnPaperInfoChanged(EventArgs.Empty)

    End Sub


    Private Sub paperComboBox_SelectedIndexChanged(ByVal sender As Object, _
                                                   ByVal e As EventArgs) Handles _paperComboBox.SelectedIndexChanged

        ' Passes the sizes currently in the boxes, so switching from a standard paper to Original
        ' starts from that paper's displayed dimensions rather than the page's stored custom size.
        LoadPaperOrientationAndSize(GetPaper(), GetPaperOrientation(), GetPaperOriginalSize())

    End Sub

    Private Sub paperOrientationRadioButton_CheckedChanged(ByVal sender As Object, _
                                                           ByVal e As EventArgs) _
                                                           Handles _paperOrientationPortraitRadioButton.CheckedChanged, _
                                                                   _paperOrientationLandscapeRadioButton.CheckedChanged

        ' CheckedChanged fires for the button being cleared and the one being set; acting only on
        ' the checked one reloads once per switch.
        If CType(sender, RadioButton).Checked Then
            LoadPaperOrientationAndSize(GetPaper(), GetPaperOrientation(), GetPaperOriginalSize())
        End If

    End Sub

    Private Function IsValidate() As Boolean

        Dim isOK As Boolean = True


        ' 2014.01.16
        ' ユーザー定義用紙の制限を20mm～2000mm -> 10mm～2000mmに変更する
        If Not _paperWidthTextBox.ReadOnly Then

            ' The size boxes are writable only for Original, so only a user-defined size is
            ' range-checked. Width is checked before height, and the first value outside 10–2000
            ' inclusive (for example 5 or 2001) shows one message, takes the focus and stops the
            ' loop.
            For i As Integer = 0 To 1
                Dim targetTextBox As TextBox = Nothing
                If i = 0 Then
                    targetTextBox = _paperWidthTextBox
                Else
                    targetTextBox = _paperHeightTextBox
                End If

                If targetTextBox.Enabled Then
                    Dim value As Integer = ConvertValue.ToInt(targetTextBox.Text)
                    If value < 10 OrElse 2000 < value Then
                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 12) & _
                                        10.ToString() & _
                                        " ～ " & _
                                        2000.ToString() & _
                                        _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 14), _
                                        Application.ProductName, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Exclamation)
                        targetTextBox.Select()
                        isOK = False
                        Exit For
                    End If
                End If
            Next

        End If

        ' The scale is checked only after the sizes pass, so at most one message appears per OK
        ' press; its accepted range is 1 to _maxScaleValue.
        If isOK Then
            Dim value As Integer = ConvertValue.ToInt(_scaleComboBox.Text)
            If value < 1 OrElse _
               _maxScaleValue < value Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 13) & _
                                1.ToString() & _
                                " ～ " & _
                                _maxScaleValue.ToString() & _
                                _root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 14), _
                                Application.ProductName, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                _scaleComboBox.Select()
                isOK = False
            End If
        End If

        Return isOK

    End Function

    Private Sub okButton_Click(ByVal sender As Object, _
                               ByVal e As EventArgs) Handles _okButton.Click

        ' Setting DialogResult to OK closes the modal form, while None keeps it open for
        ' correction.
        If IsValidate() Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.None
        End If

    End Sub

    Private Sub fixedButton_Click(ByVal sender As Object, _
                                  ByVal e As EventArgs) Handles _fixedButton.Click

        ' Asks for confirmation, then saves the current selection as the configuration's paper
        ' data. Unlike SaveProperties, it does not call IsValidate and always includes the
        ' width/height from the boxes.
        If MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_図面用紙設定, 15), _
                           Application.ProductName, _
                           MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Exclamation) = DialogResult.Yes Then

            Dim paperDatas As New DrawingPaperSizeDatas()
            paperDatas.PaperKey = GetPaper().Key
            paperDatas.PaperOrientation = GetPaperOrientation()
            paperDatas.PaperOriginalSize = GetPaperOriginalSize()
            paperDatas.PaperScale = ConvertValue.ToDouble(_scaleComboBox.Text)

            _root.AppConfig.SetDrawingPaperSizeDatas(paperDatas)

        End If


    End Sub

End Class
End Namespace
