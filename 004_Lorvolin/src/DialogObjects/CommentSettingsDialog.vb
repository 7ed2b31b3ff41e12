' Shows a preview canvas with a sample outdoor unit and a sample indoor unit, and text shapes for
' their model name, drawing number, comment and room name, which the user can position. Each text
' shape starts at an offset read from AppConfig. The shape's Tag holds the offset key, so
' WriteSettings can store every shape's position back under that key when OK is pressed. The radio
' buttons switch between the outdoor and indoor layers. Form size and position are read from
' AppConfig on load and saved again on close.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DrawObject
Imports Belnedex.DrawingObjects
Namespace DialogObjects
Partial Friend Class CommentSettingsDialog
    Inherits Form

    'ルートオブジェクト
    Protected _root As Root = Nothing

    ''' <summary>
    ''' Set to the active document in the constructor and replaced by InitializeOfDialog; the canvas
    ''' code does not read it.
    ''' </summary>
    Protected _document As Document = Nothing

    ''' <summary>
    ''' Form size as laid out in the designer, captured before any stored size is applied; this_Load
    ''' uses it as the minimum size.
    ''' </summary>
    Private _saveSize As New Size

    ''' <summary>
    ''' Owns the single preview page; set up in InitializeSdoCanvas.
    ''' </summary>
    Private _sdoWrapper As CommentSettingsSdoWrapper = Nothing

#Region " プロパティ群 "

    ''' <summary>
    ''' Must exist before either radio button's CheckedChanged runs, because that handler reads its
    ''' layers.
    ''' </summary>
    Private WithEvents _sdoPage As SdoPage = Nothing

#End Region

#Region " 初期化関連処理 "

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root">ルートオブジェクト</param>
    Public Sub New(ByVal root As Root)
        ' Wait cursor on the main window while the dialog is built; this_Load restores the default
        ' cursor.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument

        AddHandler Load, AddressOf this_Load
        AddHandler FormClosed, AddressOf this_FormClosed

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
        InitializeForm()
        ' Runs after InitializeComponent so the designer controls exist when window texts are
        ' applied.
        root.TextManager.InitializeWindow(Me)

        ' The canvas is built before the radio button is checked below, because checking it raises
        ' CheckedChanged, which uses _sdoPage.
        InitializeSdoCanvas()

        outdoorUnitRadioButton.Checked = True
    End Sub

    Private Sub InitializeSdoCanvas()
        _sdoWrapper = New CommentSettingsSdoWrapper(_root)
        ' One block and one page, drawn into unitPictureBox and made active before the shapes are
        ' added.
        _sdoWrapper.BlockCount = 1
        _sdoPage = _sdoWrapper.AddSdoPage(unitPictureBox)
        _sdoWrapper.ActivePage = _sdoPage
        _sdoWrapper.RefreshDrawArea(_sdoPage)
        _sdoPage.ZoomAll()

        'レイヤー設定
        _sdoPage.Draw()
        ' Layers 10 and 11 hold the unit images and are disabled. The text layers 100 and 106 are
        ' enabled with point search, as are 110 to 112.
        _sdoPage.Layers(10).Enabled = False
        _sdoPage.Layers(100).Enabled = True
        _sdoPage.Layers(100).PointSearch = True
        _sdoPage.Layers(11).Enabled = False
        _sdoPage.Layers(106).Enabled = True
        _sdoPage.Layers(106).PointSearch = True
        _sdoPage.Layers(110).Enabled = True
        _sdoPage.Layers(110).PointSearch = True
        _sdoPage.Layers(111).Enabled = True
        _sdoPage.Layers(111).PointSearch = True
        _sdoPage.Layers(112).Enabled = True
        _sdoPage.Layers(112).PointSearch = True

        ' Stock-number prefix that is stripped from model names for display.
        Dim prefix As String = _root.RootRunArgs.StockNumberDefaultPrefix_PAC

        ' The first outdoor unit in the fixed data serves as the sample.
        Dim outdoorUnit As Lorvolin.FixedDataObjects.FixedOutdoorUnit = Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnits.ItemAt(0)
        '名前表示
        Dim img As Belnedex.DrawingObjects.SdoImageShape = _sdoPage.Shapes.AddImage(New SdoPoint(100, 100), _root.ImageManager.GetImage(outdoorUnit.ImageKey), -1)
        _sdoWrapper.RefreshImageShapeImage(img, Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnits.ItemAt(0).ImageKey)
        img.LayerKey = 10
        ' Pin at the right middle of the image, so the model-name offset is measured from the
        ' image's right edge.
        img.PinType = SdoShapePinTypes.RightMiddle 'まん中右端
        img.Refresh()
        Dim pt As New SdoPoint(img.Pin.X, img.Pin.Y)
        ' 名前
        Dim pos As SdoPoint = _root.AppConfig(AppConfig.TextOffsetKeys.OutdoorUnit_ModelName)
        pt.X += pos.X
        pt.Y += pos.Y
        ' Model name is "(1)", a line break, then the unit text. If prefix is "AB" and the text is
        ' "AB123", the result is "(1)", break, "123". A text that equals the prefix is not
        ' stripped.
        Dim modelName As String = "(1)" & vbCrLf
        If (outdoorUnit.Text.Length > prefix.Length AndAlso outdoorUnit.Text.StartsWith(prefix)) Then
            modelName = String.Concat(modelName, outdoorUnit.Text.Substring(prefix.Length))
        Else
            modelName = String.Concat(modelName, outdoorUnit.Text)
        End If
        Dim sdoShape_1 As SdoTextShape = _sdoPage.Shapes.AddText(pt.X, pt.Y, modelName, 100)
        sdoShape_1.PinType = SdoShapePinTypes.LeftMiddle
        sdoShape_1.TextFontName = _root.RootRunArgs.InformationFontName
        sdoShape_1.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
        sdoShape_1.Refresh()
        ' The Tag marks this shape as an editable label; WriteSettings uses it as the AppConfig
        ' key.
        sdoShape_1.Tag = AppConfig.TextOffsetKeys.OutdoorUnit_ModelName
        '図面番号
        pos = _root.AppConfig(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber)
        ' Drawing number and comment are placed from the fixed point (100,100), not from the image
        ' pin.
        pt = New SdoPoint(100, 100)
        pt.X += pos.X
        pt.Y += pos.Y
        ' Labels 1 and 2 of the dialog's text resource are used as placeholder texts for drawing
        ' number and comment; label 0 is used for room name further down.
        Dim str1 As String = _root.TextManager.GetText(TextResourceKeys.画面_コメント自動生成位置の設定, TestResourceOffsetKeys.Label, 1)
        Dim shp1 As SdoTextShape = _sdoPage.Shapes.AddText(pt.X, pt.Y, str1, 100)
        shp1.TextFontName = _root.RootRunArgs.InformationFontName
        shp1.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
        shp1.Refresh()
        shp1.Tag = AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber
        'コメント
        pos = _root.AppConfig(AppConfig.TextOffsetKeys.OutdoorUnit_Comment)
        pt = New SdoPoint(100, 100)
        pt.X += pos.X
        pt.Y += pos.Y
        Dim str2 As String = _root.TextManager.GetText(TextResourceKeys.画面_コメント自動生成位置の設定, TestResourceOffsetKeys.Label, 2)
        Dim shp2 As SdoTextShape = _sdoPage.Shapes.AddText(pt.X, pt.Y, str2, 100)
        shp2.TextFontName = _root.RootRunArgs.InformationFontName
        shp2.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
        shp2.Refresh()
        shp2.Tag = AppConfig.TextOffsetKeys.OutdoorUnit_Comment

        ' The first indoor unit is the sample; its image goes on layer 11 and its texts on layer
        ' 106.
        Dim indoorUnit As Lorvolin.FixedDataObjects.FixedIndoorUnit = Lorvolin.FixedDataObjects.FixedDatas.IndoorUnits.ItemAt(0)
        img = _sdoPage.Shapes.AddImage(New SdoPoint(100, 100), _root.ImageManager.GetImage(indoorUnit.ImageKey), -1)
        _sdoWrapper.RefreshImageShapeImage(img, Lorvolin.FixedDataObjects.FixedDatas.IndoorUnits.ItemAt(0).ImageKey)

        img.LayerKey = 11
        img.PinType = SdoShapePinTypes.RightMiddle 'まん中右端
        img.Refresh()
        'モデル名
        pos = _root.AppConfig(AppConfig.TextOffsetKeys.IndoorUnit_ModelName)
        ' Used to find the first hyphen or digit in the indoor model text.
        Dim findList As Char() = {"-"c, "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}
        pt = New SdoPoint(img.Pin.X, img.Pin.Y)
        pt.X += pos.X
        pt.Y += pos.Y
        modelName = "(1)"
        Dim idx As Integer = indoorUnit.Text.IndexOfAny(findList)
        If (indoorUnit.Text.Length > prefix.Length AndAlso indoorUnit.Text.StartsWith(prefix)) Then
            modelName = String.Concat(modelName, vbCrLf)
            modelName = String.Concat(modelName, indoorUnit.Text.Substring(prefix.Length))
        Else
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' In domestic mode the text is split at the first hyphen or digit, unless it
                    ' is the first or last character. For example, "ABC123" gives idx 3 and
                    ' becomes "(1)ABC", break, "123". Otherwise the whole text goes on a second
                    ' line. Any other mode leaves just "(1)".
                    If (idx > 0 And idx < (indoorUnit.Text.Length - 1)) Then
                        modelName = String.Concat(modelName, indoorUnit.Text.Substring(0, idx), vbCrLf)
                        modelName = String.Concat(modelName, indoorUnit.Text.Substring(idx))
                    Else
                        modelName = String.Concat(modelName, vbCrLf)
                        modelName = String.Concat(modelName, indoorUnit.Text)
                    End If
                Case Root.ApplicationModeKeys.海外版
                    modelName = String.Concat(modelName, vbCrLf)
                    modelName = String.Concat(modelName, indoorUnit.Text)
            End Select
        End If
        Dim sdoShape_2 As SdoTextShape = _sdoPage.Shapes.AddText(pt.X, pt.Y, modelName, 106)
        sdoShape_2.TextFontName = _root.RootRunArgs.InformationFontName
        sdoShape_2.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
        sdoShape_2.Refresh()
        sdoShape_2.Tag = AppConfig.TextOffsetKeys.IndoorUnit_ModelName
        '図面番号
        pos = _root.AppConfig(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber)
        pt = New SdoPoint(100, 100)
        pt.X += pos.X
        pt.Y += pos.Y
        str1 = _root.TextManager.GetText(TextResourceKeys.画面_コメント自動生成位置の設定, TestResourceOffsetKeys.Label, 1)
        shp1 = _sdoPage.Shapes.AddText(pt.X, pt.Y, str1, 106)
        shp1.TextFontName = _root.RootRunArgs.InformationFontName
        shp1.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
        shp1.Refresh()
        shp1.Tag = AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber
        'コメント
        pos = _root.AppConfig(AppConfig.TextOffsetKeys.IndoorUnit_Comment)
        pt = New SdoPoint(100, 100)
        pt.X += pos.X
        pt.Y += pos.Y
        str2 = _root.TextManager.GetText(TextResourceKeys.画面_コメント自動生成位置の設定, TestResourceOffsetKeys.Label, 2)
        shp2 = _sdoPage.Shapes.AddText(pt.X, pt.Y, str2, 106)
        shp2.TextFontName = _root.RootRunArgs.InformationFontName
        shp2.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
        shp2.Refresh()
        shp2.Tag = AppConfig.TextOffsetKeys.IndoorUnit_Comment
        '室名
        pos = _root.AppConfig(AppConfig.TextOffsetKeys.IndoorUnit_RoomName)
        pt = New SdoPoint(100, 100)
        pt.X += pos.X
        pt.Y += pos.Y
        Dim str3 As String = _root.TextManager.GetText(TextResourceKeys.画面_コメント自動生成位置の設定, TestResourceOffsetKeys.Label, 0)
        Dim shp3 As SdoTextShape = _sdoPage.Shapes.AddText(pt.X, pt.Y, str3, 106)
        shp3.TextFontName = _root.RootRunArgs.InformationFontName
        shp3.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
        shp3.Refresh()
        shp3.Tag = AppConfig.TextOffsetKeys.IndoorUnit_RoomName

    End Sub


#End Region

#Region " コントロールのイベント群 "

    Private Sub cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' ラジオボタンの状態を切り替える
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UnitRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles indoorUnitRadioButton.CheckedChanged, outdoorUnitRadioButton.CheckedChanged

        ' Visibility depends on which button raised the event, not on its Checked value. Outdoor
        ' shows layers 10 and 100 and hides 11 and 106; indoor does the reverse.
        _sdoPage.Layers(10).Visible = (sender Is outdoorUnitRadioButton)
        _sdoPage.Layers(100).Visible = (sender Is outdoorUnitRadioButton)
        _sdoPage.Layers(11).Visible = (sender Is indoorUnitRadioButton)
        _sdoPage.Layers(106).Visible = (sender Is indoorUnitRadioButton)
        _sdoPage.Draw()

    End Sub

    Private Sub WriteSettings()
        ' Only shapes tagged with a TextOffsetKeys value are written; the untagged images are
        ' skipped.
        For Each shp As SdoShape In _sdoPage.Shapes
            If (TypeOf shp.Tag Is AppConfig.TextOffsetKeys) Then
                Dim key As AppConfig.TextOffsetKeys = shp.Tag
                ' The stored offset is the pin minus (100,100) for every tagged shape. A pin at
                ' (130,85) is saved as (30,-15).
                _root.AppConfig(key) = New SdoPoint(shp.Pin.X - 100, shp.Pin.Y - 100)
            End If
        Next
    End Sub

    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
        ' Settings are saved only on OK; Cancel closes without writing.
        WriteSettings()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CommentSettingsDialog_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Saves bounds on every close, whatever the border style.
        _root.AppConfig.SetFormBounds(Me)
    End Sub

    Private Sub CommentSettingsDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Restores the saved size and location, then passes the form to SetFormPosInScreen.
        Me.Size = _root.AppConfig.GetFormSize(Me)
        Me.Location = _root.AppConfig.GetFormLocation(Me)
        _root.AppConfig.SetFormPosInScreen(Me)
    End Sub

#End Region

#Region " 各種初期化処理 "

    ''' <summary>
    ''' Formとしての初期化処理
    ''' </summary>
    Public Sub InitializeForm()
        If (Not Me.DesignMode) Then
            ' The designer size is kept before the stored size is applied. Stored size is applied
            ' only for sizable border styles.
            _saveSize = New Size(Me.Size.Width, Me.Size.Height)
            If ((Me.FormBorderStyle = FormBorderStyle.Sizable) OrElse (Me.FormBorderStyle = FormBorderStyle.SizableToolWindow)) Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub

    Private Sub this_Load(ByVal sender As Object, ByVal e As EventArgs)
        If (Not Me.DesignMode) Then
            ' Stops the user from shrinking the form below its designer size and ends the wait
            ' cursor from the constructor.
            Me.MinimumSize = _saveSize
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        ' Bounds are saved here only for sizable border styles.
        If ((Me.FormBorderStyle = FormBorderStyle.Sizable) OrElse (Me.FormBorderStyle = FormBorderStyle.SizableToolWindow)) Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    ''' <summary>
    ''' ダイアログとしての初期化処理
    ''' </summary>
    ''' <remarks>スタックの最も基底のダイアログで呼び出すvシステムに１度だけ呼びぜば良い</remarks>
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        End If
        ' Passing Nothing makes the overload below fall back to the active document.
        Return InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' ダイアログとしての初期化処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean

        If Me.DesignMode Then
            Return False
        End If

        Dim result As Boolean = False
        ' Without a main window nothing is set up and False is returned.
        If (_root.MainWindow IsNot Nothing) Then
            '待機カーソル開始
            _root.BeginWaitCursor()
            _document = document
            If (_document Is Nothing) Then
                _document = _root.ActiveDocument
            End If
            ' Locks the current size as the minimum, overriding the value set in this_Load.
            Me.MinimumSize = Me.Size
            result = True
        End If
        Return result
    End Function


#End Region

End Class
End Namespace
