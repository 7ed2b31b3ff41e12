' Replaces the active page's background with an imported raster image, a rendered PDF page or a
' DXF/DWG drawing, and drives the grid used to adjust the background scale. Both update paths work
' the same way. They clear the selection and open one undo buffer. They delete earlier background
' layers of both owner kinds and sweep away every shape not on the reference-point layer. Then
' they insert the new content and push the buffer onto the page's undo stack only if it holds
' entries. Image import runs through GetSdoImageInfo and InsertImageData. CAD import converts the
' source through CadPageData into a temporary DXF, and InsertSdoShapesFromDXFFile then copies its
' shapes into one locked group. The adjust methods share the measure layer key and the X/Y measure
' shape keys, where -1 marks a bar that does not exist.
Imports C1.Win.C1FlexGrid
Imports Belnedex.CadDrawing
Imports Belnedex.DrawingObjects

Namespace DialogObjects
Partial Public Class BackgroundImportDialogEx
    Inherits System.Windows.Forms.Form
#Region "Variables"
#End Region

#Region "Methods"
    ' ************************************************************************************************
    ' <summary>背景ファイル更新</summary>
    ' <returns></returns>
    ' <remarks></remarks>
    ' ************************************************************************************************
    Private Function UpdateBackgroundFile(ByVal filePath As String) As Boolean
        ' Becomes True only when an image was obtained and InsertImageData succeeded, and it is
        ' the method's return value.
        Dim isChanged As Boolean = False

        ' Receives failures from opening, loading, rendering or dividing the image. Steps that
        ' take it ByRef can overwrite it. Any non-Nothing value at the end shows the warning with
        ' the exception message appended.
        Dim sdoExcept As Exception = Nothing

        ' Set when InsertImageData reports failure. It keeps isChanged False and forces the
        ' warning even when no exception was captured.
        Dim isCanceled As Boolean = False

        Dim backgroundLayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture.ToString()

        '-- カーソル設定 
        Dim saveCursor As Cursor = Me.Cursor

        Me.Cursor = Cursors.WaitCursor

        ShowStatusLabel(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 22))

        Dim imageInfo As SdoImageInfo = Nothing
        ' ToLower makes the test case-insensitive, so .PDF also takes the rendering path. Every
        ' other extension goes to SdoImageInfo.FromFile.
        If System.IO.Path.GetExtension(filePath).ToLower() = ".pdf" Then
            Dim pdfDocument As Aspose.Pdf.Document = Nothing

            Try
                ' A PDF that cannot be opened leaves pdfDocument as Nothing and stores the
                ' exception. Page selection is then skipped and the method ends in the warning.
                pdfDocument = New Aspose.Pdf.Document(filePath)
            Catch ex As Exception
                sdoExcept = ex
            End Try

            If pdfDocument IsNot Nothing Then
                Dim page As Aspose.Pdf.Page = Nothing

                '// Pdfページの選択
                If pdfDocument.Pages.Count = 1 Then
                    ' Aspose.Pdf page collections are 1-based, so index 1 is the single page.
                    page = pdfDocument.Pages(1)
                Else
                    ' The saved cursor is put back while the modal page picker is open, and the
                    ' wait cursor returns once the picker closes.
                    Me.Cursor = saveCursor
                    Dim dlg As New PdfPageSelectDialog(_root, pdfDocument)

                    ' Cancelling the picker leaves page as Nothing. The resolution dialog is then
                    ' skipped and imageInfo stays Nothing. The method returns False with no
                    ' message, because neither sdoExcept nor isCanceled is set.
                    If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        '// 背景取込
                        page = dlg.GetSelectedPage()
                    End If

                    Me.Cursor = Cursors.WaitCursor
                End If


                '// Pdfの解像度選択
                If page IsNot Nothing Then
                    Dim dlg = New Lorvolin.DialogObjects.PdfResolutionSelectDialog(_root)
                    ' 150 is only the initial value offered. The DPI the user confirms becomes the
                    ' render resolution passed to GetSdoImageInfo.
                    dlg.DPI = 150
                    If dlg.ShowDialog(Me) = DialogResult.OK Then
                        Me.Cursor = saveCursor
                        imageInfo = Me.GetSdoImageInfo(page, sdoExcept, dlg.DPI)
                        Me.Cursor = Cursors.WaitCursor
                    End If
                End If

                ' The document is disposed once any rendering is done, however the dialogs ended.
                pdfDocument.Dispose()

                Me.Cursor = saveCursor
            End If

        Else
            Try
                ' Load failures, such as an unsupported format, are caught into sdoExcept instead
                ' of being thrown, so control still reaches the warning block.
                imageInfo = SdoImageInfo.FromFile(filePath)
            Catch ex As Exception
                sdoExcept = ex
            End Try
        End If

        '// ステータスバーの表示のクリア
        ShowStatusLabel("")

        ' The page is changed only once an image is in hand. A cancelled dialog or a failed load
        ' therefore leaves the page and the undo stack as they were.
        If Not imageInfo Is Nothing Then
            Me.Cursor = Cursors.WaitCursor

            '// 選択シェイプのクリア
            _sdoActivePage.Selection.Clear()

            '-- UndoBuffer作成 
            Dim undoBuffer As SdoUndoBuffer = _sdoActivePage.UndoBuffers.Create()

            ShowStatusLabel(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 23))

            '-- 元の背景レイヤと背景シェイプがあれば削除 
            Me.DeleteBackgroundLayerAndShape(_sdoActivePage, undoBuffer, LayerOwnerDatas.BackgroundPicture)

            ' Both owner kinds are deleted, so an image import also discards an earlier CAD
            ' background. Because one undo buffer is shared, a single undo restores both.
            DeleteBackgroundLayerAndShape(_sdoActivePage, undoBuffer, LayerOwnerDatas.BackgroundCAD)

            ' Every shape whose layer key is not in keepLayerKeys is removed, so only
            ' reference-point shapes remain before the new image is inserted.
            Dim sdoS As SdoShape = _sdoActivePage.Shapes.First()
            ' Holds only the reference-point layer key. Adding keys here would keep more layers
            ' through the sweep.
            Dim keepLayerKeys As New List(Of Integer) From {
                _referensePointLayerKey
            }

            While sdoS IsNot Nothing
                If _sdoActivePage.Shapes.Contains(sdoS) Then
                    ' The successor is read before the current shape may be removed, so the walk
                    ' carries on from a shape that is still in the collection; when the successor
                    ' was a child removed with it, the walk starts again from the first shape left.
                    Dim nextSdo As SdoShape = _sdoActivePage.Shapes.Next(sdoS)
                    If Not keepLayerKeys.Contains(sdoS.LayerKey) Then
                        _sdoActivePage.Shapes.Remove(sdoS, True)
                    End If
                    ' Example: with shapes A, B and C, if removing A also takes B off the page,
                    ' nextSdo is reset to First(), which is now C.
                    If nextSdo IsNot Nothing AndAlso Not _sdoActivePage.Shapes.Contains(nextSdo) Then nextSdo = _sdoActivePage.Shapes.First()
                    sdoS = nextSdo
                End If
            End While

            ShowStatusLabel("")

            '-- イメージデータをシェイプへ変換・挿入 
            isCanceled = Not Me.InsertImageData(_sdoActivePage, undoBuffer, imageInfo, sdoExcept)

            ' Undoバッファが壊れるため、ダイアログを表示する可能性がある処理は全て終わってから追加する（サイズ、背景シェイプレイヤー作成等）
            If undoBuffer.Count <> 0 Then
                ' Only a buffer with entries is pushed, so an import that recorded nothing leaves
                ' no empty undo step.
                _sdoActivePage.UndoBuffers.Add(undoBuffer)
            End If

            '-- 再描画 
            _sdoActivePage.Draw()
            '-- コレクションの変更に伴いデータ更新が必要
            RefreshUI()

            Me.Cursor = saveCursor

            ' When the insert failed, isChanged stays False even though the old backgrounds and
            ' swept shapes were already removed and recorded in the pushed buffer.
            If isCanceled = False Then
                isChanged = True
            End If
        End If

        ' Warns when the insert reported failure or any step captured an exception. A cancelled
        ' PDF dialog sets neither.
        If isCanceled OrElse sdoExcept IsNot Nothing Then
            Me.Cursor = saveCursor

            Dim msg As String = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 24)

            ' The exception text follows two line breaks, leaving a blank line between the
            ' resource message and the detail.
            If sdoExcept IsNot Nothing Then
                msg += ControlChars.CrLf
                msg += ControlChars.CrLf
                msg += sdoExcept.Message
            End If

            System.Windows.Forms.MessageBox.Show(msg, Application.ProductName, _
                                                 MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return isChanged
    End Function

    ' ========================================================================================
    ' <summary>DWG/DXFファイル判定</summary>
    ' <param name="filePath">確認対象のファイルパス</param>
    ' <returns>DWG:True DXF:False</returns>
    ' <remarks></remarks>
    ' ========================================================================================
    Private Function IsDWGFile(ByVal filePath As String) As Boolean
        ' The extension check is case-insensitive. Anything other than .dwg returns False,
        ' including .dxf or a path with no extension.
        Return (System.IO.Path.GetExtension(filePath).ToLower() = ".dwg")
    End Function

    ' ********************************************************************************
    ' <summary>DXF/DWGファイル更新</summary>
    ' <param name="filePath">インポートするファイル</param>
    ' <param name="cadImportSettings">取込設定</param>
    ' <returns></returns>
    ' <remarks></remarks>
    ' ********************************************************************************
    Private Function UpdateCadFile(ByVal filePath As String, ByVal cadImportSettings As CadImportSettings) As Boolean

        ' Unlike the image path, the page is cleared before the file is read. A file that cannot
        ' be imported still leaves the old backgrounds and swept shapes removed, and isChanged
        ' then stays False.
        Dim isChanged As Boolean = False
        Dim sdoExcept As Exception = Nothing

        '-- カーソル設定 
        Dim saveCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        '-- 選択シェイプのクリア 
        _sdoActivePage.Selection.Clear()

        '-- UndoBuffer作成 
        Dim undoBuffer As SdoUndoBuffer = _sdoActivePage.UndoBuffers.Create()

        ' The resource text shown during removal differs from the image path (25 here, 23 there).
        ShowStatusLabel(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 25))

        '-- 元の背景レイヤと背景シェイプがあれば削除 
        Me.DeleteBackgroundLayerAndShape(_sdoActivePage, undoBuffer, LayerOwnerDatas.BackgroundCAD)
        ' CAD layers are removed first here, the reverse of the image path. Both owner kinds go
        ' either way, into the same undo buffer.
        Me.DeleteBackgroundLayerAndShape(_sdoActivePage, undoBuffer, LayerOwnerDatas.BackgroundPicture)
        ' This is the same restartable sweep as in UpdateBackgroundFile, keeping only
        ' reference-point layer shapes.
        Dim sdoS As SdoShape = _sdoActivePage.Shapes.First()
        Dim keepLayerKeys As New List(Of Integer) From {
            _referensePointLayerKey
        }

        While sdoS IsNot Nothing
            If _sdoActivePage.Shapes.Contains(sdoS) Then
                Dim nextSdo As SdoShape = _sdoActivePage.Shapes.Next(sdoS)
                If Not keepLayerKeys.Contains(sdoS.LayerKey) Then
                    _sdoActivePage.Shapes.Remove(sdoS, True)
                End If
                If nextSdo IsNot Nothing AndAlso Not _sdoActivePage.Shapes.Contains(nextSdo) Then nextSdo = _sdoActivePage.Shapes.First()
                sdoS = nextSdo
            End If
        End While

        ShowStatusLabel("")

        '-- イメージデータをシェイプへ変換・挿入 
        Dim isCanceled As Boolean = Not InsertSdoShapesFromDXFFile(_sdoActivePage, undoBuffer, filePath, sdoExcept, cadImportSettings)

        ' Undoバッファが壊れるため、ダイアログを表示する可能性がある処理は全て終わってから追加する（サイズ、背景シェイプレイヤー作成等）
        If undoBuffer.Count <> 0 Then
            _sdoActivePage.UndoBuffers.Add(undoBuffer)
        End If

        If Not isCanceled Then
            ' ZoomAll runs only after a successful insert, so the view fits the newly centred
            ' drawing. On failure the view is left unchanged.
            _sdoActivePage.ZoomAll(False)
        End If


        '-- 再描画 
        '-- コレクションの変更に伴いデータ更新が必要
        RefreshUI()

        Me.Cursor = saveCursor

        ' The warning uses resource text 26, where the image path uses 24. Any captured exception
        ' message is appended the same way.
        If isCanceled OrElse sdoExcept IsNot Nothing Then
            Dim msg As String = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 26)

            If sdoExcept IsNot Nothing Then
                msg += ControlChars.CrLf
                msg += ControlChars.CrLf
                msg += sdoExcept.Message
            End If

            MessageBox.Show(msg, Application.ProductName, _
                             MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' Reached only when the insert succeeded and no step reported an exception through
            ' sdoExcept.
            isChanged = True

        End If


        Return isChanged
    End Function

    ' *****************************************************************************************************
    ' <summary>ImageクラスのPngオブジェクトを元にSdoImageInfoクラスのオブジェクトを生成する</summary>
    ' <param name="pdfPage">Pdfページオブジェクト</param>
    ' <param name="retException">想定外の例外が発生した場合の例外オブジェクト</param>
    ' <returns>生成したSdoImageInfoクラスのオブジェクト。指定ファイルが画像ファイルでない場合は空オブジェクト</returns>
    ' <remarks></remarks>
    ' <history>
    '   2011.12.06  PDF取込で解像度を指定する
    ' </history>
    ' *****************************************************************************************************
    Private Function GetSdoImageInfo(ByVal pdfPage As Aspose.Pdf.Page, ByRef retException As System.Exception, _
                                     ByVal quality As Integer) As SdoImageInfo

        Dim retSdoImageInfo As SdoImageInfo = Nothing
        ' Cleared on entry, so the caller's variable holds only a rendering failure from this
        ' call.
        retException = Nothing

        Try
            Dim ms As New System.IO.MemoryStream()
            ' quality is the DPI confirmed in the resolution dialog. Example: a page 8.27 inches
            ' wide at 150 DPI renders about 1240 pixels across.
            Dim resolution As Aspose.Pdf.Devices.Resolution = New Aspose.Pdf.Devices.Resolution(quality)
            Dim pngDevice As Aspose.Pdf.Devices.PngDevice = New Aspose.Pdf.Devices.PngDevice(resolution)
            ' The page is rendered as PNG into the memory stream, and Image.FromStream decodes
            ' that stream into the image wrapped by SdoImageInfo.
            pngDevice.Process(pdfPage, ms)
            retSdoImageInfo = SdoImageInfo.FromImage(System.Drawing.Image.FromStream(ms))
        Catch ex As Exception
            ' Any failure leaves the result Nothing, which the caller treats as no image.
            retException = ex
        End Try

        Return retSdoImageInfo
    End Function

    ''' <summary>
    ''' Returns True as soon as one background layer of the given owner kind reports IsShapeUse.
    ''' With no such layers the loop never runs and the result is False.
    ''' </summary>
    Private Function IsBackgroundShape(ByVal page As SdoPage, ByVal layerOwnerData As LayerOwnerDatas) As Boolean
        Dim retValue As Boolean = False

        Dim layerList As List(Of SdoLayer) = Me.GetBackgroundLayerList(page, layerOwnerData)

        For intIndex As Integer = 0 To layerList.Count - 1
            If layerList(intIndex).IsShapeUse Then
                retValue = True
                Exit For
            End If
        Next

        Return retValue
    End Function

    ' ******************************************************************************
    ' <summary>存在するページのすべてのインポートされた背景レイヤリストを取得する</summary>
    ' <param name="page">処理対象のページオブジェクト</param>
    ' <param name="layerOwnerData">取得するレイヤオーナーデータ</param>
    ' <returns>回背景レイヤリスト</returns>
    ' <remarks></remarks>
    ' ******************************************************************************
    Private Function GetBackgroundLayerList(ByVal page As SdoPage, ByVal layerOwnerData As LayerOwnerDatas) As List(Of SdoLayer)
        ' Collects, in layer index order, the layers flagged Background whose OwnerData matches.
        ' An empty list means the page has none of that kind.
        Dim retLayerList As New List(Of SdoLayer)

        For intIndex As Integer = 0 To page.Layers.Count - 1
            Dim layer As SdoLayer = page.Layers.ItemAt(intIndex)

            If layer.Background AndAlso layer.OwnerData = layerOwnerData Then
                retLayerList.Add(layer)
            End If
        Next
        Return retLayerList
    End Function

    ' *********************************************************************************************
    ' <summary>存在するページのすべてのインポートされた背景レイヤと背景シェイプを削除する</summary>
    ' <param name="page">処理対象のページオブジェクト</param>
    ' <param name="undoBuffer">Undoバッファ</param>
    ' <remarks></remarks>
    ' *********************************************************************************************
    Public Shared Sub DeleteBackgroundLayerAndShape(ByVal page As SdoPage, ByVal undoBuffer As SdoUndoBuffer, ByVal layerOwnerData As LayerOwnerDatas)
        ' Layers are walked from the last index down, so removing a layer never shifts the indexes
        ' still to be visited.
        For intIndex As Integer = page.Layers.Count - 1 To 0 Step -1
            Dim layer As SdoLayer = page.Layers.ItemAt(intIndex)

            '-- 背景レイヤであり背景表示レイヤである場合、削除 
            If layer.Background AndAlso layer.OwnerData = layerOwnerData Then
                Dim deleteShapeKeys As New SdoShapeKeyList()
                ' Shapes are scanned from last to first, and each hit is mapped to its TopMost
                ' ancestor. A grouped shape on the layer therefore deletes its whole top-level
                ' group.
                Dim shape As SdoShape = page.Shapes.Last()
                While shape IsNot Nothing
                    If shape.LayerKey = layer.Key Then
                        Dim topMostShape As SdoShape = shape.TopMost()
                        ' Several children of one group share one TopMost key. This check keeps
                        ' the undo record and the delete to one per top-level shape.
                        If Not deleteShapeKeys.Contains(topMostShape.Key) Then
                            '-- 元のシェイプをUndoBufferへ保存
                            undoBuffer.AddShape(SdoUndoActionTypes.Delete, topMostShape.Key, True, False)
                            deleteShapeKeys.Add(topMostShape.Key)
                        End If
                    End If
                    shape = page.Shapes.Previous(shape)
                End While

                ' Deletion waits until the scan ends, so Previous() is never asked to step from a
                ' removed shape. The Contains check skips keys no longer on the page.
                For Each deleteShapeKey As Integer In deleteShapeKeys
                    If page.Shapes.Contains(deleteShapeKey) Then
                        '-- シェイプ削除 
                        page.Shapes.Remove(deleteShapeKey, False)
                    End If
                Next

                '-- レイヤをUndoBufferへ保存
                undoBuffer.AddLayer(SdoUndoActionTypes.Delete, layer)
                ' The layer's undo record is added after its shapes' records and before it is
                ' removed. Being Shared, this routine works on any page and buffer passed in.
                page.Layers.Remove(layer)
            End If
        Next
    End Sub


    ' *******************************************************************************************************************
    ' <summary>ImageクラスのPngオブジェクトを元にSdoImageシェイプを生成する</summary>
    ' <param name="page">処理対象のページオブジェクト</param>
    ' <param name="undoBuffer">Undoバッファ</param>
    ' <param name="imageInfo">インポートするSdoImageInfoクラスのオブジェクト</param>
    ' <param name="retException">想定外の例外が発生した場合の例外オブジェクト</param>
    ' <returns>エラーがない場合にTrue、なにかエラーが発生した場合にFalseを返す</returns>
    ' <remarks></remarks>
    ' <history>
    '   2010.06.03  SdoImageシェイプサイズを2000mm*1414mmになるように書く倍率を計算し保存する
    '   2010.06.04  印刷サイズをA4サイズに変更
    '   2013.12.04  UnDo中にダイアログを開くのでは操作に支障をきたすためImportより先に倍率計算
    ' </history>
    ' *******************************************************************************************************************
    Private Function InsertImageData(ByVal page As SdoPage, ByVal undoBuffer As SdoUndoBuffer, _
                                     ByVal imageInfo As SdoImageInfo, ByRef retException As System.Exception) As Boolean
        Dim retFnc As Boolean = True
        Dim adivideImage As SdoDivideImage = Nothing

        ShowStatusLabel(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 27))

        ' FromImageInfo returns Nothing on failure and reports the exception through retException,
        ' which reaches the caller's sdoExcept.
        adivideImage = SdoDivideImage.FromImageInfo(imageInfo, retException)

        If Not adivideImage Is Nothing Then

            Dim sourceRect As New Drawing.RectangleF(0, 0, imageInfo.Width, imageInfo.Height)

            '用紙座標系→実座標系への変換率
            Dim pointToWorldXParam As Double = page.PaperWorldSize.Width / page.PaperSize.Width
            Dim pointToWorldYParam As Double = page.PaperWorldSize.Height / page.PaperSize.Height

            '画像サイズを実座標系に変換
            Dim imageWidth As Double = Belnedex.Utilities.ConvertValue.Round(imageInfo.Width * 25.4 / imageInfo.Image.HorizontalResolution, 0) * pointToWorldXParam
            ' Pixel counts become millimetres through the image DPI (pixels × 25.4 / DPI), are
            ' rounded to whole millimetres, and are then scaled by the paper-to-world ratio.
            ' Example: 1240 px at 150 DPI gives 209.97, rounded to 210, then multiplied by the
            ' ratio.
            Dim imageHeight As Double = Belnedex.Utilities.ConvertValue.Round(imageInfo.Height * 25.4 / imageInfo.Image.VerticalResolution, 0) * pointToWorldYParam

            ' The pin is the centre of the paper in world units, so the image is centred whatever
            ' its size.
            Dim pageWidth As Double = page.PaperWorldSize.Width
            Dim pageHeight As Double = page.PaperWorldSize.Height

            '取込み画像サイズの指定
            Dim imageSize As New SdoSize(imageWidth, imageHeight)

            '取込み画像の中央ピン位置を指定
            Dim pinPos As New SdoPoint((pageWidth / 2), (pageHeight / 2))

            '-- レイヤの追加 
            Dim layer As SdoLayer = page.Layers.ItemOfText(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture.ToString(), True)
            ' A background-picture layer found by name is reused. Otherwise one is created and its
            ' creation is recorded, so undo removes it as well.
            If layer Is Nothing Then
                layer = page.Layers.Add(256, PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture.ToString())
                layer.Background = True
                layer.GroupName = Constants.LayerGroupNameOfBackground
                layer.Visible = True
                layer.Enabled = True
                layer.OwnerData = 0
                undoBuffer.AddLayer(SdoUndoActionTypes.Add, layer)
            End If

            '-- シェイプの追加 
            Dim createImageShape As SdoImageShape = page.Shapes.AddImage(pinPos, imageSize, adivideImage, layer.Key)
            ' Aspect and size are locked and the pin is set to the centre, so the image keeps its
            ' computed world size and stays anchored at the page centre.
            createImageShape.AspectLocked = True
            createImageShape.SizeLocked = True
            createImageShape.PinType = SdoShapePinTypes.CenterMiddle
            createImageShape.Pin = pinPos
            createImageShape.ZOrder(1)

            createImageShape.Refresh()
            ' The shape's undo record is added after the shape exists, so undo deletes it.
            ' Selecting it afterwards makes it the only selection, because UpdateBackgroundFile
            ' cleared the selection earlier.
            undoBuffer.AddShape(SdoUndoActionTypes.Add, createImageShape.Key, True, False)
            createImageShape.Select()

        Else
            ' Only a failed image division returns False, which the caller turns into isCanceled
            ' and the warning.
            retFnc = False
        End If


        ShowStatusLabel("")
        Return retFnc
    End Function

    ' *******************************************************************************************************************
    ' <summary>DxfファイルのBinary配列をSDO用のDXFファイルに変換しSdoPageオブジェクトへ</summary>
    ' <param name="page">処理対象のページオブジェクト</param>
    ' <param name="undoBuffer">Undoバッファ</param>
    ' <param name="dxfFilePath">インポートするDXFファイル</param>
    ' <param name="retException">想定外の例外が発生した場合の例外オブジェクト</param>
    ' <returns>エラーがない場合にTrue、なにかエラーが発生した場合にFalseを返す</returns>
    ' <remarks></remarks>
    ' <history>
    '   2012.12.07  寸法取り込みに対応
    ' </history>
    ' *******************************************************************************************************************
    Private Function InsertSdoShapesFromDXFFile(ByVal page As SdoPage, ByVal undoBuffer As SdoUndoBuffer, _
                                                ByVal dxfFilePath As String, ByRef retException As System.Exception, _
                                                ByVal cadImportSettings As CadImportSettings) As Boolean
        '
        'DWG
        ' DXFに変換する
        '    1.DXFのデータをオブジェクト化する
        '    2.拡張子をDXFに変更して一時ディレクトリへ出力する
        ' DXFファイルからシェイプを生成する

        'DXF
        ' DXFファイルからシェイプを生成する

        Dim retFnc As Boolean = False
        Dim dxfImportPage As SdoPage = Nothing
        Dim tmpDXFFilePath As String = ""

        ' Taken from the original path before dxfFilePath may be redirected to the temp file. It
        ' later decides whether that temp file is deleted.
        Dim isDWG As Boolean = IsDWGFile(dxfFilePath)
        Dim cadPageData As New CadPageData()

        '変換
        Try
            '一時ファイルパスの取得
            tmpDXFFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & _
                             System.IO.Path.GetFileNameWithoutExtension(dxfFilePath) & ".dxf"

            ' The temp path is the system temp folder plus the source's base name with .dxf, so
            ' plan.dwg becomes plan.dxf there. A file already there under that name is deleted
            ' before SaveFile writes. DXF sources also pass through this conversion, so Explode
            ' applies to them too.
            If IO.File.Exists(tmpDXFFilePath) Then
                IO.File.Delete(tmpDXFFilePath)
            End If

            'DWG読み込み
            retException = cadPageData.LoadFile(dxfFilePath)

            '分解が指定されている場合
            If cadImportSettings.Explode Then
                '分解する
                cadPageData.Explode()
            End If

            '一時ディレクトリへ出力するファイルパスを変更
            If cadPageData.SaveFile(tmpDXFFilePath, CadPageData.FileFormats.Dxf, CadPageData.FileVersions.AutoCad2000, False) Is Nothing Then
                ' dxfFilePath is redirected only when SaveFile returns Nothing. Otherwise
                ' DirectDXFStream below reads the original source path.
                dxfFilePath = tmpDXFFilePath
            End If

        Catch ex As Exception

        Finally
            ' Dispose runs in Finally, so the CAD data is released even when loading, exploding or
            ' saving throws. Exceptions caught by this Try are not copied into retException.
            If cadPageData IsNot Nothing Then
                cadPageData.Dispose()
                cadPageData = Nothing
            End If
        End Try

        '// DXFStream取得
        Dim dxfStream As New DirectDXFStream()
        ' If the stream cannot load the file, no layer or shape is added and retFnc stays False.
        If dxfStream.LoadFile(dxfFilePath, Nothing) = True Then

            ShowStatusLabel(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 29))

            '// レイヤの取得・生成
            Dim backgroundLayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD.ToString()
            ' The CAD background layer is found by name or created. Its creation is recorded in
            ' the undo buffer so undo removes it.
            Dim layer As SdoLayer = page.Layers.ItemOfText(backgroundLayerKey, True)
            If layer Is Nothing Then
                layer = page.Layers.Add(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD, backgroundLayerKey)
                layer.Background = True
                layer.GroupName = Constants.LayerGroupNameOfCAD
                layer.Visible = True
                layer.Enabled = True
                layer.OwnerData = 1
                undoBuffer.AddLayer(SdoUndoActionTypes.Add, layer)
            End If


            '// DXFImporterの生成
            dxfImportPage = New SdoPage(page.Root)

            Dim dxfLoad As New DirectDXFforPage()
            ' The DXF is loaded into a separate SdoPage on the same root, so shapes can be
            ' filtered and restyled before they reach the real page. Load returns how many shapes
            ' it produced.
            Dim shapeCount As Integer = dxfLoad.Load(dxfImportPage, Nothing, "", -1, dxfStream, False, 0, 0)
            ' Zero shapes leaves retFnc False, so the caller warns even though no exception was
            ' set.
            If shapeCount = 0 Then
                '有効なシェイプがなにもない
                dxfImportPage = Nothing
            Else
                Dim groupShapes As New SdoShapeList()

                ' 文字はいらないわけでなったら、ここでgroupShapesには入れないようにする
                '// シェイプのコピー
                For Each fromShape As SdoShape In dxfImportPage.Shapes
                    ' Text shapes are skipped only when ExcludeText is set. Shapes of every other
                    ' type are copied.
                    If cadImportSettings.ExcludeText = False OrElse fromShape.ShapeType <> SdoShapeTypes.テキスト Then
                        Dim shape As SdoShape = page.Shapes.Add(fromShape.ShapeType, -1, -1)
                        shape.Import(fromShape)
                        ' Each copy is put on the CAD background layer, whatever layer it had in
                        ' the DXF.
                        shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD
                        ' Opacity scales the existing alpha. Example: an opaque line (A = 255) at
                        ' opacity 0.5 gives CInt(127.5) = 128. FromArgb needs the result within 0
                        ' to 255, so Opacity must stay within 0 to 1.
                        shape.LineColor = System.Drawing.Color.FromArgb(CInt(shape.LineColor.A * cadImportSettings.Opacity), shape.LineColor)
                        ' Print widths are cleared and the line width is set to 0 on every copied
                        ' shape.
                        shape.LinePrintWidth.Items.Clear()
                        shape.LineWidth = 0
                        shape.Refresh()
                        groupShapes.Add(shape)
                    End If
                Next

                '// シェイプグループ
                Dim groupShape As SdoShape = page.Shapes.AddGroup(groupShapes, PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD)
                ' The copies become one group on the CAD layer with GroupLocked set, so the
                ' drawing moves as a unit.
                groupShape.GroupLocked = True
                groupShape.NonSnapFlags = CType(-17, SdoShapeNonSnapFlags)

                '// 座標調整
                '// - 図面の中心が用紙の中心にくるよう
                Dim rect As SdoRectRegion = groupShape.RectRegion
                Dim vSize As SdoSize = page.PaperWorldSize
                Dim vPos As New SdoPoint((vSize.Width) / 2, _
                                        (vSize.Height) / 2)

                Dim vRectPos As New SdoPoint((rect.X1 + rect.X2) / 2, _
                                             (rect.Y1 + rect.Y2) / 2)

                ' The bounding-box centre of the group is moved onto the paper centre. Example:
                ' paper 420 × 297 has its centre at (210, 148.5). A box from (0, 0) to (100, 50)
                ' has its centre at (50, 25), so the offset is (160, 123.5).
                Dim offsetPos As New SdoPoint(-(vRectPos.X - vPos.X), _
                                              -(vRectPos.Y - vPos.Y))
                groupShape.MoveOffset(offsetPos)
                groupShape.Refresh()

                '// 戻り値を設定
                retFnc = True
            End If

            '一時ファイルの削除
            If isDWG AndAlso IO.File.Exists(tmpDXFFilePath) Then
                ' Deletion depends on isDWG, the flag taken from the original path before any
                ' redirect.
                IO.File.Delete(tmpDXFFilePath)
            End If

            ShowStatusLabel("")
        End If

        Return retFnc
    End Function

    '***********************************************************************************
    ' <summary>背景調整開始</summary>
    ' <param name="adjustValue">鯖調整オブジェクト</param>
    ' <remarks></remarks>
    ' <history>
    '   2010.04.27  背景調整表示変更hutei中
    ' </history>
    '***********************************************************************************
    Private Sub StartBackgroundAdjust(ByVal adjustValue As BackgroundAdjustValue, ByVal undoBuffer As SdoUndoBuffer)

        ' グリッドのスタイル（編集可否）
        Dim range As CellRange = _backgroundAdjustGrid.GetCellRange(BackgroundAdjustSheetRows.実寸値_横, 2, BackgroundAdjustSheetRows.実寸値_横, 2)
        ' Only the real-size cells for the directions being adjusted get the editable style.
        ' Example: with the vertical radio checked, the horizontal cell is locked and the vertical
        ' cell is editable.
        If _adjustHorizontalRadioButton.Checked OrElse _adjustBothRadioButton.Checked Then
            range.Style = _editableCs
        Else
            range.Style = _notEditableCs
        End If

        range = _backgroundAdjustGrid.GetCellRange(BackgroundAdjustSheetRows.実寸値_縦, 2, BackgroundAdjustSheetRows.実寸値_縦, 2)
        If _adjustVerticalRadioButton.Checked OrElse _adjustBothRadioButton.Checked Then
            range.Style = _editableCs
        Else
            range.Style = _notEditableCs
        End If

        ' The mode group stays disabled for the whole adjustment and is re-enabled by
        ' EndBackgroundAdjust.
        _adjustModeGroupBox.Enabled = False

        '-- 計測線が既に描かれていた場合はいったんクリアする
        DeleteMeasureShape(_sdoActivePage.UndoBuffers.Add())

        '計測バーレイヤーを再生成または再表示
        _measureLayerKey = Me.RestoreMeasureLayer(_measureLayerKey, undoBuffer)

        '-- 横足し取り用 シェイプ
        If _backGroundAdjustMode = BackgroundAdjustModeKeys.横 OrElse _backGroundAdjustMode = BackgroundAdjustModeKeys.両方 Then
            ' Bars follow _backGroundAdjustMode, while the cell styles above follow the radio
            ' buttons. A bar for an active direction is restored or created and its key kept. A
            ' bar for an inactive direction is removed and its key set to -1.
            _xMeasureShapeKey = RestoreMeasureShape(_xMeasureShapeKey, _measureLayerKey, ShapeLinkObjectTypeKeys.X計測バー, undoBuffer)
        Else
            If _sdoActivePage.Shapes.Contains(_xMeasureShapeKey) Then
                _sdoActivePage.Shapes.Remove(_xMeasureShapeKey, True)
            End If
            _xMeasureShapeKey = -1
        End If

        '-- 縦足し取り用 シェイプ
        If _backGroundAdjustMode = BackgroundAdjustModeKeys.縦 OrElse _backGroundAdjustMode = BackgroundAdjustModeKeys.両方 Then
            _yMeasureShapeKey = RestoreMeasureShape(_yMeasureShapeKey, _measureLayerKey, ShapeLinkObjectTypeKeys.Y計測バー, undoBuffer)
        Else
            If _sdoActivePage.Shapes.Contains(_yMeasureShapeKey) Then
                _sdoActivePage.Shapes.Remove(_yMeasureShapeKey, True)
            End If
            _yMeasureShapeKey = -1
        End If

        '-- 計測バーが１つでも存在する場合
        If _xMeasureShapeKey <> -1 OrElse _yMeasureShapeKey <> -1 Then
            '-- 位置 / 大きさをセット
            If _xMeasureShapeKey <> -1 AndAlso adjustValue.XMeasureShapeInfo IsNot Nothing Then
                ' A saved position is applied only when that bar exists and adjustValue holds info
                ' for it. Otherwise the bar keeps what RestoreMeasureShape gave it.
                SetMeasureShapePos(_xMeasureShapeKey, adjustValue.XMeasureShapeInfo, undoBuffer)
            End If
            If _yMeasureShapeKey <> -1 AndAlso adjustValue.YMeasureShapeInfo IsNot Nothing Then
                SetMeasureShapePos(_yMeasureShapeKey, adjustValue.YMeasureShapeInfo, undoBuffer)
            End If

            If _xMeasureShapeKey <> -1 Then
                ' Focus goes to the horizontal real-size row when the X bar exists, and to the
                ' vertical row otherwise.
                _backgroundAdjustGrid.Select(BackgroundAdjustSheetRows.実寸値_横, _backgroundAdjustGrid.Rows.Fixed)
            Else
                _backgroundAdjustGrid.Select(BackgroundAdjustSheetRows.実寸値_縦, _backgroundAdjustGrid.Rows.Fixed)
            End If
        Else
            ' Shown only when both measure keys ended up as -1 after the restore step.
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 30), _
                              Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    '***********************************************************************************
    ' <summary>背景調整終了</summary>
    ' <param name="undoBuffer">アンドゥバッファ</param>
    ' <remarks></remarks>
    ' <history>
    '   2010.04.27  背景調整表示変更hutei中
    ' </history>
    '***********************************************************************************
    Private Sub EndBackgroundAdjust(ByVal undoBuffer As SdoUndoBuffer)

        '-- 背景取込前の計測シェイプ状態に戻る
        Dim measureLayer As SdoLayer = Me.GetMeasureLayer(_measureLayerKey)

        ' The layer is hidden only if it exists and is visible, with its prior state recorded for
        ' undo first. An already hidden layer adds no undo entry.
        If measureLayer IsNot Nothing AndAlso measureLayer.Visible <> False Then
            undoBuffer.AddLayer(SdoUndoActionTypes.Edit, measureLayer)

            measureLayer.Visible = False
        End If

        _adjustModeGroupBox.Enabled = True
    End Sub

    '***********************************************************************************
    ' <summary>補正値の読み込み</summary>
    ' <param name="adjustValue">補正値オブジェクト</param>
    ' <remarks></remarks>
    ' <history>
    '   2010.06.09  「背景図のインポート中に正確に背景を取り込む」
    ' </history>
    '***********************************************************************************
    Private Sub LoadBackgroundAdjustValue(ByVal adjustValue As BackgroundAdjustValue)

        '-- 計測サイズ
        With _backgroundAdjustGrid
            ' CellChanged is detached while the cells are written and reattached at the end, so
            ' filling the grid does not run the cell-edit handler.
            RemoveHandler .CellChanged, AddressOf _backgroundAdjustGrid_CellChanged

            ' A negative measure means nothing has been measured yet. In that case the grid is
            ' disabled, and Start is enabled only when a picture background layer is in use.
            If adjustValue.WidthMeasure >= 0 AndAlso adjustValue.HeightMeasure >= 0 Then
                _backgroundAdjustStartButton.Enabled = False
                .Enabled = True

                .Styles.Fixed.ForeColor = SystemColors.ControlText
                _editableCs.BackColor = SystemColors.Window
                _editableCs.ForeColor = SystemColors.WindowText


                'バインドと分母チェックを同処理内にて
                Dim sandFlg As Boolean = False
                ' OK is enabled only when both scales are non-zero, so a zero divisor cannot be
                ' confirmed.
                If adjustValue.WidthScale <> 0 AndAlso adjustValue.HeightScale <> 0 Then
                    sandFlg = True
                End If

                _backgroundAdjustOkButton.Enabled = sandFlg
                _backgroundAdjustCancelButton.Enabled = True

            Else
                _backgroundAdjustStartButton.Enabled = IsBackgroundShape(_sdoActivePage, LayerOwnerDatas.BackgroundPicture)
                .Styles.Fixed.ForeColor = SystemColors.GrayText
                _editableCs.BackColor = SystemColors.Control
                _editableCs.ForeColor = SystemColors.GrayText
                .Enabled = False
                _backgroundAdjustOkButton.Enabled = False
                _backgroundAdjustCancelButton.Enabled = False
            End If

            ' Measures show four decimals with thousands grouping after
            ' SdoPoint.GetRoundPointValue. A negative measure shows an empty cell.
            .Item(BackgroundAdjustSheetRows.計測値_横, 2) = If(adjustValue.WidthMeasure >= 0, SdoPoint.GetRoundPointValue(adjustValue.WidthMeasure).ToString("#,##0.0000"), "")
            .Item(BackgroundAdjustSheetRows.計測値_縦, 2) = If(adjustValue.HeightMeasure >= 0, SdoPoint.GetRoundPointValue(adjustValue.HeightMeasure).ToString("#,##0.0000"), "")
            ' Real sizes are stored as strings, converted to decimal and shown with no decimals.
            ' Nothing or an empty string gives an empty cell.
            .Item(BackgroundAdjustSheetRows.実寸値_横, 2) = If(adjustValue.WidthReal IsNot Nothing AndAlso adjustValue.WidthReal <> "", Belnedex.Utilities.ConvertValue.ToDecimal(adjustValue.WidthReal).ToString("#,##0"), "")
            .Item(BackgroundAdjustSheetRows.実寸値_縦, 2) = If(adjustValue.HeightReal IsNot Nothing AndAlso adjustValue.HeightReal <> "", Belnedex.Utilities.ConvertValue.ToDecimal(adjustValue.HeightReal).ToString("#,##0"), "")
            ' Scales are rounded half away from zero to five places, so 1.2345678 shows as
            ' 1.23457. A zero or negative scale shows an empty cell.
            .Item(BackgroundAdjustSheetRows.拡大率_横, 2) = If(adjustValue.WidthScale > 0, Math.Round(adjustValue.WidthScale, 5, MidpointRounding.AwayFromZero).ToString("#,##0.00000"), "")
            .Item(BackgroundAdjustSheetRows.拡大率_縦, 2) = If(adjustValue.HeightScale > 0, Math.Round(adjustValue.HeightScale, 5, MidpointRounding.AwayFromZero).ToString("#,##0.00000"), "")
            AddHandler .CellChanged, AddressOf _backgroundAdjustGrid_CellChanged
        End With
    End Sub
#End Region

#Region "Properties"
#End Region

End Class
End Namespace
