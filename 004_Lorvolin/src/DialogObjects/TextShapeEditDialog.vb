' Edits a text shape's text on a working copy and writes it back only on confirmation. The
' constructor runs the shared initialisation, copies the source shape into _textShape, shows its
' font summary and fills the text box. The OK handler compares the copy with the source. Only when
' they differ does it record an undo entry, import the copy into the source and refresh the
' top-level owner. Load applies the size captured during initialisation as the minimum size, and
' closing saves the bounds of sizable forms.
Imports Lorvolin.DocumentObjects
Imports Belnedex.Utilities
Imports Belnedex.DrawingObjects
Imports Talvato.CalculationObjects
Imports Belnedex.BaseCollections

Namespace DialogObjects
Public Class TextShapeEditDialog
    'メンバー変数
    Protected _root As Root = Nothing
    Protected _document As Document = Nothing
    ''' <summary>
    ''' Captured in InitializeOfDialog and applied as MinimumSize on Load, so the form cannot shrink
    ''' below its opening size.
    ''' </summary>
    Private _saveSize As Size

    Protected _sourceTextShape As SdoTextShape = Nothing
    Protected _location As Point
    Protected _isNew As Boolean
    ''' <summary>
    ''' When False, a confirmed edit is applied without adding an undo entry.
    ''' </summary>
    Protected _editUndoAdd As Boolean = True

    ''' <summary>
    ''' Working copy that the dialog edits; the source shape stays unchanged until OK imports this
    ''' copy back.
    ''' </summary>
    Protected _textShape As SdoTextShape = Nothing

#Region "コンストラクタ"
    '********************************************************************************
    '       コンストラクタ
    '********************************************************************************
    Public Sub New(ByVal textShape As SdoTextShape, ByVal location As Point, ByVal isNew As Boolean, ByVal editUndoAdd As Boolean)
        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' When initialisation returns False, for example in design mode, none of the shape fields
        ' are set.
        If InitializeOfDialog() Then
            _sourceTextShape = textShape
            _location = location
            _isNew = isNew
            _editUndoAdd = editUndoAdd

            Me.Location = location
            _root.AppConfig.SetFormPosInScreen(Me) '画面内に入るよう補正

            ' The copy is built with the source's collection, key and layer key, and Import copies
            ' its properties, so Compare in the OK handler reports only the user's edits.
            _textShape = New SdoTextShape(_sourceTextShape.OwnerCollection, _sourceTextShape.Key, _sourceTextShape.LayerKey)
            _textShape.Import(_sourceTextShape)

            SetFontInfos()
            SetTextBox()
            _inputTextBox.Text = _textShape.Text
        End If
    End Sub
#End Region

#Region "Form処理"
    Protected Sub SetFontInfos()
        Dim wStyleText As String = ""
        If _textShape.TextFontItalic Then wStyleText &= "、斜体"
        If _textShape.TextFontBold Then wStyleText &= "、太字"
        If _textShape.TextFontStrikethrough Then wStyleText &= "、取り消し線"
        If _textShape.TextFontUnderLine Then wStyleText &= "、下線"
        If wStyleText.Length = 0 Then
            wStyleText = "標準"
        Else
            ' Each style is appended with a leading separator, so dropping the first character
            ' turns "、斜体、太字" into "斜体、太字".
            wStyleText = wStyleText.Substring(1)
        End If
        'フォントインフォメーションに「【フォント名】 ○○   【高さ】 ○mm   【スタイルと飾り】 ○○」を表示
        fontInfosLabel.Text = "【フォント名】 " & _textShape.TextFontName & "   【高さ】 " & _textShape.TextFontHeight.ToString & "mm" &
                              "   【スタイルと飾り】 " & wStyleText & vbCrLf &
                              "※[Alt]＋[Enter]で改行"
    End Sub

    Protected Sub SetTextBox()
        ' The text box uses the shape's font name and style at a fixed 9-point size rather than
        ' the shape's height in millimetres.
        Dim wFontHeight As Single = 9.0F
        _inputTextBox.Font = New Font(_textShape.TextFontName, wFontHeight, _textShape.TextFontStyle)
    End Sub

    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
        If _inputTextBox.Text.Length <> 0 Then
            _textShape.Text = _inputTextBox.Text
            If Not _sourceTextShape.Compare(_textShape) Then
                ' The undo entry is added before Import, so it is recorded while the source still
                ' holds its old state.
                If _editUndoAdd Then
                    '文字列編集のUNDO情報登録処理
                    _sourceTextShape.OwnerCollection.Page.UndoBuffers.Add.AddShape(SdoUndoActionTypes.Edit, _sourceTextShape.Key, False, False)
                End If

                If _isNew Then
                    '新規作成時は幅を0にし文字列の幅に合わせる
                    _textShape.Width = 0
                End If

                _sourceTextShape.Import(_textShape)

                _sourceTextShape.TopMost.Refresh(True)
            End If
        Else
            MessageBox.Show("空文字は設定できません。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Setting DialogResult to None cancels the close, so the user can enter text again.
            Me.DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub textBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _inputTextBox.KeyDown
        If e.Alt AndAlso e.KeyCode = Keys.Enter Then
            _inputTextBox.SelectedText = vbCrLf
            ' Suppressing the key press keeps Enter from being handled again after the line break
            ' is inserted.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub this_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If FormBorderStyle = FormBorderStyle.Sizable OrElse FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub
#End Region

#Region "共通コントロール処理"
    '********************************************************************************
    ' 機能|入力・選択・編集ダイアログの初期化
    '********************************************************************************
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        End If
        ' Passing Nothing makes the overload fall back to the active document.
        Return InitializeOfDialog(Nothing)
    End Function

    '********************************************************************************
    ' 機能|入力・選択・編集ダイアログの初期化
    '********************************************************************************
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If Me.DesignMode Then
            Return False
        End If

        Dim wResult As Boolean = False
        ' Without a main window, no field is set and the result is False.
        If _root.MainWindow IsNot Nothing Then
            ' The Load handler resets the main window's cursor to the default.
            _root.BeginWaitCursor()

            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If

            _saveSize = Me.Size
            MinimumSize = Me.Size

            wResult = True
        End If
        Return wResult
    End Function
#End Region

End Class
End Namespace
