Namespace DialogObjects
Public Class RegionSetting
    ''' <summary>Root ダイアログを前面に表示する場合に必要な、現在回っているスレッドにアクセスできるオブジェクト</summary>
    Protected _root As Root = Nothing
    ''' <summary>ダイアログが操作の対象とする Document への参照</summary>
    Protected _document As DocumentObjects.Document = Nothing

    ''' <summary>初期化された時の Size 値（縮小幅の下限値として使用される）</summary>
    Private _saveSize As Size = New Size()

#Region " Constructor "

    ''' <summary>
    ''' インスタンスの初期化を行います．
    ''' </summary>
    Public Sub New(root As Root)
        ' The wait cursor is reset to Default only in this_Load, so it stays set until the dialog
        ' is shown.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument()
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.InitializeForm()
        ' Must follow InitializeComponent, which creates the controls.
        _root.TextManager.InitializeWindow(Me)
    End Sub

    ''' <summary>
    ''' This runs on every close, including the title-bar close button, so the checked region is
    ''' always stored; the dialog offers no cancel.
    ''' </summary>
    Private Sub RegionSetting_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If True = settingRegionRadioButton1.Checked Then
            ' Each button is mapped by its name, not its tab order or position, so relabelling a
            ' button in the designer requires changing this mapping too.
            _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.Europe
        ElseIf settingRegionRadioButton2.Checked Then
            _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.GeneralArea50Hz
        ElseIf settingRegionRadioButton3.Checked Then
            _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.Oceania
        ElseIf settingRegionRadioButton4.Checked Then
            _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.GeneralArea60Hz
        Else
            ' Only reached if no button is checked; Europe is then stored.
            _root.AppConfig.DefaultRegionForNewProjects = DefaultRegionForNewProjectsKeys.Europe
        End If
        ' The frequency goes with the region, as the Options dialog stores it: 60 Hz only for General area 60Hz.
        _root.AppConfig.DefaultFrequency = If(settingRegionRadioButton4.Checked, FrequencyKeys.Hz60, FrequencyKeys.Hz50)

    End Sub

#End Region


#Region " Form handling "

    ''' <summary>
    ''' フォームの初期位置、サイズ、テキストなどを設定します。
    ''' </summary>
    Public Sub InitializeForm()
        ' _saveSize is captured before any restored size is applied, so the resize lower bound is
        ' the designed size.
        If Me.DesignMode = False Then
            ' リサイズの下限を定義するための現在の Size の定義
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)
            ' With the designer's FixedDialog style this is false, so the dialog keeps its
            ' designed size and centres on its parent.
            If (Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow) Then
                ' フォームの位置とサイズを復帰
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Load イベントが発生します。
    ''' </summary>
    Private Sub this_Load(sender As Object, e As EventArgs)
        If Me.DesignMode = False Then
            ' 縮小幅の下限を初期化時点の Size とする
            Me.MinimumSize = _saveSize
            ' 複数のフォームが開いている場合では，フォーカスを持っているフォームなのか，
            ' AppDoEvent で実行を待っているフォームなのか判ならかないため，
            ' 最大化できる全てのフォームに対しカーソルを設定する
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Closed イベントが発生します。
    ''' </summary>
#Disable Warning IDE0060 ' 未使用のパラメーターを削除します
    Private Sub this_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs)
#Enable Warning IDE0060 ' 未使用のパラメーターを削除します
        If (Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow) Then
            ' 現在のフォーム状態の記録．
            _root.AppConfig.SetFormBounds(Me)
        End If

    End Sub


#End Region

#Region " HUD Dialog Handling "

    ''' <summary>
    ''' ダイアログの初期化を行います。
    ''' </summary>
    ''' <returns>使用可能な状態であれば、True が戻ります。</returns>
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode = True Then
            Return False
        End If

        Return Me.InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' ダイアログの初期化を行います。
    ''' </summary>
    ''' <param name="document">操作の対象とする Document を指定します。指定しなかった場合は Root のアクティブな Document が対象となります。</param>
    ''' <returns>使用可能な状態であれば、True が戻ります。</returns>
    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean
        If Me.DesignMode = True Then
            Return False
        End If

        ' True is returned only when the main window exists.
        Dim state As Boolean = False
        ' Root にアクティブな Document が存在している場合
        If _root.MainWindow IsNot Nothing Then
            ' カーソルを砂時計にする
            _root.BeginWaitCursor()
            ' 操作対象の Document を設定し，その Document が fix を許すか確認する．
            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If

            ' リサイズの下限を定義するための現在の Size の定義
            Me.MinimumSize = Me.Size
            state = True
        End If

        Return state
    End Function

#End Region


End Class
End Namespace
