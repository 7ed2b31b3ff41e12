' Reads and writes DXF text as a flat list of named items, each holding its group-code/value
' pairs. LoadFile resets the loaded name and title, picks an encoding (guessing one when none is
' given) and calls LoadItems, which clears Items and rebuilds it one line pair at a time. SaveFile
' sets ActiveEncoding and calls SaveItems, which writes Items back out in the same pair layout.
' Both paths raise Progress with a percentage from 0 to 100. ActiveEncoding is shared state:
' whatever LoadFile or SaveFile last set is what the next read or write uses.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.IO

Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' DXFファイルの直接読み込みクラス
''' </summary>
Public Class DirectDXFStream
	Public Sub New()
		' Items keeps a back-reference to this stream through its Root property.
		_items = New DirectDXFStreamItems(Me)
		_loadFileName = ""                          '読み込んだファイルのフルパス
		_loadFileTitle = ""                         '読み込んだファイルのタイトル
	End Sub

	''' <summary>
	''' Dispose must be the last call on this instance, because loading and saving both use _items,
	''' which is Nothing afterwards.
	''' </summary>
	Public Sub Dispose()
		_items.Dispose()
		_items = Nothing
		_loadFileName = ""
	End Sub

	'エンコード印字コード
	Private _shiftJisEncoding As Encoding = Encoding.GetEncoding("Shift_JIS")
	Private _utf8Encoding As Encoding = Encoding.UTF8
	Private _activeEncoding As Encoding = Nothing
	''' <summary>
	''' The encoding used by the next LoadItems or SaveItems call; LoadFile may replace the caller's
	''' choice when it detects the encoding itself.
	''' </summary>
	Public Property ActiveEncoding As Encoding
		Get
			Return _activeEncoding
		End Get
		Set(value As Encoding)
			_activeEncoding = value
		End Set
	End Property

	Private _loadFileName As String = ""                          '読み込んだファイルのフルパス
	Public ReadOnly Property LoadFileName() As String
		Get
			Return _loadFileName
		End Get
	End Property

	Private _loadFileTitle As String = ""                      '読み込んだファイルのタイトル
	Public ReadOnly Property LoadFileTitle() As String
		Get
			Return _loadFileTitle
		End Get
	End Property

	''' <summary>
	''' 読み込んだDXFデータデータ
	''' </summary>
	Protected _items As DirectDXFStreamItems = Nothing                            'ファイルデータ
	Public ReadOnly Property Items() As DirectDXFStreamItems
		Get
			Return _items
		End Get
	End Property

	''' <summary>
	''' DXFファイルスロードします。
	''' </summary>
	Public Function LoadFile(fileName As String) As Boolean
		' Defaults to Shift_JIS, so no version detection happens on this path.
		Return LoadFile(fileName, _shiftJisEncoding)
	End Function
	''' <summary>
	''' Passing Nothing as the encoding turns on detection: the file is read once as Shift_JIS, and
	''' if its $ACADVER header compares as a string at or above "AC1021" it is read again as UTF-8.
	''' For example "AC1018" keeps the first result, while "AC1024" triggers the second read.
	''' </summary>
	Public Function LoadFile(fileName As String, encoding As Encoding) As Boolean
		Dim result As Boolean = False

		ActiveEncoding = encoding
		_loadFileName = ""
		_loadFileTitle = ""

		If ActiveEncoding Is Nothing Then
			ActiveEncoding = _shiftJisEncoding
			result = LoadItems(fileName)
			If result = True Then
				Dim acadver As String = GetHeaderACADVER(Items)
				If acadver >= "AC1021" Then
					ActiveEncoding = _utf8Encoding
					' Clearing result makes the shared LoadItems call below run again with UTF-8;
					' LoadItems clears Items first, so nothing from the Shift_JIS pass remains.
					result = False
				End If
			Else
				ActiveEncoding = _utf8Encoding
			End If
		End If
		If result = False Then result = LoadItems(fileName)

		If result = True Then
			' The name and title are recorded only after a successful load; if an exception
			' escapes, they stay empty from the reset above.
			_loadFileName = fileName
			_loadFileTitle = IO.Path.GetFileName(fileName)
		End If

		Return result
	End Function

	''' <summary>
	''' Uses the same detection as the file overload, but reuses the caller's stream and leaves
	''' LoadFileName and LoadFileTitle empty. The stream must be seekable, because its Length is
	''' read for progress and its Position is rewound before a second pass.
	''' </summary>
	Public Function LoadFile(fs As Stream, encoding As Encoding) As Boolean
		Dim result As Boolean = False

		ActiveEncoding = encoding
		_loadFileName = ""
		_loadFileTitle = ""

		If ActiveEncoding Is Nothing Then
			ActiveEncoding = _shiftJisEncoding
			result = LoadItems(fs)
			If result = True Then
				Dim acadver As String = GetHeaderACADVER(Items)
				If acadver >= "AC1021" Then
					ActiveEncoding = _utf8Encoding
					result = False
					' LoadItems leaves the stream open, so rewinding here lets the UTF-8 pass read
					' from the start.
					fs.Position = 0
				End If
			Else
				ActiveEncoding = _utf8Encoding
			End If
		End If
		If result = False Then result = LoadItems(fs)

		Return result
	End Function

	''' <summary>
	''' Returns the value that follows the first "$ACADVER" value found in any SECTION item, or an
	''' empty string if there is none or it is that item's last value.
	''' </summary>
	Private Function GetHeaderACADVER(dxfItems As DirectDXFStreamItems) As String
		Dim result As String = ""

		Dim listSECTION As List(Of DirectDXFItem) = Items.GetItemListOfName("SECTION")
		Dim bl As Boolean = False
		For Each itemSECTION In listSECTION
			For i As Integer = 0 To itemSECTION.Values.Count - 1
				Dim iv As DirectDXFItemValue = itemSECTION.Values(i)
				If iv.Data = "$ACADVER" Then
					If (i + 1) < itemSECTION.Values.Count Then
						iv = itemSECTION.Values(i + 1)
						result = iv.Data
					End If
					bl = True
					Exit For
				End If
			Next
			If bl = True Then Exit For
		Next
		Return result
	End Function

	''' <summary>
	''' DXFファイルをセーブします。
	''' </summary>
	Public Function SaveFile(fileName As String) As Boolean
		Return SaveFile(fileName, _shiftJisEncoding)
	End Function
	Public Function SaveFile(fileName As String, encoding As Encoding) As Boolean
		Dim result As Boolean = False

		ActiveEncoding = encoding
		If SaveItems(fileName) Then result = True

		Return result
	End Function

	Public Event Progress(ByVal sender As Object, ByVal e As SdoProgressEventArgs)

	''' <summary>
	''' Opens the file read-only while sharing it for reading, and closes it before returning or
	''' rethrowing.
	''' </summary>
	Protected Function LoadItems(ByVal fileName As String) As Boolean
		Dim result As Boolean = False
		Dim fs As FileStream = Nothing
		Try
			fs = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
			result = LoadItems(fs)
			fs.Close()
		Catch err As Exception
			If fs IsNot Nothing Then fs.Close()
			Throw err
		End Try
		Return result
	End Function
	''' <summary>
	''' Parses the stream two lines at a time: a group code, then its value. Code 0 starts a new
	''' item named by its value, and every other code is appended to the current item. Returns True
	''' or throws.
	''' </summary>
	Protected Function LoadItems(fs As Stream) As Boolean
		Dim result As Boolean = False
		Dim sr As StreamReader = Nothing
		Try
			Dim PreGage As Integer = 0
			RaiseEvent Progress(Me, New SdoProgressEventArgs(PreGage))

			' leaveOpen is True so that closing the reader leaves fs usable for a rewind and a
			' second pass; byte-order-mark detection may override ActiveEncoding.
			sr = New StreamReader(fs, ActiveEncoding, True, 1024, True)

			Dim MaxSize As Long = 0
			MaxSize = fs.Length


			_items.Clear()
			Dim bTagEnd As Boolean = False
			Dim item As DirectDXFItem = Nothing
			Dim binGroupCode101 As Boolean = False
			Do
				' 1行目はコードを読み込む
				Dim groupCode As Short = 0

				Dim strValue As String = ""
				Dim gage As Long = 0

				groupCode = 0

				If sr.EndOfStream = True Then
					bTagEnd = True

				Else
					strValue = sr.ReadLine()
					groupCode = ConvertValue.ToShort(strValue)
				End If

				' The percentage comes from the stream position, which runs ahead of the parsed
				' lines by the reader's buffer. For example, position 2048 of 5000 bytes gives 40.
				' Progress is raised only when the value changes.
				gage = (Convert.ToInt64(fs.Position) * 100) \ MaxSize
				If gage <> PreGage Then
					PreGage = CInt(gage)
					RaiseEvent Progress(Me, New SdoProgressEventArgs(PreGage))
				End If

				' End of stream is only checked where a group code is expected, so a file that
				' ends cleanly after a value leaves the loop here.
				If groupCode = 0 OrElse bTagEnd = True Then
					If bTagEnd = True Then
						Exit Do
					Else

						If sr.EndOfStream = True Then
							Throw New Exception("DXFファイルとして読み込めません。")
						End If

						' The 101 flag applies only within one item, so it is reset whenever a new
						' item begins.
						binGroupCode101 = False

						strValue = sr.ReadLine()
						item = _items.Add(strValue)
					End If
				Else
					If sr.EndOfStream = True Then
						Throw New Exception("DXFファイルとして読み込めません。")
					End If

					strValue = sr.ReadLine()

					If groupCode = 101 Then    'グループコード101を読み込んだら
						binGroupCode101 = True 'Trueにする
					End If

					' After a 101 code in the current item, a repeated group code is dropped and
					' its first value is kept. For example, the sequence 101, 10=1, 10=2 stores
					' only 10=1.
					If binGroupCode101 Then        'グループコード101の場合ならば
						If item.Values.Exists( _
						Function(ByVal a As DirectDXFItemValue) a.GroupCode = groupCode) = False Then

							item.Values.Add(groupCode, strValue)
						End If
					Else
						item.Values.Add(groupCode, strValue)
					End If
				End If
			Loop


			sr.Close()
			result = True
		Catch err As Exception
			If sr IsNot Nothing Then sr.Close()

			Throw err
		End Try

		' The final 100 is raised even when the position-based gauge never reached it.
		RaiseEvent Progress(Me, New SdoProgressEventArgs(100))

		Return result
	End Function

	Protected Function SaveItems(ByVal fileName As String) As Boolean
		Dim result As Boolean = False

		Dim PreGage As Integer = 0
		' Each item advances the gauge by an equal share; with 4 items the reported values are 25,
		' 50, 75 and 100.
		Dim wGage As Double = 100 / _items.Count
		RaiseEvent Progress(Me, New SdoProgressEventArgs(PreGage))

		Dim sw As StreamWriter = Nothing
		Try
			sw = New StreamWriter(fileName, False, Me.ActiveEncoding)

			Dim strCode As String = ""
			Dim i As Integer
			i = 0
			Dim gage As Long
			For Each item As DirectDXFItem In _items

				gage = CLng((i + 1) * wGage)
				If gage <> PreGage Then
					PreGage = CInt(gage)
					RaiseEvent Progress(Me, New SdoProgressEventArgs(PreGage))
				End If

				' Every item is written as group code 0 followed by its name, the same pairing
				' that LoadItems reads back.
				sw.WriteLine("  0")
				sw.WriteLine(item.Name)
				For Each v As DirectDXFItemValue In item.Values
					' Codes below 1000 are right-aligned to three characters, so 8 becomes "  8"
					' and 10 becomes " 10"; larger codes are written unpadded.
					If v.GroupCode < 1000 Then
						strCode = Right(Space(2) & CStr(v.GroupCode), 3)
					Else
						strCode = CStr(v.GroupCode)
					End If
					sw.WriteLine(strCode)

					sw.WriteLine(v.Data)
				Next

				i += 1
			Next

			sw.Close()
			result = True

		Catch err As Exception
			If sw IsNot Nothing Then sw.Close()
			' The rethrown exception carries the original message plus the target path, but not
			' the original exception object.
			Dim msg As String = err.Message & Environment.NewLine & Environment.NewLine & fileName
			Throw New Exception(msg)
		End Try

		Return result
	End Function

	''' <summary>
	''' Writes one line per item: its name, then ",code:data" for each value, as in LINE,8:0,10:1.5.
	''' It uses the Visual Basic file-number I/O functions.
	''' </summary>
	Public Sub SaveDebugText(ByVal fileName As String)
		Dim hFile As Integer = 0
		hFile = FreeFile()

		FileOpen(hFile, fileName, OpenMode.Output)

		For Each item As DirectDXFItem In _items
			Print(hFile, item.Name)

			For Each v As DirectDXFItemValue In item.Values
				Print(hFile, "," & CStr(v.GroupCode) & ":" & v.Data)
			Next

			PrintLine(hFile, "")
		Next

		FileClose(hFile)
	End Sub
End Class
