' Implements a dialog for editing an ice thermal storage unit's model, room name and drawing
' number. The constructor shows a wait cursor, builds and sizes the form from the application
' config, and fills the model list from the fixed data, keeping only models that match the active
' tubing system's outdoor unit division. It then preselects the unit's current model.
' ReflectionInputData writes the edited values back to a unit. The picture box repaints the
' selected model's image whenever the selection changes, and the wait cursor is reset when the
' form loads.
Namespace DialogObjects
Partial Friend Class IceThermalStorageUnitProperty

	''' <summary>
	''' ルート
	''' </summary>
	Protected _root As Root = Nothing
	''' <summary>
	''' ドキュメント
	''' </summary>
	Protected _document As Lorvolin.DocumentObjects.Document = Nothing
	''' <summary>
	''' 保存サイズ
	''' </summary>
	Private _saveSize As Size
	''' <summary>
	''' 管路系
	''' </summary>
	Private _ts As DocumentObjects.TubingSystem = Nothing
	Public Sub New(ByVal root As Root, _
				   ByVal itsu As Lorvolin.DocumentObjects.IceThermalStorageUnit)

    	' The wait cursor set here is only reset in this_Load, so it stays on until the form is
    	' loaded.
    	root.MainWindow.Cursor = Cursors.WaitCursor
    	Me._root = root
    	_document = Me._root.ActiveDocument	' 操作中のドキュメント

    	AddHandler Me.Load, AddressOf Me.this_Load
    	AddHandler Me.FormClosed, AddressOf this_FormClosed

		' InitializeComponent() 呼び出しを Initialize の後に移動します
    	Me.InitializeComponent()
    	' InitializeForm must come after InitializeComponent, because it records the designer size
    	' as _saveSize before the config size replaces it.
    	Me.InitializeForm()
    	Me.StartPosition = FormStartPosition.Manual
    	Me.Location = Me._root.appConfig.GetFormLocation(Me)
    	Me._root.appConfig.SetFormPosInScreen(Me)

    	root.TextManager.InitializeWindow(Me)

    	' _ts must be set before ReadModelNameComboBox, because the filter reads its
    	' OutdoorUnitDivision.
    	_ts = root.ActiveDocument.activeSystem

    	Me.ReadModelNameComboBox()

    	For Each i As FixedDataObjects.FixedIceThermalStorageUnit In Me.modelNameComboBox.Items
			' Matches by reference identity. If no list item is the unit's Master, nothing is
			' selected and the image stays blank.
			If i Is itsu.Master = True Then
				Me.modelNameComboBox.SelectedItem = i
				Exit For
			End If
		Next

    	Me.roomNameTextBox.Text = itsu.RoomName
    	Me.drawingNumberTextBox.Text = itsu.DrawingNumber

		' The help topic is only attached in 国内 mode.
		If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then _
			root.SetHelpTopic(Me,Lorvolin.HelpPageKeys.氷蓄熱ユニットの設定)

    End Sub


    Public Sub ReflectionInputData(ByVal itsu As Lorvolin.DocumentObjects.IceThermalStorageUnit)
    	
    	' If no model is selected, SelectedItem is Nothing and Master becomes Nothing.
    	itsu.Master = CType(Me.modelNameComboBox.SelectedItem,FixedDataObjects.FixedIceThermalStorageUnit)
    	itsu.RoomName = Me.roomNameTextBox.Text
    	itsu.DrawingNumber = Me.drawingNumberTextBox.Text

    End Sub

	''' <summary>型式コンボボックス読込み</summary>
	Private Sub ReadModelNameComboBox()
		
		Dim comboBoxItem As ComboBox.ObjectCollection = Me.modelNameComboBox.Items
		comboBoxItem.Clear()
		For Each i As FixedDataObjects.FixedIceThermalStorageUnit In FixedDataObjects.FixedDatas.IceThermalStorageUnits
			' Bit-mask filter. With a flag of 6 (binary 110), a key of 2 gives 2 and is added,
			' while a key of 1 gives 0 and is skipped.
			If (_ts.OutdoorUnitDivision.IceThermalStorageUnitBitFlg And i.Key) > 0 Then comboBoxItem.Add(i)
		Next
		comboBoxItem = Nothing
		
	End Sub
	
	Private Sub IceThermalStorageUnitProperty_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
		' This runs on every close, alongside this_FormClosed, which saves only for sizable
		' borders.
		Me._root.appConfig.SetFormBounds(Me)		
	End Sub
	
	''' <summary>型式</summary>
	Private Sub modelNameComboBox_SelectedIndexChanged(sender As Object,e As EventArgs) Handles modelNameComboBox.SelectedIndexChanged
		' Forces imagePictureBox_Paint to redraw the newly selected model.
		Me.imagePictureBox.Refresh()
	End Sub
	
	Private Sub IceThermalStorageUnitProperty_Load(sender As Object,e As EventArgs) Handles Me.Load
	End Sub
	
	''' <summary>イメージ描画</summary>
	Private Sub imagePictureBox_Paint(sender As Object, e As PaintEventArgs) Handles imagePictureBox.Paint
		
		Dim picBox As PictureBox = Me.imagePictureBox
		Dim gra As Graphics = e.Graphics
		Dim bkColor As Color = picBox.BackColor
		e.Graphics.Clear(bkColor)
		
		If modelNameComboBox.SelectedItem IsNot Nothing Then	' 20151109 コンボボックスが選択されていない場合（Nothingの場合）、以下の処理を実行しない
			Dim itsu As FixedDataObjects.FixedIceThermalStorageUnit = CType(modelNameComboBox.SelectedItem,FixedDataObjects.FixedIceThermalStorageUnit)
			Dim img As Image = Me._root.ImageManager.GetImage(itsu.ImageKey)
			Dim rec As Rectangle
			rec = New Rectangle

			Dim GenAspect As Double = picBox.Width / picBox.Height
			Dim ImgAspect As Double = img.Width / img.Height
			' Fits the image inside the box while keeping its aspect ratio. Take a 200x100 box and
			' a 400x100 image: 100*4=400 exceeds 200, so the size becomes 200x50 and the position
			' (-1,24). A 100x100 image gives 99x99 at (49,-1).
			If picBox.Height * ImgAspect > picBox.Width Then
				rec.Width = picBox.Width
				rec.Height = CInt(picBox.Width * (img.Height / img.Width))
			Else
				rec.Height = picBox.Height - 1
				rec.Width = CInt(rec.Height * (img.Width / img.Height))
			End If
			rec.X = (picBox.Width - rec.Width) \ 2 - 1
			rec.Y = (picBox.Height - rec.Height) \ 2 - 1
			gra.DrawImage(img, rec.X, rec.Y, rec.Width, rec.Height)
		End If
		picBox = Nothing
		
	End Sub
	
	Public Sub InitializeForm()
    	If Not Me.DesignMode Then
    		Me._saveSize = New Size(Me.Size.Width,Me.Size.Height)
    		If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
    			Me.Size = Me._root.appConfig.GetFormSize(Me)
    			Me._root.appConfig.SetFormPosInScreen(Me)
    		End If
    	End If
    End Sub

	Private Sub this_Load(ByVal sender As Object,ByVal e As EventArgs)
    	If Not Me.DesignMode Then
    		' The designer size saved in InitializeForm becomes the lower bound, so the user
    		' cannot shrink the form below its layout.
    		Me.MinimumSize = Me._saveSize
    		Me._root.MainWindow.Cursor = Cursors.Default
    	End If
    End Sub

	Private Sub this_FormClosed(ByVal sender As Object,ByVal e As FormClosedEventArgs)
    	If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable _
    			OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
    		Me._root.appConfig.SetFormBounds(Me)
    	End If
    End Sub

	Public Function InitializeOfDialog() As Boolean
    	If Me.DesignMode Then Return False
    	Return Me.InitializeOfDialog(Nothing)
    End Function

	''' <summary>
	''' Returns False in design mode or when there is no main window, and then changes nothing. A
	''' Nothing document falls back to ActiveDocument.
	''' </summary>
	Public Function InitializeOfDialog(ByVal document As Lorvolin.DocumentObjects.Document) As Boolean
    	If Me.DesignMode Then Return False
    	Dim ret As Boolean = False
    	If Me._root.MainWindow IsNot Nothing Then
    		Me._root.BeginWaitCursor()
    		Me._document = document
    		If Me._document Is Nothing Then
    			Me._document = Me._root.ActiveDocument
    		End If
    		' The current size becomes the minimum, so the form can only be enlarged.
    		Me.MinimumSize = Me.Size
    		ret = True
    	End If
    	Return ret
    End Function

End Class
End Namespace
