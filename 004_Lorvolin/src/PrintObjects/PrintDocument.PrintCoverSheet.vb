' Prints a single landscape cover page for the active document. Each page event rebuilds the
' fonts, takes the draw area and calls Show, which lays the text out top to bottom by moving
' _currentY. The names listed in the middle come from DocumentNames, which callers fill before
' printing. The list is sorted by its integer keys, so key order is print order.
Imports System.Drawing.Printing
Imports Lorvolin.FixedDataObjects

Namespace PrintObjects
    Friend Class PrintCoverSheet
        Inherits PrintDocumentBase

        Private _drawArea As RectangleF
		Private _textSize As SizeF
		Private _currentY As Single
		Private _currentX As Single

		''' <summary>
		''' Created empty by the constructor and filled through DocumentNames; entries print in
		''' ascending key order, whatever order they were added in.
		''' </summary>
		Private _documentNames As SortedList(Of Integer, String) = Nothing


		Public Sub New(ByVal root As Root)
			MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_表紙))

			_documentNames = New SortedList(Of Integer, String)
			Me._pd.DefaultPageSettings.Landscape = True
		End Sub

		Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
			' Fonts are disposed and recreated on every page so the current GetFontRate applies to
			' each pass; a rate of 1.5 gives 30-point titles and 21-point body text.
			Me._titleFont.Dispose()
			Me._titleFont = New Font(Me._root.TextManager.GetText(TextResourceKeys.DefaultPrintFont), 20.0F * Me.GetFontRate)
			Me._normalFont.Dispose()
			Me._normalFont = New Font(Me._root.TextManager.GetText(TextResourceKeys.DefaultPrintFont), 14.0F * Me.GetFontRate)

			Me._pageNumber += 1

			Me._drawArea = Me.GetDrawArea(e)

			Show(e)

			' The cover is always exactly one page.
			e.HasMorePages = False
			If Me._outputMode = OutputModes.Preview Then
				Me.PerformPageCountRefresh()
			End If
		End Sub

		'--------------------------------------------------------------------------------
		'	プロパティー定義.
		'--------------------------------------------------------------------------------
		Public ReadOnly Property DocumentNames As SortedList(Of Integer, String)
			Get
				Return _documentNames
			End Get
		End Property

		'--------------------------------------------------------------------------------
		'	表紙表示.
		'--------------------------------------------------------------------------------
		Private Sub Show(ByVal e As PrintPageEventArgs)
			Dim target As String = ""
			Dim g As Graphics = e.Graphics
			' The measured height and width of "M" serve as the line height and padding units for
			' the whole layout.
			Me._textSize = g.MeasureString("M", Me._normalFont)
			Dim normalFontHeight As Single = Me._textSize.Height
			Dim normalFontWidth As Single = Me._textSize.Width
			Me._textSize = g.MeasureString("M", Me._titleFont)
			Dim titleFontHeight As Single = Me._textSize.Height
			Dim titleFontWidth As Single = Me._textSize.Width

			Me._currentY = Me._drawArea.Top + titleFontHeight

			' The send-to line is skipped when the setting is empty. Otherwise it is underlined
			' across its measured width, a tenth of a normal line below the text.
			If _document.PrintSetting.SendTo.Length > 0 Then
				target = Me._root.TextManager.GetFormattedText(50101, _document.PrintSetting.SendTo)
				Me._textSize = g.MeasureString(target, Me._titleFont)
				g.DrawString(target, Me._titleFont, Brushes.Black, Me._drawArea.Left, Me._currentY)
				g.DrawLine(Me._linePen, Me._drawArea.Left, Me._currentY + titleFontHeight + (normalFontHeight * 0.1F), Me._drawArea.Left + Me._textSize.Width, Me._currentY + titleFontHeight + (normalFontHeight * 0.1F))
			End If

			Dim img As Image = Global.Lorvolin.Properties.Resources.lorvolin_logo_small
			' The logo is right-aligned on the same row as the send-to line and disposed once
			' drawn.
			g.DrawImage(img, Me._drawArea.Right - img.Size.Width, Me._currentY, CSng(img.Width), CSng(img.Height))
			img.Dispose()

			Me._currentY += (titleFontHeight * 5.0F)
			target = Me._root.TextManager.GetFormattedText(50103, Me._document.Properties.SubjectName)
			Me._textSize = g.MeasureString(target, Me._titleFont)
			' Every centred line uses x = Left + Width/2 - textWidth/2. With Left 50, Width 1000
			' and a string 200 wide, x = 450.
			g.DrawString(target, Me._titleFont, Brushes.Black, Me._drawArea.Left + (Me._drawArea.Width * 0.5F) - (Me._textSize.Width * 0.5F), Me._currentY)
			' The frame pads the subject name by one normal character width on each side, starts
			' half a normal line above it and is 1.5 times its measured height.
			g.DrawRectangle(Me._linePen, Me._drawArea.Left + (Me._drawArea.Width * 0.5F) - (Me._textSize.Width * 0.5F) - normalFontWidth, Me._currentY - (normalFontHeight * 0.5F), Me._textSize.Width + (normalFontWidth * 2.0F), Me._textSize.Height * 1.5F)

			Me._currentY += (titleFontHeight * 2.0F)
			target = Me._root.TextManager.GetFormattedText(50107, Me._document.Properties.DesignerName)
			Me._textSize = g.MeasureString(target, Me._titleFont)
			g.DrawString(target, Me._titleFont, Brushes.Black, Me._drawArea.Left + (Me._drawArea.Width * 0.5F) - (Me._textSize.Width * 0.5F), Me._currentY)

			Me._currentY += (titleFontHeight * 2.0F)
			target = Me._root.TextManager.GetText(TextResourceKeys.印刷_表紙, TestResourceOffsetKeys.Base, 2)
			Me._textSize = g.MeasureString(target, Me._titleFont)
			g.DrawString(target, Me._titleFont, Brushes.Black, Me._drawArea.Left + (Me._drawArea.Width * 0.5F) - (Me._textSize.Width * 0.5F), Me._currentY)

			Me._currentY += (titleFontHeight * 3.0F)
			' Each name is wrapped between cover text pieces 4 and 5, centred, one title line
			' apart; an empty list prints nothing here.
			For Each tmp As String In Me._documentNames.Values
				target = Me._root.TextManager.GetText(TextResourceKeys.印刷_表紙, TestResourceOffsetKeys.Base, 4) & tmp & Me._root.TextManager.GetText(TextResourceKeys.印刷_表紙, TestResourceOffsetKeys.Base, 5)
				Me._textSize = g.MeasureString(target, Me._titleFont)
				g.DrawString(target, Me._titleFont, Brushes.Black, Me._drawArea.Left + (Me._drawArea.Width * 0.5F) - (Me._textSize.Width * 0.5F), Me._currentY)
				Me._currentY += titleFontHeight
			Next

		' The date is printed only when a date class is chosen, centred three quarters of the way
		' down the draw area.
		If Not (_document.PrintSetting.DateClassKey = DocumentObjects.DateClassKeys.None) Then
			Me._currentY = Me._drawArea.Bottom - (titleFontHeight * 10.0F)
			target = Me._root.TextManager.GetFormattedText(50106, Me._document.PrintSetting.DateValue.Year.ToString, Me._document.PrintSetting.DateValue.Month.ToString, Me._document.PrintSetting.DateValue.Day.ToString)
			Me._textSize = g.MeasureString(target, Me._normalFont)
			Me._currentY = Me._drawArea.Top + ((Me._drawArea.Height * 3.0F) / 4.0F)
			g.DrawString(target, Me._normalFont, Brushes.Black, Me._drawArea.Left + (Me._drawArea.Width * 0.5F) - (Me._textSize.Width * 0.5F), Me._currentY)
		End If

			' The company name sits six title lines above the bottom, however far the text above
			' reached.
			Me._currentY = Me._drawArea.Bottom - (titleFontHeight * 6.0F)
			target = Me._document.PrintSetting.CompanyName
			Me._textSize = g.MeasureString(target, Me._titleFont)
			g.DrawString(target, Me._titleFont, Brushes.Black, Me._drawArea.Left + (Me._drawArea.Width * 0.5F) - (Me._textSize.Width * 0.5F), Me._currentY)

			Me.SetVersionInfo(e)

			g = Nothing
		End Sub

	End Class
End Namespace
