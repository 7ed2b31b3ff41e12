' Prints the active document's error list over as many landscape pages as it needs. Each page
' event measures the normal font, draws the version info and calls ShowError. ShowError redraws
' the title, subject and general errors, then continues the per-system errors from where the last
' page stopped. That position lives in _systemIndex and _errorListIndex, which ShowError uses as
' its loop variables, so returning False leaves them at the item that did not fit. True means
' everything was drawn and ends the job.
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
	Friend Class PrintErrorList
		Inherits PrintDocumentBase

		'--------------------------------------------------------------------------------
		'　列
		'--------------------------------------------------------------------------------
		Private Enum ColumnKeys
			系統名
			内容
		End Enum

		Private _drawArea As RectangleF
		Private _textSize As SizeF
		Private _currentY As Single
		Private _currentX As Single
		Private _normalFontWidth As Single
		Private _normalFontHeight As Single
		Private _tempStr As String
		''' <summary>
		''' Resume point across pages, giving the tubing system and error item that the next page
		''' starts with.
		''' </summary>
		Private _systemIndex As Integer = 0
		Private _errorListIndex As Integer = 0

		Private _documentNames As SortedList(Of Integer, String) = Nothing


		Public Sub New(ByVal root As Root)
			MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_エラーリスト))

			_documentNames = New SortedList(Of Integer, String)
			Me._pd.DefaultPageSettings.Landscape = True

			Me._systemIndex = 0
			Me._errorListIndex = 0
		End Sub


		Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
			' In this mode, a preview that starts again from page zero restarts from the first
			' system and item; otherwise the indices keep their last values.
			If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
				If Me._outputMode = OutputModes.Preview Then
					If Me._pageNumber = 0 Then
						Me._systemIndex = 0
						Me._errorListIndex = 0
					End If
				End If
			End If
			Me._pageNumber += 1

			Me._textSize = e.Graphics.MeasureString("M", Me._normalFont)
			Me._normalFontWidth = Me._textSize.Width
			Me._normalFontHeight = Me._textSize.Height

			Me._drawArea = Me.GetDrawArea(e)

			Me.SetVersionInfo(e)

			' False means an item did not fit and another page is requested. True ends printing,
			' and in preview it also resets the page count.
			If Me.ShowError(e) Then
				e.HasMorePages = False
				If Me._outputMode = OutputModes.Preview Then
					Me.ResetPageCount()
				End If
			Else
				e.HasMorePages = True
			End If
		End Sub

		'--------------------------------------------------------------------------------
		'	エラーリスト
		'--------------------------------------------------------------------------------
		Private Function ShowError(ByVal e As PrintPageEventArgs) As Boolean
			Dim g As Graphics = e.Graphics
			Dim target As String = ""
			Dim errorCount As Integer = 0
			Dim columns As New SortedList(Of ColumnKeys, ColumnInfo)
			Dim temp As ColumnInfo = Nothing
			' Column 系統名 starts five character widths in from the left edge, and 内容 follows at its
			' right edge; all text below is positioned from the 系統名 left edge.
			temp = New ColumnInfo(Me._drawArea.Left + (Me._normalFontWidth * 5.0F), Me._drawArea.Width * 0.05F)
			columns.Add(ColumnKeys.系統名, temp)
			temp = New ColumnInfo(temp.Right, Me._drawArea.Width * 0.6F)
			columns.Add(ColumnKeys.内容, temp)

			target = Me._root.TextManager.GetText(TextResourceKeys.印刷_エラーリスト, TestResourceOffsetKeys.Base, 21)
			Me._textSize = g.MeasureString(target, Me._titleFont)
			g.DrawString(target, Me._titleFont, Brushes.Black, Me._drawArea.Left, Me._drawArea.Top)

			Me._currentY = Me._drawArea.Top + Me._titleFont.Height + Me._normalFontHeight
			target = Me._root.TextManager.GetFormattedText(50922, Me._root.ActiveDocument.Properties.SubjectName)
			Me._textSize = g.MeasureString(target, Me._normalFont)
			g.DrawString(target, Me._normalFont, Brushes.Black, Me._drawArea.Left, Me._currentY)

			Me._currentY += Me._normalFontHeight * 2.0F


			'全体エラー処理.
			Dim generalErrors As List(Of String) = Me._root.MainWindow.GetGeneralErrorList
			Dim checkFlag As Boolean = False
			For i As Integer = 0 To generalErrors.Count - 1
				If checkFlag = False Then
					checkFlag = True
					target = Me._root.TextManager.GetFormattedText(50927)
					g.DrawString(target, Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left, Me._currentY)
					Me._currentY += Me._normalFontHeight + (Me._normalFontHeight / 4.0F)
				End If
				g.DrawString("(" & (i + 1).ToString & ") " + generalErrors.Item(i), Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left + (Me._normalFontWidth * 2.0F), Me._currentY)
				Me._currentY += Me._normalFontHeight
			Next

			If generalErrors.Count > 0 Then
				Me._currentY += Me._normalFontHeight
			End If

			' The total counts every system, including the plan-view ones skipped below, and
			' chooses between listing errors and the not-found message.
			For Each ts As TubingSystem In _document.TubingSystems
				errorCount += ts.ErrorLists.Count
			Next

			If errorCount > 0 Then
				For Me._systemIndex = Me._systemIndex To Me._document.TubingSystems.Count - 1
					If (_document.TubingSystems.ItemAt(_systemIndex).DrawingMode <> DrawingModeKeys.平面図) Then
						Dim firstFlag As Boolean = False
						Dim tsObj As TubingSystem = _document.TubingSystems.ItemAt(_systemIndex)
						For Me._errorListIndex = Me._errorListIndex To tsObj.ErrorLists.Count - 1
							Dim errs As ErrorListItem = tsObj.ErrorLists.ItemAt(Me._errorListIndex)
							Dim msg() As String = Split(errs.ErrorMessage, vbCrLf)
							' Height estimate in lines is message lines plus sub-message lines.
							' For example, a two-line message with one sub line needs three normal
							' line heights.
							Dim length As Integer = msg.Length

							If errs.SubMessage.Length > 0 Then
								Dim msg2 As String() = Split(errs.SubMessage, vbCrLf)
								length += msg2.Length
							End If

							'次データが表から溢れる場合.
							If (Me._currentY + (Me._normalFontHeight * length)) > Me._drawArea.Bottom Then
								Return False
							End If

							' The system heading is drawn before its first item on each page, so a
							' system split across pages is labelled again.
							If firstFlag = False Then
								firstFlag = True
								' The label is the system's position in its owner collection as
								' two digits; the third system prints [03].
								target = "[" & (tsObj.OwnerCollection.IndexOf(tsObj) + 1).ToString("00") & "] " & tsObj.Text
								g.DrawString(target, Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left, Me._currentY)
								Me._currentY += Me._normalFontHeight + (Me._normalFontHeight / 4.0F)
							End If

							Select Case errs.ErrorTypeKey
								Case ErrorListTypeKeys.限界流速, ErrorListTypeKeys.限界濃度
									' These two limit types print a resource text plus a fixed
									' suffix instead of the stored message. Numbering is the item
									' index plus one, so it continues across pages.
									target = "(" & (Me._errorListIndex + 1).ToString & ") " + If(errs.ErrorTypeKey = ErrorListTypeKeys.限界濃度, Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 49), Me._root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50))
									target &= "で基準値を超えています。"
									g.DrawString(target, Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left + (Me._normalFontWidth * 2.0F), Me._currentY)
									Me._currentY += Me._normalFontHeight
									If errs.SubMessage.Length > 0 Then
										Dim msg2 As String() = Split(errs.SubMessage, vbCrLf)
										For j As Integer = 0 To msg2.Length - 1
											g.DrawString(msg2(j), Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left + (Me._normalFontWidth * 4.0F), Me._currentY)
											Me._currentY += Me._normalFontHeight
										Next
									End If
								Case Else
									target = "(" & (Me._errorListIndex + 1).ToString & ") "
									' The prefix width is measured so that every message line
									' lines up after "(n) ".
									Dim size As SizeF = g.MeasureString(target, Me._normalFont)
									g.DrawString(target, Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left + (Me._normalFontWidth * 2.0F), Me._currentY)
									For Each m As String In msg
										g.DrawString(m, Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left + (Me._normalFontWidth * 2.0F) + size.Width, Me._currentY)
										Me._currentY += Me._normalFontHeight
									Next
									If errs.SubMessage.Length > 0 Then
										Dim msg2 As String() = Split(errs.SubMessage, vbCrLf)
										For j As Integer = 0 To msg2.Length - 1
											g.DrawString(msg2(j), Me._normalFont, Brushes.Black, columns.Item(ColumnKeys.系統名).Left + (Me._normalFontWidth * 4.0F), Me._currentY)
											Me._currentY += Me._normalFontHeight
										Next
									End If
							End Select
							' A quarter line separates items, and a full line follows each system
							' that had any items.
							Me._currentY += Me._normalFontHeight / 4.0F

						Next
						If tsObj.ErrorLists.Count > 0 Then
							Me._currentY += Me._normalFontHeight
						End If

						' Resetting makes the next system begin at its first item; a page that
						' stopped mid-system returns before reaching this line.
						Me._errorListIndex = 0
					End If
				Next

			ElseIf generalErrors.Count = 0 Then
				target = "error not found."
				Me._textSize = g.MeasureString(target, Me._normalFont)
				g.DrawString(target, Me._normalFont, Brushes.Black, Me._drawArea.Left, Me._currentY)
				Me._currentY += Me._normalFontHeight
			End If

			Return True
		End Function
	End Class
End Namespace
