' Implements a wizard page where the user picks simple or multiple floor mode and writes that
' choice back to the owning WizardMainDialog. LeavePage sets the dialog's FloorMode, and for
' multiple mode it also sets FloorList. Multiple mode is accepted only when the document already
' has floors; otherwise the page shows a warning and keeps the user on it. The floor-manager
' button lets the user add floors in place, and both it and the radio buttons raise
' RefreshNavigationButtonEnabled so the host can re-evaluate its buttons.
Namespace DialogObjects
Partial Public Class WizardFloorModePage
    Implements IWizardPage

    ''' <summary>
    ''' Owning wizard; supplies Document and Root and receives FloorMode and FloorList. Stays
    ''' Nothing when the parameterless constructor is used.
    ''' </summary>
    Private WithEvents _parentForm As WizardMainDialog = Nothing

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Public Sub New(ByVal parentForm As WizardMainDialog)

        ' この呼び出しは、Windows フォーム デザイナーで必要です。

        _parentForm = parentForm
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Public Sub BackPage() Implements IWizardPage.BackPage
    End Sub

    Public Sub InitializePage() Implements IWizardPage.InitializePage
    End Sub

    Public ReadOnly Property ContentPanel() As System.Windows.Forms.Panel Implements IWizardPage.ContentPanel
        Get
            Return Me._contentPanel
        End Get
    End Property

    Public Function CanLeave() As Boolean Implements IWizardPage.CanLeave
        ' 必ず終了可能とする
        Return True
    End Function

    ''' <summary>
    ''' Always False, so the wizard cannot be finished from this page.
    ''' </summary>
    Public Function CanFinish() As Boolean Implements IWizardPage.CanFinish
        Return False
    End Function

    ''' <summary>
    ''' Returns False to block leaving; True lets navigation continue.
    ''' </summary>
    Public Function LeavePage() As Boolean Implements IWizardPage.LeavePage
        If (Me._simpleRadioButton.Checked = True) Then
            _parentForm.FloorMode = FloorModeType.Simple
        ElseIf (Me._multipleRadioButton.Checked = True) Then
            ' With no document loaded, multiple mode leaves FloorMode untouched and still returns
            ' True.
            If (Not _parentForm.Document Is Nothing) Then
                ' フロアが登録されている場合にのみマルチモードを採用する。
                If (_parentForm.Document.Floors.Count > 0) Then
                    _parentForm.FloorMode = FloorModeType.Multiple
                    ' A fresh list replaces any earlier one, keyed by zero-based document order;
                    ' floors "1F", "2F" give {0:"1F", 1:"2F"}.
                    _parentForm.FloorList = New SortedList
                    Dim i As Integer = 0
                    For Each floor As Lorvolin.DocumentObjects.Floor In _parentForm.Document.Floors
                        _parentForm.FloorList.Add(i, floor.FloorName)
                        i += 1
                    Next
                Else
                    ' フロアが未設定であれば警告を表示してページに留まる
                    MessageBox.Show(_parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 37), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' フロア数選択のラジオボタンが押されたときの処理を行います。
    ''' </summary>
    ''' <param name="sender">イベントの発生元である<see cref="RadioButton"/>。</param>
    ''' <param name="e">イベント データを格納している <see cref="EventArgs"/>。</param>
    Private Sub RadioButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _multipleRadioButton.Click, _simpleRadioButton.Click
        RaiseEvent RefreshNavigationButtonEnabled()
    End Sub

    ''' <summary>
    ''' フロア管理ボタンが押されたときの処理を行います。
    ''' </summary>
    ''' <param name="sender">イベントの発生元である<see cref="Button"/>。</param>
    ''' <param name="e">イベント データを格納している <see cref="EventArgs"/>。</param>
    Private Sub _floorManagerButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _floorManagerButton.Click
        Dim dialog As New FloorManagerDialog(Me._parentForm.Root, Me._parentForm.Document, False, True)
        dialog.ShowDialog()
        dialog.Dispose()

        ' After the modal dialog closes, the main window is switched to the 系統図 drawing mode.
        Me._parentForm.Root.MainWindow.SelectSdoWrapper(Lorvolin.DocumentObjects.DrawingModeKeys.系統図, True)

        RaiseEvent RefreshNavigationButtonEnabled()
    End Sub

    Public Event RefreshNavigationButtonEnabled() Implements IWizardPage.RefreshNavigationButtonEnabled
End Class
End Namespace
