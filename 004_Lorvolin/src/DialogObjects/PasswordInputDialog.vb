' Prompts for a password and, when it equals one of the codes read from the application settings,
' switches the active document into manager mode, sensible-heat display mode, or both. The OK
' button and the Enter key share one check path. On a match, that path sets the document
' properties and unlocks each tubing system's SDO page wherever manager mode is granted, then
' closes the form. The outcome is then reported in a message box. The constructor shows a wait
' cursor that the Load handler restores, and InitializeOfDialog binds the target document,
' defaulting to the active one, and records the current size as the minimum size.
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
''' <summary>
'''  管理者パスワード入力ダイアログ
''' </summary>
Friend Class PasswordInputDialog

    '//////////////////////////////////////////////////////////////////////////
    '// コンストラクタ


    Public Sub New(root As Root)

        ' The main window keeps the wait cursor until this_Load resets it to the default.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument

        ' ロードイベントの追加
        AddHandler Me.Load, AddressOf this_Load

        ' FormClosed イベントの追加
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        InitializeComponent()
        Me.Text = root.TextManager.GetText(TextResourceKeys.管理者パス入力_タイトル)
        Me._infoLabel.Text = root.TextManager.GetText(TextResourceKeys.管理者パス入力_ラベル)
    End Sub

    '//////////////////////////////////////////////////////////////////////////
    '// データメンバ

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>
    ''' Starts as an empty Size; this_Load assigns it to MinimumSize, replacing the value
    ''' InitializeOfDialog set from the current size.
    ''' </summary>
    Private _saveSize As New Size
    ' The codes come from the appSettings of the edition's .config (its App.config), so they can
    ' be changed without a rebuild; a code that is missing there matches nothing.
    Dim passChr As String = System.Configuration.ConfigurationManager.AppSettings("ManagerPassword")
    Dim passChr_SH As String = System.Configuration.ConfigurationManager.AppSettings("SensibleHeatDisplayPassword")
    Dim passChr_ADMIN_SH As String = System.Configuration.ConfigurationManager.AppSettings("ManagerSensibleHeatDisplayPassword")

    '//////////////////////////////////////////////////////////////////////////
    '// メンバ関数


    Private Sub textBox_KeyEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _passTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter runs the same check as clicking OK; the click handler does not read its event
            ' arguments, so Nothing is passed.
            _okButton_Click(Me._okButton, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' ＯＫボタンがクリックされたときに呼ばれます。
    ''' </summary>
    Private Sub _okButton_Click(sender As Object, e As EventArgs) Handles _okButton.Click
        Dim message As String = ""
        Dim match As Boolean = False

        ' Empty input gets its own message and is never compared with the configured codes.
        If Me._passTextBox.Text.Length > 0 Then
            ' The codes are tested in this order, so if two configured codes are equal the earlier
            ' branch wins. The two sensible-heat codes count only when the application runs in 海外版
            ' mode; in any other mode they fall through to the mismatch message.
            If Me._passTextBox.Text = passChr Then
                ' パスが一致する。
                _root.ActiveDocument.Properties.ManagerMode = True
                ' Granting manager mode lifts the read-only state of the SDO page on every tubing
                ' system of the active document.
                For Each tube As TubingSystem In _root.ActiveDocument.TubingSystems
                    tube.ReleaseSdoPageReadOnly()
                Next tube

                message = _root.TextManager.GetText(TextResourceKeys.管理者パス入力_パス合致)
                match = True
                ' ダイアログを閉じる
                Me.Close()
            ElseIf Me._passTextBox.Text = passChr_SH AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                _root.ActiveDocument.Properties.SHDisplayMode = True

                message = _root.TextManager.GetText(TextResourceKeys.顕熱パス入力_パス合致)
                match = True
                ' ダイアログを閉じる
                Me.Close()
            ElseIf Me._passTextBox.Text = passChr_ADMIN_SH AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' The combined code grants both modes and unlocks the pages exactly as the manager
                ' code does.
                _root.ActiveDocument.Properties.ManagerMode = True
                _root.ActiveDocument.Properties.SHDisplayMode = True
                For Each tube As TubingSystem In _root.ActiveDocument.TubingSystems
                    tube.ReleaseSdoPageReadOnly()
                Next tube
                message = _root.TextManager.GetText(TextResourceKeys.管理者顕熱パス入力_パス合致)
                match = True
                ' ダイアログを閉じる
                Me.Close()
            Else
                ' パスが一致しない。
                message = _root.TextManager.GetText(TextResourceKeys.管理者パス入力_パス相違)
            End If
        Else
            ' パスが入力されていない。
            message = _root.TextManager.GetText(TextResourceKeys.管理者パス入力_未入力)
        End If

        ' Shown for every outcome, after Close on a match; a mismatch or empty input leaves the
        ' dialog open for another try. The icon is Information on a match and Warning otherwise.
        System.Windows.Forms.MessageBox.Show(message, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, If(match, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxIcon.Warning))
    End Sub

    ''' <summary>
    ''' キャンセルボタンがクリックされたときに呼ばれます。
    ''' </summary>
    Private Sub _cancelButton_Click(sender As Object, e As EventArgs) Handles _cancelButton.Click
        Me.Close()
    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.DesignMode() Then
            MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub


    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        ' Bounds are written to AppConfig only for the two sizable border styles.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub


    ''' <summary>
    ''' このダイアログを初期化します。
    ''' </summary>
    ''' <returns>初期化に成功した場合はTrue</returns>
    Public Function InitializeOfDialog() As Boolean

        If Me.DesignMode Then
            Return False
        End If

        ' Passing Nothing makes the overload fall back to the root's active document.
        Return InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' このダイアログを初期化します。
    ''' </summary>
    ''' <param name="document">設定するDocument</param>
    ''' <returns>初期化に成功した場合はTrue</returns>
    Public Function InitializeOfDialog(ByVal document As Lorvolin.DocumentObjects.Document) As Boolean

        If Me.DesignMode Then
            Return False
        End If

        Dim retValue As Boolean = False

        ' Without a main window nothing is set up and False is returned.
        If _root.MainWindow IsNot Nothing Then

            _root.BeginWaitCursor()
            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If

            'ダイアログの最小サイズを設定
            Me.MinimumSize = Me.Size

            retValue = True
        End If

        Return retValue
    End Function

End Class
End Namespace
