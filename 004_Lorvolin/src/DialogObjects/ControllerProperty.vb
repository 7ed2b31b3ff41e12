' Dialog that edits the number of one controller object, plus a zone number when the object is a
' MultiController. The constructor checks the object's runtime type, stores it in the matching
' typed field and records a kind key. The OK handler uses that key to write the spinner values
' back to the object. The window size comes from AppConfig before the form loads and its bounds
' are saved again on close.
Imports Lorvolin.DocumentObjects
Namespace DialogObjects
Friend Class ControllerProperty
    Inherits Form

    Protected _root As Root = Nothing
    Protected _document As Document = Nothing
    Private _saveSize As Size
    Private _controller As Object = Nothing
    Private _controllerType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
    Private _ic As IntelligentController = Nothing
    Private _mc As MultiController = Nothing
    Private _sc As SystemController = Nothing
    Private _ca As ComunicationAdapter = Nothing
    Private _ts As TubingSystem = Nothing

    ''' <summary>
    ''' The wait cursor set on the main window here stays up until this_Load resets it. An object of
    ''' none of the four types leaves the kind as None, so OK writes nothing back and the zone
    ''' controls are hidden.
    ''' </summary>
    Public Sub New(ByVal root As Root, ByVal controller As Object)
        root.MainWindow.Cursor = Cursors.WaitCursor
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        _root = root
        _document = root.ActiveDocument
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed
        InitializeComponent()
        ' Must follow InitializeComponent, because it reads the designer's Size and
        ' FormBorderStyle.
        InitializeForm()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        _root.TextManager.InitializeWindow(Me)
        _ts = _root.ActiveDocument.ActiveSystem
        If (TypeOf (controller) Is IntelligentController) Then
            _controllerType = PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ
            _ic = controller
            ' A number of zero or less leaves the spinner at its designer value. Pressing OK then
            ' writes that value back, so a new controller with Number 0 receives the spinner's
            ' initial value.
            If (_ic.Number > 0) Then
                numberUpDown.Value = _ic.Number
            End If
        ElseIf (TypeOf (controller) Is MultiController) Then
            _controllerType = PpgGlobalModule.ObjectTypeKeys.マルチコントローラ
            _mc = controller
            If (_mc.Number > 0) Then
                numberUpDown.Value = _mc.Number
            End If
        ElseIf (TypeOf (controller) Is SystemController) Then
            _controllerType = PpgGlobalModule.ObjectTypeKeys.システムコントローラ
            _sc = controller
            If (_sc.Number > 0) Then
                numberUpDown.Value = _sc.Number
            End If
        ElseIf (TypeOf (controller) Is ComunicationAdapter) Then
            _controllerType = PpgGlobalModule.ObjectTypeKeys.通信アダプタ
            _ca = controller
            If (_ca.Number > 0) Then
                numberUpDown.Value = _ca.Number
            End If
        End If
        _controller = controller
        ' Only a MultiController has a zone. For every other kind, the zone label and spinner are
        ' hidden and never read.
        If (_controllerType = PpgGlobalModule.ObjectTypeKeys.マルチコントローラ) Then
            If (_mc.ZoneNumber > 0) Then
                zoneUpDown.Value = _mc.ZoneNumber
            End If
        Else
            zoneLabel.Visible = False
            zoneUpDown.Visible = False
        End If

    End Sub

    Private Sub ok_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ok_Button.Click
        ' Values are written only here, so Cancel leaves the controller unchanged.
        Select Case _controllerType
            Case PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ
                _ic.Number = numberUpDown.Value
            Case PpgGlobalModule.ObjectTypeKeys.マルチコントローラ
                _mc.Number = numberUpDown.Value
                _mc.ZoneNumber = zoneUpDown.Value
            Case PpgGlobalModule.ObjectTypeKeys.システムコントローラ
                _sc.Number = numberUpDown.Value
            Case PpgGlobalModule.ObjectTypeKeys.通信アダプタ
                _ca.Number = numberUpDown.Value
        End Select
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' This handler saves the bounds for every border style. this_FormClosed, attached in the
    ''' constructor, saves them only for sizable borders.
    ''' </summary>
    Private Sub ControllerProperty_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        _root.AppConfig.SetFormBounds(Me)
    End Sub

    Public Sub InitializeForm()
        If (Me.DesignMode = True) Then
        Else
            ' Keeps the designer size before AppConfig may resize the form. this_Load then uses it
            ' as the minimum size, so the user cannot shrink the form below its layout.
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)
            ' Only resizable forms get a stored size and screen position.
            If ((Me.FormBorderStyle = FormBorderStyle.Sizable) OrElse (Me.FormBorderStyle = FormBorderStyle.SizableToolWindow)) Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If

        End If
    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As EventArgs)
        If (Me.DesignMode = True) Then
        Else
            MyBase.MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        If ((Me.FormBorderStyle = FormBorderStyle.Sizable) OrElse (Me.FormBorderStyle = FormBorderStyle.SizableToolWindow)) Then
            _root.AppConfig.SetFormBounds(Me)
        End If

    End Sub

    ''' <summary>
    ''' Passing Nothing makes the other overload fall back to the active document.
    ''' </summary>
    Public Function InitializeOfDialog() As Boolean
        If (Me.DesignMode = True) Then
            Return False
        End If
        Return Me.InitializeOfDialog(Nothing)

    End Function
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If (Me.DesignMode = True) Then
            Return False
        End If
        Dim result As Boolean = False
        ' Without a main window this returns False and changes nothing. Otherwise it begins a wait
        ' cursor, takes the given document or the active one, and fixes the minimum size at the
        ' current size.
        If (Not _root.MainWindow Is Nothing) Then
            _root.BeginWaitCursor()
            _document = document
            If (_document Is Nothing) Then
                _document = _root.ActiveDocument
            End If
            MyBase.MinimumSize = Me.Size
            result = True
        End If
        Return result

    End Function
End Class
End Namespace
