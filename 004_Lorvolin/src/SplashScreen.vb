''' <summary>
''' Raises CloseSplash when the timer runs out. The form never closes itself, so closing is up to
''' the event handler.
''' </summary>
Public Class SplashScreen
    Public Event CloseSplash()
    Private _interval As Integer
    Public Sub New(ByVal root As Root, Optional ByVal interval As Integer = 1500)
        ' フォームのデザイナで生成されたコードをコールします。
        Me.InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ' タイマーの設定
        Me._interval = interval

        ' An interval of zero or less keeps the designer's 1500 ms, and the timer is then never
        ' started, so CloseSplash is never raised.
        If (Me._interval > 0) Then
            Me.splashTimer.Interval = Me._interval
        End If

        _root = root


        ' For any other mode the path ends at the folder, File.Exists is False and no image is
        ' shown.
        Dim imagePath As String = root.RootRunArgs.PictureTopFolder + "\Startup\"
        Select Case root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                imagePath += "think_gaia_japanese_lorvolin.png"
            Case Root.ApplicationModeKeys.海外版
                imagePath += "think_gaia_english_non_logo.png"
            Case Else

        End Select

        If System.IO.File.Exists(imagePath) Then
            Me.creditPictureBox.Image = Image.FromFile(imagePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End If
        Me.versionLavel.Text = "Version " + My.Application.Info.Version.Major.ToString + "." + My.Application.Info.Version.Minor.ToString + My.Application.Info.Version.Build.ToString + " Release" + My.Application.Info.Version.Revision.ToString
        '@Reason 2016.06.23
        Me.copyrightLabel.Text = My.Application.Info.Copyright
        Me.copyrightLabel.Text = root.TextManager.GetText(TextResourceKeys.バージョン情報_著作権)
    End Sub
    Private _root As Root
    Private Sub SplashScreen_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' タイマーの開始
        If (Me._interval > 0) Then
            ' Started on Shown so the interval counts from when the form appears, not from
            ' construction.
            Me.splashTimer.Enabled = True
        End If
    End Sub

    Private Sub splashTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles splashTimer.Tick
        ' Stopped before raising the event, so CloseSplash is raised once per start.
        Me.splashTimer.Enabled = False
        RaiseEvent CloseSplash()
    End Sub

    Private Sub creditPictureBox_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles creditPictureBox.Paint
        'プロダクト名を描画する
        With e.Graphics

            Dim FONT_NAME As String = ""
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    FONT_NAME = "Yu Gothic UI"
                Case Root.ApplicationModeKeys.海外版
                    FONT_NAME = "Segoe UI"
                Case Else

            End Select

            'フォントの調整
            Dim font As Font = New Font(FONT_NAME, _
                                        20, FontStyle.Regular)
            '表示する文字列
            Dim drawString As String = My.Application.Info.ProductName
            Dim stringSize As SizeF = .MeasureString(drawString, font)
            ' Centred in the picture box. For example, text 200 wide in the 495-wide box gives X =
            ' 147.
            Dim drawPoint As Point = New Point( _
                CInt((Me.creditPictureBox.ClientSize.Width - _
                    stringSize.Width) / 2), _
                CInt((Me.creditPictureBox.Height - _
                    stringSize.Height) / 2))
            ''白色で描く
            .DrawString(drawString, font, Brushes.White, _
                CSng(drawPoint.X), CSng(drawPoint.Y))
            ''ネイビーで描く
            drawPoint.Offset(-1, -1)
            ' Drawn one pixel up and left of the white copy, which leaves a white edge below and
            ' to the right.
            .DrawString(drawString, font, Brushes.Navy, _
                CSng(drawPoint.X), CSng(drawPoint.Y))
            ''このフォントは必要ないので破棄
            font.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Centred on the primary screen's full bounds, including the taskbar. StartPosition is Manual,
    ''' so this location is kept.
    ''' </summary>
    Private Sub SplashScreen_Load(sender As Object, e As EventArgs) Handles Me.Load
        'メインスクリーンの大きさを取得する
        Dim scr As Rectangle = Screen.PrimaryScreen.Bounds

        '親の中央に表示
        Me.Location = New Point((scr.Width - Me.Width) \ 2, _
                                (scr.Height - Me.Height) \ 2)

    End Sub
End Class
