Imports Lorvolin.AppConfig
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Rootsystem
Imports System.Reflection

Namespace DialogObjects

	''' <summary>
	''' バージョン情報ダイアログ
	''' </summary>
	Public Class AboutDialog

		''' <summary>
		''' デフォルトコンストラクタ
		''' </summary>
		Public Sub New()
			InitializeComponent()
		End Sub

		''' <summary>
		''' 引数有りコンストラクタ
		''' </summary>
		Public Sub New(ByVal root As Lorvolin.Root)
			InitializeComponent()

			' ルートを設定
			_root = root
			' ドキュメントを設定
			_document = root.ActiveDocument

			' 画面の初期化
			Me.InitializeForm()

			' 文字マネージャーに登録
			_root.TextManager.InitializeWindow(Me)

			' 三洋ロゴ表示の切り替え
			Select Case _root.ApplicationMode
				' Both modes use the same small logo at the same position; any other mode keeps
				' the image and location set by the designer.
				Case Root.ApplicationModeKeys.国内
					Me.talvatoLogoPictureBox.Image = Lorvolin.Properties.Resources.lorvolin_logo_small
					Me.talvatoLogoPictureBox.Location = New Point(86, 17)
				Case Root.ApplicationModeKeys.海外版
					Me.talvatoLogoPictureBox.Image = Lorvolin.Properties.Resources.lorvolin_logo_small
					Me.talvatoLogoPictureBox.Location = New Point(86, 17)
			End Select

			' アセンブリで定義されているコピーライト文字列を取得しラベルに表示
			Dim copyright As AssemblyCopyrightAttribute = Attribute.GetCustomAttribute(Assembly.GetExecutingAssembly, GetType(AssemblyCopyrightAttribute))
			Me.copyrightLabel.Text = copyright.Copyright
			' アセンブリで定義されている製品名称を取得し表示
			Me.productNameLabel.Text = My.Application.Info.ProductName
			' アセンブリで定義されているプログラムバージョンを取得し表示
			Me.versionLabel.Text = _
				_root.TextManager.GetFormattedText(24660, _
					{My.Application.Info.Version.Major.ToString, _
					 My.Application.Info.Version.Minor.ToString + _
					 My.Application.Info.Version.Build.ToString, _
					 My.Application.Info.Version.Revision.ToString})
			' データのバージョンを表示
			Me.dataVersionLabel.Text = FixedDatas.DataVersion
			' アセンブリで定義されているコピーライトを表示
			Me.copyrightLabel.Text = My.Application.Info.Copyright

			' Links this dialog to the version-information help page so help requests open that
			' topic.
			root.SetHelpTopic(Me, HelpPageKeys.バージョン情報)

		End Sub

		Private Sub AboutDialog_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

		End Sub

#Region " メンバ変数 "

		' ルート
		Protected _root As Root = Nothing
		' ドキュメント
		Protected _document As Document = Nothing
		' 保存サイズ
		Private _saveSize As Size = New Size

#End Region

#Region " 画面の初期化 "

		''' <summary>
		''' 画面の初期化
		''' </summary>
		Public Sub InitializeForm()
			' The guard keeps the designer from reaching _root, which is Nothing there.
			If Me.DesignMode = False Then
				' 最小サイズを保存
				_saveSize = New Size(Size.Width, Size.Height)

				' 設定ファイルから画面のサイズと表示位置の読込み
				If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable _
				OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
					' Only resizable forms take a stored size and position, so fixed-border
					' dialogs keep their designed layout.
					Me.Size = _root.AppConfig.GetFormSize(Me)
					_root.AppConfig.SetFormPosInScreen(Me)
				End If
			End If
		End Sub

#End Region

#Region " フォームロード時のイベント "

		''' <summary>
		''' フォームロード時のイベント
		''' </summary>
        Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			If Me.DesignMode = False Then
				' The minimum size is the size recorded before the stored size was applied, so the
				' user cannot shrink the dialog below its designed layout.
				Me.MinimumSize = _saveSize

				' Resets the main window's cursor once the dialog has loaded.
				_root.MainWindow.Cursor = Cursors.Default
			End If
		End Sub

#End Region

#Region " フォームのクローズ時のイベント "

		''' <summary>
		''' フォームのクローズ時のイベント
		''' </summary>
		Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
			' Uses the same border check as InitializeForm, so only forms that restore their
			' bounds also save them.
			If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable _
			OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
				_root.AppConfig.SetFormBounds(Me)
			End If
		End Sub

#End Region

	End Class

End Namespace
