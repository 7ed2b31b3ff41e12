' Shows and edits the option settings of one controller adaptor in a dialog. The constructor fills
' the category and model number from the adaptor's master. It shows the option group only when
' that master is a RAC connection and at least one fixed adaptor record is flagged as a RAC
' option. The OK button writes the checkbox choice back as the adaptor's option master. For
' sizable borders, size and position are restored from the application config at startup and saved
' again on close.
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects

Namespace DialogObjects

    Public Class ControllerAdaptorProperty
        Inherits System.Windows.Forms.Form

        '///////////////////////////////////////////////////////////////////////////////
        ' Constructor and Fields
        '///////////////////////////////////////////////////////////////////////////////
        Public Sub New(ByVal _root As Root, ByVal adaptor As ControllerAdaptor)
            ' This wait cursor is set back to the default only in this_Load, when the form is
            ' first shown.
            _root.MainWindow.Cursor = Cursors.WaitCursor
            Me._root = _root
            _document = _root.ActiveDocument
            ' Both handlers are attached before InitializeComponent, so they are in place before
            ' the form can load or close.
            AddHandler Me.Load, New EventHandler(AddressOf Me.this_Load)
            AddHandler Me.FormClosed, New FormClosedEventHandler(AddressOf Me.this_FormClosed)
            ' この呼び出しは、Windows フォーム デザイナで必要です。 
            InitializeComponent()
            ' InitializeComponent() 呼び出しの後で初期化を追加します。 
            InitializeForm()
            _root.TextManager.InitializeWindow(Me)
            _ts = _root.ActiveDocument.ActiveSystem
            ' _adaptor is assigned only here, so okButton_Click relies on a non-Nothing adaptor
            ' being passed in.
            If (adaptor IsNot Nothing) Then
                Me._adaptor = adaptor
                If (adaptor.Master IsNot Nothing) Then
                    categoryNameTextBox.Text = _adaptor.Master.CategoryName
                    modelNumberTextBox.Text = _adaptor.Master.ModelNumber
                    If adaptor.Master.IsRacConnection Then
                        Dim isOption As Boolean = False
                        ' Finds whether any fixed adaptor record is flagged IsRacOption. For
                        ' example, one flagged record among five makes the group visible.
                        For Each adaptorMas As FixedControllerAdaptor In FixedDatas.ControllerAdaptors
                            If (adaptorMas.IsRacOption) Then
                                isOption = True
                                Exit For
                            End If
                        Next
                        If (isOption) Then
                            optionGroupBox.Visible = True
                        Else
                            optionGroupBox.Visible = False
                        End If
                    Else
                        optionGroupBox.Visible = False
                    End If

                End If

                ' An existing option master pre-ticks the checkbox, so reopening the dialog shows
                ' the current setting.
                If (adaptor.AdaptorOptionMaster IsNot Nothing) Then
                    racWifiCheckBox.Checked = True
                End If
            End If
        End Sub

        '///////////////////////////////////////////////////////////////////////////////
        ' Constructor and Fields
        '///////////////////////////////////////////////////////////////////////////////
        Protected _root As Root = Nothing
        Protected _document As Document = Nothing
        Private _saveSize As Size = New Size
        Private _adaptor As ControllerAdaptor
        Private _ts As TubingSystem = Nothing

        '///////////////////////////////////////////////////////////////////////////////
        ' Initialize window
        '///////////////////////////////////////////////////////////////////////////////
        Public Sub InitializeForm()
            If Me.DesignMode Then Exit Sub
            ' Keeps the designer size before the config size replaces it; this_Load later uses it
            ' as the minimum size.
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
            StartPosition = FormStartPosition.CenterScreen
        End Sub

        Private Sub this_Load(ByVal sender As Object, ByVal e As EventArgs)
            If Me.DesignMode Then Exit Sub
            ' The user cannot shrink the form below its designer size, even if a larger size was
            ' restored from the config.
            Me.MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End Sub

        Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
            ' Only sizable forms save their bounds, matching the restore condition in
            ' InitializeForm.
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                _root.AppConfig.SetFormBounds(Me)
            End If
        End Sub

        '///////////////////////////////////////////////////////////////////////////////
        ' Initialize window
        '///////////////////////////////////////////////////////////////////////////////
        Public Function InitializeOfDialog() As Boolean
            If Me.DesignMode Then Return False
            ' Passing Nothing makes the other overload fall back to the root's active document.
            Return InitializeOfDialog(Nothing)
        End Function

        '///////////////////////////////////////////////////////////////////////////////
        ' Initialize window
        '///////////////////////////////////////////////////////////////////////////////
        Public Function InitializeOfDialog(ByVal document As Document) As Boolean
            If Me.DesignMode Then Return False
            Dim flag As Boolean = False
            If Me._root.MainWindow IsNot Nothing Then
                _root.BeginWaitCursor()
                _document = document
                If _document Is Nothing Then _document = _root.ActiveDocument
                ' The minimum becomes the current size, whether that size came from the designer
                ' or from the config.
                Me.MinimumSize = Me.Size
                flag = True
            End If
            ' Returns False when there is no main window, and _document is then left unchanged.
            Return flag
        End Function

        Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
            ' Cleared first, so an unticked box or a master whose CategoryKey is not 1 removes any
            ' earlier option master.
            _adaptor.AdaptorOptionMaster = Nothing

            If Not _adaptor.Master Is Nothing AndAlso _adaptor.Master.CategoryKey = 1 _
                AndAlso Me.racWifiCheckBox.Checked Then
                ' The loop does not stop at the first match. If two records have CategoryKey 2,
                ' the later one in the list becomes the option master.
                For Each adaptorMas As FixedControllerAdaptor In FixedDatas.ControllerAdaptors
                    If (adaptorMas.CategoryKey = 2) Then
                        _adaptor.AdaptorOptionMaster = adaptorMas
                    End If
                Next
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub


    End Class

End Namespace
