' Prints a landscape system diagram one page at a time. The left square holds the drawing of the
' selected tubing systems, rendered from an off-screen drawing page. The right column holds tables
' of sizes, checks, parts and wiring. The constructor builds the fonts, the off-screen page and
' the lists of systems and diagram types to print, and PrintPageEventHandler then runs once per
' page. Progress across pages is kept in _lastPrintedBlockKey, which relies on PrintBlockKeys
' being declared in printing order. _lastPageBreak notices a block that fails to fit twice in a
' row, and Reset rewinds the counters so the same object can print again.
Option Strict On
Option Explicit On

Imports System.Drawing.Printing
Imports System.Math
Imports Belnedex.DrawingObjects
Imports Talvato.CalculationObjects
Imports System.Windows.Forms
Imports Belnedex.Utilities
Imports Lorvolin.PpgGlobalModule


Namespace PrintObjects
    Partial Public Class PrintSystemDiagram
        Inherits PrintDocumentBase


        ''' <summary>
        ''' 電源配線配線記号1枠(2行2段）の最大幅
        ''' </summary>
        Private Const _maxPowerSupplyWiringWidthCount As Integer = 6

        ''' <summary>
        ''' [－]文字列
        ''' </summary>
        Private Const _brankString As String = "－"

        ''' <summary>
        ''' Number of systems per row; the row count in the constructor uses the literal 4 rather
        ''' than this constant.
        ''' </summary>
        Protected Const _rowSystemCount As Integer = 4

        ''' <summary>
        ''' No.列の表示文字(設備概要以降)
        ''' </summary>
        Private Const _noCountString As String = "-"

        Private Const _pageHeader As String = "S - "

        ''' <summary>
        ''' 描画領域
        ''' </summary>
        Private _graphArea As RectangleF = New RectangleF()

        ''' <summary>
        ''' 表形式の一覧領域
        ''' </summary>
        Protected _infoArea As RectangleF = New RectangleF()

        ''' <summary>
        ''' 文字列の大きさ
        ''' </summary>
        Protected _textSize As SizeF

        Protected _currentY As Single

        Private _currentX As Single

        ''' <summary>
        ''' Width of "M" in the normal font, measured on each page and used as a one-character
        ''' indent.
        ''' </summary>
        Protected _normalFontWidth As Single
        ''' <summary>
        ''' Line pitch, taken as 1.2 times the measured height of "M".
        ''' </summary>
        Protected _normalFontHeight As Single
        ''' <summary>
        ''' Top padding inside a line, taken as 0.15 times the measured height of "M".
        ''' </summary>
        Protected _normalFontMarginTop As Single


        '表の高さ
        Protected _currentTableUnderLine As Single
        Protected _currentTableTopLine As Single


        ''' <summary>
        ''' 印刷マージン
        ''' </summary>
        Private Const _printMargin As Integer = 40

        ''' <summary>
        ''' The print item whose details name the systems and diagram types to print; it is also
        ''' asked to lay out the shapes on the page.
        ''' </summary>
        Private _printItem As DocumentObjects.SystemDiaglamPrintItem = Nothing
        Private _sdoWrapper As PrintingSdoWrapper = Nothing
        Private _sdoPage As SdoPage = Nothing

        ''' <summary>
        ''' Zero-size panel that serves as the off-screen page's owner container; it is never added
        ''' to a form here.
        ''' </summary>
        Private _dummyContainer As Panel = Nothing

        ''' <summary>
        ''' Systems that at least one print detail refers to, keyed 0, 1, 2 ... in the order they
        ''' appear in the document's TubingSystems.
        ''' </summary>
        Protected _usedTubingSystems As SortedList(Of Integer, DocumentObjects.TubingSystem)
        ''' <summary>
        ''' Distinct diagram types among the print details, in first-seen order; they decide which
        ''' groups of information blocks are printed.
        ''' </summary>
        Private _usedDiagrams As List(Of InputModeTypes)

        ''' <summary>
        ''' Number of rows when systems are grouped in fours, with extra slots for UX systems in 国内
        ''' mode; it is at least 1.
        ''' </summary>
        Protected _rowCount As Integer = 1
        Private _systemIndex As Integer = 0

        ''' <summary>
        ''' Highest block already printed, compared with the &lt; operator, so the blocks of a later
        ''' page resume after it.
        ''' </summary>
        Private _lastPrintedBlockKey As PrintBlockKeys = PrintBlockKeys.None
        ''' <summary>
        ''' Block that caused the most recent page break; if the same block fails to fit again on
        ''' the next page, printing is cancelled instead of adding blank pages without end.
        ''' </summary>
        Private _lastPageBreak As PrintBlockKeys = PrintBlockKeys.None

        ''' <summary>
        ''' 印刷クラスのコンストラクタ
        ''' </summary>
        ''' <param name="root">アプリケーション全体の処理</param>
        Public Sub New(ByVal root As Root, ByVal printItem As DocumentObjects.SystemDiaglamPrintItem)
            ' The base class receives the item's text, which presumably serves as the document
            ' name.
            MyBase.New(root, printItem.Text)

            _printItem = printItem
            _pageNumber = 0
            _systemIndex = 0

            'フォントサイズ
            Dim titleFontSizeText As String = _document.Root.TextManager.GetText(TextResourceKeys.DefaultPrintTitleFontSize)
            Dim normalFontSizeText As String = _document.Root.TextManager.GetText(TextResourceKeys.DefaultPrintKeitouzuFontSize)
            ' CSng parses with the current culture, so the resource text, written with ".", is
            ' rewritten first. For example, "9.5" becomes "9,5" under a comma-decimal culture and
            ' still parses as 9.5.
            Dim nf As System.Globalization.NumberFormatInfo = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat
            If nf.NumberDecimalSeparator <> "." Then
                titleFontSizeText = titleFontSizeText.Replace(".", nf.NumberDecimalSeparator)
                normalFontSizeText = normalFontSizeText.Replace(".", nf.NumberDecimalSeparator)
            End If
            ' Both sizes are scaled by the same GetFontRate factor, so title and body keep their
            ' ratio.
            Dim titleFontSize As Single = (CSng(titleFontSizeText) * GetFontRate())
            Dim normalFontSize As Single = (CSng(normalFontSizeText) * GetFontRate())

            'タイトルのフォントを設定
            _titleFont.Dispose()
            _titleFont = New Font(_root.TextManager.GetText(TextResourceKeys.DefaultPrintFont), titleFontSize)
            '通常の文字列のフォントを設定
            _normalFont.Dispose()
            _normalFont = New Font(_root.TextManager.GetText(TextResourceKeys.DefaultPrintFont), normalFontSize)
            '印刷用紙設定を横に変更
            _pd.DefaultPageSettings.Landscape = True

            ' The page needs an owner container before InitializeSdoPage and Activate run, so the
            ' panel is created first.
            _dummyContainer = New Panel()
            _dummyContainer.Size = New System.Drawing.Size()

            _sdoWrapper = New PrintingSdoWrapper(root, _printItem)
            _sdoPage = New SdoPage(_sdoWrapper.Sdo)
            _sdoPage.OwnerContainer = _dummyContainer
            _sdoPage.Tag = printItem.Details(0).TubingSystem '印刷対象データが単体であることを前提としている事に注意!（v19.12)
            _sdoWrapper.InitializeSdoPage(_sdoPage)
            ' The paper is widened by _printMargin (40 units), the same margin that
            ' PrintPageEventHandler later passes to InitShapes.
            _sdoPage.PaperOriginalSize = New System.Drawing.Size(_sdoPage.PaperOriginalSize.Width + _printMargin, _sdoPage.PaperOriginalSize.Height)
            _sdoPage.Activate()
            _sdoWrapper.ActivePage = _sdoPage
            ' The grid layer and function points are editing aids, so they are hidden for
            ' printing; the grid is hidden again on each page before drawing.
            _sdoPage.Layers(ReservedLayerKeys.Grid).Visible = False

            For Each layer As SdoLayer In _sdoPage.Layers
                layer.FunctionPointsVisible = False
            Next layer

            _usedDiagrams = New List(Of InputModeTypes)
            For Each detail As DocumentObjects.PrintItemDetail In _printItem.Details
                ' Contains keeps the list free of duplicates when several details share a diagram
                ' type.
                If _usedDiagrams.Contains(detail.Type) = False Then
                    _usedDiagrams.Add(detail.Type)
                End If
            Next detail

            Dim japanUxTubingSystemCount = 0

            _usedTubingSystems = New SortedList(Of Integer, DocumentObjects.TubingSystem)()
            ' Systems are visited in document order, so the keys of _usedTubingSystems follow that
            ' order and not the order of the print details.
            For Each system As DocumentObjects.TubingSystem In _document.TubingSystems
                'MS3 Renewal systemでガス側サイズ記入無しの場合はopenプロシージャを呼んでガス側サイズをセットする(One piece renewalに変更の可能性有り)
                If Not _usedTubingSystems.ContainsValue(system) Then
                    ' A renewal system with no gas size on any tube gets AfterOpenProcedure. This
                    ' check runs for every document system not yet collected, including systems
                    ' that no print detail refers to.
                    If _root.RenewalSupported AndAlso system.OperationMode = OperationModeKeys.リニューアル Then
                        Dim GasSizeCount As Integer = 0
                        For Each tube As DocumentObjects.Tube In system.Tubes
                            If tube.GazSizeText IsNot Nothing Then GasSizeCount += 1
                        Next tube
                        If GasSizeCount = 0 Then
                            system.AfterOpenProcedure()
                        End If
                    End If

                    For Each itemDetail As DocumentObjects.PrintItemDetail In _printItem.Details
                        If itemDetail.TubingSystem Is system Then
                            ' The next free key is always the current Count, so entries get
                            ' consecutive keys starting at zero.
                            If Not _usedTubingSystems.ContainsKey(_usedTubingSystems.Count) Then
                                _usedTubingSystems.Add(_usedTubingSystems.Count, system)
                            End If

                            ' In 国内 mode the scan of details stops at the first match. A system
                            ' flagged IsUXEquipment1600 adds one more to the UX count, so it takes
                            ' two slots in the row calculation.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                'Renewal

                                If system.IsUXEquipment1600 = False Then Exit For
                                ' UXステップ数加算。
                                japanUxTubingSystemCount += 1

                                Exit For
                            End If
                        End If
                    Next itemDetail
                End If

            Next system

            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' The count is rounded up to rows of four; integer division truncates toward
                    ' zero. With 5 systems, 2 of them UX: 1 + (5 - 1 + 2) \ 4 = 1 + 1 = 2. With no
                    ' systems: 1 + (-1) \ 4 = 1 + 0 = 1.
                    _rowCount = 1 + (_usedTubingSystems.Count - 1 + japanUxTubingSystemCount) \ 4
                Case Root.ApplicationModeKeys.海外版
                    ' 海外版 mode ignores UX systems: 5 systems give 1 + 4 \ 4 = 2 rows, and 4
                    ' systems give 1 + 3 \ 4 = 1 row.
                    _rowCount = 1 + (_usedTubingSystems.Count - 1) \ 4
            End Select

            '次にプリントされる項目
            _lastPrintedBlockKey = PrintBlockKeys.None
        End Sub

        ''' <summary>
        ''' Rewinds paging so the next print or preview starts again at page 1 with the first block;
        ''' _lastPageBreak is left as it is.
        ''' </summary>
        Public Sub Reset()
            _pageNumber = 0
            _systemIndex = 0
            _lastPrintedBlockKey = PrintBlockKeys.None
        End Sub

#Region "印刷"
        ''' <summary>
        ''' ページ印刷用のクラス
        ''' </summary>
        ''' <param name="sender">未使用</param>
        ''' <param name="e">印刷用パラメータ</param>
        Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)

            '描画できる領域を取得
            Dim drawArea As RectangleF = Me.GetDrawArea(e)
            ' The unit is saved because the drawing step switches to pixels, and the text blocks
            ' drawn afterwards expect the original unit.
            Dim pageUnitTemp As GraphicsUnit = e.Graphics.PageUnit

            'ページ番号を加算(初期表示はゼロなので1から始まる)
            _pageNumber += 1

            '文字列のサイズを事前に測っておく
            _textSize = e.Graphics.MeasureString("M", _normalFont)
            ' "M" serves as a reference glyph; its size is measured per page because each page
            ' gets its own Graphics.
            _normalFontWidth = _textSize.Width
            _normalFontHeight = _textSize.Height * 1.2!
            _normalFontMarginTop = _textSize.Height * 0.15!

            '描画領域の設定
            _graphArea = New RectangleF(drawArea.Left, drawArea.Top + drawArea.Height * 0.03!, drawArea.Height * 0.94!, drawArea.Height * 0.94!)
            '印刷内容設定領域領域の設定
            _infoArea = New RectangleF(_graphArea.Right + 10, drawArea.Top + drawArea.Height * 0.02!, drawArea.Width - _graphArea.Width - 10, drawArea.Height * 0.96F)

            ' Starts true and can only turn false; one refrigerant detail whose tubes total zero
            ' length is enough to show the notice below the drawing.
            Dim isLengthEntered As Boolean = True
            Dim isRefrigerantTubing As Boolean = False

            ' The full drawing is rendered on page 1. On later pages it is rendered only when the
            ' configured print mode is 系統図; otherwise a centred resource text takes its place.
            If _pageNumber = 1 Or _root.AppConfig.SystemDiagramPrintMode = SystemDiagramPrintModeKeys.系統図 Then

                Dim page As SdoPage = _sdoWrapper.ActivePage
                Me._printItem.InitShapes(page.Shapes, _sdoWrapper.ActivePage, CType(_printMargin, Single))

                For Each detail As DocumentObjects.PrintItemDetail In Me._printItem.Details
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            ' Details whose system lacks the field required in the current mode
                            ' (NameComment in 国内, OutdoorUnitDivision in 海外版) are skipped
                            ' entirely: no length check and no label.
                            If detail.TubingSystem.NameComment Is Nothing Then Continue For
                        Case Root.ApplicationModeKeys.海外版
                            If detail.TubingSystem.OutdoorUnitDivision Is Nothing Then Continue For
                    End Select

                    '冷媒配管系のみ計算（どこにも存在するケースも有り得る）
                    If detail.Type = InputModeTypes.冷媒配管 Then
                        isRefrigerantTubing = True

                        If isLengthEntered Then
                            '配管が全く引かれていないケース？
                            Dim totalLength As Decimal = 0.0D
                            ' Lengths are added as Decimal, so a total of exactly zero can be
                            ' tested reliably; a zero total means no tube has a length entered.
                            For Each tube As DocumentObjects.Tube In detail.TubingSystem.Tubes
                                totalLength += CType(tube.Length, Decimal)
                            Next tube
                            If totalLength = 0.0D Then
                                isLengthEntered = False
                            End If
                        End If
                    End If

                    If detail.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
                        'the rectangle head
                        Dim rect As Belnedex.DrawingObjects.SdoRectRegion = detail.TubingSystem.BorderRect
                        ' The label is the system's 1-based position in its collection, padded to
                        ' two digits, followed by the detail text. For example, index 2 gives
                        ' "[03] " plus the text.
                        Dim text As String = "[" & (detail.TubingSystem.OwnerCollection.IndexOf(detail.TubingSystem) + 1).ToString("00") & "] " & detail.Text
                        Dim drawingText As SdoTextShape = page.Shapes.AddText(rect.X1, rect.Y2, text, -1)
                        Dim originText As SdoTextShape = detail.TubingSystem.NameComment.Shape
                        Dim diff As New SdoPoint(0, 0)

                        ' The offset of the original name comment from the border's top-left
                        ' corner is kept, so the printed label sits in the same place relative to
                        ' its system.
                        diff.X = originText.Pin.X - rect.X1
                        '図面座標はY上向きが正のため、注意が必要!
                        diff.Y = rect.Y2 - originText.Pin.Y

                        'pinnの設定については、まだまだ暫定対応につき、微妙にずれが生じる可能性あり)
                        drawingText.Pin = New SdoPoint(detail.Point.X + diff.X, ((_printItem.BlockCount * 200) - detail.Point.Y) - diff.Y)
                        ' Pin type, font, size, colour and style are copied from the original
                        ' comment. The paper fill lets the label mask lines behind it, and the
                        ' Information layer keeps it with the other annotations.
                        drawingText.PinType = originText.PinType
                        drawingText.TextFontName = originText.TextFontName
                        drawingText.TextFontHeight = originText.TextFontHeight
                        drawingText.TextColor = originText.TextColor
                        drawingText.TextFontStyle = originText.TextFontStyle
                        drawingText.FillColor = SpgDrawingConfig.PaperColor
                        drawingText.LayerKey = ReservedLayerKeys.Information
                        drawingText.Refresh()
                    End If
                Next detail

                page.Layers(ReservedLayerKeys.Grid).Visible = False

                '電通管・バランス管
                If _root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide Then
                    page.Layers(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = False
                End If

                '端子台
                If _root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Hide Then
                    page.Layers(ReservedLayerKeys.TerminalConnection).Visible = False
                End If

                '電源情報
                If _root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Hide Then
                    page.Layers(ReservedLayerKeys.PowerInformation).Visible = False
                End If


                ' Renewalの縦サイズ検証
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    ' Zero is used as the "not yet set" marker while the loop searches for the
                    ' smallest Pin.Y, which is the lowest shape on the page.
                    Dim maxY As Double = 0.0R
                    For Each shape As SdoShape In Me._sdoWrapper.ActivePage.Shapes
                        If maxY = 0.0R Then
                            maxY = shape.Pin.Y
                        Else
                            If shape.Pin.Y < maxY Then maxY = shape.Pin.Y
                        End If
                    Next shape

                    ' The number of used rows is BlockCount minus the blocks of 200 units below
                    ' the lowest shape, capped at BlockCount. For example, BlockCount 4 and a
                    ' lowest Y of 250 give 4 - 250 \ 200 = 4 - 1 = 3.
                    Dim rowCount As Integer = _printItem.BlockCount - CInt(maxY) \ 200
                    rowCount = Min(Me._printItem.BlockCount, rowCount)
                    Dim delta As Single = Me._graphArea.Width / _printItem.BlockCount
                    ' This is how many block-sized rows fit in the height at the current width.
                    ' While the area is still square, it equals BlockCount: with width and height
                    ' both 752 and 4 blocks, delta is 188 and the result is 4.
                    Dim desirableRowCount As Single = Me._graphArea.Height / delta

                    ' When the rows need more height than fits, the width is shrunk by the ratio.
                    ' A partial layout gets a quarter row of slack. For example, 4 rows against a
                    ' desirable 3 make the width three quarters of its value.
                    If rowCount > desirableRowCount Then
                        Dim correctRowCount As Single = rowCount
                        If rowCount < _printItem.BlockCount Then
                            correctRowCount = rowCount + 0.25F
                        End If
                        Me._graphArea.Width *= (desirableRowCount / correctRowCount)
                    End If
                End If

                Dim g As System.Drawing.Graphics = e.Graphics
                ' Clipping keeps the shapes inside the square, and the switch to pixels lets the
                ' device surface work in printer dots.
                g.SetClip(_graphArea)
                g.PageUnit = GraphicsUnit.Pixel
                ' Page units are converted to pixels by multiplying by DPI/100. DpiY is used for
                ' both sides, so the surface stays square like the area.
                Dim ds As SdoDeviceSurface = New SdoDeviceSurface(g, New SizeF(_graphArea.Width * g.DpiY / 100.0F, _graphArea.Width * g.DpiY / 100.0F))
                Dim sdd As SdoDevice = New SdoDevice(ds, False)

                ' The view covers the paper plus 20 world units in each dimension. Its left-top
                ' corner is placed at Y = height because world Y increases upward.
                sdd.ViewWorldSize = New SdoSize(page.PaperWorldSize.Width + 20.0R, page.PaperWorldSize.Height + 20.0R)
                sdd.ViewWorldLeftTop = New SdoPoint(0, sdd.ViewWorldSize.Height)
                ' The origin moves to the square's top-left corner in pixels, so shapes draw
                ' inside the clipped region.
                g.TranslateTransform(_graphArea.Left * g.DpiX / 100.0F, _graphArea.Top * g.DpiY / 100.0F)

                Dim args As SdoShapeDrawArgs = New SdoShapeDrawArgs(sdd)
                args.ShapeColor = System.Drawing.Color.Empty
                args.LineWidthDraw = True
                args.PaperColorRightDarkMode = SdoColorRightDarkModes.OuterPrintMode
                ' An empty ShapeColor leaves each shape's own colours in place, and LineWidthDraw
                ' keeps the line widths of the drawing.
                page.Shapes.Draw(args)
                g.ResetClip()

                page = Nothing

                ' The unit is restored and the transform reset before the border, titles and
                ' tables are drawn in page units.
                e.Graphics.PageUnit = pageUnitTemp
                e.Graphics.ResetTransform()

            Else
                'String for DR55/13/35
                Dim text As String = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 38)
                ' The replacement text is centred in the square in both directions.
                _textSize = e.Graphics.MeasureString(text, _normalFont)
                e.Graphics.DrawString(text, _normalFont, Brushes.Black, _graphArea.Left + (_graphArea.Width - _textSize.Width) / 2.0F, _graphArea.Top + (_graphArea.Height - _textSize.Height) / 2.0F)
            End If

            ' The border is drawn in both cases, so the square always appears with a frame.
            e.Graphics.DrawRectangle(_linePen, _graphArea.Left, _graphArea.Top, _graphArea.Width, _graphArea.Height)

            ' Add Renewal
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                If isRefrigerantTubing Then
                    ' In 国内 mode, when refrigerant tubing is printed and some system has no length
                    ' entered, a notice goes half a line below the square, indented by one
                    ' character width.
                    If Not isLengthEntered Then
                        Dim text As String = "配管長が入力されていません。実際に施工される配管長によっては、配管サイズアップが必要となる場合があります。予めご了承ください。"
                        _textSize = e.Graphics.MeasureString(text, _normalFont)
                        e.Graphics.DrawString(text, _normalFont, Brushes.Black, _graphArea.Left + _normalFontWidth, _graphArea.Bottom + _normalFontHeight / 2.0F)
                    End If
                End If
            End If
            ' End


            '図の情報を印字していく
            SetTitle(e)

            'バージョン管理項目を書き込み
            SetVersionInfo(e)

            '冷媒配管系
            If _usedDiagrams.Contains(InputModeTypes.冷媒配管) Then
                ' The limit-density and note blocks are drawn without a fit check. Once the key
                ' passes them, later pages skip them.
                If _lastPrintedBlockKey < PrintBlockKeys.限界濃度 Then
                    SetLimitDensity(e)
                    _lastPrintedBlockKey = PrintBlockKeys.限界濃度
                End If
            End If

            If _lastPrintedBlockKey < PrintBlockKeys.備考 Then
                SetNote(e)
                _lastPrintedBlockKey = PrintBlockKeys.備考
                ' After the note, any earlier break marker is cleared, so the first block on a
                ' continuation page gets its own fit attempt.
                _lastPageBreak = PrintBlockKeys.None
            End If

            ' One warning text serves every block that fails to fit twice; it tells the user to
            ' reduce the systems in the print item.
            Dim printHasMorePageErrorMessage As String = "印刷項目：" + _printItem.Text + ControlChars.CrLf +
                                                         "系統が多すぎるため情報欄の出力が出来ませんでした。" + ControlChars.CrLf +
                                                         "[系統図印刷項目の編集]をご確認ください。"

            If _usedDiagrams.Contains(InputModeTypes.冷媒配管) Then
                '配管サイズ
                If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_配管サイズ) Then
                    If _lastPrintedBlockKey < PrintBlockKeys.配管サイズ Then
                        ' Each block uses the same two-step pattern. The call with True is used
                        ' only for the bottom Y it returns. Only when that Y is within
                        ' _infoArea.Bottom is the block drawn with False and its key recorded.
                        ' Otherwise, the page ends and the block is retried on a fresh page.
                        If SetTubingSize(e, True) <= _infoArea.Bottom Then
                            SetTubingSize(e, False)
                            _lastPrintedBlockKey = PrintBlockKeys.配管サイズ
                            _lastPageBreak = PrintBlockKeys.None
                        Else
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                ' If the previous page also broke at this block, it did not fit
                                ' even at the top of a fresh column. The warning is shown and
                                ' printing is cancelled rather than emitting more pages. For this
                                ' block the check applies only in 国内 mode.
                                If _lastPageBreak = PrintBlockKeys.配管サイズ Then
                                    MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    e.Cancel = True
                                    Exit Sub
                                End If
                            End If
                            _lastPageBreak = PrintBlockKeys.配管サイズ
                            e.HasMorePages = True
                            Exit Sub
                        End If
                    End If

                    ' Renewal blocks appear only when the application supports renewal, and their
                    ' set and order differ by mode.
                    If _root.RenewalSupported Then

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                ' 配管サイズとりかえ
                                If _lastPrintedBlockKey < PrintBlockKeys.Renewal_配管サイズ Then
                                    If SetRenewalTubingSize(e, True) <= _infoArea.Bottom Then
                                        SetRenewalTubingSize(e, False)
                                        _lastPrintedBlockKey = PrintBlockKeys.Renewal_配管サイズ
                                        _lastPageBreak = PrintBlockKeys.None
                                    Else
                                        If _lastPageBreak = PrintBlockKeys.Renewal_配管サイズ Then
                                            MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            e.Cancel = True
                                            Exit Sub
                                        End If
                                        _lastPageBreak = PrintBlockKeys.Renewal_配管サイズ
                                        e.HasMorePages = True
                                        Exit Sub
                                    End If
                                End If

                                ' 配管サイズとりかえ判定
                                If _lastPrintedBlockKey < PrintBlockKeys.Renewal_配管サイズ判定結果 Then
                                    If SetRenewalSizeJudgeResult(e, True) <= _infoArea.Bottom Then
                                        SetRenewalSizeJudgeResult(e, False)
                                        _lastPrintedBlockKey = PrintBlockKeys.Renewal_配管サイズ判定結果
                                    Else
                                        ' A break here records the marker but has no
                                        ' repeated-break check. The oil block below records
                                        ' neither the marker nor the check.
                                        _lastPageBreak = PrintBlockKeys.Renewal_配管サイズ判定結果
                                        e.HasMorePages = True
                                        Exit Sub
                                    End If
                                End If

                                ' 冷凍機油追加チャージ量(7行)
                                If _lastPrintedBlockKey < PrintBlockKeys.Renewal_冷凍機油追加チャージ量 Then
                                    If SetRenewalOilAddVolumes(e, True) <= _infoArea.Bottom Then
                                        SetRenewalOilAddVolumes(e, False)
                                        _lastPrintedBlockKey = PrintBlockKeys.Renewal_冷凍機油追加チャージ量
                                    Else
                                        e.HasMorePages = True
                                        Exit Sub
                                    End If
                                End If

                            Case Root.ApplicationModeKeys.海外版
                                'ガスサイズ3行
                                If SetRenewalTubingSize(e, True) <= _infoArea.Bottom Then
                                    SetRenewalTubingSize(e, False)
                                    _lastPrintedBlockKey = PrintBlockKeys.配管サイズ
                                Else
                                    e.HasMorePages = True
                                    Exit Sub
                                End If

                                'リニューアル判定5行
                                If SetRenewalSizeJudgeResult(e, True) <= _infoArea.Bottom Then
                                    SetRenewalSizeJudgeResult(e, False)
                                    _lastPrintedBlockKey = PrintBlockKeys.配管サイズ
                                Else
                                    e.HasMorePages = True
                                    Exit Sub
                                End If

                                If SetRenewalOilAddVolumes(e, True) <= _infoArea.Bottom Then
                                    SetRenewalOilAddVolumes(e, False)
                                    _lastPrintedBlockKey = PrintBlockKeys.配管サイズ
                                Else
                                    e.HasMorePages = True
                                    Exit Sub
                                End If

                        End Select

                    End If
                End If

                ' MeverMS3 Oil Add volume
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _lastPrintedBlockKey < PrintBlockKeys.Renewal_冷凍機油追加チャージ量 Then
                    ' In 海外版 mode this block takes the renewal oil key, which that mode never
                    ' prints, so a continuation page skips it and the blocks before it.
                    If SetMS3OilAddVolumes(e, True) <= _infoArea.Bottom Then
                        SetMS3OilAddVolumes(e, False)
                        _lastPrintedBlockKey = PrintBlockKeys.Renewal_冷凍機油追加チャージ量
                    Else
                        e.HasMorePages = True
                        Exit Sub
                    End If
                End If
                '/MeverMS3 Oil Add volume

                '配管長チェック
                If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_配管長チェック) Then
                    If _lastPrintedBlockKey < PrintBlockKeys.配管長チェック Then
                        ' The tubing length check ends the page just as the size block does; its
                        ' repeated-break cancel applies only in 国内 mode.
                        If SetRefrigerantTubingLength(e, True) <= _infoArea.Bottom Then
                            SetRefrigerantTubingLength(e, False)
                            _lastPrintedBlockKey = PrintBlockKeys.配管長チェック
                            _lastPageBreak = PrintBlockKeys.None
                        Else
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                If _lastPageBreak = PrintBlockKeys.配管長チェック Then
                                    MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    e.Cancel = True
                                    Exit Sub
                                End If
                            End If
                            _lastPageBreak = PrintBlockKeys.配管長チェック
                            e.HasMorePages = True
                            Exit Sub
                        End If
                    End If
                End If

                '継手一覧
                If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_継ぎ手一覧) Then
                    If _lastPrintedBlockKey < PrintBlockKeys.継手リスト Then
                        'リストは縦長が故、細切れにすると解りにくい上、ページだしの判定コストも掛かるので1リスト丸々プリントする
                        If SetJointType(e, True) <= _infoArea.Bottom Then
                            SetJointType(e, False)
                            _lastPrintedBlockKey = PrintBlockKeys.継手リスト
                            _lastPageBreak = PrintBlockKeys.None
                        Else
                            If _lastPageBreak = PrintBlockKeys.継手リスト Then
                                MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                e.Cancel = True
                                Exit Sub
                            End If
                            _lastPageBreak = PrintBlockKeys.継手リスト
                            e.HasMorePages = True
                            Exit Sub
                        End If
                    End If
                End If

                '機器一覧
                If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_機器一覧) Then
                    If _lastPrintedBlockKey < PrintBlockKeys.機器リスト Then
                        ' Unlike the earlier blocks, a successful unit list does not clear
                        ' _lastPageBreak.
                        If SetUnitList(e, True) <= _infoArea.Bottom Then
                            SetUnitList(e, False)
                            _lastPrintedBlockKey = PrintBlockKeys.機器リスト
                        Else
                            If _lastPageBreak = PrintBlockKeys.機器リスト Then
                                MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                e.Cancel = True
                                Exit Sub
                            End If
                            _lastPageBreak = PrintBlockKeys.機器リスト
                            e.HasMorePages = True
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' The control-wiring blocks print only when some detail uses that diagram type, and
            ' each section can be switched off in configuration.
            If _usedDiagrams.Contains(InputModeTypes.操作配線) Then
                If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.操作配線_線種) Then
                    If _lastPrintedBlockKey < PrintBlockKeys.操作配線線種 Then
                        If SetControlWireType(e, True) <= _infoArea.Bottom Then
                            SetControlWireType(e, False)
                            _lastPrintedBlockKey = PrintBlockKeys.操作配線線種
                        Else
                            If _lastPageBreak = PrintBlockKeys.操作配線線種 Then
                                MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                e.Cancel = True
                                Exit Sub
                            End If
                            _lastPageBreak = PrintBlockKeys.操作配線線種
                            e.HasMorePages = True
                            Exit Sub
                        End If
                    End If
                End If

                If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.操作配線_コントローラ一覧) Then
                    If _lastPrintedBlockKey < PrintBlockKeys.コントローラ一覧 Then
                        If SetRemoteController(e, True) <= _infoArea.Bottom Then
                            SetRemoteController(e, False)
                            _lastPrintedBlockKey = PrintBlockKeys.コントローラ一覧
                        Else
                            If _lastPageBreak = PrintBlockKeys.コントローラ一覧 Then
                                MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                e.Cancel = True
                                Exit Sub
                            End If
                            _lastPageBreak = PrintBlockKeys.コントローラ一覧
                            e.HasMorePages = True
                            Exit Sub
                        End If
                    End If
                End If
            End If


            ' Power wiring needs both application support and a detail of that type. Its four
            ' blocks always print when these hold, with no per-section configuration.
            If _root.PowerWiringSupported AndAlso _usedDiagrams.Contains(InputModeTypes.電源配線) Then
                If _lastPrintedBlockKey < PrintBlockKeys.配線部材等の名称 Then
                    If SetPowerSupplyWiringMark(e, True) <= _infoArea.Bottom Then
                        SetPowerSupplyWiringMark(e, False)
                        _lastPrintedBlockKey = PrintBlockKeys.配線部材等の名称
                    Else
                        If _lastPageBreak = PrintBlockKeys.配線部材等の名称 Then
                            MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            e.Cancel = True
                            Exit Sub
                        End If
                        _lastPageBreak = PrintBlockKeys.配線部材等の名称
                        e.HasMorePages = True
                        Exit Sub
                    End If
                End If


                If _lastPrintedBlockKey < PrintBlockKeys.電源配線線種 Then
                    If SetPowerSupplyWireType(e, True) <= _infoArea.Bottom Then
                        SetPowerSupplyWireType(e, False)
                        _lastPrintedBlockKey = PrintBlockKeys.電源配線線種
                    Else
                        If _lastPageBreak = PrintBlockKeys.電源配線線種 Then
                            MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            e.Cancel = True
                            Exit Sub
                        End If
                        _lastPageBreak = PrintBlockKeys.電源配線線種
                        e.HasMorePages = True
                        Exit Sub
                    End If
                End If


                If _lastPrintedBlockKey < PrintBlockKeys.電源線太さ Then
                    If SetPowerSupplyWireLength(e, True) <= _infoArea.Bottom Then
                        SetPowerSupplyWireLength(e, False)
                        _lastPrintedBlockKey = PrintBlockKeys.電源線太さ
                    Else
                        If _lastPageBreak = PrintBlockKeys.電源線太さ Then
                            MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            e.Cancel = True
                            Exit Sub
                        End If
                        _lastPageBreak = PrintBlockKeys.電源線太さ
                        e.HasMorePages = True
                        Exit Sub
                    End If
                End If


                If _lastPrintedBlockKey < PrintBlockKeys.電源線こう長 Then
                    ' SetPowerSupplyWireWidth runs under the 電源線こう長 key, and
                    ' SetPowerSupplyWireLength under 電源線太さ; each key is paired with its method
                    ' consistently in both calls.
                    If SetPowerSupplyWireWidth(e, True) <= _infoArea.Bottom Then
                        SetPowerSupplyWireWidth(e, False)
                        _lastPrintedBlockKey = PrintBlockKeys.電源線こう長
                    Else
                        If _lastPageBreak = PrintBlockKeys.電源線こう長 Then
                            MessageBox.Show(printHasMorePageErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            e.Cancel = True
                            Exit Sub
                        End If
                        _lastPageBreak = PrintBlockKeys.電源線こう長
                        e.HasMorePages = True
                        Exit Sub
                    End If
                End If
            End If

            ' Reaching this point means every remaining block fitted, so the print run ends on
            ' this page.
            e.HasMorePages = False

            ' In preview mode the page count is refreshed once the last page has been produced.
            If _outputMode = OutputModes.Preview Then
                Me.PerformPageCountRefresh()
            End If
        End Sub
#End Region

    End Class
End Namespace
