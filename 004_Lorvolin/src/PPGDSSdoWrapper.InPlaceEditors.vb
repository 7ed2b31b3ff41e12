' Provides the editors that float over the drawing page: a picture box with two or three
' pipe-diameter combo boxes for a tube, a shared text box for tube length and indoor-unit
' elevation, a branch-image chooser and a free-text dialog. Choosing a diameter writes the value
' into the Tube held in _gazCombo.Tag and redraws a preview whose circles scale with the diameter.
' It then copies the values to tubes joined through reducer-less risers or UpDowns, and refreshes
' model numbers, tube info and the page. Return or arrow keys either move focus between combos or
' close the editor and open the matching editor on the shape found by SearchNextPositionShape.
' Escape sets SdoWrapperActionMode back to Normal, restores the shape's line color, removes
' UserInterface-layer shapes and hides the editor.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule
Partial Public Class PPGDSSdoWrapper
    Inherits SdoWrapperBase

#Region "共通"
#Region "変数定義"

#End Region

#Region "プロパティ"
#End Region

#Region "イベント処理"

    ''' <summary>
    ''' Shared by all three combos. While _comboChg is True, a selection change alters neither the
    ''' tube nor the preview, and no refresh runs.
    ''' </summary>
    Protected Overridable Sub PipeDiamSelect(sender As Object, e As EventArgs) Handles _gazCombo.SelectedIndexChanged, _liqCombo.SelectedIndexChanged, _disCombo.SelectedIndexChanged
        If Not _comboChg Then
            Dim bgImage As Image = Global.Lorvolin.Properties.Resources.FloatingWindowBackground
            ' Each change builds a new preview from the background resource, scaled to the 3-way
            ' or 2-way width. Only the scaled copy is kept, so the source image is disposed at
            ' once.
            Dim bmp As New Bitmap(bgImage, If(_3wayInput, _pipeEditWidth3Way, _pipeEditWidth2Way), _pipeEditHeight)
            bgImage.Dispose()
            Dim g As Graphics = Graphics.FromImage(bmp)
            ' Combo locations are used directly as bitmap coordinates, so the bitmap has to share
            ' the coordinate space the combos are placed in. Each outline sits one pixel outside
            ' its combo.
            g.DrawRectangle(Pens.DimGray, _gazCombo.Location.X - 1, _gazCombo.Location.Y - 1, _gazCombo.Width + 1, _gazCombo.Height + 1)
            g.DrawRectangle(Pens.DimGray, _liqCombo.Location.X - 1, _liqCombo.Location.Y - 1, _liqCombo.Width + 1, _liqCombo.Height + 1)
            If _3wayInput Then
                g.DrawRectangle(Pens.DimGray, _disCombo.Location.X - 1, _disCombo.Location.Y - 1, _disCombo.Width + 1, _disCombo.Height + 1)
            End If
            ' If no combo has a selection (all indexes -1), only the outlined background is shown.
            ' The tube, the linked tubes and the refresh chain are left alone.
            If _3wayInput Then
                If _gazCombo.SelectedIndex < 0 AndAlso _liqCombo.SelectedIndex < 0 AndAlso _disCombo.SelectedIndex < 0 Then
                    g.Dispose()
                    SetPictBoxImage(bmp)
                    Return
                End If
            ElseIf _gazCombo.SelectedIndex < 0 AndAlso _liqCombo.SelectedIndex < 0 Then
                g.Dispose()
                SetPictBoxImage(bmp)
                Return
            End If

            ' One Tube serves all three combos and is read only from _gazCombo.Tag, so that Tag
            ' has to be set before any selection can fire with _comboChg False.
            Dim tb As Tube = CType(_gazCombo.Tag, Tube)
            Dim gazSize As Integer = 0
            Dim liqSize As Integer = 0
            Dim gazX As Integer = 0
            ' Every circle is centered 5 pixels below the picture box's vertical middle. The Y is
            ' later reduced by half the circle size so the circle sits on that point.
            Dim gazY As Integer = _pictBox.Height \ 2 + 5
            Dim liqX As Integer = 0
            Dim liqY As Integer = _pictBox.Height \ 2 + 5
            If _3wayInput Then
                Dim disSize As Integer = 0
                Dim disX As Integer = 0
                Dim disY As Integer = _pictBox.Height \ 2 + 5
                ' Index 0 means no pipe and stores an empty string. Any later item is converted
                ' with CDbl, so it must be numeric. Example: item 12.7 rounds to 13, plus 16 gives
                ' size 29: a black ring of 29, a light-gray fill of 27, an inner ring of 19 inset
                ' 5 and a dark-gray core of 17 inset 6.
                If _gazCombo.SelectedIndex = 0 Then
                    tb.RenewalGazPipe = ""
                ElseIf _gazCombo.SelectedIndex >= 0 Then
                    tb.RenewalGazPipe = _gazCombo.SelectedItem.ToString()
                    gazSize = CInt(Math.Round(CDbl(_gazCombo.SelectedItem), 0, MidpointRounding.AwayFromZero)) + 16
                    ' In 3-way mode each circle is centered under its own combo. Example: combo
                    ' Left 10, Width 80, size 29 gives X = 10 + 40 - 14 = 36.
                    gazX = _gazCombo.Left + _gazCombo.Width \ 2 - gazSize \ 2
                    gazY = gazY - gazSize \ 2
                    g.DrawEllipse(Pens.Black, New Rectangle(gazX, gazY, gazSize, gazSize))
                    g.FillEllipse(Brushes.LightGray, New Rectangle(gazX + 1, gazY + 1, gazSize - 2, gazSize - 2))
                    g.DrawEllipse(Pens.Black, New Rectangle(gazX + 5, gazY + 5, gazSize - 10, gazSize - 10))
                    g.FillEllipse(Brushes.DarkGray, New Rectangle(gazX + 6, gazY + 6, gazSize - 12, gazSize - 12))
                End If
                ' The discharge pipe follows the same rule as gas: index 0 clears it, and any
                ' later item sets it and draws its circle under _disCombo.
                If _disCombo.SelectedIndex = 0 Then
                    tb.RenewalDischargePipe = ""
                ElseIf _disCombo.SelectedIndex >= 0 Then
                    Dim disDiam As Double = CDbl(_disCombo.SelectedItem)
                    tb.RenewalDischargePipe = _disCombo.SelectedItem.ToString()
                    disSize = CInt(Math.Round(disDiam, 0, MidpointRounding.AwayFromZero)) + 16
                    disX = _disCombo.Left + _disCombo.Width \ 2 - disSize \ 2
                    disY = disY - disSize \ 2
                    g.DrawEllipse(Pens.Black, New Rectangle(disX, disY, disSize, disSize))
                    g.FillEllipse(Brushes.LightGray, New Rectangle(disX + 1, disY + 1, disSize - 2, disSize - 2))
                    g.DrawEllipse(Pens.Black, New Rectangle(disX + 5, disY + 5, disSize - 10, disSize - 10))
                    g.FillEllipse(Brushes.DarkGray, New Rectangle(disX + 6, disY + 6, disSize - 12, disSize - 12))
                End If
                ' The liquid pipe follows the same rule, with its circle centered under _liqCombo.
                If _liqCombo.SelectedIndex = 0 Then
                    tb.RenewalLiquidPipe = ""
                ElseIf _liqCombo.SelectedIndex >= 0 Then
                    tb.RenewalLiquidPipe = _liqCombo.SelectedItem.ToString()
                    liqSize = CInt(Math.Round(CDbl(_liqCombo.SelectedItem), 0, MidpointRounding.AwayFromZero)) + 16
                    liqX = _liqCombo.Left + _liqCombo.Width \ 2 - liqSize \ 2
                    liqY = liqY - liqSize \ 2
                    g.DrawEllipse(Pens.Black, New Rectangle(liqX, liqY, liqSize, liqSize))
                    g.FillEllipse(Brushes.LightGray, New Rectangle(liqX + 1, liqY + 1, liqSize - 2, liqSize - 2))
                    g.DrawEllipse(Pens.Black, New Rectangle(liqX + 5, liqY + 5, liqSize - 10, liqSize - 10))
                    g.FillEllipse(Brushes.DarkGray, New Rectangle(liqX + 6, liqY + 6, liqSize - 12, liqSize - 12))
                End If
            Else
                ' The 2-way branch stores values the same way, but places circles from the picture
                ' box width instead of under each combo.
                If _gazCombo.SelectedIndex = 0 Then
                    tb.RenewalGazPipe = ""
                ElseIf _gazCombo.SelectedIndex >= 0 Then
                    tb.RenewalGazPipe = _gazCombo.SelectedItem.ToString()
                    gazSize = CInt(Math.Round(CDbl(_gazCombo.SelectedItem), 0, MidpointRounding.AwayFromZero)) + 16
                    ' The gas circle is centered at a quarter of the picture width. Example: width
                    ' 400, size 29 gives X = 100 - 14 = 86.
                    gazX = _pictBox.Width \ 4 - gazSize \ 2
                    gazY = gazY - gazSize \ 2
                    g.DrawEllipse(Pens.Black, New Rectangle(gazX, gazY, gazSize, gazSize))
                    g.FillEllipse(Brushes.LightGray, New Rectangle(gazX + 1, gazY + 1, gazSize - 2, gazSize - 2))
                    g.DrawEllipse(Pens.Black, New Rectangle(gazX + 5, gazY + 5, gazSize - 10, gazSize - 10))
                    g.FillEllipse(Brushes.DarkGray, New Rectangle(gazX + 6, gazY + 6, gazSize - 12, gazSize - 12))
                End If
                If _liqCombo.SelectedIndex = 0 Then
                    tb.RenewalLiquidPipe = ""
                ElseIf _liqCombo.SelectedIndex >= 0 Then
                    tb.RenewalLiquidPipe = _liqCombo.SelectedItem.ToString()
                    liqSize = CInt(Math.Round(CDbl(_liqCombo.SelectedItem), 0, MidpointRounding.AwayFromZero)) + 16
                    ' The liquid circle is centered at a quarter of the width plus twice the gas
                    ' combo width minus 12. Example: width 400, combo width 80, size 29 gives X =
                    ' 100 + 148 - 14 = 234.
                    liqX = _pictBox.Width \ 4 + (_gazCombo.Width * 2 - 12) - liqSize \ 2
                    liqY = liqY - liqSize \ 2
                    g.DrawEllipse(Pens.Black, New Rectangle(liqX, liqY, liqSize, liqSize))
                    g.FillEllipse(Brushes.LightGray, New Rectangle(liqX + 1, liqY + 1, liqSize - 2, liqSize - 2))
                    g.DrawEllipse(Pens.Black, New Rectangle(liqX + 5, liqY + 5, liqSize - 10, liqSize - 10))
                    g.FillEllipse(Brushes.DarkGray, New Rectangle(liqX + 6, liqY + 6, liqSize - 12, liqSize - 12))
                End If
            End If
            ' Linked tubes are updated before model numbers and tube info are refreshed, so those
            ' refreshes already see the copied values.
            ChangeConbinTubeSize(tb)
            g.Dispose()
            ' The Graphics is released before the bitmap is handed to the picture box. The picture
            ' box then owns the bitmap until the next swap.
            SetPictBoxImage(bmp)
            _activeSystem.Drawing.RefreshModelNumbers()
            ' These two flags are set before AfterEditProcedure is called.
            _refreshErrorList = True
            _refreshSizeUp = False
            AfterEditProcedure(False, Nothing, Nothing)
            _root.MainWindow.UpdateTubeInfo()
            _root.MainWindow.RefreshVisibleTubeInfoTabpage2()
            _sdoActivePage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' The new image goes in before the old one is disposed, so the picture box never shows a
    ''' disposed image. Each preview bitmap is released on the next swap.
    ''' </summary>
    Private Sub SetPictBoxImage(bmp As Bitmap)
        Dim oldImage As Image = _pictBox.Image
        _pictBox.Image = bmp
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub

    ''' <summary>
    ''' Copies the three renewal pipe values from tb first upstream through InItems(0), then
    ''' downstream through OutItems(0). Only the first connected item is followed at each step. A
    ''' pass stops when a tube has no item on that side, or when the next hop is not a reducer-less
    ''' link to a Tube.
    ''' </summary>
    Private Sub ChangeConbinTubeSize(tb As Tube)
        Dim current As Tube = Nothing
        current = tb
        Dim previous As Tube
        ' The loop ends when an iteration leaves current unchanged. That happens only when current
        ' has no InItems; the Exit Do covers every other stop.
        Do
            previous = current
            If current.InItems.Count > 0 Then
                Dim linked As Tube = Nothing
                ' A Riser is crossed through its ConnectedRiser, and neither riser may have a
                ' reducer. Example: tube B feeds R2, R2 pairs with R1, R1 feeds tb; B then takes
                ' tb's values.
                If TypeOf current.InItems(0) Is Riser Then
                    Dim inRiser As Riser = CType(current.InItems(0), Riser)
                    Dim pairRiser As Riser = inRiser.ConnectedRiser
                    If pairRiser IsNot Nothing AndAlso pairRiser.InItems.Count > 0 AndAlso TypeOf pairRiser.InItems(0) Is Tube AndAlso Not inRiser.HasReducer AndAlso Not pairRiser.HasReducer Then
                        linked = CType(pairRiser.InItems(0), Tube)
                    End If
                ElseIf TypeOf current.InItems(0) Is UpDown Then
                    Dim inUpDown As UpDown = CType(current.InItems(0), UpDown)
                    If inUpDown.InItems.Count > 0 AndAlso TypeOf inUpDown.InItems(0) Is Tube AndAlso Not inUpDown.HasReducer Then
                        linked = CType(inUpDown.InItems(0), Tube)
                    End If
                End If
                If linked Is Nothing Then
                    Exit Do
                End If
                linked.RenewalGazPipe = current.RenewalGazPipe
                linked.RenewalLiquidPipe = current.RenewalLiquidPipe
                linked.RenewalDischargePipe = current.RenewalDischargePipe
                current = linked
            End If
        Loop Until current.Equals(previous)

        ' The downstream pass restarts from the edited tube rather than from wherever the upstream
        ' pass stopped.
        current = tb
        Do
            previous = current
            If current.OutItems.Count > 0 Then
                Dim linked As Tube = Nothing
                ' The downstream pass mirrors the upstream one, with OutItems in place of InItems
                ' for both the riser pair and the UpDown.
                If TypeOf current.OutItems(0) Is Riser Then
                    Dim outRiser As Riser = CType(current.OutItems(0), Riser)
                    Dim pairRiser As Riser = outRiser.ConnectedRiser
                    If pairRiser IsNot Nothing AndAlso pairRiser.OutItems.Count > 0 AndAlso TypeOf pairRiser.OutItems(0) Is Tube AndAlso Not outRiser.HasReducer AndAlso Not pairRiser.HasReducer Then
                        linked = CType(pairRiser.OutItems(0), Tube)
                    End If
                ElseIf TypeOf current.OutItems(0) Is UpDown Then
                    Dim outUpDown As UpDown = CType(current.OutItems(0), UpDown)
                    If outUpDown.OutItems.Count > 0 AndAlso TypeOf outUpDown.OutItems(0) Is Tube AndAlso Not outUpDown.HasReducer Then
                        linked = CType(outUpDown.OutItems(0), Tube)
                    End If
                End If
                If linked Is Nothing Then
                    Exit Do
                End If
                linked.RenewalGazPipe = current.RenewalGazPipe
                linked.RenewalLiquidPipe = current.RenewalLiquidPipe
                linked.RenewalDischargePipe = current.RenewalDischargePipe
                current = linked
            End If
        Loop Until current.Equals(previous)
    End Sub

    ''' <summary>
    ''' Left and Right are marked handled on KeyDown so the combo itself does not act on them. The
    ''' KeyUp handlers use them to move between combos.
    ''' </summary>
    Protected Overridable Sub combo_KeyDown(sender As Object, e As KeyEventArgs) Handles _gazCombo.KeyDown, _liqCombo.KeyDown, _disCombo.KeyDown
        If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Focus order in 3-way mode is gas, discharge, liquid; in 2-way mode it is gas, liquid. From
    ''' gas, Right or plain Return moves forward. Left or Shift+Return closes the editor and moves
    ''' to another shape.
    ''' </summary>
    Protected Overridable Sub _gazCombo_KeyUp(sender As Object, e As KeyEventArgs) Handles _gazCombo.KeyUp
        Select Case e.KeyCode
            Case Keys.Right
                If _3wayInput Then
                    _disCombo.Focus()
                Else
                    _liqCombo.Focus()
                End If
            Case Keys.Return, Keys.Left
                ' Left also reaches this test, fails the Return check, and falls through to
                ' closing the editor.
                If Not e.Shift And e.KeyCode = Keys.Return Then
                    If _3wayInput Then
                        _disCombo.Focus()
                    Else
                        _liqCombo.Focus()
                    End If
                    Return
                End If
                RemoveShapesByLayerKey(_sdoActivePage, PpgGlobalModule.ReservedLayerKeys.UserInterface)
                _pictBox.Hide()
                ' Without a shape in the Tag, the editor just closes: the page window regains
                ' Enter focus, auto-scroll is turned off and the page is redrawn.
                If _pictBox.Tag Is Nothing Then
                    _sdoActivePage.WindowEnterFocus = True
                    _sdoActivePage.AutoScroll = False
                    _sdoActivePage.Draw()
                    Return
                End If
                Dim currentShape As SdoShape = CType(_pictBox.Tag, SdoShape)
                currentShape.LineColor = _normalLineColor
                ' Passes True, the value the text box passes when Shift is held. The next shape is
                ' selected and drawn before its editor opens. Only tubes reopen the diameter
                ' editor; other shapes are just selected.
                Dim nextShape As SdoShape = SearchNextPositionShape(currentShape, True)
                If nextShape IsNot Nothing Then
                    _sdoActivePage.Selection.Clear()
                    _sdoActivePage.Selection.Add(nextShape)
                    _sdoActivePage.Draw()
                    If TypeOf nextShape.Tag Is Tube Then
                        EditTubingDiameter(nextShape)
                    End If
                End If
            ' Escape leaves diameter editing from any combo. It resets the mode, restores the
            ' shape's line color and clears the Tag before hiding the editor.
            Case Keys.Escape
                SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                If _pictBox.Tag IsNot Nothing Then
                    CType(_pictBox.Tag, SdoShape).LineColor = _normalLineColor
                    _pictBox.Tag = Nothing
                End If
                RemoveShapesByLayerKey(_sdoActivePage, PpgGlobalModule.ReservedLayerKeys.UserInterface)
                _pictBox.Hide()
                _sdoActivePage.Draw()
        End Select
    End Sub

    ''' <summary>
    ''' Mirror of the gas combo. Left or Shift+Return moves back toward gas. Right or plain Return
    ''' closes the editor and advances with False.
    ''' </summary>
    Protected Overridable Sub _liqCombo_KeyUp(sender As Object, e As KeyEventArgs) Handles _liqCombo.KeyUp
        Select Case e.KeyCode
            Case Keys.Left
                If _3wayInput Then
                    _disCombo.Focus()
                Else
                    _gazCombo.Focus()
                End If
            Case Keys.Return, Keys.Right
                ' Unlike the gas handler, Shift+Return here stays inside the editor and only moves
                ' focus back.
                If e.Shift And e.KeyCode = Keys.Return Then
                    If _3wayInput Then
                        _disCombo.Focus()
                    Else
                        _gazCombo.Focus()
                    End If
                    Return
                End If
                RemoveShapesByLayerKey(_sdoActivePage, PpgGlobalModule.ReservedLayerKeys.UserInterface)
                _pictBox.Hide()
                If _pictBox.Tag Is Nothing Then
                    _sdoActivePage.WindowEnterFocus = True
                    _sdoActivePage.AutoScroll = False
                    _sdoActivePage.Draw()
                    Return
                End If
                Dim currentShape As SdoShape = CType(_pictBox.Tag, SdoShape)
                currentShape.LineColor = _normalLineColor
                Dim nextShape As SdoShape = SearchNextPositionShape(currentShape, False)
                If nextShape IsNot Nothing Then
                    _sdoActivePage.Selection.Clear()
                    _sdoActivePage.Selection.Add(nextShape)
                    _sdoActivePage.Draw()
                    If TypeOf nextShape.Tag Is Tube Then
                        EditTubingDiameter(nextShape)
                    End If
                End If
            Case Keys.Escape
                SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                If _pictBox.Tag IsNot Nothing Then
                    CType(_pictBox.Tag, SdoShape).LineColor = _normalLineColor
                    _pictBox.Tag = Nothing
                End If
                RemoveShapesByLayerKey(_sdoActivePage, PpgGlobalModule.ReservedLayerKeys.UserInterface)
                _pictBox.Hide()
                _sdoActivePage.Draw()
        End Select
    End Sub

    ''' <summary>
    ''' The discharge combo sits between the other two, so it never closes the editor except on
    ''' Escape. Right or plain Return goes to liquid, and Left or Shift+Return goes to gas.
    ''' </summary>
    Protected Overridable Sub _disCombo_KeyUp(sender As Object, e As KeyEventArgs) Handles _disCombo.KeyUp
        Select Case e.KeyCode
            Case Keys.Left
                _gazCombo.Focus()
            Case Keys.Return, Keys.Right
                If e.Shift And e.KeyCode = Keys.Return Then
                    _gazCombo.Focus()
                    Return
                End If
                _liqCombo.Focus()
            Case Keys.Escape
                SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                If _pictBox.Tag IsNot Nothing Then
                    CType(_pictBox.Tag, SdoShape).LineColor = _normalLineColor
                    _pictBox.Tag = Nothing
                End If
                RemoveShapesByLayerKey(_sdoActivePage, PpgGlobalModule.ReservedLayerKeys.UserInterface)
                _pictBox.Hide()
                _sdoActivePage.Draw()
        End Select
    End Sub

    ''' <summary>
    ''' Escape resets the mode only in the two modes tested here. In any other mode the key is
    ''' ignored by this handler.
    ''' </summary>
    Public Sub _windowPictureBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                If SdoWrapperActionMode = SdoWrapperActionModeKeys.ボールバルブ入力 OrElse SdoWrapperActionMode = SdoWrapperActionModeKeys.ガス管弁キット入力 Then
                    SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                    _sdoActivePage.Draw()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The clicked button decides the flag: _selectTees sets UseTeesImage to True and _selectBranch
    ''' sets it to False on the Branch held in _selectBranchBox.Tag. Model numbers are then
    ''' refreshed and the chooser is hidden.
    ''' </summary>
    Protected Overridable Sub BranchImageSet(sender As Object, e As EventArgs) Handles _selectBranch.Click, _selectTees.Click
        CType(_selectBranchBox.Tag, Branch).UseTeesImage = sender Is _selectTees
        _activeSystem.Drawing.RefreshModelNumbers()
        _selectBranchBox.Hide()
        _sdoActivePage.Draw()
    End Sub
#End Region

#Region "機能"

    ''' <summary>
    ''' Opens the length text box for a tube shape. Other shapes are ignored. The midpoint from
    ''' GetSdoPolylineHalfPoint is used only when the tube has no size text.
    ''' </summary>
    Public Overridable Sub EditTubingLength(shape As SdoShape)
        Dim direction As PpgGlobalModule.LineDirectionKeys
        If TypeOf shape.Tag Is Tube Then
            Dim tb As Tube = CType(shape.Tag, Tube)
            Dim pt As SdoPoint
            Dim region As SdoRectRegion
            Dim length As Double = 0
            pt = GetSdoPolylineHalfPoint(shape, direction, length)
            If SdoWrapperActionMode <> SdoWrapperActionModeKeys.配管長入力 Then
                SdoWrapperActionMode = SdoWrapperActionModeKeys.配管長入力
                _sdoActivePage.Draw()
            End If
            ' The text box is rebuilt for every edit: the old one is removed from the page and
            ' disposed. Because the Handles clauses make _textBox a WithEvents field, assigning
            ' the new instance moves the event handlers to it.
            If _textBox Is Nothing Then
                _textBox = New TextBox()
            Else
                If _sdoActivePage.WindowClient.Controls.Contains(_textBox) Then
                    _sdoActivePage.WindowClient.Controls.Remove(_textBox)
                End If
                _textBox.Dispose()
                _textBox = New TextBox()
            End If
            _textBox.Parent = _sdoActivePage.WindowClient
            _textBox.ImeMode = ImeMode.Off
            _textBox.Tag = shape
            ' The font height comes from InfomationTextBaseHeight converted to device units, so
            ' the box matches the information text at the current zoom.
            _textBox.Font = New Font(_textBox.Font.Name, SdoTextShape.GetTextFontSize(CSng(_sdoActivePage.ScreenDevice.GetDeviceHeight(_root.RootRunArgs.InfomationTextBaseHeight)), _sdoActivePage.ScreenDevice.Graph.DpiY))
            _textBox.Width = _sdoActivePage.ScreenDevice.GetDeviceWidth(60)
            _textBox.Text = tb.Length.ToString("0.0")
            Dim paper As Size
            ' With a size text present, the box is aligned to that text's pin. Center pins shift X
            ' left by half the box width and right pins by the full width. Middle pins add half
            ' the base text height to Y and bottom pins add all of it. Example: RightBottom pin at
            ' X 200, box 30 world units wide gives X 170.
            If tb.SizeText IsNot Nothing Then
                Dim textShape As SdoShape = tb.SizeText.Shape
                pt = New SdoPoint(textShape.Pin.X, textShape.Pin.Y)
                Select Case textShape.PinType
                    Case SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.CenterBottom
                        pt.X -= _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Width \ 2)
                    Case SdoShapePinTypes.RightTop, SdoShapePinTypes.RightMiddle, SdoShapePinTypes.RightBottom
                        pt.X -= _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Width)
                End Select
                Select Case textShape.PinType
                    Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterMiddle, SdoShapePinTypes.RightMiddle
                        pt.Y = pt.Y + _root.RootRunArgs.InfomationTextBaseHeight / 2
                    Case SdoShapePinTypes.LeftBottom, SdoShapePinTypes.CenterBottom, SdoShapePinTypes.RightBottom
                        pt.Y = pt.Y + _root.RootRunArgs.InfomationTextBaseHeight
                End Select
            ElseIf direction = PpgGlobalModule.LineDirectionKeys.Horizontal Then
                pt.X -= _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Width \ 2)
                pt.Y -= 3
            Else
                ' For other tubes, the box goes 5 units to the right of the line. If that passes
                ' the paper width, it flips to the left side with a 5-unit gap. Example: paper
                ' 1000, midpoint 998, box 40 wide gives 1003, then 1003 - 5 - 40 - 5 = 953.
                pt.X = pt.X + 5
                paper = _sdoActivePage.PaperSize
                If pt.X > paper.Width Then
                    pt.X = pt.X - 5 - _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Width) - 5
                End If
                pt.Y = pt.Y + _root.RootRunArgs.InfomationTextBaseHeight / 2
            End If
            region = New SdoRectRegion(pt.X, pt.Y - _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Height), pt.X + _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Width), pt.Y)
            ' _afterScroll is a one-shot flag: when it is set, scrolling to the box is skipped
            ' once and the flag is cleared.
            If _afterScroll Then
                _afterScroll = False
            Else
                _sdoActivePage.EnsureVisible(region, 100)
            End If
            _activeSystem.TubeJudgement()
            _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
            _sdoActivePage.Draw()
            ' The location is computed after EnsureVisible and Draw, so the device point reflects
            ' any scrolling they did.
            _textBox.Location = _sdo.ActivePage.ScreenDevice.GetDevicePoint(pt)
            ' Enter focus stays off the page window while the box is open. It is turned back on
            ' when Return closes the box on an untagged or SdoTextShape target.
            _sdoActivePage.WindowEnterFocus = False
            _textBox.Show()
            _textBox.SelectionStart = 0
            _textBox.SelectionLength = _textBox.TextLength
            _textBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Works like the length editor for an indoor unit's elevation. The box is 50 units wide, sits
    ''' 30 units from the unit's pin, and uses CenterVisible instead of EnsureVisible.
    ''' </summary>
    Public Sub EditIndoorUnitElevation(shape As SdoShape)
        If TypeOf shape.Tag Is IndoorUnit Then
            Dim unit As IndoorUnit = CType(shape.Tag, IndoorUnit)
            Dim pin As SdoPoint = shape.Pin
            If SdoWrapperActionMode <> SdoWrapperActionModeKeys.高低差入力 Then
                SdoWrapperActionMode = SdoWrapperActionModeKeys.高低差入力
                _sdoActivePage.Draw()
            End If
            If _textBox Is Nothing Then
                _textBox = New TextBox()
            Else
                If _sdo.ActivePage.WindowClient.Controls.Contains(_textBox) Then
                    _sdo.ActivePage.WindowClient.Controls.Remove(_textBox)
                End If
                _textBox.Dispose()
                _textBox = New TextBox()
            End If
            _textBox.ImeMode = ImeMode.Off
            _textBox.Tag = shape
            _textBox.Font = New Font(_textBox.Font.Name, SdoTextShape.GetTextFontSize(CSng(_sdoActivePage.ScreenDevice.GetDeviceHeight(_root.RootRunArgs.InfomationTextBaseHeight)), _sdoActivePage.ScreenDevice.Graph.DpiY))
            _textBox.Width = _sdoActivePage.ScreenDevice.GetDeviceWidth(50)
            _textBox.Text = unit.Elevation.ToString("0.0")
            _textBox.Parent = _sdo.ActivePage.WindowClient
            pin.Y = pin.Y - 30
            Dim region As New SdoRectRegion(pin.X, pin.Y - _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Height), pin.X + _sdoActivePage.ScreenDevice.GetWorldWidth(_textBox.Width), pin.Y)
            _sdoActivePage.CenterVisible(region)
            _textBox.Location = _sdo.ActivePage.ScreenDevice.GetDevicePoint(pin)
            _sdoActivePage.WindowEnterFocus = False
            _textBox.Show()
            _textBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog ends with OK. Without an existing shape, the dialog opens
    ''' at pt and on OK a new text shape is added at pt. With a shape, it opens at that shape's pin
    ''' and updates the shape. The Using block disposes the dialog on every path.
    ''' </summary>
    Public Function EditFreeText(pt As SdoPoint, Optional shape As SdoTextShape = Nothing) As Boolean
        Dim result As Boolean = False
        If SdoWrapperActionMode <> SdoWrapperActionModeKeys.テキスト入力 Then
            SdoWrapperActionMode = SdoWrapperActionModeKeys.テキスト入力
            _sdoActivePage.Draw()
        End If
        Using dlg As New DialogObjects.TextProperty(_root, shape)
        Dim location As Point
        If shape Is Nothing Then
            location = _sdo.ActivePage.ScreenDevice.GetDevicePoint(pt)
        Else
            location = _sdo.ActivePage.ScreenDevice.GetDevicePoint(shape.Pin)
        End If
        ' GetDevicePoint gives coordinates inside the page window, but the dialog is placed in
        ' screen coordinates, hence this conversion.
        location = _sdoActivePage.WindowClient.PointToScreen(location)
        dlg.Location = location
        If dlg.ShowDialog(_root.MainWindow) = DialogResult.OK Then
            If shape Is Nothing Then
                shape = _sdoActivePage.Shapes.AddText(pt.X, pt.Y, "", 106)
            End If
            dlg.RefrectionData(shape)
            result = True
        End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Empty in this class. _textBox_Validated calls it whenever the text box still has a Tag, and
    ''' derived classes can override it.
    ''' </summary>
    Protected Overridable Sub RefrectionText()
    End Sub

#End Region

#Region "テキストボックスイベント"

    ''' <summary>
    ''' Selecting all text on focus lets typing replace the shown value.
    ''' </summary>
    Private Sub _textBox_GotFocus(sender As Object, e As EventArgs) Handles _textBox.GotFocus
        _textBox.SelectionStart = 0
        _textBox.SelectionLength = _textBox.TextLength
    End Sub

    Private Sub _textBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _textBox.KeyDown
        Select Case e.KeyCode
            Case Keys.Return
                _textBox.Hide()
                ' A missing Tag or an SdoTextShape target closes the box without moving on.
                ' Otherwise Shift picks the direction for SearchNextPositionShape, and the next
                ' shape reopens the length or elevation editor depending on its Tag.
                If _textBox.Tag Is Nothing Or TypeOf _textBox.Tag Is SdoTextShape Then
                    _sdoActivePage.WindowEnterFocus = True
                    _sdoActivePage.AutoScroll = False
                    _sdoActivePage.Draw()
                    Return
                End If
                Dim nextShape As SdoShape = SearchNextPositionShape(CType(_textBox.Tag, SdoShape), e.Shift)
                If nextShape IsNot Nothing Then
                    _sdoActivePage.Selection.Clear()
                    _sdoActivePage.Selection.Add(nextShape)
                    _sdoActivePage.Draw()
                    If TypeOf nextShape.Tag Is Tube Then
                        EditTubingLength(nextShape)
                    ElseIf TypeOf nextShape.Tag Is IndoorUnit Then
                        EditIndoorUnitElevation(nextShape)
                    End If
                End If
            ' The Tag is cleared before Hide, so if the focus change raises Validated,
            ' RefrectionText is not called.
            Case Keys.Escape
                SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                _textBox.Tag = Nothing
                _textBox.Hide()
                _sdoActivePage.Draw()
        End Select
    End Sub

    ''' <summary>
    ''' Return is already handled in KeyDown, so its carriage-return character is suppressed here
    ''' instead of reaching the text box.
    ''' </summary>
    Private Sub _textBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _textBox.KeyPress
        If e.KeyChar = Convert.ToChar(13) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' RefrectionText runs only while the Tag holds a shape; Escape clears the Tag to prevent that.
    ''' </summary>
    Private Sub _textBox_Validated(sender As Object, e As EventArgs) Handles _textBox.Validated
        If _textBox.Tag IsNot Nothing Then
            RefrectionText()
        End If
    End Sub

#End Region
#End Region
End Class
