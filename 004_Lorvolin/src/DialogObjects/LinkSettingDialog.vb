' Lets the user choose one of the active document's tubing systems other than the active one, and
' refuses OK until a choice is made. The constructor sets a wait cursor, records the designer size
' in InitializeForm before restoring any saved size, and fills the combo box. The Load handler
' then applies that recorded size as the minimum and restores the default cursor. Closing saves
' the bounds for sizable forms, and InitializeOfDialog can retarget the dialog at another
' document.
Option Strict On

Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Friend Class LinkSettingDialog

    Protected _root As Root = Nothing
    Protected _document As Document = Nothing
    Private _saveSize As Size = Nothing
    Private _ts As TubingSystem = Nothing

    Public Sub New(ByVal root As Root)
        ' The wait cursor is reset only in this_Load, so it stays until the form is first shown.
        root.MainWindow.Cursor = Cursors.WaitCursor

        _root = root
        _document = root.ActiveDocument

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        InitializeForm()

        '多言語化
        _root.TextManager.InitializeWindow(Me)

        ' The active system must be stored before the combo box is filled, because the loop skips
        ' it by reference. With no active system, every system is listed.
        _ts = _root.ActiveDocument.ActiveSystem
        LoadTubinsSystemComboBox()

        root.SetHelpTopic(Me, HelpPageKeys.リンク_リンクの設定)
    End Sub

    Private Sub LoadTubinsSystemComboBox()
        With Me.systemComboBox
            .BeginUpdate()
            .Items.Clear()
            For Each sys As TubingSystem In _root.ActiveDocument.TubingSystems
                ' This is a reference check. With systems A, B and C and B active, the list holds
                ' A and C.
                If sys Is _ts = False Then
                    .Items.Add(sys)
                End If
            Next
            .EndUpdate()

        End With

    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' 必須入力チェック
        If systemComboBox.SelectedItem Is Nothing Then
            ' With nothing selected, the warning is shown, focus returns to the combo box and the
            ' dialog stays open without a result.
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_接続先設定, TestResourceOffsetKeys.Message, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            systemComboBox.Focus()
            Return
        End If

        ' 接続先取得
        Dim ts As Object = systemComboBox.SelectedItem

        ' ダイアログを閉じる
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        ' ダイアログを閉じる
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' フォーム表示時、サイズ復元処理前に行う初期化処理
    ''' </summary>
    Public Sub InitializeForm()
        ' Skipped in the designer so the size and position logic from the root's configuration
        ' does not run.
        If (Me.DesignMode) Then
            Return
        End If

        ' 拡張ボタンのサイズと表示位置を保持
        Me._saveSize = New Size(Me.Size.Width, Me.Size.Height)

        ' サイズを変更可能な場合は、フォームサイズを復元する
        If (Me.FormBorderStyle = FormBorderStyle.Sizable _
            OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow) Then
            Me.Size = Me._root.AppConfig.GetFormSize(Me)

            ' フォーム表示位置復元処理
            Me._root.AppConfig.SetFormPosInScreen(Me)
        End If
    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Me.DesignMode) Then
            Return
        End If

        ' The designer size captured before the restore keeps the user from shrinking the form
        ' below its designed layout.
        Me.MinimumSize = Me._saveSize

        _root.MainWindow.Cursor = Cursors.Default
    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' フォームの終了処理

        ' サイズを変更可能な場合、フォームサイズを保存する
        If (Me.FormBorderStyle = FormBorderStyle.Sizable _
            OrElse (Me.FormBorderStyle = FormBorderStyle.SizableToolWindow)) Then
            ' フォームのサイズを保存する
            Me._root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    Public Function InitializeOfDialog() As Boolean
        If (Me.DesignMode) Then
            Return False
        End If

        Return InitializeOfDialog(Nothing)
    End Function

    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If (Me.DesignMode) Then
            Return False
        End If

        Dim success As Boolean = False

        ' Without a main window nothing changes and False is returned. Otherwise a Nothing
        ' document falls back to the active document, and the minimum size becomes the current
        ' size.
        If (_root.MainWindow IsNot Nothing) Then
            _root.BeginWaitCursor()

            ' ダイアログで初期化指定された時は、初期化対象のドキュメントを上書き
            Me._document = document
            If (Me._document Is Nothing) Then
                ' 初期化対象のドキュメントが指定されていない時は、アクティブドキュメント
                Me._document = Me._root.ActiveDocument
            End If

            ' ダイアログのサイズを最小値とする
            Me.MinimumSize = Me.Size

            success = True
        End If

        Return success
    End Function

End Class
End Namespace
