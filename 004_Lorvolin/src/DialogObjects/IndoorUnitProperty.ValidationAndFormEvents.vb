' Code-behind for the indoor unit property dialog: it validates and normalises what the user
' types, keeps linked fields in step, and positions and sizes the form. The temperature boxes
' check each value against the active system's inside-temperature limits, then derive the partner
' humidity or wet-bulb value for the same season. The three elevation boxes are tied together
' through the unit's floor level and the outdoor units' elevation, so editing one rewrites the
' other two. InitializeOfDialog must run before the form loads, because it binds the document and
' records the size that this_Load applies as the minimum size.
Option Explicit On
Option Strict On

Imports Lorvolin.Permissions
Imports C1.Win.C1List
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Utilitys

Namespace DialogObjects
Partial Friend Class IndoorUnitProperty
    Inherits Form

    ''' <summary>
    ''' リモコンコンボの種類
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum CategoryKeys As Integer
        [WiredRemoCon] = 0
        [WirelessRemoCon]
        [Sensor]
        [SeriPara]
        [Adapter]
        [ZoneControlBox] = 5
    End Enum

    ''' <summary>
    '''  Checks the number in the assigned high and low range.
    ''' </summary>
    ''' <param name="text">TextBox.</param> 
    ''' <param name="digits">the number of digit.</param> 
    ''' <param name="lowerLimit">the lower limit.</param> 
    ''' <param name="upperLimit">the upper limit.</param> 
    ''' <remarks></remarks>
    Private Function NumberCheck(ByVal text As TextBox, ByVal digits As Integer, _
        ByVal lowerLimit As Double, ByVal upperLimit As Double, _
        ByVal objName As String) As Boolean

        ' An empty box counts as valid and is left untouched, so callers must treat blank as "no
        ' value" themselves.
        If (text.Text.Length = 0) Then
            Return True

        ElseIf (IsNumeric(text.Text) = False) Then

            ' Focus goes back to the box before the warning, so the user returns to the field that
            ' failed.
            text.Focus()
            MessageBox.Show(String.Format( _
                                   "{0}の入力値が正しくありません。", objName), _
                                   Application.ProductName, _
                                   MessageBoxButtons.OK, _
                                   MessageBoxIcon.Warning)

            Return False

        Else
            Dim number As Double = ConvertValue.ToDouble(text.Text)

            ' Both limits are inclusive, so a value equal to lowerLimit or upperLimit passes.
            If (number < lowerLimit) Or (upperLimit < number) Then

                text.Focus()
                MessageBox.Show(String.Format( _
                                       "{0}が範囲外です。", objName), _
                                       Application.ProductName, _
                                       MessageBoxButtons.OK, _
                                       MessageBoxIcon.Warning)

                Return False

            ElseIf (SmallNumberDigits(number) > digits) Then

                text.Focus()
                MessageBox.Show(String.Format( _
                                       "{0}の小数点以下の桁数が正しくありません。", objName), _
                                       Application.ProductName, _
                                       MessageBoxButtons.OK, _
                                       MessageBoxIcon.Warning)

                Return False

            Else
                'validate입력값
                text.Text = number.ToString()

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Counts the characters after the "." in the Double's default string form. For example, 12.25
    ''' gives "12.25": the length is 5 and the dot is at index 2, so 3 characters follow it and the
    ''' result is 2. A whole number such as 3 has no dot and returns 0.
    ''' </summary>
    Public Function SmallNumberDigits(ByVal val As Double) As Integer
        Dim ln As Integer = val.ToString().Length
        Dim idx As Integer = val.ToString().IndexOf(".")
        If idx = -1 Then Return 0
        idx = idx + 1
        If ln = idx Then
            Return 0
        End If
        Return val.ToString().Substring(idx, ln - idx).Length
    End Function

    ''' <summary>
    ''' 実行時の負荷計算画面で入力された座標値が範囲内かチェックする.
    ''' </summary>
    ''' <param name="sender">Objects That Inherit the TextBoxBase Class.</param> 
    ''' <param name="e">CancelEventArgs.</param> 
    ''' <remarks></remarks>
    Private Sub OnTemperatureValidating(ByVal sender As Object, _
        ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles rhSummerTextBox.Validating, _
                rhWinterTextBox.Validating, _
                wbWinterTextBox.Validating, _
                dbWinterTextBox.Validating, _
                wbSummerTextBox.Validating, _
                dbSummerTextBox.Validating

        ' The bounds come from the active system each time, so a change to that system's limits
        ' takes effect on the next validation.
        Dim maxInsideTemperature As Temperature = _document.ActiveSystem.GetMaxInsideTemperature()
        Dim minInsideTemperature As Temperature = _document.ActiveSystem.GetMinInsideTemperature()
        Dim minimum As Double = 0.0
        Dim maximum As Double = 0.0
        Dim inputValue As Double = ConvertValue.ToDouble(CType(sender, TextBox).Text)
        Dim txtBox As TextBox = CType(sender, TextBox)

        ' Each of the six handled boxes takes the summer or winter DB, WB or RH bound that matches
        ' it. Any other sender would leave both bounds at 0.
        If (sender Is (dbSummerTextBox)) Then
            minimum = minInsideTemperature.DB.Summer
            maximum = maxInsideTemperature.DB.Summer
        ElseIf (sender Is (dbWinterTextBox)) Then
            minimum = minInsideTemperature.DB.Winter
            maximum = maxInsideTemperature.DB.Winter
        ElseIf (sender Is (wbSummerTextBox)) Then
            minimum = minInsideTemperature.WB.Summer
            maximum = maxInsideTemperature.WB.Summer
        ElseIf (sender Is (wbWinterTextBox)) Then
            minimum = minInsideTemperature.WB.Winter
            maximum = maxInsideTemperature.WB.Winter
        ElseIf (sender Is (rhSummerTextBox)) Then
            minimum = minInsideTemperature.RH.Summer
            maximum = maxInsideTemperature.RH.Summer
        ElseIf (sender Is (rhWinterTextBox)) Then
            minimum = minInsideTemperature.RH.Winter
            maximum = maxInsideTemperature.RH.Winter
        Else
            ' none
        End If

        ' The raw typed value is compared before any Localize conversion. A value out of range
        ' selects all the box text, shows two texts from TextManager (the second formatted with
        ' the minimum and maximum), and cancels validation so focus stays in the box.
        If (inputValue < minimum) Or (maximum < inputValue) Then
            Dim text2 As String = _root.TextManager.GetText(16401)
            Dim text3 As String = _root.TextManager.GetFormattedText(16402, New String() {minimum.ToString(), maximum.ToString()})
            txtBox.SelectionStart = 0
            txtBox.SelectionLength = txtBox.TextLength
            MessageBox.Show(text2 & vbCrLf & text3, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' 値を変更して戻る
            e.Cancel = True
            Return
        End If

        Dim calc As New DocumentObjects.CalcTemperature()
        Dim db As Double = 0
        Dim wb As Double = 0
        Dim rh As Double = 0
        Dim isSummer As Boolean = False
        Dim isRH As Boolean = False

        ' db, wb, rh 限界値計算
        If sender Is dbSummerTextBox Or sender Is wbSummerTextBox Or sender Is rhSummerTextBox Then
            db = Localize.GetTemperature(ConvertValue.ToDouble(dbSummerTextBox.Text))
            wb = Localize.GetTemperature(ConvertValue.ToDouble(wbSummerTextBox.Text))
            rh = ConvertValue.ToDouble(rhSummerTextBox.Text)
            isSummer = True
        Else
            db = Localize.GetTemperature(ConvertValue.ToDouble(dbWinterTextBox.Text))
            wb = Localize.GetTemperature(ConvertValue.ToDouble(wbWinterTextBox.Text))
            rh = ConvertValue.ToDouble(rhWinterTextBox.Text)
        End If

        ' Editing RH keeps RH and recomputes WB from DB, WB and RH. Editing DB or WB recomputes RH
        ' from DB and WB. For example, a change to dbSummerTextBox recomputes rhSummerTextBox.
        If sender Is rhSummerTextBox Or sender Is rhWinterTextBox Then
            isRH = True
            wb = calc.GetWB(db, wb, rh)
        Else
            rh = calc.GetRH(db, wb)
        End If

        ' Only the derived partner box of the same season is rewritten: WB to one decimal through
        ' ConvertFormat, RH to a whole number.
        If isSummer Then
            If isRH Then
                Me.wbSummerTextBox.Text = wb.ToString(PpgGlobalModule.ConvertFormat("0.0"))
            Else
                Me.rhSummerTextBox.Text = rh.ToString("0")
            End If
        Else
            If isRH Then
                Me.wbWinterTextBox.Text = wb.ToString(PpgGlobalModule.ConvertFormat("0.0"))
            Else
                Me.rhWinterTextBox.Text = rh.ToString("0")
            End If
        End If

        ' The edited box itself is reformatted last. RH boxes become integers, and the others get
        ' one decimal place; for example, "25" in a DB box becomes "25.0".
        If sender Is rhSummerTextBox Or sender Is rhWinterTextBox Then
            txtBox.Text = ConvertValue.ToInt(txtBox.Text).ToString("0")
        Else
            txtBox.Text = ConvertValue.ToDouble(txtBox.Text).ToString("0.0")
        End If
    End Sub

    ''' <summary>
    ''' 実行時の負荷計算画面で使われているtextbox入力可能文字を指定する
    ''' </summary>
    ''' <param name="sender">Objects That Inherit the TextBoxBase Class.</param> 
    ''' <param name="e">KeyPressEventArgs.</param> 
    ''' <remarks></remarks>
    Private Sub textBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' 湿度が[rh]の場合はイメージではない為、整数型である
        If sender Is rhSummerTextBox Or sender Is rhWinterTextBox Or sender Is orderTextBox Then
            If (e.KeyChar < "0"c Or "9"c < e.KeyChar) And Not e.KeyChar = vbBack Then
                e.Handled = True
            End If
        Else
            If (e.KeyChar < "0"c Or "9"c < e.KeyChar) And Not e.KeyChar = vbBack And Not e.KeyChar = "." And Not e.KeyChar = "-" Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' 実行時の負荷計算画面で変更されたテキストを代入する
    ''' </summary>
    ''' <param name="sender">Objects That Inherit the TextBoxBase Class.</param> 
    ''' <param name="e">CancelEventArgs.</param> 
    ''' <remarks></remarks>
    Private Sub textBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Any text that Double.TryParse rejects, including an empty box, is replaced with "0".
        ' Validation is never cancelled here.
        Dim value As String = CType(sender, TextBox).Text
        Dim converted As Double = 0.0
        If Not Double.TryParse(value, converted) Then
            CType(sender, TextBox).Text = "0"
        End If
    End Sub

    Private Sub drawingNoText_input(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles drawingNumberTextBox.KeyPress
        ' The 16-byte Shift_JIS limit applies only in the 国内 application mode. Backspace returns
        ' early, so deleting is always allowed.
        If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
            If e.KeyChar = Chr(Keys.Back) Then Return
            ' The new length is measured as if the key were appended at the end, whatever the
            ' caret position.
            Dim s As String = Me.drawingNumberTextBox.Text + e.KeyChar
            ' Full-width characters count as two bytes. For example, with 15 bytes already
            ' entered, typing one full-width character makes 17 bytes: the key is discarded, and
            ' the loop below trims characters from the end until the text fits in 16 bytes.
            If (System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(s) > 16) Then
                e.Handled = True
                Dim ss As String = ""
                For ix As Integer = s.Length To 1 Step -1
                    ss = s.Substring(0, ix)
                    If (System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(ss) <= 16) Then
                        Me.drawingNumberTextBox.Text = ss
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as the drawing number limit, but on the room name combo with a 32-byte
    ''' Shift_JIS limit, again only in 国内 mode.
    ''' </summary>
    Private Sub roomNameText_Input(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles roomNameComboBox.KeyPress
        If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
            If e.KeyChar = Chr(Keys.Back) Then Return
            Dim s As String = Me.roomNameComboBox.Text + e.KeyChar
            If (System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(s) > 32) Then
                e.Handled = True
                Dim ss As String = ""
                For ix As Integer = s.Length To 1 Step -1
                    ss = s.Substring(0, ix)
                    If (System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(ss) <= 32) Then
                        Me.roomNameComboBox.Text = ss
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub IndoorUnitProperty_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The saved location is applied first, then passed to SetFormPosInScreen, which
        ' InitializeForm also calls after centring.
        Me.Location = _root.AppConfig.GetFormLocation(Me)
        _root.AppConfig.SetFormPosInScreen(Me)
    End Sub

    Private Sub me_closing(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosing
        ' In 国内 mode, each division item whose text starts with "旧機種" has every "旧機種 - " in its
        ' text removed on closing. The item objects are changed in place.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' 機種一覧 旧機種は選択して閉じさせない
            For Each item As FixedIndoorUnitDivision In divisionComboBox.Items
                If item.Text.StartsWith("旧機種") Then
                    item.Text = Replace(item.Text, "旧機種 - ", "")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Initializes form elements.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForm()
        If (Me.DesignMode = False) Then

            ' Centres the form on MainWindow using integer division. For example, with MainWindow
            ' at X = 100 and width 1000 and a form width of 400, X becomes 100 + 600 \ 2 = 400.
            Me.Location = New System.Drawing.Point( _
                    (_root.MainWindow.Location.X + (_root.MainWindow.Width - Me.Size.Width) \ 2), _
                    (_root.MainWindow.Location.Y + (_root.MainWindow.Height - Me.Size.Height) \ 2))

            _root.AppConfig.SetFormPosInScreen(Me)

        End If
    End Sub

    ''' <summary>
    ''' Execute processing at the time of FormLoad.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub this_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (Me.DesignMode = False) Then

            ' _saveSize is recorded by InitializeOfDialog, so that call must come first for this
            ' minimum to mean the dialog's initial size.
            Me.MinimumSize = _saveSize

            'カーソル遷移
            _root.MainWindow.Cursor = Cursors.Default

        End If
    End Sub

    ''' <summary>
    ''' Execute processing at the time of FormClose.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub this_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    End Sub

    ''' <summary>
    ''' 指定したドキュメントを初期表示データにしたダイアログ初期化処理.
    ''' </summary>
    ''' <returns>Return True if successfully initializing, return False on initialization.</returns>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog() As Boolean
        ' Passing Nothing makes the overload below fall back to _root.ActiveDocument.
        If (Me.DesignMode = True) Then
            Return False

        Else
            Return InitializeOfDialog(Nothing)

        End If
    End Function

    ''' <summary>
    ''' 指定したドキュメントを初期表示データにしたダイアログ初期化処理.
    ''' </summary>
    ''' <param name="document">Document.</param> 
    ''' <returns>Return True if successfully initializing, return False on initialization.</returns>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If (Me.DesignMode = True) Then
            Return False

        Else
            Dim isSuccess As Boolean = False

            ' Without MainWindow, nothing is bound and the call returns False, so the caller must
            ' not show the dialog on that result.
            If (_root.MainWindow IsNot Nothing) Then
                ' The wait cursor started here is set back to Default on MainWindow by this_Load.
                _root.BeginWaitCursor()

                _document = document
                If (_document Is Nothing) Then
                    _document = _root.ActiveDocument
                End If

                ' The current size becomes the minimum, so the dialog can grow but never shrink
                ' below its designed size.
                _saveSize = Me.Size
                Me.MinimumSize = Me.Size

                isSuccess = True
            End If

            Return isSuccess

        End If
    End Function

    ''' <summary>
    ''' The three elevation boxes keep two relations: aboveGround = floor level + aboveFloor, and
    ''' differenceOU = outdoor-unit elevation − aboveGround. They are recalculated only in 平面図
    ''' drawing mode with a unit and a document bound, and an empty box leaves the others as they
    ''' are.
    ''' </summary>
    Private Sub aboveGroundTextBox_Validating( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles aboveGroundTextBox.Validating

        Dim aboveGround As String = aboveGroundTextBox.Text
        If (aboveGround = "") Then
        Else
            Dim doubleAboveGround As Double = ConvertValue.ToDouble(aboveGround)

            If Not _indoorUnit Is Nothing AndAlso Not _document Is Nothing Then
                If _document.ActiveSystem.DrawingMode = DrawingModeKeys.平面図 Then
                    Dim ouElevationAboveGround As Double = _document.ActiveSystem.OutdoorUnits.ElevationAboveGround
                    ' For example, with a floor level of 3.0, 5.5 above ground and an outdoor-unit
                    ' elevation of 10.0, above floor becomes 2.5 and the difference to the outdoor
                    ' unit becomes 4.5.
                    Dim newAboveFloor As Double = doubleAboveGround - _document.Floors(_indoorUnit.Floor.Key).GetFloorLevel
                    Dim newDifferenceOU As Double = ouElevationAboveGround - doubleAboveGround
                    aboveFloorTextBox.Text = newAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                    differenceOUTextBox.Text = newDifferenceOU.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                End If
            End If
        End If
    End Sub

    Private Sub aboveFloorTextBox_Validating( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles aboveFloorTextBox.Validating

        Dim aboveFloor As String = aboveFloorTextBox.Text
        If (aboveFloor = "") Then
        Else
            Dim doubleAboveFloor As Double = ConvertValue.ToDouble(aboveFloor)

            If Not _indoorUnit Is Nothing AndAlso Not _document Is Nothing Then
                If _document.ActiveSystem.DrawingMode = DrawingModeKeys.平面図 Then
                    Dim ouElevationAboveGround As Double = _document.ActiveSystem.OutdoorUnits.ElevationAboveGround
                    ' The reverse of the above-ground case: for example, floor level 3.0 plus 2.5
                    ' above floor gives 5.5 above ground, and 10.0 − 5.5 gives a difference of
                    ' 4.5.
                    Dim newAboveGround As Double = _document.Floors(_indoorUnit.Floor.Key).GetFloorLevel + doubleAboveFloor
                    Dim newDifferenceOU As Double = ouElevationAboveGround - newAboveGround
                    aboveGroundTextBox.Text = newAboveGround.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                    differenceOUTextBox.Text = newDifferenceOU.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                End If
            End If
        End If
    End Sub

    Private Sub differenceOUTextBox_Validating( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles differenceOUTextBox.Validating

        Dim differenceOU As String = differenceOUTextBox.Text
        If (differenceOU = "") Then
        Else
            Dim doubleDifferenceOU As Double = ConvertValue.ToDouble(differenceOU)

            If Not _indoorUnit Is Nothing AndAlso Not _document Is Nothing Then
                If _document.ActiveSystem.DrawingMode = DrawingModeKeys.平面図 Then
                    ' Above ground is derived from the outdoor-unit elevation first, then above
                    ' floor is taken from it. For example, 10.0 − 4.5 = 5.5, and 5.5 − 3.0 = 2.5.
                    Dim newAboveGround As Double = _document.ActiveSystem.OutdoorUnits.ElevationAboveGround - doubleDifferenceOU
                    Dim newAboveFloor As Double = newAboveGround - _document.Floors(_indoorUnit.Floor.Key).GetFloorLevel
                    aboveGroundTextBox.Text = newAboveGround.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                    aboveFloorTextBox.Text = newAboveFloor.ToString(PpgGlobalModule.ConvertFormat("0.0"))
                End If
            End If
        End If
    End Sub

    Private Sub _mainRmC1Combo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles _mainRmC1Combo.SelectionChangeCommitted
        ' The dependent combos are refreshed in order: main options, then sub remote, then sub
        ' options. Column 2 of the selected row is shown on _testLabel.
        RefreshMainRemoteOptionCombo()
        RefreshSubRemoteCombo()
        RefreshSubRemoteOptionCombo()
        _testLabel.Text = CStr(_mainRmC1Combo.GetItemText(_mainRmC1Combo.SelectedIndex, 2))

        Dim mainSelectedRm = Me.GetSelectMainRm()

        If Not mainSelectedRm Is Nothing Then
            ' A key of 0 means there is no default wireless sender, so the option combo is left as
            ' the refresh set it.
            If mainSelectedRm.DefaultWirelessSenderKey <> 0 Then
                If _mainRmOptionList.ContainsKey(mainSelectedRm.DefaultWirelessSenderKey) Then
                    ' Index 計算
                    Dim indexItem = New List(Of Integer)(_mainRmOptionList.Keys)
                    Dim defIndex = indexItem.IndexOf(mainSelectedRm.DefaultWirelessSenderKey)

                    ' The combo row is the key's position in the option list plus one, so key-list
                    ' position 0 maps to combo row 1.
                    _mainRmOptionC1Combo.SelectedIndex = defIndex + 1
                    Exit Sub
                Else
                    ' If the default sender is not among the listed options, the combo text falls
                    ' back to item_None.
                    _mainRmOptionC1Combo.Text = item_None
                End If
            End If

        End If

    End Sub

    Private Sub _mainRmOptionC1Combo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles _mainRmOptionC1Combo.SelectionChangeCommitted

    End Sub


    ''' <summary>
    ''' Only the sub option combo is refreshed. It then gets the same default-sender preselection as
    ''' the main combo, using _subRmOptionList and the same one-row offset.
    ''' </summary>
    Private Sub _subRmC1Combo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles _subRmC1Combo.SelectionChangeCommitted
        RefreshSubRemoteOptionCombo()

        Dim subSelectedRm = Me.GetSelectSubRm()

        If Not subSelectedRm Is Nothing Then
            If subSelectedRm.DefaultWirelessSenderKey <> 0 Then
                Dim sensorModelNum = FixedDatas.RemoteControllers(subSelectedRm.DefaultWirelessSenderKey).ModelNumber


                If _subRmOptionList.ContainsKey(subSelectedRm.DefaultWirelessSenderKey) Then
                    Dim indexItem = New List(Of Integer)(_subRmOptionList.Keys)
                    Dim defIndex = indexItem.IndexOf(subSelectedRm.DefaultWirelessSenderKey)

                    _subRmOptionC1Combo.SelectedIndex = defIndex + 1
                    Exit Sub
                Else
                    _subRmOptionC1Combo.Text = item_None
                End If
            End If

        End If

    End Sub

    Private Sub _subRmOptionC1Combo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles _subRmOptionC1Combo.SelectionChangeCommitted

    End Sub

End Class
End Namespace
