' Lets the user enter an angle in degrees, exposed through the Angle property, which both reads
' and writes the text box. The constructor that takes the root stores the root and its active
' document. It then calls InitializeForm to record the designer size and, for sizable styles,
' restore a saved size and position, and finally applies the window text through the TextManager.
' On load the recorded size becomes the minimum size. OK accepts only angles from -360 to 360 and
' then hides the form, so the caller reads Angle after the dialog returns.
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Public Class AngleInputDialog

#Region "メンバー変数定義"
    ''' <summary>
    ''' 文字列フォーマット
    ''' </summary>
    ''' <remarks></remarks>
    Private Const formatText As String = "0.000"

    ''' <summary>
    ''' ルートオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Protected _root As Root = Nothing

    ''' <summary>
    ''' 表示中のドキュメント
    ''' </summary>
    ''' <remarks></remarks>
    Protected _document As Document = Nothing

    ''' <summary>
    ''' 初期時のフォームのサイズを保存する
    ''' </summary>
    ''' <remarks></remarks>
    Private _saveSize As New Size
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' 引数のないコンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root">Rootオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal root As Root, Optional ByVal rs As DocumentObjects.Riser = Nothing)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        ' 引数を設定する
        _root = root
        ' The document is taken once, so it stays the one that was active when the dialog was
        ' created.
        _document = root.ActiveDocument

        ' フォーム初期処理
        InitializeForm()

        ' ダイアログの言語を設定する
        _root.TextManager.InitializeWindow(Me)

    End Sub
#End Region

#Region "初期処理関連"
    ''' <summary>
    ''' フォームの初期設定処理を行います。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForm()
        ' コントロールの初期化を行う
        If Not Me.DesignMode Then
            ' Recorded before any saved size is restored, so it keeps the designer size; this_Load
            ' later makes it the minimum size.
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)

            ' Only sizable border styles restore size and position; fixed dialogs keep their
            ' designer layout.
            If FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
               FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                ' サイズの復元
                Me.Size = _root.AppConfig.GetFormSize(Me)
                ' 位置の復元
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub


    ''' <summary>
    ''' フォームロード処理
    ''' </summary>
    ''' <param name="sender">新しいイベントを受信するオブジェクト</param>
    ''' <param name="e">イベントデータを格納しているオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            ' Stops the user from shrinking the form below the size it had before any saved size
            ' was applied.
            Me.MinimumSize = _saveSize

            ' マウスカーソルをデフォルトに設定する
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

#End Region

#Region "フォームクローズ時の処理"
    ''' <summary>
    ''' フォームが閉じられた時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Uses the same border-style test as InitializeForm, so only forms that restore their
        ' bounds also save them.
        If FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
           FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            ' ダイアログの位置を保存
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub
#End Region

#Region "イベント処理"
    ''' <summary>
    ''' OKボタンが押された時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' Angle reads the text, so unparsable text counts as 0 and passes; "400" fails and leaves
        ' the dialog open with result None.
        If Angle < -360 OrElse Angle > 360 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' The instance stays alive after hiding, so Angle can still be read once the dialog
        ' returns.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' キャンセルボタンがクリックされた時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub angleTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles angleTextBox.GotFocus
        ' Selecting all text on focus lets typing replace the previous value.
        angleTextBox.SelectAll()
    End Sub
    Private Sub textBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles angleTextBox.KeyPress
        ' 数値文字のみ入力を許可する
        If (e.KeyChar < "0"c Or "9"c < e.KeyChar) And e.KeyChar <> vbBack And e.KeyChar <> "." And e.KeyChar <> "-" Then
            ' Suppresses any key other than digits, backspace, '.' and '-'. Their positions are
            ' not checked, so text such as "1-2" can be typed, and the Angle getter then returns 0
            ' for it.
            e.Handled = True
        End If
    End Sub
    Private Sub angleTextBox_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles angleTextBox.Validated
        ' Rewrites the text in the fixed format: "12.5" becomes "12.500", and unparsable text
        ' becomes "0.000".
        angleTextBox.Text = Angle.ToString(formatText)
    End Sub
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' 角度(単位:度)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Angle() As Double
        Get
            Dim ret As Double = 0.0
            ' A failed parse leaves ret at 0, so the getter never throws on bad text.
            Double.TryParse(angleTextBox.Text, ret)
            Return ret
        End Get
        Set(ByVal value As Double)
            ' Rounds to three decimals in the text, so setting 1.23456 and reading it back gives
            ' 1.235.
            angleTextBox.Text = value.ToString(formatText)
        End Set
    End Property
#End Region

End Class
End Namespace
