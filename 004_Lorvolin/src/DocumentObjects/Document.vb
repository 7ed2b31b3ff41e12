' Represents one open drawing document that owns its tubing systems, floors, rooms, controllers,
' print items and print settings, and moves them to and from disk. Open copies the chosen file to
' a temporary file and checks whether it is a zip archive or a bare XML file. It then checks the
' root element's name, ID and DataSet attributes and sends each child of the Datas element to the
' matching collection's LoadXml, through LoadDocument or LoadDocument_OldVersion. SaveDocument
' does the reverse: each collection appends its XML to a Data.xml inside a registered temporary
' folder, and SaveDocumentZip packs that folder into a temporary zip that is copied over the
' target only at the end. After loading, tubes are checked, link-system numbers are reassigned and
' controller shapes are rebuilt from stored XML, while most failures are caught and shown in a
' message box and callers get only a Boolean.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing.Printing
Imports Lorvolin.BaseCollections
Imports Belnedex.CadDrawing
Imports System.IO.Compression
Imports Lorvolin.Utilitys

Namespace DocumentObjects
''' <summary>
''' Document item keyed by an integer inside its owning Documents collection. The constructor takes
''' the application root from that collection and creates every child collection with this instance
''' as owner.
''' </summary>
<Serializable()>
Public Class Document
	Inherits CountKeyObjectItemBase(Of Documents, Document)

#Region " メンバー変数 "

	''' <summary>
	''' Identity values that SaveDocument writes onto the root element and that GetFileDataInfo and
	''' CanLoad read back. A file opens only when its root element name and DataID match these.
	''' </summary>
	Protected Class FileTypes
		Public Shared ReadOnly RootName As String = "Document"
		Public Shared ReadOnly IDName As String = "DataID"
		''' <summary>
		''' SaveDocument writes this ID, and CanLoad accepts only this ID in both of its branches.
		''' </summary>
		Public Shared ReadOnly ID30 As String = "Talvato.PACGHPDrawingSoftware"
		Public Shared ReadOnly ID40 As String = "Lorvolin.PACGHPDrawingSoftware"
		Public Shared ReadOnly VersionName As String = "DataVersion"
		''' <summary>
		''' Written as the DataVersion attribute on save. GetFileDataInfo reads it back into
		''' FileTypeInfo.DataVersion, which Open passes to the loader.
		''' </summary>
		Public Shared ReadOnly Version As String = "1.00.0000"
		Public Shared ReadOnly DataSetName As String = "DataSet"

		Private Sub New()
		End Sub
	End Class

	''' <summary>
	''' File naming values shared by Open, OpenZipFile and SaveDocument. XmlDataFileName is the
	''' entry that must sit at the top level of a zip document, and it is the file SaveDocument
	''' writes into the temporary folder.
	''' </summary>
	Public Class FileConstants
		Public Shared ReadOnly FileExtension As String = ".ppg40jp"
		Public Shared ReadOnly ver30_FileExtension As String = ".ppg30jp"
		Public Shared ReadOnly ver20_FileExtension As String = ".ppg20jp"
		Public Shared ReadOnly verEG_FileExtension As String = ".ppge"
		Public Shared ReadOnly XmlDataFileName As String = "Data.xml"
		Public Shared ReadOnly XmlFloorPrifxFileName As String = "Floor"
		Public Shared ReadOnly XmlFileID As String = "PPGDS"
		''' <summary>
		''' Name prefix given to every temporary folder made by CreateTemporaryFolder.
		''' </summary>
		Public Shared ReadOnly TemporaryNamePrefix As String = "PPGDS"
		Public Shared ReadOnly ImageSubFolderName As String = "Image.Files"
	End Class

	''' <summary>
	''' Element names of the children of the Datas element. LoadDocument matches each child by exact
	''' name and SaveDocument creates one element per name, so changing a value stops existing files
	''' from reading back into that collection.
	''' </summary>
	Public Class XmlNodeName
		Public Shared ReadOnly Datas As String = "Datas"
		Public Shared ReadOnly ControlConfigs As String = "ControlConfigs"
		Public Shared ReadOnly プロパティ As String = "Property"
		Public Shared ReadOnly 系統 As String = "System"
		Public Shared ReadOnly フロア As String = "Floor"
		Public Shared ReadOnly 室 As String = "Room"
		Public Shared ReadOnly 系統図印刷項目 As String = "SystemDiagramPrintItem"
		Public Shared ReadOnly 印刷 As String = "PrintSetting"
		Public Shared ReadOnly インテリジェントコントローラ As String = "IntelligentController"
		Public Shared ReadOnly システムコントローラ As String = "SystemController"
		Public Shared ReadOnly マルチコントローラ As String = "MultiController"
		Public Shared ReadOnly スケジュールタイマ As String = "ScheduleTimer"
		Public Shared ReadOnly ゲートウェイ As String = "GateWay"
		Public Shared ReadOnly 通信アダプタ As String = "ComunicationAdapter"
		Public Shared ReadOnly 集中制御機器 As String = "CentralizedController"

		Private Sub New()
		End Sub
	End Class

	''' <summary>
	''' Values pulled from the root element by GetFileDataInfo. DataSet falls back to the text
	''' unknown when the attribute is absent.
	''' </summary>
	Protected Structure FileTypeInfo
		Public RootName As String
		Public DataID As String
		Public DataVersion As String
		Public DataSet As String
	End Structure

	''' <summary>
	''' Outcome of Open. Every non-success value except LoadError selects a message in the error
	''' Select Case at the end of Open.
	''' </summary>
	Protected Enum OpenErrorType
		Success = 0
		NonFileError = 1    ' パスとファイルの両方がないとき
		TemporaryCopyError = 2
		ZipOpenError = 3
		LoadError = 4
		FileTypeError = 5
		DataSetUnmutchError = 6
	End Enum

	''' <summary>
	''' In domestic mode, Open compares the opened path's extension against this value to set
	''' IsVersion1File.
	''' </summary>
	Public Shared ReadOnly OldFileExtension As String = ".ppg20jp"
	''' <summary>
	''' Domestic-mode Save and SaveAs treat a path ending in this extension as old format. Save
	''' redirects to SaveAs, and SaveAs swaps the extension in the proposed name for the default
	''' one.
	''' </summary>
	Public Shared ReadOnly OldFileExtension_JP As String = ".ppg30jp"
	''' <summary>
	''' Overseas counterpart of OldFileExtension_JP, handled the same way by Save and SaveAs.
	''' </summary>
	Public Shared ReadOnly OldFileExtension_OS As String = ".ppge"

	Protected _root As Root = Nothing
	Protected title As String = ""
	Protected versionNum As String = ""
	Protected _text As String = ""
	''' <summary>
	''' The FilePath and Text setters keep _filePath and _text in step. An empty _filePath sends
	''' Save through SaveAs.
	''' </summary>
	Protected _filePath As String = ""
	''' <summary>
	''' Open sets this from the source file's read-only state, and a successful SaveDocument clears
	''' it. While it is True, Save refuses to overwrite.
	''' </summary>
	Protected _fileReadOnly As Boolean = False
	Protected _calced As Boolean = False
	Protected _properties As DocumentProperties = Nothing
	Protected WithEvents _tubingSystems As TubingSystems = Nothing
	''' <summary>
	''' Mirrors the collection's active system through the ActiveTubingSystemChanged handler. The
	''' ActiveSystem property reads the collection, not this field.
	''' </summary>
	Protected WithEvents _activeSystem As TubingSystem = Nothing

	Protected _intelligentControllers As IntelligentControllers = Nothing
	Protected _multiControllers As MultiControllers = Nothing
	Protected _systemControllers As SystemControllers = Nothing
	Protected _scheduleTimers As ScheduleTimers = Nothing
	Protected _gateWays As GateWays = Nothing
	Protected _comAdapters As ComunicationAdapters = Nothing
	Protected _sdoWrapper As PPGDSSdoWrapper = Nothing
	Protected _printItems As SystemDiaglamPrintItems = Nothing
	Protected _printSetting As PrintSetting = Nothing

	' v17以降
	Protected _floors As Floors = Nothing
	Protected _rooms As Rooms = Nothing

	Protected _undoManager As UndoManager = Nothing

	''' <summary>
	''' Marked NonSerialized, so binary serialization leaves it out. The constructor builds it from
	''' the CAD data top folder.
	''' </summary>
	<NonSerialized()> _
	Protected _unitDxfManager As UnitDxfManager = Nothing

	''' <summary>
	''' Built in the constructor on top of _unitDxfManager, so it must be created after that
	''' manager.
	''' </summary>
	<NonSerialized()> _
	Protected _screenUnitShapeManager As ScreenUnitShapeManager = Nothing
	''' <summary>
	''' Drawing mode given to the default system that LoadDocument adds when a file holds no
	''' systems.
	''' </summary>
	Public Property StartingDrawingMode As DrawingModeKeys = DrawingModeKeys.系統図

	' 集中制御システムズが項目を保持する構造
	<NonSerialized()> _
	Protected _controllers As CentralizedControllerNodes = Nothing

	''' <summary>
	''' Backs CancelMessage; this class only stores the value.
	''' </summary>
	Protected _cancelMessage As Boolean = False		' Saveメッセージキャンセル対応

	''' <summary>
	''' バージョン3.0ファイルフラグ
	''' </summary>
	Protected _isVersion1File As Boolean = False
	''' <summary>
	''' バージョン3.0ファイルフラグの読み込み
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public ReadOnly Property IsVersion1File() As Boolean
		Get
			Return _isVersion1File
		End Get
	End Property


#End Region

#Region " 破棄処理  "
	''' <summary>
	''' 破棄処理
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Sub Dispose()
		' Runs only while _disposed is False. Floor pages of plan-drawing systems are released
		' first, then the document-level floors, then the two managers. An exception stops the
		' remaining steps inside the Try, but MyBase.Dispose and the forced collection still run.
		If Not _disposed Then
			' 描画オブジェクト単体をDisposeする
			Try
				If _tubingSystems IsNot Nothing AndAlso Not _tubingSystems.ItemsIsNothing Then
					For Each ts As TubingSystem In _tubingSystems
						If ts.DrawingMode = DrawingModeKeys.平面図 Then
							For Each flr In ts.FloorList.Values
								flr.Page.Shapes.Clear()                 ' 子オブジェクト（ユニットやコントローラー）に対してDisposeが呼ばれない対応
								flr.Page.Dispose()
								flr.Page = Nothing
								flr.Dispose()
							Next
						End If
					Next
				End If
				If _floors IsNot Nothing AndAlso Not _floors.ItemsIsNothing Then
					For Each flr As Floor In Me.Floors
						' A floor without a page or a shape collection skips the page disposal but
						' is still disposed itself.
						If flr.Page IsNot Nothing AndAlso flr.Page.Shapes IsNot Nothing Then
							flr.Page.Dispose()
							flr.Page = Nothing
						End If
						flr.Dispose()
						flr = Nothing
					Next
				End If
				_unitDxfManager.Dispose()
				_screenUnitShapeManager.Dispose()

			Catch ex As Exception
			End Try

			MyBase.Dispose()

			' ガベージコレクションを実行する
			System.GC.Collect()

		End If
	End Sub
#End Region

#Region " プロパティ "

	''' <summary>
	''' アプリケーションルートを取得します。
	''' </summary>
	Public Overridable ReadOnly Property Root() As Root
		Get
			' Reads the root through the owner collection. The constructor also caches the same
			' root in _root, which the file and cursor methods use.
			Return OwnerCollection.Root
		End Get
	End Property

	''' <summary>
	''' このドキュメントをアクティブにします。
	''' </summary>
	Public Overridable Sub Active()
		' Assigns only when this document is not already active, so an unchanged selection does
		' not run the collection's setter again.
		If OwnerCollection.ActiveItem Is Me = False Then
			OwnerCollection.ActiveItem = Me
		End If
	End Sub

	Private Sub buildingFloors_Changed(ByVal sender As Object, ByVal e As EventArgs)
	End Sub

	''' <summary>
	''' フロアコレクションを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Floors() As Floors
		Get
			Return _floors
		End Get
	End Property

	''' <summary>
	''' フロアコレクションから対象のフロアを検索、インデックスを返します
	''' </summary>
	''' <param name="targetFloor"></param>
	''' <returns></returns>
	Public Function GetFloorIndexFromAllFloors(ByVal targetFloor As Floor) As Integer
		' Returns the zero-based position of the first floor whose Key equals the target's Key, or
		' -1 when none matches. For floor keys 7, 3, 9 and a target key of 9 the result is 2.
		Dim index As Integer = -1
		Dim i As Integer = 0
		For Each f As Floor In _floors
			If f.Key = targetFloor.Key Then
				index = i
				Exit For
			End If
			i += 1
		Next
		Return index
	End Function

	''' <summary>
	''' メッセージキャンセルプロパティ
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks>Saveメッセージキャンセル対応</remarks>
	Public Property CancelMessage() As Boolean
		Get
			Return _cancelMessage
		End Get
		Set(ByVal value As Boolean)
			_cancelMessage = value
		End Set
	End Property

	''' <summary>
	''' 室コレクションを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Rooms() As Rooms
		Get
			Return _rooms
		End Get
	End Property

	''' <summary>
	''' 制御機器を取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public ReadOnly Property Controllers() As CentralizedControllerNodes
		Get
			Return _controllers
		End Get
	End Property

	''' <summary>
	''' アイテムを設定します。
	''' </summary>
	''' <param name="item"></param>
	''' <remarks></remarks>
	Public Overrides Sub Import(ByVal item As Document)
		MyBase.Import(item)
		' Copies the fields directly, bypassing the FilePath and Text setters, so the pairing
		' those setters keep is taken from the source as it stands.
		Me.title = item.title
		Me.versionNum = item.versionNum
		Me._text = item.Text
		Me._filePath = item.FilePath
	End Sub

	''' <summary>
	''' ファイルパスを取得およびセット
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property FilePath() As String
		Get
			Return _filePath
		End Get
		Set(ByVal value As String)
			' Setting a path also renames the document: Text becomes the file-name part, so
			' C:\work\plan.ppg40jp gives plan.ppg40jp. Assigning the same value changes nothing.
			If _filePath <> value Then
				_filePath = value
				_text = Path.GetFileName(_filePath)
			End If
		End Set
	End Property

	''' <summary>
	''' ドキュメント名を取得およびセット。ファイル名のことでもある
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Text() As String
		Get
			Return _text
		End Get
		Set(ByVal value As String)
			' Renaming detaches the document from its file. _filePath becomes empty, so the next
			' Save asks for a location through SaveAs.
			If _text <> value Then
				_text = value
				_filePath = ""
			End If
		End Set
	End Property

	''' <summary>
	''' ファイルが読み取り専用かどうかを取得
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property FileReadOnly As Boolean
		Get
			Return _fileReadOnly
		End Get
	End Property

	''' <summary>
	''' 上書き保存の要否を取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shadows ReadOnly Property Saved() As Boolean
		Get
			' Always False, so Close with saveChanges True always calls Save before closing.
			Return False
		End Get
	End Property

#End Region

#Region " ファイルのオープン "

	''' <summary>
	''' Returns True only when every stage succeeds: the file exists, a temporary copy is made, and
	''' the copy reads as zip or XML. The root attributes must also pass GetFileDataInfo, the
	''' DataSet must equal the run arguments' DataSet, CanLoad must accept the ID, and the loader
	''' must not throw. Reading always works on the copy, not the original. On success FilePath is
	''' set, which also sets Text, and the path goes into the access history.
	''' </summary>
	Friend Function Open(ByVal filePath As String) As Boolean
		BeginWaitCursor()

		Dim err As OpenErrorType = OpenErrorType.Success
		Dim copyFile As TemporaryFile = Nothing
		Dim typeInfo As New FileTypeInfo
		Dim bZip As Boolean = False
		' Cleared first, so a failed open never keeps the flag from an earlier file.
		_isVersion1File = False

		If File.Exists(filePath) Then
			'zipファイル(v22以降)かを確認
			bZip = IsZipFile(filePath)

			' 一時ファイルにコピーする
			_fileReadOnly = XmlTools.IsFileReadOnly(filePath)
			' The read-only state is read from the original before copying, because
			' CopyTemporaryFile sets the copy's attributes to Normal. Only the original carries
			' the state that Save checks later.
			copyFile = CopyTemporaryFile(filePath)


			If Not copyFile Is Nothing Then

				If bZip Then
					'zipファイルをオープンする
					Dim tmpFile As TempFile = Nothing

					' Extracts the copied archive into a new registered temporary folder. Nothing
					' means the archive could not be opened, has no top-level Data.xml, or failed
					' to extract.
					tmpFile = OpenZipFile(copyFile.FullPath)

					If tmpFile IsNot Nothing Then
						'全データを読み込む
						Dim xmlDoc As XmlDocument = XmlTools.LoadXml(tmpFile.FullPath & "\" & FileConstants.XmlDataFileName, _root.ApplicationMode)
						If Not xmlDoc Is Nothing Then
							'データの整合性・妥当性を検査する
							If GetFileDataInfo(xmlDoc, typeInfo) Then
								' Both the zip path and the plain path reject a file whose DataSet
								' attribute differs from the one the application was started with.
								' A file with no DataSet attribute reads as unknown here.
								If typeInfo.DataSet = _root.RootRunArgs.DataSet Then
									' The zip path passes False and the plain path passes True;
									' CanLoad applies the same root-name and ID test for either
									' value.
									If CanLoad(typeInfo, False) Then
										' V3.0ファイル判定

										If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
											Try
												' Only the original path's extension counts,
												' compared lower-cased, so a zipped file named with
												' OldFileExtension is flagged too. Any exception
												' leaves the flag False.
												If filePath.Length > 0 AndAlso LCase(System.IO.Path.GetExtension(filePath)) = LCase(OldFileExtension) Then
													_isVersion1File = True
												End If
											Catch ex As Exception
											End Try
										End If

										' Carries the extracted folder's path in a shared XmlTools
										' property. It must be set before LoadDocument runs,
										' because the folder is deleted as soon as loading ends.
										XmlTools.SdoReadXmlIOArgs = New SdoReadXmlIOArgs(tmpFile.FullPath)
										Try
											LoadDocument(typeInfo.DataVersion, xmlDoc)
										Catch ex As Exception
											' Objects loaded before the exception stay in their
											' collections; Open only records LoadError.
											MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
											err = OpenErrorType.LoadError
										End Try

									Else
										' ファイル種類（拡張子）が違う場合
										err = OpenErrorType.FileTypeError
									End If
								Else
									' データセットのアンマッチ
									err = OpenErrorType.DataSetUnmutchError
								End If
							Else
								' データを読み込めるファイル種類でない場合
								err = OpenErrorType.FileTypeError
							End If
						Else
							' ファイルが壊れているため失敗の扱い
							err = OpenErrorType.LoadError
						End If

						' テンポラリフォルダを削除
						Try
							' The extracted folder is removed whatever the load outcome. A failed
							' delete only shows a message and does not change err.
							Directory.Delete(tmpFile.FullPath, True)
						Catch ex As Exception
							MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						End Try
					Else
						' Zipファイルオープン失敗
						err = OpenErrorType.ZipOpenError
					End If
				Else
					' 全データを読み込む
					Dim xmlDoc As XmlDocument = XmlTools.LoadXml(copyFile.FullPath, _root.ApplicationMode)
					' A non-zip file is loaded straight from the temporary copy as one XML
					' document. It goes through LoadDocument_OldVersion, which handles fewer node
					' types.
					If Not xmlDoc Is Nothing Then
						' データの整合性・妥当性を検査する
						If GetFileDataInfo(xmlDoc, typeInfo) Then
							If typeInfo.DataSet = _root.RootRunArgs.DataSet Then
								If CanLoad(typeInfo, True) Then
									' V3.0ファイル判定
									If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
										Try
											If filePath.Length > 0 AndAlso LCase(System.IO.Path.GetExtension(filePath)) = LCase(OldFileExtension) Then
												_isVersion1File = True
											End If
										Catch ex As Exception
										End Try
									End If

									Try
										LoadDocument_OldVersion(typeInfo.DataVersion, xmlDoc)  ' 旧形式のDocumentを開く
									Catch ex As Exception
										MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
										err = OpenErrorType.LoadError
									End Try

								Else
									' ファイル種類（拡張子）が違う場合
									err = OpenErrorType.FileTypeError
								End If
							Else
								' データセットのアンマッチ
								err = OpenErrorType.DataSetUnmutchError
							End If

						Else
							' データを読み込めるファイル種類でない場合
							err = OpenErrorType.FileTypeError
						End If

					Else
						' ファイルが壊れているため失敗の扱い
						err = OpenErrorType.LoadError
					End If
				End If
			Else
				' CopyTemporaryFile returns Nothing whenever the copy throws.
				err = OpenErrorType.TemporaryCopyError
			End If

		Else
			' Existence is checked before IsZipFile, which opens the file and would otherwise
			' throw.
			err = OpenErrorType.NonFileError
		End If

		' The cursor is restored before any message box, so the dialog does not show the wait
		' cursor.
		EndWaitCursor()

		' 通常
		If err = OpenErrorType.Success Then
			Me.FilePath = filePath   ' 通常時
			' Only successful opens are recorded in the access history.
			Me.OwnerCollection.AddFileAccessHistry(filePath)
		Else
			' オープン失敗
			Dim errX2001 As String = ""
			Dim errTitle As String = ""
			' Texts come from the TextManager by id, and errDetail1 embeds the path that failed.
			Dim errText As String = _root.TextManager.GetText(4021)
			Dim errDetail1 As String = _root.TextManager.GetFormattedText(4022, filePath)
			' LoadError has no case here: its message was shown where the load failed (by
			' XmlTools.LoadXml or by the Catch above). The caller sees only False.
			Select Case err
				' ファイルがみつからないエラー
				Case OpenErrorType.NonFileError
					errTitle = _root.TextManager.GetText(4020)
					' Most messages are the title, a blank line, the general failure text and the
					' path detail. ZipOpenError leaves out the general text.
					errX2001 = errTitle + Environment.NewLine + Environment.NewLine + errText + errDetail1

				Case OpenErrorType.TemporaryCopyError
					errTitle = _root.TextManager.GetText(4023)
					If copyFile IsNot Nothing Then
						errDetail1 = _root.TextManager.GetFormattedText(4022, copyFile.FullPath)
					End If
					errX2001 = errTitle + Environment.NewLine + errText + errDetail1

				' ファイルの種類が正しくないエラー
				Case OpenErrorType.FileTypeError
					errTitle = _root.TextManager.GetFormattedText(4024, Application.ProductName)
					errX2001 = errTitle + Environment.NewLine + Environment.NewLine + errText + errDetail1

				' データセットが異なるエラー
				Case OpenErrorType.DataSetUnmutchError
					' The mismatching DataSet value read from the file fills the same formatted
					' text that a wrong file type uses.
					errTitle = _root.TextManager.GetFormattedText(4024, typeInfo.DataSet)
					errX2001 = errTitle + Environment.NewLine + Environment.NewLine + errText + errDetail1

				' Zipファイルの展開エラー
				Case OpenErrorType.ZipOpenError
					If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
						errTitle = "ファイルの展開に失敗しました。"
					Else
						errTitle = "Failed to extract the file."
					End If
					errX2001 = errTitle + Environment.NewLine + Environment.NewLine + errDetail1
			End Select

			If errX2001.Length > 0 Then
				MessageBox.Show(Me.Root.MainWindow, errX2001, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
		End If

		' 一時コピーファイルは不要のため削除
		If Not copyFile Is Nothing Then
			' The temporary copy is released through its owning collection whether or not the open
			' succeeded.
			copyFile.OwnerCollection.Remove(copyFile)
			copyFile = Nothing
		End If

		Return (err = OpenErrorType.Success)
	End Function
	' zipファイルオープン
	Private Function OpenZipFile(ByVal zipFilePath As String) As TempFile
		' Returns the extracted temporary folder, or Nothing. The archive is first opened
		' read-only to confirm a top-level Data.xml entry, then closed again before extraction. If
		' OpenRead throws, the entry check is skipped and ExtractToDirectory alone decides
		' success. Any failure after the folder exists unregisters and disposes that folder.
		Dim tmpFile As TempFile = Nothing
		Dim za As ZipArchive = Nothing
		Dim success As Boolean = True

		Try
			za = ZipFile.OpenRead(zipFilePath)
		Catch ex As Exception
		End Try

		If Not za Is Nothing Then
			If za.GetEntry(FileConstants.XmlDataFileName) Is Nothing Then
				success = False
			End If
			za.Dispose()
			za = Nothing
		End If

		If success Then
			tmpFile = CreateTemporaryFolder()
			If tmpFile Is Nothing Then
				success = False
			End If
		End If

		If success Then
			Try
				ZipFile.ExtractToDirectory(zipFilePath, tmpFile.FullPath)
			Catch
				success = False
			End Try
		End If

		If success = False Then
			If Not tmpFile Is Nothing Then
				Me.RemoveTemporaryFileOrFolder(tmpFile)
				tmpFile = Nothing
			End If
		End If

		Return tmpFile
	End Function

	''' <summary>
	''' zipファイルでの保存
	''' </summary>
	''' <param name="sourceFolderPath">保存対象のフォルダパス</param>
	''' <param name="destFilePath">保存先のファイル</param>
	Private Sub SaveDocumentZip(ByVal sourceFolderPath As String, ByVal destFilePath As String)

		' Builds the archive in a registered temporary file and copies it over destFilePath only
		' after every entry is written, so a failure while zipping leaves an existing destination
		' untouched. The first exception from any stage is kept and rethrown at the end, after the
		' temporary zip is removed; SaveDocument turns it into a message.
		Dim exError As Exception = Nothing
		Dim zipTempFile As TempFile = CreateTemporaryFile() 'zip作成用一時ファイル作成
		If Not zipTempFile Is Nothing Then 'zip作成用の一時ファイルが作成できた場合
			Dim archive As ZipArchive = Nothing
			Try
				' Opens the new temporary file in Update mode. Added entries are written out when
				' the archive is disposed.
				archive = ZipFile.Open(zipTempFile.FullPath, ZipArchiveMode.Update) 'zipファイルに書き足し

				' Top-level files are stored under their name alone, and only *.xml files are
				' taken at that level.
				Dim pathList As String() = Me.GetSaveFilePaths(sourceFolderPath)
				For Each sourcePath As String In pathList
					Dim targetName As String = System.IO.Path.GetFileName(sourcePath)
					archive.CreateEntryFromFile(sourcePath, targetName)
				Next

				'すべてのフォルダの列挙
				Dim folderPathList As String() = Me.GetSaveFolderPaths(sourceFolderPath) 'フォルダのリストを作成
				' Each subfolder is walked recursively, and its files keep their path relative to
				' sourceFolderPath.
				For Each superFolderPath As String In folderPathList '最上位フォルダ

					'すべてのファイルの列挙
					For Each entryPath As String In System.IO.Directory.EnumerateFiles(superFolderPath, "*", System.IO.SearchOption.AllDirectories)
						Dim zipTarget As String = entryPath '保存対象フォルダからの相対パス
						' Relative name example: sourceFolderPath C:\tmp\work is 11 characters and
						' entry C:\tmp\work\Image.Files\a.png is 29. newLength is 29 - 11 - 1 =
						' 17, and the substring from index 12 is Image.Files\a.png; the extra 1
						' drops the separator.
						Dim newLength As Integer = entryPath.Length - sourceFolderPath.Length - 1
						zipTarget = entryPath.Substring(entryPath.Length - newLength, newLength)

						archive.CreateEntryFromFile(entryPath, zipTarget)
					Next

				Next

			Catch ex As Exception
				exError = ex
			End Try

			If Not archive Is Nothing Then
				Try
					' Disposing writes out the archive and releases the temporary zip, which must
					' happen before that file is copied.
					archive.Dispose() 'unlock zip file
					archive = Nothing
				Catch ex As Exception
				End Try
			End If


			Dim copyAttribute As System.IO.FileAttributes = FileAttributes.Normal

			' 既存のファイルがある場合は読み取り専用を解除
			If exError Is Nothing Then
				Try
					If System.IO.File.Exists(destFilePath) = True Then
						' 対象ファイルの使用可能チェック
						Try
							' Opening for read and write throws when the destination is locked or
							' cannot be opened for writing. The exception is kept and no copy is
							' made.
							Dim fs As New System.IO.FileStream(destFilePath, IO.FileMode.Open, IO.FileAccess.ReadWrite)
							fs.Close()
						Catch ex As Exception
							exError = ex
						End Try

						If exError Is Nothing Then
							' The destination's existing attributes are remembered and restored
							' after the copy. A destination that did not exist ends up Normal.
							copyAttribute = System.IO.File.GetAttributes(destFilePath)
							System.IO.File.SetAttributes(destFilePath, IO.FileAttributes.Normal)
						End If
					End If
				Catch ex As Exception
				End Try
			End If

			' 最後にコピー
			If exError Is Nothing Then
				Try
					' Overwrite is allowed; this is the only step that changes the destination
					' file's content.
					System.IO.File.Copy(zipTempFile.FullPath, destFilePath, True)
				Catch ex As Exception
					exError = ex
				End Try
			End If
			If exError Is Nothing Then
				Try
					System.IO.File.SetAttributes(destFilePath, copyAttribute)
				Catch ex As Exception
				End Try
			End If
			Try
				' The temporary zip is unregistered and disposed on success and failure alike.
				Me.RemoveTemporaryFileOrFolder(zipTempFile)
			Catch ex As Exception
			End Try
		End If
		If Not exError Is Nothing Then
			' Rethrows the kept exception object, so its stack trace restarts at this line.
			Throw exError
		End If
	End Sub
	''' <summary>
	''' フォルダ内のxmlファイルパスを取得する
	''' </summary>
	''' <param name="folderPath"></param>
	''' <returns></returns>
	Private Function GetSaveFilePaths(ByVal folderPath As String) As String()
		' Lists the *.xml files directly in folderPath, not in its subfolders. An enumeration
		' error returns whatever was collected so far, possibly an empty array.
		Dim fileNames As New List(Of String)

		Try

			For Each fileName As String In System.IO.Directory.EnumerateFiles(folderPath, "*.xml")
				fileNames.Add(fileName)
			Next

		Catch ex As Exception
		End Try
		Return fileNames.ToArray
	End Function
	''' <summary>
	''' フォルダ内のフォルダパスを取得する
	''' </summary>
	''' <param name="folderPath"></param>
	''' <returns></returns>
	Private Function GetSaveFolderPaths(ByVal folderPath As String) As String()
		' Returns the immediate subfolders only; SaveDocumentZip recurses into each one. Unlike
		' GetSaveFilePaths, an error here reaches the caller.
		Dim folderNames As New List(Of String)

		Dim names As String() = System.IO.Directory.GetDirectories(folderPath)
		For Each folderName As String In names
			folderNames.Add(folderName)
		Next
		Return folderNames.ToArray
	End Function
	''' <summary>
	''' Copies the source over a newly registered temporary file and sets its attributes to Normal,
	''' so a read-only source still gives a writable copy. On any failure the registration is undone
	''' and Nothing is returned.
	''' </summary>
	Protected Function CopyTemporaryFile(ByVal sourceFilePath As String) As TemporaryFile
		Dim copyFile As TemporaryFile = Nothing

		Try
			copyFile = _root.TemporaryFiles.AddFile()

			File.Copy(sourceFilePath, copyFile.FullPath, True)
			File.SetAttributes(copyFile.FullPath, FileAttributes.Normal)
		Catch
			If Not copyFile Is Nothing Then
				copyFile.OwnerCollection.Remove(copyFile)
				copyFile = Nothing
			End If
		End Try

		Return copyFile
	End Function

	''' <summary>
	''' Detects a zip by its first two bytes, the letters P and K that begin a zip local file
	''' header. Five bytes are requested but only two are compared. A file shorter than two bytes
	''' leaves zeros there and tests False, and an error opening the file reaches Open.
	''' </summary>
	Private Function IsZipFile(ByVal filePath As String) As Boolean
		Dim retBool As Boolean = False

		Dim zipHeder(4) As Byte

		'zipファイルの先頭バイト (local file header signature)
		Dim headerStream As New FileStream(filePath, FileMode.Open, FileAccess.Read)

		zipHeder = New Byte(4) {}
		headerStream.Read(zipHeder, 0, 5)
		headerStream.Close()
		' Chr of the byte's decimal text turns the byte value back into its character before
		' comparing.
		If (Chr(zipHeder(0).ToString) = "P") And (Chr(zipHeder(1).ToString) = "K") Then
			retBool = True
		End If
		Return retBool
	End Function

	''' <summary>
	''' Reads the root element's name and its DataID and DataVersion attributes. A missing attribute
	''' makes Attributes return Nothing, so .Value throws; the whole info is then reset and False is
	''' returned. DataSet alone is optional and defaults to unknown.
	''' </summary>
	Protected Function GetFileDataInfo(ByVal xmlDocument As XmlDocument, ByRef fileDataInfo As FileTypeInfo) As Boolean
		Dim result As Boolean = True
		Try
			fileDataInfo.RootName = xmlDocument.DocumentElement.Name
			fileDataInfo.DataID = xmlDocument.DocumentElement.Attributes(FileTypes.IDName).Value
			fileDataInfo.DataVersion = xmlDocument.DocumentElement.Attributes(FileTypes.VersionName).Value
			Try
				fileDataInfo.DataSet = xmlDocument.DocumentElement.Attributes(FileTypes.DataSetName).Value
			Catch
				fileDataInfo.DataSet = "unknown"     ' タグが存在しない場合
			End Try
		Catch
			fileDataInfo = New FileTypeInfo
			result = False
		End Try

		Return result
	End Function

	''' <summary>
	''' Accepts a file only when the root element is named Document and its DataID equals ID30. The
	''' before30 argument picks between two branches that run this same test.
	''' </summary>
	Protected Function CanLoad(ByVal fileDataInfo As FileTypeInfo, Optional ByVal before30 As Boolean = True) As Boolean
		Dim result As Boolean = False
		If before30 Then
			If fileDataInfo.RootName = FileTypes.RootName AndAlso fileDataInfo.DataID = FileTypes.ID30 Then
				result = True
			End If
		Else
			If fileDataInfo.RootName = FileTypes.RootName AndAlso fileDataInfo.DataID = FileTypes.ID30 Then
				result = True
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' マウスカーソルの状態を待機中に変更します。
	''' </summary>
	Protected Sub BeginWaitCursor()
		' Must be paired with EndWaitCursor; Open, Save and SaveAs call both around their long
		' work.
		_root.MainWindow.Cursor = Cursors.WaitCursor
	End Sub

	''' <summary>
	''' マウスカーソルの状態を通常に戻します。
	''' </summary>
	Protected Sub EndWaitCursor()

		_root.MainWindow.Cursor = Cursors.Default
	End Sub

#End Region

#Region " ファイルの保存 "

	''' <summary>
	''' 現在のファイル名とフォルダに上書き保存します。必要ならば、ファイル名とフォルダの入力を求められます。
	''' </summary>
	Public Function Save() As Boolean
		' Chooses between overwriting and SaveAs. No stored path, or a path ending in the mode's
		' old extension, goes to SaveAs, and a read-only file shows a message and returns False.
		' Otherwise SaveDocument writes to the same path. An application mode other than domestic
		' or overseas falls through and returns False.
		Dim result As Boolean = False

		If _filePath.Length = 0 Then
			result = SaveAs()
		Else
			If Not _fileReadOnly Then
				Select Case _root.ApplicationMode

					Case Root.ApplicationModeKeys.国内
						' Old-format files are never overwritten in place; SaveAs proposes the
						' name with the new extension.
						If _filePath.EndsWith(OldFileExtension_JP) Then
							Return SaveAs()
						Else
							BeginWaitCursor()
							result = SaveDocument(_filePath)
							EndWaitCursor()
						End If
					Case Root.ApplicationModeKeys.海外版
						If _filePath.EndsWith(OldFileExtension_OS) Then
							Return SaveAs()
						Else
							BeginWaitCursor()
							result = SaveDocument(_filePath)
							EndWaitCursor()
						End If
				End Select

			Else
				' Blocked because Open found the original read-only. SaveAs is not offered
				' automatically.
				Dim errX2001 As String = _root.TextManager.GetFormattedText(4026, _filePath)
				Dim errDetail1 As String = _root.TextManager.GetText(4027)
				MessageBox.Show(errX2001 + Environment.NewLine + errDetail1, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' ファイルダイアログを使用し名前を付けて保存します。
	''' </summary>
	Public Function SaveAs() As Boolean
		' Offers GetSaveAsDefaultFilePath in a save dialog whose FileOk handler rejects read-only
		' targets, then writes with SaveDocument. Cancelling leaves newFilePath empty and returns
		' False without writing anything.
		Dim result As Boolean = False

		Dim newFilePath As String = GetSaveAsDefaultFilePath()

		Dim dlg As New SaveFileDialog
		AddHandler dlg.FileOk, AddressOf SaveFileDialog_FileOk
		dlg.InitialDirectory = System.IO.Path.GetDirectoryName(newFilePath)
		dlg.FileName = System.IO.Path.GetFileName(newFilePath)

		Select Case _root.ApplicationMode
			Case Root.ApplicationModeKeys.国内
				If dlg.FileName.EndsWith(OldFileExtension_JP) Then
					' Replace swaps every occurrence of the old extension in the name, so
					' plan.ppg30jp becomes plan followed by the default extension.
					dlg.FileName = dlg.FileName.Replace(OldFileExtension_JP, _root.RootRunArgs.DefaultFileExtension)
				End If
			Case Root.ApplicationModeKeys.海外版
				If dlg.FileName.EndsWith(OldFileExtension_OS) Then
					dlg.FileName = dlg.FileName.Replace(OldFileExtension_OS, _root.RootRunArgs.DefaultFileExtension)

				End If
		End Select

		dlg.DefaultExt = _root.RootRunArgs.DefaultFileExtension
		' The filter shows only the default extension. With product name App and extension .ext it
		' reads AppFile (*.ext)|*.ext.
		dlg.Filter = Application.ProductName + "File (*" + _root.RootRunArgs.DefaultFileExtension + ")|*" + _root.RootRunArgs.DefaultFileExtension

		If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			newFilePath = dlg.FileName
		Else
			newFilePath = ""
		End If

		dlg.Dispose()
		dlg = Nothing

		If newFilePath.Length <> 0 Then
			BeginWaitCursor()
			result = SaveDocument(newFilePath)
			EndWaitCursor()
		End If


		Return result
	End Function

	''' <summary>
	''' Creates a temporary file that sits in no folder. Every create method here registers its item
	''' with AppConfig, so RemoveTemporaryFileOrFolder can unregister it.
	''' </summary>
	Public Function CreateTemporaryFile() As TempFile
		Return CreateTemporaryFile(Nothing)
	End Function

	Public Function CreateTemporaryFile(ByVal folder As TempFile) As TempFile
		Dim item As New TempFile(TempFile.TempTypes.File, folder, Nothing, Nothing)
		OwnerCollection.Root.AppConfig.AddTemporaryFileInfo(item)

		Return item
	End Function

	''' <summary>
	''' Creates and registers a temporary folder named with TemporaryNamePrefix. OpenZipFile
	''' extracts into it, and SaveDocument builds Data.xml in it.
	''' </summary>
	Public Function CreateTemporaryFolder() As TempFile
		Dim item As New TempFile(TempFile.TempTypes.Folder, CType(Nothing, TempFile), FileConstants.TemporaryNamePrefix, Nothing)
		OwnerCollection.Root.AppConfig.AddTemporaryFileInfo(item)

		Return item
	End Function

	''' <summary>
	''' Counterpart of the create methods: unregisters the item from AppConfig, then disposes it.
	''' Nothing is ignored.
	''' </summary>
	Public Sub RemoveTemporaryFileOrFolder(ByVal item As TempFile)
		If Not item Is Nothing Then
			OwnerCollection.Root.AppConfig.RemoveTemporaryFileInfo(item)
			item.Dispose()
		End If
	End Sub

	''' <summary>
	''' With no stored path, the name is the properties' subject name, trimmed and passed through
	''' TextTools.GetValidateFileName, or Text when that gives an empty string. It is placed in
	''' AppConfig's current folder with the default extension, so subject ' Tower ' gives the
	''' current folder plus Tower and the extension. With a stored path, that path is returned
	''' unchanged.
	''' </summary>
	Public Function GetSaveAsDefaultFilePath() As String
		Dim newFilePath As String = ""

		If _filePath.Length = 0 Then
			Dim fileName As String = TextTools.GetValidateFileName(_properties.SubjectName.Trim(), _root.ApplicationMode)
			If fileName.Length = 0 Then
				fileName = _text
			End If
			newFilePath = IO.Path.Combine(_root.AppConfig.CurrentFolderPath, (fileName) + (_root.RootRunArgs.DefaultFileExtension))
		Else
			newFilePath = _filePath
		End If

		Return newFilePath
	End Function

	''' <summary>
	''' Cancelling FileOk keeps the dialog open, so the user can pick another file instead of a
	''' read-only one.
	''' </summary>
	Private Sub SaveFileDialog_FileOk(ByVal sender As Object, ByVal e As CancelEventArgs)
		Dim selectedPath As String = CType(sender, SaveFileDialog).FileName
		If XmlTools.IsFileReadOnly(selectedPath) = True Then
			e.Cancel = True

			MessageBox.Show(_root.TextManager.GetFormattedText(4026, selectedPath), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If
	End Sub

	''' <summary>
	''' Loads the zip format. Only children of Datas are read, each sent by element name to its
	''' collection; ControlConfigs and unknown names are skipped. Links between objects are bound as
	''' the System and print-item nodes are read, so their targets must already be loaded, and
	''' SaveDocument writes System before the print items. After the nodes, DXF floors are grouped,
	''' tubes are checked, link numbers are rebuilt, controller shapes are recreated and the
	''' centralized-control error list is refreshed.
	''' </summary>
	Protected Function LoadDocument(ByVal version As String, ByVal xmlDocument As XmlDocument) As Boolean

		Dim errorMessages As New List(Of String)

		For Each node As XmlElement In xmlDocument.DocumentElement.ChildNodes
			If node.Name = XmlNodeName.Datas Then
				For Each childNode As XmlElement In node.ChildNodes
					Dim nodeName As String = childNode.Name
					If nodeName = XmlNodeName.プロパティ Then
						_properties.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.系統 Then
						_tubingSystems.LoadXml(childNode)
						' A file with no systems still gets one, named uniquely from the run
						' arguments' base name and given StartingDrawingMode, so ItemAt(0) below
						' always exists.
						If _tubingSystems.Count = 0 Then
							_tubingSystems.Add(_tubingSystems.GetUniqueText(_root.RootRunArgs.NewSystemBaseName)).DrawingMode = Me.StartingDrawingMode
						End If

						' 初期表示系統からSdoWrapperを特定する
						Me._root.MainWindow.SelectSdoWrapper(_tubingSystems.ItemAt(0).DrawingMode, False)

						'系統リンク設定
						For Each ts As TubingSystem In _tubingSystems
							' The file holds only a key for each link, and here it is bound to the
							' live system. Decorations are refreshed only for systems with at
							' least one bound link, and keys with no matching system stay unbound.
							Dim changed As Boolean = False
							For Each lks As LinkSystem In ts.LinkSystems
								If _tubingSystems.Contains(lks.TubingSystemKey) Then
									' 存在する場合リンク設定
									lks.TubingSystem = (_tubingSystems.Item(lks.TubingSystemKey))
									changed = True
								End If
							Next
							If changed Then
								' コントロールリンクデコレーション更新
								ts.Drawing.RefreshControlWiringDecoration()
							End If
						Next

						' 室外機番号の設定を行う
						If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
							For Each ts As TubingSystem In _tubingSystems
								' In overseas mode, units left at 0 are numbered per system from
								' 1, skipping units that already have a number. Stored numbers 0,
								' 3, 0 become 1, 3, 2.
								Dim index As Integer = 1
								For Each unit As OutdoorUnit In ts.OutdoorUnits
									If unit.UnitNumber = 0 Then
										unit.UnitNumber = index
										index = index + 1
									End If
								Next
							Next
						End If


						'全ての系統を配置
						For Each ts As TubingSystem In _tubingSystems
							' For plan-drawing systems, each floor page's shapes are passed to
							' CollectShapeOrder on the main window's SdoWrapper, the one selected
							' above.
							If ts.DrawingMode = DrawingModeKeys.平面図 Then
								For Each flr In ts.FloorList.Values
									_root.MainWindow.SdoWrapper.CollectShapeOrder(flr.Page.Shapes)
								Next
							End If
						Next
					ElseIf nodeName = XmlNodeName.フロア Then
						_floors.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.室 Then
						_rooms.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.インテリジェントコントローラ Then
						_intelligentControllers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.システムコントローラ Then
						_systemControllers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.マルチコントローラ Then
						_multiControllers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.スケジュールタイマ Then
						_scheduleTimers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.ゲートウェイ Then
						_gateWays.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.通信アダプタ Then
						_comAdapters.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.集中制御機器 Then
						_controllers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.系統図印刷項目 Then
						_printItems.LoadXml(childNode)
						' リンクを設定する
						For Each printItem As SystemDiaglamPrintItem In _printItems
							For Each detail As PrintItemDetail In printItem.Details
								If _tubingSystems.Contains(detail.TubingSystemKey) Then
									detail.TubingSystem = _tubingSystems(detail.TubingSystemKey)
								End If
							Next
						Next
					ElseIf nodeName = XmlNodeName.印刷 Then
						_printSetting.LoadXml(childNode)
					End If

				Next
				' リージョン区分未設定で「室外機」が存在する場合
				If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
					' The region is derived only while it is still None. The first outdoor unit
					' whose master division folder name matches a region sets it, and the outer
					' loop stops once it is set. The general-area folder names use spaces, so
					' General_area_50Hz is matched as General area 50Hz.
					For Each ts As TubingSystem In _tubingSystems
						If Not _properties.RegionKey = RegionKeys.None Then Exit For
						If ts.OutdoorUnits IsNot Nothing Then
							For Each ou As OutdoorUnit In ts.OutdoorUnits
								' リージョン区分の設定
								Dim regionKey As String = ou.MasterDivision.FolderName
								Select Case regionKey
									Case RegionKeys.Europe.ToString
										_properties.RegionKey = RegionKeys.Europe
									Case RegionKeys.Oceania.ToString
										_properties.RegionKey = RegionKeys.Oceania
									Case RegionKeys.General_area_50Hz.ToString.Replace("_", " ")
										_properties.RegionKey = RegionKeys.General_area_50Hz
									Case RegionKeys.General_area_60Hz.ToString.Replace("_", " ")
										_properties.RegionKey = RegionKeys.General_area_60Hz
									Case Else
										' Continue For moves on to the next outdoor unit; the Exit
										' For after the Select is reached only after a match.
										Continue For
								End Select
								Exit For
							Next
						End If
					Next
				End If
			ElseIf node.Name = XmlNodeName.ControlConfigs Then
				' ControlConfigsタグを読み飛ばす
			End If
		Next
		'フロアごとのDXF系統候補をグループ化
		For Each f As Floor In Me.Floors
			' Runs after all nodes are read, so floors are complete wherever the Floor element
			' sits in the file.
			If f.IsDXF Then
				f.GroupingDXFShapes()
			End If
		Next
		' データ検査（管点に重複した座標がある問題対応）
		For Each ts In Me._tubingSystems
			' DataCheck runs before link numbering and controller creation, so removed tubes are
			' already gone when those steps run.
			DataCheck(ts)
		Next
		' 系統番号の更新
		RefreshLinkSystemNumbers()

		CreateOldControllers()
		' Only this loader refreshes the centralized-control error list, and it does so after the
		' controller shapes exist.
		Controllers.RefreshCentralizedControlErrorList()

		If errorMessages.Count <> 0 Then
			Dim errorMessage As String = _root.TextManager.GetText(4028) + Environment.NewLine + Environment.NewLine
			For Each message As String In errorMessages
				errorMessage = errorMessage + "'" + message + "'" + Environment.NewLine
			Next
			MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If

		Return errorMessages.Count = 0
	End Function

	''' <summary>
	''' Loads a plain XML file with the same routing as LoadDocument, but Room and
	''' CentralizedController nodes are not handled. While links are bound, each system also
	''' refreshes its connections and model numbers, and the first system is activated at the end.
	''' DXF grouping and the centralized-control error list refresh are not done. Overridable, so a
	''' derived document can replace the old-format reading.
	''' </summary>
	Protected Overridable Function LoadDocument_OldVersion(ByVal version As String, ByVal xmlDocument As XmlDocument) As Boolean

		Dim errorMessages As New List(Of String)

		For Each node As XmlElement In xmlDocument.DocumentElement.ChildNodes
			If node.Name = XmlNodeName.Datas Then
				For Each childNode As XmlElement In node.ChildNodes
					Dim nodeName As String = childNode.Name
					If nodeName = XmlNodeName.プロパティ Then
						_properties.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.系統 Then
						_tubingSystems.LoadXml(childNode)
						If _tubingSystems.Count = 0 Then
							' Unlike LoadDocument, the default system keeps its own drawing mode.
							_tubingSystems.Add(_tubingSystems.GetUniqueText(_root.RootRunArgs.NewSystemBaseName))
						End If

						'系統リンク設定
						For Each ts As TubingSystem In _tubingSystems
							Dim changed As Boolean = False
							For Each lks As LinkSystem In ts.LinkSystems
								If _tubingSystems.Contains(lks.TubingSystemKey) Then
									' 存在する場合リンク設定
									lks.TubingSystem = (_tubingSystems.Item(lks.TubingSystemKey))
									changed = True
								End If
							Next
							If changed Then
								' コントロールリンクデコレーション更新
								ts.Drawing.RefreshControlWiringDecoration()
							End If
							' Runs for every system, whether or not any link was bound.
							ts.Connection.RefreshConnections()
							ts.Drawing.RefreshModelNumbers()
						Next
						' 室外機番号の設定を行う
						If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
							For Each ts As TubingSystem In _tubingSystems
								Dim index As Integer = 1
								For Each unit As OutdoorUnit In ts.OutdoorUnits
									If unit.UnitNumber = 0 Then
										unit.UnitNumber = index
										index = index + 1
									End If
								Next
							Next
						End If
					ElseIf nodeName = XmlNodeName.フロア Then
						_floors.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.インテリジェントコントローラ Then
						_intelligentControllers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.システムコントローラ Then
						_systemControllers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.マルチコントローラ Then
						_multiControllers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.スケジュールタイマ Then
						_scheduleTimers.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.ゲートウェイ Then
						_gateWays.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.通信アダプタ Then
						_comAdapters.LoadXml(childNode)
					ElseIf nodeName = XmlNodeName.系統図印刷項目 Then
						_printItems.LoadXml(childNode)
						' リンクを設定する
						For Each printItem As SystemDiaglamPrintItem In _printItems
							For Each detail As PrintItemDetail In printItem.Details
								If _tubingSystems.Contains(detail.TubingSystemKey) Then
									detail.TubingSystem = _tubingSystems(detail.TubingSystemKey)
								End If
							Next
						Next
					ElseIf nodeName = XmlNodeName.印刷 Then
						_printSetting.LoadXml(childNode)
					End If

				Next
				' リージョン区分未設定で「室外機」が存在する場合
				If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
					For Each ts As TubingSystem In _tubingSystems
						If Not _properties.RegionKey = RegionKeys.None Then Exit For
						If ts.OutdoorUnits IsNot Nothing Then
							For Each ou As OutdoorUnit In ts.OutdoorUnits
								' リージョン区分の設定
								Dim regionKey As String = ou.MasterDivision.FolderName
								Select Case regionKey
									Case RegionKeys.Europe.ToString
										_properties.RegionKey = RegionKeys.Europe
									Case RegionKeys.Oceania.ToString
										_properties.RegionKey = RegionKeys.Oceania
									Case RegionKeys.General_area_50Hz.ToString.Replace("_", " ")
										_properties.RegionKey = RegionKeys.General_area_50Hz
									Case RegionKeys.General_area_60Hz.ToString.Replace("_", " ")
										_properties.RegionKey = RegionKeys.General_area_60Hz
									Case Else
										Continue For
								End Select
								Exit For
							Next
						End If
					Next
				End If
			ElseIf node.Name = XmlNodeName.ControlConfigs Then
				' ControlConfigsタグを読み飛ばす
			End If

		Next
		' The first system becomes active once all nodes are read. The count check covers files
		' whose System node was absent, since no default system is added then.
		If _tubingSystems.Count > 0 Then
			_tubingSystems.ItemAt(0).Activate()
		End If
		' データ検査（管点に重複した座標がある問題対応）
		For Each ts In Me._tubingSystems
			DataCheck(ts)
		Next
		' 系統番号の更新
		RefreshLinkSystemNumbers()

		CreateOldControllers()

		If errorMessages.Count <> 0 Then
			Dim errorMessage As String = _root.TextManager.GetText(4028) + Environment.NewLine + Environment.NewLine
			For Each message As String In errorMessages
				errorMessage = errorMessage + "'" + message + "'" + Environment.NewLine
			Next
			MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If

		Return errorMessages.Count = 0
	End Function

	''' <summary>
	''' Rebuilds on-screen shapes for controllers loaded with a stored ParentShape element, across
	''' six controller kinds. Each gets an image shape at the origin on the page of its tubing
	''' system, found by key. SetOldController applies the stored geometry, and Tag and Shape link
	''' shape and controller both ways. Controllers without ParentShape get no shape here.
	''' </summary>
	Private Sub CreateOldControllers()

		For Each c As IntelligentController In Me.IntelligentControllers
			If c.ParentShape IsNot Nothing Then
				Dim ctNode As XmlElement = c.ParentShape
				Dim ts As TubingSystem = Me._tubingSystems.Item(c.TubingSystem.Key)
				' The shape is added at the origin; SetOldController then moves and sizes it from
				' the stored element.
				Dim shape As SdoImageShape = ts.SdoPage.Shapes.AddImage(New SdoPoint(0, 0), _ownerCollection.Root.ImageManager.GetImage("intelligent_controller"), 12)
				SetOldController(shape, ts, ctNode)

				shape.Tag = c
				c.Shape = shape
			End If
		Next
		For Each c As SystemController In Me.SystemControllers
			If c.ParentShape IsNot Nothing Then
				Dim ctNode As XmlElement = c.ParentShape
				Dim ts As TubingSystem = Me._tubingSystems.Item(c.TubingSystem.Key)
				Dim shape As SdoImageShape = ts.SdoPage.Shapes.AddImage(New SdoPoint(0, 0), _ownerCollection.Root.ImageManager.GetImage("system_controller"), 12)
				SetOldController(shape, ts, ctNode)

				shape.Tag = c
				c.Shape = shape
			End If
		Next
		For Each c As MultiController In Me.MultiControllers
			If c.ParentShape IsNot Nothing Then
				Dim ctNode As XmlElement = c.ParentShape
				Dim ts As TubingSystem = Me._tubingSystems.Item(c.TubingSystem.Key)
				' Multi controllers take their image key from the controller itself; the other
				' kinds use fixed image names.
				Dim shape As SdoImageShape = ts.SdoPage.Shapes.AddImage(New SdoPoint(0, 0), _ownerCollection.Root.ImageManager.GetImage(c.ImageKey), 12)
				SetOldController(shape, ts, ctNode)

				shape.Tag = c
				c.Shape = shape
			End If
		Next
		For Each c As ScheduleTimer In Me.ScheduleTimers
			If c.ParentShape IsNot Nothing Then
				Dim ctNode As XmlElement = c.ParentShape
				Dim ts As TubingSystem = Me._tubingSystems.Item(c.TubingSystem.Key)
				Dim shape As SdoImageShape = ts.SdoPage.Shapes.AddImage(New SdoPoint(0, 0), _ownerCollection.Root.ImageManager.GetImage("schedule_timer"), 12)
				SetOldController(shape, ts, ctNode)

				shape.Tag = c
				c.Shape = shape
			End If
		Next
		For Each c As GateWay In Me.GateWays
			If c.ParentShape IsNot Nothing Then
				Dim ctNode As XmlElement = c.ParentShape
				Dim ts As TubingSystem = Me._tubingSystems.Item(c.TubingSystem.Key)
				Dim shape As SdoImageShape = ts.SdoPage.Shapes.AddImage(New SdoPoint(0, 0), _ownerCollection.Root.ImageManager.GetImage("ammy_adapter"), 12)
				SetOldController(shape, ts, ctNode)

				shape.Tag = c
				c.Shape = shape
			End If
		Next
		For Each c As ComunicationAdapter In Me.ComunicationAdapters
			If c.ParentShape IsNot Nothing Then
				Dim ctNode As XmlElement = c.ParentShape
				Dim ts As TubingSystem = Me._tubingSystems.Item(c.TubingSystem.Key)
				Dim shape As SdoImageShape = ts.SdoPage.Shapes.AddImage(New SdoPoint(0, 0), _ownerCollection.Root.ImageManager.GetImage("communication_adapter"), 12)
				SetOldController(shape, ts, ctNode)

				shape.Tag = c
				c.Shape = shape
			End If
		Next

	End Sub
	''' <summary>
	''' Copies Width, Height, Pin X and Y, Closed and SizeLocked from the stored element onto the
	''' shape, sets the pin type to CenterMiddle and refreshes the shape. Numbers go through
	''' ConvertValue.ToInt. The two flags use CType to Boolean, which throws on text that is not a
	''' valid Boolean.
	''' </summary>
	Private Sub SetOldController(ByVal shape As SdoImageShape, ByVal ts As TubingSystem, ByVal parent As XmlElement)
		' 大きさを設定
		Dim width As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "Width"))
		Dim height As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "Height"))

		' 位置を設定
		Dim pX As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent("Pin"), "X"))
		Dim pY As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent("Pin"), "Y"))
		Dim pin As New SdoPoint(pX, pY)
		Dim pinType As SdoShapePinTypes = SdoShapePinTypes.CenterMiddle
		Dim closed As Boolean = CType(XmlTools.GetValue(parent, "Closed"), Boolean)
		Dim sizeLocked As Boolean = CType(XmlTools.GetValue(parent, "SizeLocked"), Boolean)

		shape.PinType = pinType
		shape.Width = width
		shape.Height = height
		shape.Pin = pin
		shape.Closed = closed
		shape.SizeLocked = sizeLocked
		shape.Refresh()
	End Sub

#Region "旧仕様配管/管点 描画/データチェック"
	''' <summary>
	''' データの整合性チェック
	''' </summary>
	''' <param name="ts">平面図以外の系統を検査対象とする</param>
	''' <remarks>管点に重複した座標がある配管を削除する</remarks>
	Protected Sub DataCheck(ByVal ts As TubingSystem)
		' Plan-drawing systems are skipped. For each tube, consecutive vertex pairs are compared,
		' the last vertex against the first as well. The first tube with a repeated point is
		' removed, and since that changes the collection being enumerated, both loops exit and the
		' Do loop rescans until a pass removes nothing. Vertices (0,0),(10,0),(10,0) match at the
		' second pair, and (0,0),(10,0),(0,0) match at the last-to-first pair.
		If ts.DrawingMode <> DrawingModeKeys.平面図 Then
			Dim del_flg As Boolean = False
			Dim dot(1) As SdoPoint     '管点リスト
			Do
				del_flg = False
				For Each t As Tube In ts.Tubes
					' CType requires each tube's shape to be an SdoRightAnglePolylineShape.
					Dim s As SdoRightAnglePolylineShape = CType(t.Shape, SdoRightAnglePolylineShape)
					For i As Integer = 0 To (s.Vertexes.Count) - 1
						dot(0) = s.Vertexes.Item(i)
						If i = (s.Vertexes.Count) - 1 Then
							dot(1) = s.Vertexes.Item(0)
						Else
							dot(1) = s.Vertexes.Item(i + 1)
						End If
						If dot(0).X = dot(1).X And dot(0).Y = dot(1).Y Then
							' The shape is removed from the page as well as from the tube list, so
							' the drawing and the data stay in step.
							ts.SdoPage.Shapes.Remove(t.Shape, True)
							ts.Tubes.Remove(t)
							del_flg = True
							Exit For
						End If
					Next
					If del_flg Then
						Exit For
					End If
				Next
			Loop While del_flg
		End If
	End Sub

#End Region

	''' <summary>
	''' Writes the whole document as Data.xml into a new temporary folder and zips that folder to
	''' filePath. The root element carries the Document name and the DataID, DataVersion and DataSet
	''' attributes that Open checks. On success FilePath, the read-only flag and the history are
	''' updated unless cancelAddHistry is True. Any error is shown with the target path and False is
	''' returned.
	''' </summary>
	Protected Function SaveDocument(ByVal filePath As String, Optional ByVal cancelAddHistry As Boolean = False) As Boolean
		Dim errorX As Exception = Nothing
		Dim tempFolder As TempFile = Nothing

		tempFolder = CreateTemporaryFolder()
		If tempFolder Is Nothing Then
			'  エラー
			Dim errMsg As String = ""
			If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
				errMsg = "テンポラリフォルダを作成できませんでした。"
			Else
				errMsg = "Could not create temporary folder."
			End If

			errorX = New Exception(errMsg)
		End If

		If errorX Is Nothing Then
			' データを保存するフォルダパス
			XmlTools.SdoWriteXmlIOArgs = New SdoWriteXmlIOArgs(tempFolder.FullPath)
			' データファイル以外を保存するフォルダを削除
			If Directory.Exists(XmlTools.SdoWriteXmlIOArgs.DataSubFolderPath) Then
				' A data subfolder left from before is deleted so stale files are not packed,
				' because SaveDocumentZip takes every subfolder of the temporary folder.
				Directory.Delete(XmlTools.SdoWriteXmlIOArgs.DataSubFolderPath, True)
			End If

			Dim outputDocument As XmlDocument = XmlTools.CreateXmlDocument
			Dim documentElement As XmlElement = outputDocument.CreateElement(FileTypes.RootName)
			outputDocument.AppendChild(documentElement)
			Dim idAttribute As XmlAttribute = outputDocument.CreateAttribute(FileTypes.IDName)
			' Always written as ID30, the value CanLoad accepts.
			idAttribute.Value = FileTypes.ID30
			documentElement.Attributes.Append(idAttribute)
			Dim versionAttribute As XmlAttribute = outputDocument.CreateAttribute(FileTypes.VersionName)
			versionAttribute.Value = FileTypes.Version
			documentElement.Attributes.Append(versionAttribute)

			Dim dataSetAttribute As XmlAttribute = outputDocument.CreateAttribute(FileTypes.DataSetName)
			' Stores the application's run DataSet, so Open can refuse files made under a
			' different one.
			dataSetAttribute.Value = _root.RootRunArgs.DataSet
			documentElement.Attributes.Append(dataSetAttribute)

			Dim dataTempFile As TempFile
			Dim allDatasElement As XmlElement = outputDocument.CreateElement(XmlNodeName.Datas)
			Dim propertyElement As XmlElement = outputDocument.CreateElement(XmlNodeName.プロパティ)
			_properties.AppendXml(propertyElement)
			XmlTools.AppendElementIsChild(allDatasElement, propertyElement)

			' Child order is Property, Floor, Room, System, the six controller groups, centralized
			' controllers, print items, then print settings. System comes before the print items,
			' which LoadDocument needs to bind print details by key.
			Dim floorElement As XmlElement = outputDocument.CreateElement(XmlNodeName.フロア)
			_floors.AppendXml(floorElement)
			XmlTools.AppendElementIsChild(allDatasElement, floorElement)

			Dim roomElement As XmlElement = outputDocument.CreateElement(XmlNodeName.室)
			_rooms.AppendXml(roomElement)
			XmlTools.AppendElementIsChild(allDatasElement, roomElement)

			Dim systemElement As XmlElement = outputDocument.CreateElement(XmlNodeName.系統)
			_tubingSystems.AppendXml(systemElement)
			XmlTools.AppendElementIsChild(allDatasElement, systemElement)

			Dim controllerElement As XmlElement = outputDocument.CreateElement(XmlNodeName.インテリジェントコントローラ)
			_intelligentControllers.AppendXml(controllerElement)
			XmlTools.AppendElementIsChild(allDatasElement, controllerElement)

			Dim systemControllerElement As XmlElement = outputDocument.CreateElement(XmlNodeName.システムコントローラ)
			_systemControllers.AppendXml(systemControllerElement)
			XmlTools.AppendElementIsChild(allDatasElement, systemControllerElement)

			Dim multiControllerElement As XmlElement = outputDocument.CreateElement(XmlNodeName.マルチコントローラ)
			_multiControllers.AppendXml(multiControllerElement)
			XmlTools.AppendElementIsChild(allDatasElement, multiControllerElement)

			Dim scheduleTimerElement As XmlElement = outputDocument.CreateElement(XmlNodeName.スケジュールタイマ)
			_scheduleTimers.AppendXml(scheduleTimerElement)
			XmlTools.AppendElementIsChild(allDatasElement, scheduleTimerElement)

			Dim gateWayElement As XmlElement = outputDocument.CreateElement(XmlNodeName.ゲートウェイ)
			_gateWays.AppendXml(gateWayElement)
			XmlTools.AppendElementIsChild(allDatasElement, gateWayElement)

			Dim comAdapterElement As XmlElement = outputDocument.CreateElement(XmlNodeName.通信アダプタ)
			_comAdapters.AppendXml(comAdapterElement)
			XmlTools.AppendElementIsChild(allDatasElement, comAdapterElement)

			Dim centralizedControllerElement As XmlElement = outputDocument.CreateElement(XmlNodeName.集中制御機器)
			_controllers.AppendXml(centralizedControllerElement)
			XmlTools.AppendElementIsChild(allDatasElement, centralizedControllerElement)

			Dim systemDiagramPrintItemElement As XmlElement = outputDocument.CreateElement(XmlNodeName.系統図印刷項目)
			_printItems.AppendXml(systemDiagramPrintItemElement)
			XmlTools.AppendElementIsChild(allDatasElement, systemDiagramPrintItemElement)

			Dim printSettingElement As XmlElement = outputDocument.CreateElement(XmlNodeName.印刷)
			_printSetting.AppendXml(printSettingElement)
			XmlTools.AppendElementIsChild(allDatasElement, printSettingElement)

			XmlTools.AppendElementIsChild(documentElement, allDatasElement)
			Dim controlConfigsSaveParam = _root.AppConfig.ControlConfigSave
			'ファイル保存部分（zip対応）

			dataTempFile = New TempFile(TempFile.TempTypes.File, tempFolder, "", "")
			If Not dataTempFile Is Nothing Then
				Try

					' Saved to a separate temporary file first, then copied to Data.xml. The
					' attributes of an existing Data.xml are cleared and restored around the copy.
					outputDocument.Save(dataTempFile.FullPath)  ' 標準形式

					' データファイルを上書き保存(同名ファイルが既存の場合)
					Dim dataFilePath As String = tempFolder.FullPath + "\" + FileConstants.XmlDataFileName
					If IO.File.Exists(dataFilePath) = True Then
						Dim attr As System.IO.FileAttributes = System.IO.File.GetAttributes(dataFilePath)
						IO.File.SetAttributes(dataFilePath, System.IO.FileAttributes.Normal)
						IO.File.Copy(dataTempFile.FullPath, dataFilePath, True)
						IO.File.SetAttributes(dataFilePath, attr)
					Else
						IO.File.Copy(dataTempFile.FullPath, dataFilePath, True)
					End If


					' 一時ファイルを削除
					If Not dataTempFile Is Nothing Then
						' The intermediate file is deleted here directly because it was created
						' with New TempFile and never registered with AppConfig.
						If File.Exists(dataTempFile.FullPath) = True Then
							File.Delete(dataTempFile.FullPath)
						End If
						dataTempFile = Nothing
					End If

					' zip形式で保存
					If errorX Is Nothing Then
						Try
							' Packing failures are caught into errorX, so the FilePath update
							' below is skipped and a message is shown.
							Me.SaveDocumentZip(tempFolder.FullPath, filePath)
						Catch ex As Exception
							errorX = ex
						End Try
					End If
				Catch ex As Exception
					errorX = ex
				End Try

				If errorX Is Nothing AndAlso cancelAddHistry <> True Then
					' Assigning FilePath also sets Text to the new file name. With cancelAddHistry
					' True, the path, the read-only flag and the history stay unchanged.
					Me.FilePath = filePath ' 上書き保存時
					_fileReadOnly = False
					Me.OwnerCollection.AddFileAccessHistry(filePath)
				End If
			Else
				errorX = New Exception(_root.TextManager.GetText(4029))
			End If
		End If

		If Not errorX Is Nothing Then
			' Restores the cursor before the message is shown; callers call EndWaitCursor again
			' afterwards.
			EndWaitCursor()
			MessageBox.Show(_root.TextManager.GetFormattedText(4030, filePath) + Environment.NewLine + Environment.NewLine + errorX.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If

		Return errorX Is Nothing
	End Function

#End Region

#Region " ファイルのクローズ "

	''' <summary>
	''' ファイルのクローズ
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Close() As Boolean
		Return Me.Close(True, Nothing)
	End Function

	''' <summary>
	''' When saveChanges is True, Save runs first; because Saved is always False it always runs and
	''' may end in SaveAs. If saving fails or the dialog is cancelled, the document stays open and
	''' False is returned. Otherwise it is removed from its owner collection by key and disposed.
	''' </summary>
	Public Function Close(ByVal saveChanges As Boolean, ByVal ownerForm As Form) As Boolean
		Dim result As Boolean = True

		If saveChanges AndAlso Not Saved Then
			result = Save()
		End If

		If result Then
			If OwnerCollection IsNot Nothing Then
				OwnerCollection.Remove(Key)
			End If
			Dispose()
		End If

		Return result
	End Function

#End Region

#Region " プロパティ "

	''' <summary>
	''' プロパティを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Properties() As DocumentProperties
		Get
			Return _properties
		End Get
	End Property

#End Region

#Region " 系統 "

	''' <summary>
	''' 系統コレクションを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property TubingSystems() As TubingSystems
		Get
			Return _tubingSystems
		End Get
	End Property

	''' <summary>
	''' アクティブシステムを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ActiveSystem() As TubingSystem
		Get
			' Reads the collection's active system, not the _activeSystem field.
			Return _tubingSystems.ActiveSystem
		End Get
	End Property

	Private Sub _tubingSystems_ActiveTubingSystemChanged(ByVal changedSystem As TubingSystem) Handles _tubingSystems.ActiveTubingSystemChanged
		' Keeps the field in step and passes the change on to the application root.
		_activeSystem = changedSystem
		_ownerCollection.Root.OnActiveSystemChanged(_activeSystem)
	End Sub

	''' <summary>
	''' For each system, gathers every system linked to it directly or indirectly. In a group of two
	''' or more, outdoor units numbered 1 get system addresses 1, 2, 3 in ascending IndexOf order
	''' across the group; a lone system's unit 1 gets address 0. Linked systems at IndexOf 2 and 5,
	''' each with one unit 1, get addresses 1 and 2. Every member of a group repeats the same
	''' assignment with the same result.
	''' </summary>
	Public Sub RefreshSystemAddress()
		' 全ての系統について
		For ti As Integer = 0 To _tubingSystems.Count - 1
			Dim targetsystem As TubingSystem = _tubingSystems.ItemAt(ti)

			Dim systems As New SortedList(Of Integer, TubingSystem)
			systems.Add(targetsystem.IndexOf, targetsystem)
			Me.EnumLinkedTubingSystemsEx(systems)
			' リンクしている系統数
			If systems.Count >= 2 Then
				Dim idx As Integer = 1
				For Each sys As TubingSystem In systems.Values
					' 系統が複数の場合
					' すべての系統の1台目の室外機の系統アドレスを設定する
					For Each ou As OutdoorUnit In sys.OutdoorUnits
						If ou.UnitNumber = 1 Then
							ou.SystemAddress = idx
							idx = idx + 1
						End If
					Next
				Next
			Else
				' 系統が1の場合
				For Each ou As OutdoorUnit In targetsystem.OutdoorUnits
					If ou.UnitNumber = 1 Then
						ou.SystemAddress = 0
					End If
				Next
			End If
		Next
	End Sub

	''' <summary>
	''' 連結系統番号の更新
	''' </summary>
	''' <remarks>
	''' <para>LinkSystemNumberを0にしてから振り直す</para>
	''' </remarks>
	Public Sub RefreshLinkSystemNumbers()

		' Numbers connected groups 1, 2, 3 in the collection order of each group's first member.
		' Lone systems keep 0, and a system already numbered in an earlier group is skipped. With
		' A and B linked, C alone and D and E linked, A and B get 1, C gets 0, and D and E get 2.
		Dim systemNumber As Integer = 1

		For Each ts As TubingSystem In _tubingSystems
			ts.LinkSystemNumber = 0
		Next

		For Each ts As TubingSystem In _tubingSystems
			If ts.LinkSystemNumber = 0 Then
				' 連結している系統を設定する
				Dim systems As New SortedList(Of Integer, TubingSystem)
				systems.Add(ts.IndexOf, ts)
				EnumLinkedTubingSystemsEx(systems)
				If systems.Count >= 2 Then
					For Each s As TubingSystem In systems.Values
						s.LinkSystemNumber = systemNumber
					Next
					systemNumber += 1
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Grows tsList in place to every system connected through links in either direction. The first
	''' loop follows links out of listed systems, adding one target per pass and restarting, because
	''' a SortedList cannot change while it is being enumerated. The second pass adds systems whose
	''' links point into the list, and the method recurses while anything was added. Entries are
	''' keyed by IndexOf, and SortedList.Add throws on a duplicate key.
	''' </summary>
	Private Sub EnumLinkedTubingSystemsEx(ByVal tsList As SortedList(Of Integer, TubingSystem))
		If _tubingSystems.Count <> tsList.Count Then
			Dim isAdd As Boolean = False
			Dim changed As Boolean = False
			' 子→親へのリンクを検出する
			Do
				changed = False

				For Each ts As TubingSystem In tsList.Values
					For Each lnk As LinkSystem In ts.LinkSystems
						If lnk.TubingSystem IsNot Nothing Then
							If Not tsList.ContainsValue(lnk.TubingSystem) Then
								tsList.Add(lnk.TubingSystem.IndexOf, lnk.TubingSystem)
								changed = True
								isAdd = True
								Exit For
							End If
						End If
					Next
					If changed Then Exit For
				Next

			Loop While changed

			' 親→子へのリンクを検出する
			For Each ts As TubingSystem In _tubingSystems
				If Not tsList.ContainsValue(ts) Then
					For Each tlnk As LinkSystem In ts.LinkSystems
						If (tsList.ContainsValue(tlnk.TubingSystem)) Then
							tsList.Add(ts.IndexOf, ts)
							isAdd = True
							Exit For
						End If
					Next
				End If
			Next

			If isAdd Then
				EnumLinkedTubingSystemsEx(tsList)
			End If
		End If
	End Sub

	''' <summary>
	''' Adds ts, the targets of ts's own links, and each system that has a link pointing at ts. It
	''' does not follow links any further.
	''' </summary>
	Private Sub EnumLinkedTubingSystems(ByVal ts As TubingSystem, ByVal tsList As List(Of TubingSystem))
		If Not tsList.Contains(ts) Then
			tsList.Add(ts)
		End If

		For Each layerTs As TubingSystem In _tubingSystems
			For Each lnk As LinkSystem In layerTs.LinkSystems
				If layerTs Is ts Then
					If Not tsList.Contains(lnk.TubingSystem) Then
						tsList.Add(lnk.TubingSystem)
					End If
				Else
					If lnk.TubingSystem Is ts AndAlso Not tsList.Contains(layerTs) Then
						tsList.Add(layerTs)
						Exit For
					End If
				End If
			Next
		Next
	End Sub

#End Region

#Region " 機器 "

	''' <summary>
	''' インテリジェントコントローラーを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property IntelligentControllers() As IntelligentControllers
		Get
			Return _intelligentControllers
		End Get
	End Property

	''' <summary>
	''' マルチコントローラーを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property MultiControllers() As MultiControllers
		Get
			Return _multiControllers
		End Get
	End Property

	''' <summary>
	''' システムコントローラーを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property SystemControllers() As SystemControllers
		Get
			Return _systemControllers
		End Get
	End Property

	''' <summary>
	''' スケジュールタイマーを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ScheduleTimers() As ScheduleTimers
		Get
			Return _scheduleTimers
		End Get
	End Property

	''' <summary>
	''' ゲートウェイを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property GateWays() As GateWays
		Get
			Return _gateWays
		End Get
	End Property

	''' <summary>
	''' 通信アダプタを取得します。
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ComunicationAdapters() As ComunicationAdapters
		Get
			Return _comAdapters
		End Get
	End Property
#End Region

#Region " 印刷系統図印刷項目 "
	Public ReadOnly Property SystemDiagramPrintItems() As SystemDiaglamPrintItems
		Get
			Return _printItems
		End Get
	End Property

	Public ReadOnly Property PrintSetting() As PrintSetting
		Get
			Return _printSetting
		End Get
	End Property
#End Region

	Public ReadOnly Property UndoManager() As UndoManager
		Get
			Return Me._undoManager
		End Get
	End Property

	Public ReadOnly Property UnitDxfManager() As UnitDxfManager
		Get
			Return Me._unitDxfManager
		End Get
	End Property

	Public ReadOnly Property ScreenUnitShapeManager() As ScreenUnitShapeManager
		Get
			Return Me._screenUnitShapeManager
		End Get
	End Property

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="ownerCollection"></param>
	''' <param name="key"></param>
	''' <param name="sdoWrapper"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal ownerCollection As Documents, ByVal key As Integer, ByVal sdoWrapper As PPGDSSdoWrapper)
		' _root is cached from the owner collection first, then every child collection is created
		' with this document as owner. The screen unit shape manager is built on the unit DXF
		' manager, so those two must stay in this order.
		MyBase.New(ownerCollection, key)

		_root = ownerCollection.Root
		_sdoWrapper = sdoWrapper
		_properties = New DocumentProperties(Me)

		' v17以降
		_tubingSystems = New TubingSystems(Me)
		_floors = New Floors(Me)
		_rooms = New Rooms(Me)

		' 集中制御システムズが項目を保持する構造
		_controllers = New CentralizedControllerNodes(Me)

		_intelligentControllers = New IntelligentControllers(Me)
		_systemControllers = New SystemControllers(Me)
		_multiControllers = New MultiControllers(Me)
		_scheduleTimers = New ScheduleTimers(Me)
		_gateWays = New GateWays(Me)
		_comAdapters = New ComunicationAdapters(Me)
		' 系統図印刷項目
		_printItems = New SystemDiaglamPrintItems(Me)
		' 印刷設定
		_printSetting = New PrintSetting(Me)
		' ユニットDXFマネージャ
		_unitDxfManager = New UnitDxfManager(_root.RootRunArgs.CADDataTopFolder)
		' 画面ユニット図形マネージャ
		_screenUnitShapeManager = New ScreenUnitShapeManager(_unitDxfManager)
	End Sub

End Class
End Namespace
