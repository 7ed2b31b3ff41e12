' Dialog for picking the one floor a riser connects to, with a riser name and an optional directly
' entered height above that floor. The constructor fills the floor list from the active system and
' restores an existing riser's values. The ItemChecked handler keeps at most one floor checked,
' and OK refuses to finish without one. Both buttons hide rather than close the form, so the
' caller reads the results through the properties afterwards. InitializeForm records the designer
' size, which the Load handler later applies as the minimum size.
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Public Class RiserPropertyDialog

    Private Const _formatText As String = "#0.00"
    Protected _root As Root = Nothing
    Protected _document As Document = Nothing
    Private _saveSize As New Size()

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' When rs is given, its connected floor is prechecked and its direct height input is restored;
    ''' when it is Nothing, every floor starts unchecked.
    ''' </summary>
    Public Sub New(root As Root, Optional ByVal rs As Riser = Nothing, Optional ByVal exclusionFloors As List(Of Floor) = Nothing)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        _root = root
        _document = root.ActiveDocument

        '共通の初期化処理
        InitializeForm()

        ' テキスト処理
        _root.TextManager.InitializeWindow(Me)

        Dim Active As TubingSystem = _document.ActiveSystem

        ' With no exclusion list, only the active floor is left out. An empty list passed in
        ' leaves every floor in.
        If exclusionFloors Is Nothing Then
            exclusionFloors = New List(Of Floor)
            exclusionFloors.Add(Active.ActiveFloor)
        End If

        'フロアのリストをリストビューに追加
        '除外するフロアは追加しない
        For Each fl As Floor In Active.FloorList.Values
            ' Excluded floors get no item, so they can neither be chosen nor prechecked.
            If exclusionFloors.Contains(fl) = True Then
                Continue For
            End If
            Dim lvi As ListViewItem = floorListView.Items.Add(fl.FloorName)
            lvi.Tag = fl

            '既に追加済ならライザーの属するフロアにチェックする
            If rs IsNot Nothing Then
                If rs.ConnectedFloor Is fl Then
                    lvi.Checked = True
                End If
            End If

        Next

        'ライザーの既設が高さ入力の場合の反映
        If rs IsNot Nothing AndAlso rs.HeightAboveFloorDirectInput Then
            Me._heightDirectInputCheckBox.Checked = True
            Me._aboveFloorTextBox.Text = rs.HeightAboveFloor.ToString("0.00")
        End If

        'ListView上のヘッダタイトルの設定
        floorListView.Columns(0).Text = _root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, TextResourceKeys.画面_ライザー管理_フロア名称)

    End Sub

    ''' <summary>
    ''' Returns the floor of the first checked item, or Nothing when none is checked. The setter
    ''' checks only a listed floor, so an excluded floor or Nothing changes nothing; the ItemChecked
    ''' handler clears any other check.
    ''' </summary>
    Public Property CheckedFloor As Floor
        Get
            Dim fl As Floor = Nothing
            For Each lvi As ListViewItem In floorListView.Items
                If lvi.Checked Then
                    fl = CType(lvi.Tag, Floor)
                    Exit For
                End If
            Next
            Return fl
        End Get
        Set(value As Floor)
            For Each lvi As ListViewItem In floorListView.Items
                If lvi.Tag IsNot Nothing AndAlso TypeOf lvi.Tag Is Floor AndAlso CType(lvi.Tag, Floor) Is value Then
                    lvi.Checked = True
                    Return
                End If
            Next
        End Set
    End Property

    Public Property RiserName As String
        Get
            Return riserNameTextBox.Text.Trim
        End Get
        Set(value As String)
            riserNameTextBox.Text = value
        End Set
    End Property
    ''' <summary>
    ''' A blank or unparsable entry reads as 0.0 because TryParse writes zero on failure: "1.5"
    ''' gives 1.5, "abc" gives 0.0.
    ''' </summary>
    Public Property AbobeFloor As Double
        Get
            Dim val As Double = 0.0
            Double.TryParse(_aboveFloorTextBox.Text, val)
            Return val
        End Get
        Set(value As Double)
            ' Two decimals are always shown, so 2 becomes "2.00".
            _aboveFloorTextBox.Text = value.ToString("0.00")
        End Set
    End Property
    Public Property AboveHeightDirectInput As Boolean
        Get
            Return Me._heightDirectInputCheckBox.Checked
        End Get
        Set(value As Boolean)
            Me._heightDirectInputCheckBox.Checked = value
        End Set
    End Property

#Region "Form処理 "

    ''' <summary>
    ''' The constructor calls this after InitializeComponent, so _saveSize holds the designer size
    ''' before any saved size replaces it.
    ''' </summary>
    Public Sub InitializeForm()

        If Not Me.DesignMode Then

            '最小サイズ保持
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)

            '前回終了時の位置とサイズを復元する。
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If

    End Sub

    Private Sub this_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            '最小サイズに追加
            Me.MinimumSize = _saveSize

            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(sender As Object, e As FormClosedEventArgs)

        ' Bounds are stored only for resizable borders, matching the restore in InitializeForm.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            '終了時の位置とサイズを保持する。
            _root.AppConfig.SetFormBounds(Me)
        End If

    End Sub

    ''' <summary>
    ''' Enforces that a floor is chosen before DialogResult becomes OK.
    ''' </summary>
    Private Sub okButton_Click(sender As System.Object, e As System.EventArgs) Handles okButton.Click

        Dim flg As Boolean = False

        For Each lvi As ListViewItem In floorListView.Items
            If lvi.Checked Then
                flg = True
                Exit For
            End If
        Next

        'チェックなしの場合メッセージ
        If flg = False Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_ライザー管理, TextResourceKeys.メッセージ_ライザー管理_フロア選択),
                               Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Me.DialogResult = DialogResult.OK
        ' Hiding keeps the controls alive for the caller to read.
        Me.Hide()

    End Sub

    Private Sub cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Enter goes through the same validation as clicking OK.
    ''' </summary>
    Private Sub UpDownHeightInputDialog_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.okButton.PerformClick()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Keeps the selection to one floor. Each uncheck made here raises this event again with
    ''' Checked false, which does nothing, so there is no further recursion.
    ''' </summary>
    Private Sub floorListView_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles floorListView.ItemChecked

        If e.Item.Checked Then

            'リスト内で全てのチェックを外す
            floorListView.SuspendLayout()
            For Each lvi As ListViewItem In floorListView.Items
                If lvi Is e.Item Then
                    Continue For
                End If

                If lvi.Checked Then
                    lvi.Checked = False
                End If
            Next
            floorListView.ResumeLayout()

        End If

    End Sub

    Private Sub _heightDirectInputCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles _heightDirectInputCheckBox.CheckedChanged
        'チェックの状態にあわせて入力欄をアクティブにする
        _aboveFloorTextBox.Enabled = _heightDirectInputCheckBox.Checked
    End Sub
End Class
End Namespace
