' Dialog for editing a print item's name and block count: the constructor loads both values into a
' text box and a numeric up-down, and ReflectionInputData copies the edited values into whichever
' item the caller passes. Window position and size come from the application configuration when
' the form is built and are written back when it closes. The wait cursor set here on the main
' window stays until the Load handler resets it.
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Partial Friend Class PrintItemProperty
  Inherits System.Windows.Forms.Form

#Region "コンストラクタ"
  ''' <summary>
  ''' コンストラクタ
  ''' </summary>
  ''' <param name="root">ルート情報</param>
  ''' <param name="pi">印刷項目</param>
  Public Sub New(ByVal root As Root, ByVal pi As SystemDiaglamPrintItem)
    Me._root = Nothing
    Me._document = Nothing
    Me._saveSize = Nothing
    Me._printItem = Nothing

    root.MainWindow.Cursor = Cursors.WaitCursor

    Me._root = root
    Me._document = root.ActiveDocument

    AddHandler Me.Load, AddressOf this_Load
    AddHandler Me.FormClosed, AddressOf this_FormClosed

    'この呼び出しはデザイナで必要です。
    InitializeComponent()
    ' InitializeForm must run after InitializeComponent so that _saveSize records the designer
    ' size before a stored size replaces it.
    InitializeForm()
    Me.StartPosition = FormStartPosition.Manual
    Me.Location = Me._root.AppConfig.GetFormLocation(Me)

    '前回と同じ位置に表示されるよう設定する
    Me._root.AppConfig.SetFormPosInScreen(Me)

    root.TextManager.InitializeWindow(Me)

    Me._printItem = pi
    Me.printItemNameTextBox.Text = Me._printItem.Text
    ' NumericUpDown throws ArgumentOutOfRangeException for a Value outside its Minimum to Maximum
    ' range, so BlockCount must fall inside that range.
    Me.diagramSizeUpDown.Value = Me._printItem.BlockCount
  End Sub
#End Region

#Region "値の反映"
  ''' <summary>
  ''' フォームの値を印刷項目に反映する
  ''' </summary>
  ''' <param name="pi">印刷項目</param>
  Public Sub ReflectionInputData(ByVal pi As SystemDiaglamPrintItem)
    pi.Text = Me.printItemNameTextBox.Text
    ' Convert.ToInt32 on a Decimal rounds to nearest with ties to even, so 2.5 would become 2.
    pi.BlockCount = Convert.ToInt32(Me.diagramSizeUpDown.Value)
  End Sub
#End Region

#Region "フォームクローズ"

  ''' <summary>
  ''' フォームクローズ
  ''' </summary>
  Private Sub PrintItemProperty_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
    ' Saves bounds on every close whatever the border style; this_FormClosed saves them as well
    ' for sizable styles.
    Me._root.AppConfig.SetFormBounds(Me)
  End Sub
#End Region

#Region "初期化"
  ''' <summary>
  ''' フォームにおける独自の初期化処理を行う
  ''' </summary>
  Public Sub InitializeForm()
    If Me.DesignMode = True Then
      Exit Sub
    End If

    Me._saveSize = New Size(Me.Size.Width, Me.Size.Height)

    If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
      Me.Size = Me._root.AppConfig.GetFormSize(Me)
      Me._root.AppConfig.SetFormPosInScreen(Me)
    End If
  End Sub

  ''' <summary>
  ''' フォーム読み込み時
  ''' </summary>
  Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
    If Me.DesignMode = True Then
      Exit Sub
    End If

    ' The designer size captured in InitializeForm becomes the floor, so the user cannot shrink
    ' the form below its designed size.
    Me.MinimumSize = Me._saveSize
    Me._root.MainWindow.Cursor = Cursors.Default
  End Sub

  ''' <summary>
  ''' フォーム解放
  ''' </summary>
  Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
    If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
      Me._root.AppConfig.SetFormBounds(Me)
    End If
  End Sub

  ''' <summary>
  ''' モーダレスダイアログを表示して使用する場合の初期化処理
  ''' </summary>
  Public Function InitializeOfDialog() As Boolean
    If Me.DesignMode = True Then
      Return False
    End If

    ' Passing Nothing makes the overload fall back to the root's active document.
    Return InitializeOfDialog(Nothing)
  End Function

  ''' <summary>
  ''' モーダレスダイアログを表示して使用する場合の初期化処理
  ''' </summary>
  ''' <param name="document">ドキュメント</param>
  Public Function InitializeOfDialog(ByVal document As Document) As Boolean
    If Me.DesignMode = True Then
      Return False
    End If

    Dim rt As Boolean = False

    ' Without a main window nothing changes and False is returned.
    If Me._root.MainWindow IsNot Nothing Then
      'ウェイトカーソル設定
      Me._root.BeginWaitCursor()
      Me._document = document

      If Me._document Is Nothing Then
        Me._document = Me._root.ActiveDocument
      End If

      ' Uses the current size, which may already be the stored size applied by InitializeForm.
      Me.MinimumSize = Me.Size
      rt = True
    End If

    Return rt
  End Function

#End Region

#Region "メンバー変数"
  Protected _root As Root
  Protected _document As Document


  ''' <summary>保存用サイズ</summary>
  Private _saveSize As Size
#End Region

#Region "印刷項目"
  ''' <summary>印刷項目</summary>
  Private _printItem As SystemDiaglamPrintItem
#End Region
End Class
End Namespace
