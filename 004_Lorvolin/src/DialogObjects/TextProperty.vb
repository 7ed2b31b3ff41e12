' Provides the dialog that edits the text, font, height, color and schematic-diagram layer of
' comment text shapes. One constructor fills it from a single shape or from defaults for a new
' comment. The other merges a whole selection, comparing each property across the comment-tagged
' shapes and raising a "various" flag wherever they disagree. The change handlers clear those
' flags, and the selection overload of RefrectionData writes back only the properties whose flag
' is False. Callers construct the dialog, show it, and then call the RefrectionData overload that
' matches the constructor they used.
Imports System.Windows.Forms
Imports Belnedex.CadDrawing.Standard
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Partial Friend Class TextProperty
   Inherits Form

   ''' <summary>
   ''' Supplies the main window, the active document, the text manager and the app config to every
   ''' member.
   ''' </summary>
   Protected _root As Root = Nothing
   ''' <summary>
   ''' Set to the active document by both constructors, and replaced again by InitializeOfDialog.
   ''' </summary>
   Protected _document As DocumentObjects.Document = Nothing
   ''' <summary>
   ''' The designer size, captured in InitializeForm before any stored size is applied, and used in
   ''' this_Load as the minimum size.
   ''' </summary>
   Private _saveSize As New Size

   Private _comment As Comment = Nothing
   ''' <summary>
   ''' Each "various" flag means the selected shapes differ on that property and no new value has
   ''' been chosen, so RefrectionData(selection) leaves the property as it is on each shape; the
   ''' matching handler resets the flag to False.
   ''' </summary>
   Private _heightVarious As Boolean = False
   Private _textVarious As Boolean = False
   Private _colorVarious As Boolean = False
   Private _fontVarious As Boolean = False
   Private _schematicDiagramTypeVarious As Boolean = False
   ''' <summary>
   ''' Keyed by layer key; SortedList orders entries by key, so combo box index i always corresponds
   ''' to Keys(i) in this list.
   ''' </summary>
   Private _schematicDiagramTypeList As SortedList(Of Integer, String) = Nothing

    'コンストラクター
    Public Sub New( _
        ByVal root As Root, Optional ByVal shape As SdoTextShape = Nothing _
        )

        MyBase.New()

        ' Set back to the default cursor in this_Load once the form has loaded.
        root.MainWindow.Cursor = Cursors.WaitCursor

        _root = root
        _document = root.ActiveDocument
        AddHandler Me.Load, AddressOf Me.this_Load
        AddHandler Me.FormClosed, AddressOf Me.this_FormClosed

        InitializeComponent()

        InitializeForm()

        root.TextManager.InitializeWindow(Me)

        ' Has to run before the shape branch below, because SelectedIndex is looked up in the list
        ' this call builds.
        InitializeSchematicDiagramTypeComboBox()

      If shape IsNot Nothing Then
         Me.commentTextBox.Text = shape.Text
         ' The label shows only the font name and style at the form's size; the shape's height
         ' goes in the numeric box.
         Me.fontNameLabel.Font = New Font(shape.TextFontName, Me.Font.Size, shape.TextFontStyle)
         Me.fontNameLabel.Text = Me.fontNameLabel.Font.Name

         ' NumericUpDown throws ArgumentOutOfRangeException if this value lies outside its
         ' Minimum/Maximum.
         Me.textHeightNumericUpDown.Value = CDec(shape.TextFontHeight)
         Me.colorSamplePictureBox.BackColor = shape.TextColor
         ' IndexOfKey gives -1 for a layer that is not in the list, which leaves the combo box
         ' with no selection.
         Me.schematicDiagramTypeComboBox.SelectedIndex = Me._schematicDiagramTypeList.IndexOfKey(shape.LayerKey)

         ' Only the four selectable layers keep the combo enabled, so text on any other layer
         ' cannot be moved onto them.
         Select Case shape.LayerKey
            Case ReservedLayerKeys.TextDetail, _
                 ReservedLayerKeys.TextIndoorUnit_Renewal, _
                 ReservedLayerKeys.TextOutdoorUnit_Renewal, _
                 ReservedLayerKeys.TextElectricalConnectionBox_Renewal
            Case Else
               Me.schematicDiagramTypeComboBox.Enabled = False
         End Select
      Else
         Me.commentTextBox.Text = ""
         Me.fontNameLabel.Font = New Font(Me.Font.Name, Me.Font.Size)
         Me.fontNameLabel.Text = Me.fontNameLabel.Font.Name
         Me.textHeightNumericUpDown.Value = CDec(_root.RootRunArgs.NormalTextBaseHeight)
         Me.colorSamplePictureBox.BackColor = Color.Black
         ' With no selection, RefrectionData(txtShape) leaves the shape's LayerKey unchanged.
         Me.schematicDiagramTypeComboBox.SelectedIndex = -1
      End If


      root.SetHelpTopic(Me, HelpPageKeys.コメント)
   End Sub

   Public Sub New(ByVal root As Root, ByVal sdoShapeSelection As SdoShapeSelection)
      MyBase.New()

      root.MainWindow.Cursor = Cursors.WaitCursor

      _root = root
      _document = root.ActiveDocument
      AddHandler Me.Load, AddressOf Me.this_Load
      AddHandler Me.FormClosed, AddressOf Me.this_FormClosed

      InitializeComponent()

      InitializeForm()

      root.TextManager.InitializeWindow(Me)

      InitializeSchematicDiagramTypeComboBox()

      ' Accumulators for the merge. The first qualifying shape seeds each one, and later shapes
      ' are compared against it; "", Color.Empty, 0, Nothing and -1 act as "not yet seeded".
      Dim commentText As String = ""
      Dim textColor As Color = Color.Empty
      Dim textFont As Font = Nothing
      Dim textHeight As Double = 0
      Dim textFontStyle As FontStyle = FontStyle.Regular
      Dim schematicDiagramTypeIndex As Integer = -1
      ' Records the last non-selectable layer key seen; any such shape later disables the combo
      ' box.
      Dim fixedLayerKey As ReservedLayerKeys = ReservedLayerKeys.None
      Dim textEditable As Boolean = True
      Dim commentStatus As CommentStatusKeys = CommentStatusKeys.Normal
      Dim tubeComment As Boolean = False

      ' Only shapes tagged with a Comment count toward the merge. Each of them is cast to
      ' SdoTextShape, so comment-tagged shapes must be text shapes.
      For Each selectedShape As SdoShape In sdoShapeSelection
         If TypeOf selectedShape.Tag Is DocumentObjects.Comment Then
            Dim shapeComment As DocumentObjects.Comment = DirectCast(selectedShape.Tag, DocumentObjects.Comment)
            Dim textShape As SdoTextShape = DirectCast(selectedShape, SdoTextShape)

            Select Case textShape.LayerKey
               Case ReservedLayerKeys.TextDetail, _
                    ReservedLayerKeys.TextIndoorUnit_Renewal, _
                    ReservedLayerKeys.TextOutdoorUnit_Renewal, _
                    ReservedLayerKeys.TextElectricalConnectionBox_Renewal
               Case Else
                  ' A tube comment in 国内 and リニューアル mode hides the color group further down.
                  If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _
                     _document.ActiveSystem.OperationMode = OperationModeKeys.リニューアル AndAlso _
                     shapeComment.OwnerObject IsNot Nothing AndAlso _
                     TypeOf shapeComment.OwnerObject Is Tube Then
                     tubeComment = True
                  End If

                  ' Outdoor-unit info text, revised comments and model-number or name comments
                  ' lock the text box for the whole selection.
                  If textShape.LayerKey = ReservedLayerKeys.InfoOutdoorUnit OrElse _
                     textShape.LayerKey = ReservedLayerKeys.CommentRevised Then
                     textEditable = False
                  Else
                     Select Case shapeComment.Status
                        Case CommentStatusKeys.OU_ModelNumber, _
                             CommentStatusKeys.SU_ModelNumber, _
                             CommentStatusKeys.IU_ModelNumber, _
                             CommentStatusKeys.TS_Name, _
                             CommentStatusKeys.Adaptor_ModelNumber
                           textEditable = False
                        Case CommentStatusKeys.OU_DrawingNo, _
                             CommentStatusKeys.IU_DrawingNo, _
                             CommentStatusKeys.IU_RoomName
                           ' In 国内 mode, a drawing-number or room-name status is kept so the text
                           ' box can enforce a byte limit; if several shapes have one, the last
                           ' shape seen decides.
                           If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                              commentStatus = shapeComment.Status
                           End If
                     End Select
                  End If

                  fixedLayerKey = CType(textShape.LayerKey, ReservedLayerKeys)
            End Select

            'テキスト
            If Me._textVarious = False Then
               ' Because "" doubles as the seed marker, empty texts behave unevenly. Texts "",
               ' "A", "B" leave the first unseeded, seed "A" from the second, and mark various at
               ' the third. Texts "A", "" mark various at once.
               If commentText = "" Then
                  commentText = shapeComment.Shape.Text
               ElseIf shapeComment.Shape.Text <> commentText Then
                  Me._textVarious = True
                  commentText = ""
               End If
            End If

            'テキスト色
            If Me._colorVarious = False Then
               If textColor = Color.Empty Then
                  textColor = textShape.TextColor
               ElseIf textShape.TextColor <> textColor Then
                  ' Once the colors differ, the color is cleared and no longer compared.
                  textColor = Color.Empty
                  Me._colorVarious = True
               End If
            End If

            'テキスト高さ
            If Me._heightVarious = False Then
               ' 0 is the seed marker, so a zero height never counts as a value: heights 0, 5, 5
               ' seed from the second shape.
               If textHeight = 0 Then
                  textHeight = textShape.TextFontHeight
               ElseIf textShape.TextFontHeight <> textHeight Then
                  Me._heightVarious = True
               End If
            End If

            'フォント
            If Me._fontVarious = False Then
               If textFont Is Nothing Then
                  textFontStyle = textShape.TextFontStyle
                  ' The 9-point size is arbitrary; only the name and style are compared and shown.
                  textFont = New Font(textShape.TextFontName, 9.0!, textFontStyle)
               ElseIf (textShape.TextFontName <> textFont.Name) Or Not (textShape.TextFontStyle = textFontStyle) Then
                  Me._fontVarious = True
               End If
            End If

            'コメント種別
            If Me._schematicDiagramTypeVarious = False Then
               ' A shape whose layer is not in the list gives -1, which the next shape then
               ' reseeds, as -1 is also the seed marker.
               Dim index As Integer = Me._schematicDiagramTypeList.IndexOfKey(textShape.LayerKey)
               If schematicDiagramTypeIndex = -1 Then
                  schematicDiagramTypeIndex = index
               ElseIf index <> schematicDiagramTypeIndex Then
                  Me._schematicDiagramTypeVarious = True
               End If
            End If
         End If
      Next

      ' Setting _textVarious stops RefrectionData(selection) from writing text to any locked
      ' shape.
      If textEditable = False Then
         Me._textVarious = True
         Me.commentTextBox.Text = ""
         Me.commentTextBox.Enabled = False
      ElseIf Me._textVarious = False Then
         Me.commentTextBox.Text = commentText
         Select Case commentStatus
            Case CommentStatusKeys.OU_DrawingNo, _
                 CommentStatusKeys.IU_DrawingNo, _
                 CommentStatusKeys.IU_RoomName
               If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                  ' The Tag carries the status to commentText_input, which limits input by byte
                  ' count; it is set only when the text is shared and editable.
                  Me.commentTextBox.Tag = commentStatus
               End If
         End Select
      End If

      If Me._colorVarious = False Then
         Me.colorSamplePictureBox.BackColor = textColor
         Me.fontNameLabel.ForeColor = textColor
      End If

      If Me._heightVarious = False Then
         Me.textHeightNumericUpDown.Value = CDec(textHeight)
      End If

      ' A selection with at least one comment-tagged shape is required here, since textFont is
      ' otherwise still Nothing.
      If Me._fontVarious = False Then
         Me.fontNameLabel.Font = textFont
         Me.fontNameLabel.Text = textFont.Name
      Else
         Me.fontNameLabel.Text = ""
      End If

      If Me._schematicDiagramTypeVarious = False Then
         Me.schematicDiagramTypeComboBox.SelectedIndex = schematicDiagramTypeIndex
      Else
         ' SelectedIndex is already -1 after initialization, so this assignment raises no
         ' SelectedIndexChanged and the various flag survives.
         Me.schematicDiagramTypeComboBox.SelectedIndex = -1
      End If

      ' A single shape on a non-selectable layer is enough to lock the layer choice for the whole
      ' selection.
      If fixedLayerKey <> ReservedLayerKeys.None Then
         Me.schematicDiagramTypeComboBox.Enabled = False
      End If

      If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
         ' Outside 国内 mode, the color group keeps its designer visibility.
         Me._cololrGroupBox.Visible = Not tubeComment
      End If

      root.SetHelpTopic(Me, HelpPageKeys.コメント)
   End Sub

   Private Sub chooseFontButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chooseFontButton.Click
      Dim fontDialog As New FontDialog
      fontDialog.AllowVerticalFonts = True
      fontDialog.FontMustExist = True
      Dim result As DialogResult = fontDialog.ShowDialog
      If result = DialogResult.OK Then
         fontNameLabel.Font = fontDialog.Font
         fontNameLabel.Text = fontDialog.Font.Name
         ' Choosing a font makes it apply to every selected shape, even where their fonts
         ' differed.
         Me._fontVarious = False
      End If
   End Sub

   Private Sub chooseColorButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chooseColorButton.Click
      Dim colorDialog As New ColorDialog
      ' Opens on the current sample color; in the mixed case this is the box's default background.
      colorDialog.Color = colorSamplePictureBox.BackColor
      Dim result As DialogResult = colorDialog.ShowDialog
      If result = DialogResult.OK Then
         colorSamplePictureBox.BackColor = colorDialog.Color
         fontNameLabel.ForeColor = colorDialog.Color
         ' Confirming a color applies it to every selected shape.
         Me._colorVarious = False
      End If
   End Sub

   Private Sub textHeightNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles textHeightNumericUpDown.ValueChanged
      ' Fires only when the value actually changes, including changes made in code. The selection
      ' constructor sets the value only when heights agree, so a mixed-height flag stays raised.
      Me._heightVarious = False
   End Sub

    '-------------------------------------------------------------------------------
    '   反映処理
    '
    '   <引数>     txtShape: 反映するテキストシェイプ
    '   <return>   なし
    '-------------------------------------------------------------------------------
    Public Sub RefrectionData(ByVal txtShape As SdoTextShape)
        ' Writes every property without consulting the various flags; it pairs with the
        ' single-shape constructor.
        txtShape.Text = commentTextBox.Text 'コメントを指定
        txtShape.TextFontHeight = textHeightNumericUpDown.Value
        txtShape.TextFontName = fontNameLabel.Font.Name  'フォント指定
        txtShape.TextFontStyle = fontNameLabel.Font.Style
        txtShape.TextColor = colorSamplePictureBox.BackColor

        'コメント種別
        If schematicDiagramTypeComboBox.SelectedIndex >= 0 Then txtShape.LayerKey = _schematicDiagramTypeList.Keys(schematicDiagramTypeComboBox.SelectedIndex)

        txtShape.Refresh()

    End Sub
    '-------------------------------------------------------------------------------
    '   反映処理
    '
    '   <引数>     selection：図面名・改版コメントシェイプの選択
    '   <return>   なし
    '-------------------------------------------------------------------------------
    Public Sub RefrectionData(ByVal selection As SdoShapeSelection)
        'テキスト準備
        If Me._textVarious Then
            ' Typing non-empty text into a mixed-text box applies that text to all shapes; leaving
            ' it empty keeps each shape's own text.
            If commentTextBox.Text.Length > 0 Then
                Me._textVarious = False
            End If
        End If

        Dim drawingInformationCommentShapeExist As Boolean = False
        Dim reviseCommentShapeExist As Boolean = False

        For i As Integer = 0 To selection.Count - 1
            If TypeOf selection.ItemAt(i) Is SdoTextShape Then
                Dim shape As SdoTextShape = DirectCast(selection.ItemAt(i), SdoTextShape)

                'テキスト設定
                If Me._textVarious = False Then
                    ' Text that is empty or only blanks is never written, so this path cannot
                    ' clear a comment; "  " trims to length 0 and is skipped.
                    If Trim(commentTextBox.Text).Length > 0 Then
                        shape.Text = commentTextBox.Text
                        If TypeOf shape.Tag Is DocumentObjects.Comment Then
                            Dim shapeComment As DocumentObjects.Comment = DirectCast(shape.Tag, DocumentObjects.Comment)
                            Select Case shapeComment.Status
                                Case CommentStatusKeys.OU_DrawingNo
                                    ' Keeps the owning unit's field equal to the shape's text; the
                                    ' cast expects the owner type that matches the status.
                                    Dim outdoorUnitObject As OutdoorUnit = DirectCast(shapeComment.OwnerObject, OutdoorUnit)
                                    outdoorUnitObject.DrawingNumber = shape.Text
                                Case CommentStatusKeys.IU_RoomName
                                    Dim indoorUnitObject As IndoorUnit = DirectCast(shapeComment.OwnerObject, IndoorUnit)
                                    indoorUnitObject.RoomName = shape.Text
                                Case CommentStatusKeys.IU_DrawingNo
                                    Dim indoorUnitObject As IndoorUnit = DirectCast(shapeComment.OwnerObject, IndoorUnit)
                                    indoorUnitObject.DrawingNumber = shape.Text
                                Case Else

                            End Select

                        End If
                    End If
                End If

                'テキスト高さ
                If Me._heightVarious = False Then
                    shape.TextFontHeight = CSng(textHeightNumericUpDown.Value)
                End If

                'フォント設定
                If Me._fontVarious = False Then
                    shape.TextFontName = fontNameLabel.Font.Name  'フォント指定
                    shape.TextFontStyle = fontNameLabel.Font.Style
                End If

                'テキスト色
                If Me._colorVarious = False Then
                    Dim sdoColor As Color = colorSamplePictureBox.BackColor

                    ' Name equals "White" only for a named white color; a white built with
                    ' FromArgb has a hexadecimal Name and is passed through unchanged.
                    If sdoColor.Name = "White" Then
                        sdoColor = Color.FromArgb(255, 254, 255, 255) 'Colorから取り出した色をSdoColorの色に指定しようとすると例外発生。（SDOのバグ）対応としてWhiteの色をFromArgbで指定
                    End If

                    shape.TextColor = sdoColor

                End If

                'コメント種別
                If Me._schematicDiagramTypeVarious = False Then
                    If (Me.schematicDiagramTypeComboBox.SelectedIndex >= 0) Then
                        shape.LayerKey = Me._schematicDiagramTypeList.Keys(schematicDiagramTypeComboBox.SelectedIndex)
                    End If
                End If

                shape.Refresh()

                ' Checked after the layer may have been reassigned above, so a shape's new layer
                ' decides which of the two groups below is refreshed.
                If TypeOf shape.Tag Is DocumentObjects.Comment Then
                    Dim tagComment As DocumentObjects.Comment = DirectCast(shape.Tag, DocumentObjects.Comment)
                    Select Case shape.LayerKey
                        Case ReservedLayerKeys.InfoOutdoorUnit
                            drawingInformationCommentShapeExist = True
                        Case ReservedLayerKeys.CommentRevised
                            reviseCommentShapeExist = True
                    End Select
                End If

            End If
        Next

        ' Applies the dialog's formatting (not its text) to every outdoor-unit info text on the
        ' active system's page, so those shapes stay uniform, and then redraws the information
        ' layer.
        If drawingInformationCommentShapeExist Then
            For Each shape As SdoShape In _root.ActiveDocument.ActiveSystem.SdoPage.Shapes
                If (shape.ShapeType = SdoShapeTypes.テキスト) AndAlso _
                   (shape.LayerKey = ReservedLayerKeys.InfoOutdoorUnit) Then

                    Dim textShape As SdoTextShape = DirectCast(shape, SdoTextShape)

                    'テキスト高さ
                    If Me._heightVarious = False Then
                        textShape.TextFontHeight = CSng(textHeightNumericUpDown.Value)
                    End If

                    'フォント設定
                    If Me._fontVarious = False Then
                        textShape.TextFontName = fontNameLabel.Font.Name  'フォント指定
                        textShape.TextFontStyle = fontNameLabel.Font.Style
                    End If

                    'テキスト色
                    If Me._colorVarious = False Then
                        textShape.TextColor = If(colorSamplePictureBox.BackColor.Name = "White", Color.FromArgb(255, 254, 255, 255), colorSamplePictureBox.BackColor) ' the same substitute for white as above
                    End If

                    'コメント種別
                    If Me._schematicDiagramTypeVarious = False Then
                        If (Me.schematicDiagramTypeComboBox.SelectedIndex >= 0) Then
                            textShape.LayerKey = Me._schematicDiagramTypeList.Keys(schematicDiagramTypeComboBox.SelectedIndex)
                        End If
                    End If

                    textShape.Refresh()

                End If
            Next shape

            _root.ActiveDocument.ActiveSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)

        End If

        ' Does the same for every revised-comment text on the page, but with no layer refresh
        ' afterward.
        If reviseCommentShapeExist Then
            For Each shape As SdoShape In _root.ActiveDocument.ActiveSystem.SdoPage.Shapes
                If (shape.ShapeType = SdoShapeTypes.テキスト) AndAlso _
                   (shape.LayerKey = ReservedLayerKeys.CommentRevised) Then

                    Dim textShape As SdoTextShape = DirectCast(shape, SdoTextShape)

                    'テキスト高さ
                    If Me._heightVarious = False Then
                        textShape.TextFontHeight = CSng(textHeightNumericUpDown.Value)
                    End If

                    'フォント設定
                    If Me._fontVarious = False Then
                        textShape.TextFontName = fontNameLabel.Font.Name  'フォント指定
                        textShape.TextFontStyle = fontNameLabel.Font.Style
                    End If

                    'テキスト色
                    If Me._colorVarious = False Then
                        textShape.TextColor = If(colorSamplePictureBox.BackColor.Name = "White", Color.FromArgb(255, 254, 255, 255), colorSamplePictureBox.BackColor) ' the same substitute for white as above
                    End If

                    'コメント種別
                    If Me._schematicDiagramTypeVarious = False Then
                        If (Me.schematicDiagramTypeComboBox.SelectedIndex >= 0) Then
                            textShape.LayerKey = Me._schematicDiagramTypeList.Keys(schematicDiagramTypeComboBox.SelectedIndex)
                        End If
                    End If

                    textShape.Refresh()

                End If
            Next shape

        End If
    End Sub

    '-------------------------------------------------------------------------------
    '   
    '   <引数>     なし
    '   <return>   なし
    '-------------------------------------------------------------------------------
   Private Sub TextProperty_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
      ' Stores the form bounds through the app config when the form closes.
      _root.AppConfig.SetFormBounds(Me)
   End Sub

   '-------------------------------------------------------------------------------
   '   
   '   <引数>     なし
   '   <return>   なし
   '-------------------------------------------------------------------------------
   Private Sub TextProperty_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      ' Places the form on screen through the app config.
      _root.AppConfig.SetFormPosInScreen(Me)
   End Sub

   Private Sub schematicDiagramTypeComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles schematicDiagramTypeComboBox.SelectedIndexChanged
      ' Picking a layer applies it to every selected shape; a choice of -1 is still skipped by
      ' RefrectionData.
      Me._schematicDiagramTypeVarious = False
   End Sub

   Private Sub InitializeSchematicDiagramTypeComboBox()

      ' The integer keys come from the layer enum. Add throws on a duplicate key, and the fourth
      ' entry exists only when power wiring is supported.
      Me._schematicDiagramTypeList = New SortedList(Of Integer, String)
      Me._schematicDiagramTypeList.Add(ReservedLayerKeys.TextDetail, _root.TextManager.GetText(TextResourceKeys.画面_テキストプロパティ, TestResourceOffsetKeys.ComboBox, 0))
      Me._schematicDiagramTypeList.Add(ReservedLayerKeys.TextIndoorUnit_Renewal, _root.TextManager.GetText(TextResourceKeys.画面_テキストプロパティ, TestResourceOffsetKeys.ComboBox, 1))
      Me._schematicDiagramTypeList.Add(ReservedLayerKeys.TextOutdoorUnit_Renewal, _root.TextManager.GetText(TextResourceKeys.画面_テキストプロパティ, TestResourceOffsetKeys.ComboBox, 2))
      If _root.PowerWiringSupported Then
         Me._schematicDiagramTypeList.Add(ReservedLayerKeys.TextElectricalConnectionBox_Renewal, _root.TextManager.GetText(TextResourceKeys.画面_テキストプロパティ, TestResourceOffsetKeys.ComboBox, 3))
      End If

      ' Values come out in key order, matching the Keys order used to map an index back to a
      ' layer.
      For Each item As String In Me._schematicDiagramTypeList.Values
         schematicDiagramTypeComboBox.Items.Add(item)
      Next

   End Sub


   '---------------------------------------------------------------------------------------
   ' メソッド名   : colorSamplePictureBox_DoubleClick
   ' 機能         : 色サンプル用の ピクチャーボックスのダブルクリックイベント
   ' 返り値       : なし
   '---------------------------------------------------------------------------------------
   Private Sub colorSamplePictureBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles colorSamplePictureBox.DoubleClick

      ' Double-clicking the color sample does the same as pressing the color button.
      chooseColorButton.PerformClick()

   End Sub

   Private Sub commentText_input(sender As Object, e As KeyPressEventArgs) Handles commentTextBox.KeyPress
      ' In 国内 mode, when the Tag holds a status, the text's Shift_JIS byte count is capped: 16 for
      ' drawing numbers and 32 for room names. Backspace is always let through.
      If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
         If e.KeyChar <> ControlChars.Back Then
            If Me.commentTextBox.Tag IsNot Nothing Then

               Dim commentStatus As CommentStatusKeys = DirectCast(Me.commentTextBox.Tag, CommentStatusKeys)
               Dim maxBytes As Integer = 0
               Select Case commentStatus
                  Case CommentStatusKeys.IU_DrawingNo, CommentStatusKeys.OU_DrawingNo
                     maxBytes = 16
                  Case CommentStatusKeys.IU_RoomName
                     maxBytes = 32
               End Select

               ' The test assumes the key is appended at the end of the text, whatever the caret
               ' position.
               Dim newStr = Me.commentTextBox.Text & e.KeyChar
               If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(newStr) > maxBytes Then
                  ' The key is dropped and the text is cut to its longest prefix that fits. With a
                  ' 16-byte cap, 15 ASCII characters plus one full-width character make 17 bytes;
                  ' prefix 16 still has 17 bytes, so prefix 15 is kept.
                  e.Handled = True

                  Dim throwStr As String = ""
                  For i As Integer = newStr.Length To 1 Step -1
                     throwStr = newStr.Substring(0, i)
                     If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(throwStr) <= maxBytes Then
                        Me.commentTextBox.Text = throwStr
                        Return
                     End If
                  Next

               End If
            End If

         End If
      End If
   End Sub

#Region " フォームの基本的な初期化および終了処理 "

   '-----------------------------------------------------------------------------
   '   初期化処理
   '-----------------------------------------------------------------------------
   Public Sub InitializeForm()
      If Me.DesignMode = False Then
         ' Taken before the stored size is applied, so the designer size becomes the minimum in
         ' this_Load.
         Me._saveSize = New Size(Me.Size.Width, Me.Size.Height)

         If (Me.FormBorderStyle = FormBorderStyle.Sizable) OrElse _
                 (Me.FormBorderStyle = FormBorderStyle.SizableToolWindow) Then
            ' Only resizable forms restore a stored size and screen position.
            Me.Size = Me._root.AppConfig.GetFormSize(Me)
            Me._root.AppConfig.SetFormPosInScreen(Me)
         End If
      End If

   End Sub

   '-----------------------------------------------------------------------------
   '   メインフォームのロードイベント
   '-----------------------------------------------------------------------------
   Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
      If Me.DesignMode = False Then
         Me.MinimumSize = Me._saveSize
         Me._root.MainWindow.Cursor = Cursors.Default
      End If
   End Sub

   Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
      If (Me.FormBorderStyle = FormBorderStyle.Sizable) OrElse _
         (Me.FormBorderStyle = FormBorderStyle.SizableToolWindow) Then
         ' Like InitializeForm, this saves bounds only for resizable forms.
         Me._root.AppConfig.SetFormBounds(Me)
      End If
   End Sub

   Public Function InitializeOfDialog() As Boolean
      If Me.DesignMode Then
         Return False
      End If
      ' Passing Nothing makes the overload fall back to the active document.
      Return InitializeOfDialog(Nothing)
   End Function

   Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean
      If Me.DesignMode Then
         Return False
      End If

      Dim result As Boolean = False
      ' Reads as "main window is not Nothing". Without a main window the dialog is left unchanged
      ' and False is returned.
      If Me._root.MainWindow Is Nothing = False Then
         Me._root.BeginWaitCursor()
         Me._document = document
         If Me._document Is Nothing Then
            Me._document = Me._root.ActiveDocument
         End If

         ' Fixes the current size as the smallest size the user can shrink the form to.
         Me.MinimumSize = Me.Size
         result = True
      End If
      Return result
   End Function

#End Region

End Class
End Namespace
