' Prints one tubing system's captured drawing on a landscape page, with the diagram in a bordered
' square on the left and an information column on the right. The constructor builds the fonts and
' an off-screen Sdo page owned by a zero-size panel. PrintPageEventHandler then runs once per
' printed page: it rebuilds that page's shapes from each floor's print range, draws them, and then
' lays out the information blocks from top to bottom. Which blocks are finished is kept across
' pages in _outputFlgs, _lastPrintedBlockKey and _lastPageBreak, and in SingleFloor mode
' _lastFloor records the floor drawn on the previous page. Reset clears all of that state before a
' fresh pass.
Imports Lorvolin.UpdateCheck
Imports Lorvolin.DocumentObjects
Imports Belnedex.Utilities
Imports Belnedex.CadDrawing.O19_12
Imports Belnedex.DrawingObjects
Imports System.Drawing

Namespace PrintObjects
  Partial Public Class PrintCaptureModeSystemDiagram
    Inherits PrintDocumentBase

    ' 書き込む略号の最大数
    Const _maxPowerSupplyWiringWidthCount As Integer = 6

    ' 空文字の定数定義
    Const _brankString As String = "－"

    ' 1ページあたり出力できる系統最大数
    Protected Const _rowSystemCount As Integer = 4

    ' 配管長の定数定義
    Const _noCountString As String = "-"

#Region "viriables"
    Private Const _pageHeader As String = "S - "
    ''' <summary>
    ''' Left-hand square inset by 10 inside _borderRect. The diagram is translated to its top-left
    ''' corner and sized from its width.
    ''' </summary>
    Private _graphArea As New RectangleF
    ''' <summary>
    ''' Recomputed on each page. Its width follows the printable height rather than the width, so
    ''' the diagram area stays close to square whatever the paper's aspect.
    ''' </summary>
    Private _borderRect As New RectangleF
    ''' <summary>
    ''' Right-hand column for the information blocks. Its Bottom is the limit that each block's
    ''' measuring call is compared against.
    ''' </summary>
    Protected _infoArea As New RectangleF
    Protected _textSize As New SizeF
    ''' <summary>
    ''' Cursor for the information column, reset to _infoArea's top-left before the blocks are laid
    ''' out on each page.
    ''' </summary>
    Protected _currentY As Single
    Private _currentX As Single
    Protected _normalFontWidth As Single
    Protected _normalFontHeight As Single
    Protected _normalFontMarginTop As Single
        Protected _currentTableUnderLine As Single
        Protected _currentTableTopLine As Single

        Private _sdoWrapper As PrintCaptureModeSystemDirgramSdoWrapper = Nothing
    Private _sdoPage As SdoPage = Nothing
    Private _dummyContainer As Windows.Forms.Panel = Nothing
    Protected _usedTubingSystems As SortedList(Of Integer, TubingSystem) = Nothing
    Private _usedDiagrams As List(Of PpgGlobalModule.InputModeTypes) = Nothing
    ''' <summary>
    ''' Number of rows of systems at _rowSystemCount per row. With the single system added in the
    ''' constructor it works out to 1.
    ''' </summary>
    Protected _rowCount As Integer = 1
    Private _systemIndex As Integer = 0
    ''' <summary>
    ''' Enum value of the last block drawn. A block is tried only while its key is greater than
    ''' this, so blocks print in PrintBlockKeys declaration order.
    ''' </summary>
    Private _lastPrintedBlockKey As PrintBlockKeys = PrintBlockKeys.None
    ''' <summary>
    ''' Block at which the previous page broke. If the same block overflows again on the fresh page,
    ''' the job is cancelled rather than paging forever.
    ''' </summary>
    Private _lastPageBreak As PrintBlockKeys = PrintBlockKeys.None
    ''' <summary>
    ''' Floor drawn on the previous page in SingleFloor mode. Nothing means the next page starts
    ''' from the first floor.
    ''' </summary>
    Private _lastFloor As Floor = Nothing

#End Region

    ' 印刷するブロックを示すキーを定義
    ' 定義した順に出力される
    Private _outputFlgs As New Dictionary(Of PrintBlockKeys, Boolean)
    ''' <summary>
    ''' System whose floors are printed. It is also the Sdo page's Tag, and its SystemName goes to
    ''' the base constructor.
    ''' </summary>
    Private _ts As TubingSystem = Nothing
    ''' <summary>
    ''' Square world extent covering every drawn floor, recomputed on each page.
    ''' </summary>
    Private _drawSize As New SizeF

#Region "Constructor"
    ''' <summary>
    ''' Sets up the fonts, landscape orientation and the off-screen Sdo page once. The per-pass
    ''' state is cleared later by Reset.
    ''' </summary>
    Public Sub New(ByVal root As Root, ByVal ts As TubingSystem)
      MyBase.New(root, ts.SystemName)

      _ts = ts
      _pageNumber = 0
      _systemIndex = 0

            Dim defaultTitleFontSize As String = _document.Root.TextManager.GetText(TextResourceKeys.DefaultPrintTitleFontSize)
            Dim defaultNormalFontSize As String = _document.Root.TextManager.GetText(TextResourceKeys.DefaultPrintKeitouzuFontSize)
            Dim nf As System.Globalization.NumberFormatInfo = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat()
            ' The resource sizes are written with '.', but CSng parses with the current culture,
            ' so the point is swapped for the culture's separator first. For example, "9.5"
            ' becomes "9,5" under a comma culture and still parses as 9.5.
            If nf.NumberDecimalSeparator <> "." Then
                defaultTitleFontSize = defaultTitleFontSize.Replace(".", nf.NumberDecimalSeparator)
                defaultNormalFontSize = defaultNormalFontSize.Replace(".", nf.NumberDecimalSeparator)
            End If

            ' GetFontRate scales both base sizes before the fonts are created.
            Dim titleFontSize As Single = CSng(defaultTitleFontSize) * GetFontRate()
            Dim normalFontSize As Single = CSng(defaultNormalFontSize) * GetFontRate()

            ' The fonts inherited from the base are disposed before being replaced, so their GDI
            ' resources are released at once instead of waiting for finalization.
            _titleFont.Dispose()
            _titleFont = New Font(_root.TextManager.GetText(TextResourceKeys.DefaultPrintFont), titleFontSize)
            _normalFont.Dispose()
            _normalFont = New Font(_root.TextManager.GetText(TextResourceKeys.DefaultPrintFont), normalFontSize)
            _pd.DefaultPageSettings.Landscape = True

            ' 図面表示を伴わないので、ダミーパネルを用意する
            _dummyContainer = New Windows.Forms.Panel
            _dummyContainer.Size = New Size(0, 0)

            ' The page is tied to the wrapper's Sdo, the dummy panel and the system via Tag. It is
            ' then initialised, activated and made the wrapper's active page, in that order.
            _sdoWrapper = New PrintCaptureModeSystemDirgramSdoWrapper(root)
      _sdoPage = New SdoPage(_sdoWrapper.Sdo)
      _sdoPage.OwnerContainer = _dummyContainer
      _sdoPage.Tag = ts
      _sdoWrapper.InitializeSdoPage(_sdoPage)
      _sdoPage.Activate()
      _sdoWrapper.ActivePage = _sdoPage
      '-----------------------------------
      '印刷中は冷媒管レイアウトレイヤを非表示にする
      _sdoPage.Layers(ReservedLayerKeys.PrintRange).Visible = False
      ' Every layer is then made visible with its function points hidden, and this includes the
      ' print-range layer hidden just above. PrintPageEventHandler hides that layer again for each
      ' floor.
      For Each l As SdoLayer In _sdoPage.Layers
        l.FunctionPointsVisible = False
        l.Visible = True
      Next


      Dim rowSystemCount As Integer = 0

      ' Only this one system is added, under key 0.
      _usedTubingSystems = New SortedList(Of Integer, TubingSystem)
      _usedTubingSystems.Add(_usedTubingSystems.Count, ts)

      '行数カウント
      Select Case _root.ApplicationMode
        Case Root.ApplicationModeKeys.国内
          ' Worked example: Count = 1 and rowSystemCount = 0 give 1 + (0 + 0) \ 4 = 1, and the
          ' overseas formula also gives 1. Because of integer division, a count of 5 would give 1
          ' + 4 \ 4 = 2.
          _rowCount = 1 + (_usedTubingSystems.Count - 1 + rowSystemCount) \ _rowSystemCount
        Case Root.ApplicationModeKeys.海外版
          _rowCount = 1 + (_usedTubingSystems.Count - 1) \ _rowSystemCount
      End Select

      Me._lastPrintedBlockKey = PrintBlockKeys.None

      ' Adds one False entry per PrintBlockKeys value, so later lookups by any key always find an
      ' entry.
      For Each key As PrintBlockKeys In [Enum].GetValues(GetType(PrintBlockKeys))
        _outputFlgs.Add(key, False)
      Next
    End Sub

    ''' <summary>
    ''' 表示する床の設定や、印刷条件を設定する前に前回の内容をリセットしておく（呼び元はPreviewForm)
    ''' </summary>
    Public Sub Reset()
      Me._pageNumber = 0
      Me._systemIndex = 0
      Me._lastPrintedBlockKey = PrintBlockKeys.None
      Me._lastPageBreak = PrintBlockKeys.None
      ' Clearing _lastFloor restarts SingleFloor printing at the first floor, and clearing the
      ' flags lets every block print again.
      Me._lastFloor = Nothing

      For Each key As PrintBlockKeys In [Enum].GetValues(GetType(PrintBlockKeys))
        If _outputFlgs.ContainsKey(key) Then
          _outputFlgs(key) = False
        End If
      Next
    End Sub

    ''' <summary>
    ''' AllFloors stacks every floor into one diagram on each page. SingleFloor prints one floor per
    ''' page, stepping through FloorList by way of _lastFloor.
    ''' </summary>
    Private _pageMode As CaptureModeDiagramPageSettings = CaptureModeDiagramPageSettings.AllFloors
    Public Property PageMode As CaptureModeDiagramPageSettings
      Get
        Return Me._pageMode
      End Get
      Set(value As CaptureModeDiagramPageSettings)
        Me._pageMode = value
      End Set
    End Property

    Private _printBackGroundImage As Boolean = True
    Public Property PrintBackGroundImage As Boolean
      Get
        Return Me._printBackGroundImage
      End Get
      Set(value As Boolean)
        Me._printBackGroundImage = value
      End Set
    End Property

    Private _cadShapeVerticalOffset As Double = 0
#End Region

    ' 印刷指示
    Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
      '描画範囲の取得
      Dim _drawArea As RectangleF = GetDrawArea(e)
      ' Saved so the page unit can be restored after the diagram is drawn in pixels.
      Dim currentUnit As GraphicsUnit = e.Graphics.PageUnit
      '１ページ目ではない場合には両面印刷での下記現象への対応のため
      'イーゼルと右情報欄の間隔を広げる。
      '(：片面表示設定で印刷した場合、縦位置で印刷した場合右側のエリアにアイコンなどが
      ' 入り込んでしまう。)
      Dim addWidthOfHead As Integer = 20

      ' Counts pages within the current pass. Reset sets it back to 0.
      Me._pageNumber += 1

      ' Metrics are taken from a single "M": its width, its height scaled by 1.2 and its height
      ' scaled by 0.15 are kept in fields for the block methods to use.
      Me._textSize = e.Graphics.MeasureString("M", _normalFont)
      Me._normalFontWidth = _textSize.Width
      Me._normalFontHeight = _textSize.Height * 1.2F
      Me._normalFontMarginTop = _textSize.Height * 0.15F

      '図面描画エリア
      Me._borderRect = New RectangleF(_drawArea.Left, _drawArea.Top, _drawArea.Height - addWidthOfHead, _drawArea.Height)
      ' Layout example for a 1000 × 700 draw area at the origin. The border is 680 wide. The graph
      ' area starts at (10, 10) and is 660 × 680. The info column starts at x = 670 and is 330
      ' wide, so it ends at 1000, and it spans y = 14 to 686 (2% to 98% of the height).
      Me._graphArea = New RectangleF(_drawArea.Left + 10, _drawArea.Top + 10, _drawArea.Height - 20 - addWidthOfHead, _drawArea.Height - 20)
      '情報欄
      Me._infoArea = New RectangleF(Me._borderRect.Right + 10 - addWidthOfHead, _drawArea.Top + _drawArea.Height * 0.02F, _drawArea.Width - Me._borderRect.Width - 10 + addWidthOfHead, _drawArea.Height * 0.96F)

      Dim isEmptyPipeLength As Boolean = True     '配管長未入力フラグ
      Dim isEmptyAttachement As Boolean = False   '継手未入力フラグ

      Dim pageTargetFloor As Floor = Nothing
      ' SingleFloor picks the first floor on the first page, and otherwise the floor after
      ' _lastFloor in FloorList order.
      Dim isSingleFloorMode As Boolean = _pageMode = CaptureModeDiagramPageSettings.SingleFloor
      If isSingleFloorMode Then
        If _lastFloor Is Nothing Then
          For Each kvp In _ts.FloorList
            pageTargetFloor = kvp.Value
            Exit For
          Next
        Else
          Dim getNext As Boolean = False
          For Each kvp In _ts.FloorList
            If getNext Then
              pageTargetFloor = kvp.Value
              Exit For
            Else
              If kvp.Value Is _lastFloor Then
                getNext = True
              End If
            End If
          Next
        End If
      End If

      ' When no floor follows _lastFloor there is nothing left to draw, so the handler stops here
      ' and reports no further pages.
      If isSingleFloorMode AndAlso pageTargetFloor Is Nothing Then
        e.HasMorePages = False
        Exit Sub
      End If

      ' World Y starts at 200, and stacked floors are spaced 400 apart.
      Dim originPoint As New Belnedex.DrawingObjects.SdoPoint(0, 200)
      Dim betweenFloor As Double = 400
      Dim drawHeight As Double = originPoint.Y
      Dim drawWidth As Double = 0
      Dim rangeWidth As Double

      ' Worked example for AllFloors: floors of 1500 × 1000 and 1200 × 800 give drawHeight = 200 +
      ' (1000 + 400) + (800 + 400) = 2800 and drawWidth = 1500.
      If _pageMode = CaptureModeDiagramPageSettings.AllFloors Then
        '各フロアの印刷範囲と座標を決定する
        For Each floor As Floor In Me._ts.FloorList.Values
          '1つのPrintViewに収まるように書く
          drawHeight += floor.PrintRange.Shape.Height + betweenFloor
          '幅は最大幅を入れる
          If floor.PrintRange.Shape.Width > drawWidth Then
            drawWidth = floor.PrintRange.Shape.Width
          End If
        Next
      Else
        drawHeight = pageTargetFloor.PrintRange.Shape.Height + originPoint.Y
        drawWidth = pageTargetFloor.PrintRange.Shape.Width
      End If

      ' The larger extent is used for both sides, so the view is square: 2800 × 2800 in the
      ' example above.
      rangeWidth = drawWidth
      If drawHeight > rangeWidth Then
        rangeWidth = drawHeight
      End If

      Me._drawSize = New SizeF(rangeWidth, rangeWidth)

      ' Counts loop passes, including skipped floors, so in SingleFloor mode it equals the target
      ' floor's index in FloorList.
      Dim printedFloorCount As Integer = 0

      With e.Graphics
        ' Pixel units let the Sdo device draw at printer resolution. The layout values are
        ' multiplied by Dpi/100 to convert them from hundredths of an inch.
        .PageUnit = GraphicsUnit.Pixel
        '物理的なデバイスサーフェスを作成する
        Dim devSurf As New Belnedex.DrawingObjects.SdoDeviceSurface(e.Graphics, New SizeF((_graphArea.Width - 20) * .DpiX / 100, (_graphArea.Width) * .DpiY / 100))
        Dim dev As New Belnedex.DrawingObjects.SdoDevice(devSurf, False)
        ' The world view adds a 20-unit margin, and its left-top corner is placed at the full
        ' world height.
        dev.ViewWorldSize = New Belnedex.DrawingObjects.SdoSize(_drawSize.Width + 20, _drawSize.Height + 20)
        dev.ViewWorldLeftTop = New Belnedex.DrawingObjects.SdoPoint(0, dev.ViewWorldSize.Height)
        'Sdoのデバイスサーフェスをp_graphics上でずらす
        .TranslateTransform(_graphArea.Left * .DpiX / 100, _graphArea.Top * .DpiY / 100)

        For Each floor As Floor In Me._ts.FloorList.Values
          Dim drawTarget As Boolean = False
          If _pageMode = CaptureModeDiagramPageSettings.AllFloors Then
            drawTarget = True
          ElseIf Object.ReferenceEquals(floor, pageTargetFloor) Then
            drawTarget = True
            _lastFloor = floor
          End If

          If drawTarget Then
            ' The page is cleared and refilled for each floor, so each draw shows only that
            ' floor's shapes. InitShapes receives the floor's print range and the current origin
            ' Y.
            _sdoPage.Shapes.Clear()
            Dim rg As SdoRectRegion = floor.PrintRange.Shape.RectRegion

            InitShapes(_sdoPage.Shapes, floor.Page.Shapes, _
                                      rg, originPoint.Y, floor)

            ' Hidden again here because the constructor's layer loop left every layer visible.
            _sdoPage.Layers(ReservedLayerKeys.PrintRange).Visible = False

            ' The document's display settings hide optional layers. Nothing in this handler turns
            ' those layers back on for later floors.
            If _root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide Then
              _sdoPage.Layers(ReservedLayerKeys.DrawingCaptureBalanceTube).Visible = False
              _sdoPage.Layers(ReservedLayerKeys.BranchInfomation).Visible = False
            End If
            If _root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Hide Then
              _sdoPage.Layers(ReservedLayerKeys.TerminalConnection).Visible = False
            End If
            If _root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Hide Then
              _sdoPage.Layers(ReservedLayerKeys.PowerInformation).Visible = False
            End If


            ' Print-mode arguments on the shared device. They are disposed after each floor is
            ' drawn.
            Dim args As New SdoShapeDrawArgs(dev)
            args.CheckDivideImageInViewClipBounds = False
            args.PrintMode = True
            args.ShapeColor = Color.Empty
            args.LineWidthDraw = True
            args.PaperColorRightDarkMode = SdoColorRightDarkModes.OuterPrintMode

            ' Clips drawing to the floor's print range. The clip is reset right after drawing so
            ' the next floor and the border are not clipped.
            DeviceSetClip(args, rg, originPoint.Y)
            _sdoPage.Shapes.DrawBackground(args)
            '図面を描画する
            _sdoPage.Shapes.Draw(args)

            e.Graphics.ResetClip()
            args.Dispose()


            ' Example: with three floors, a target at index 1 satisfies 1 < 2 and requests another
            ' page, while the target at index 2 ends the floor sequence.
            If _pageMode = CaptureModeDiagramPageSettings.SingleFloor Then
              '印刷対象のフロア数とは異なる
              '今回出力するフロアがリストの中の何番目かを用いる
              If printedFloorCount < Me._ts.FloorList.Count - 1 Then
                '次ページを作る
                e.HasMorePages = True
                Exit For
              Else
                'リストの最終要素まで使い回り終わったら終了
                e.HasMorePages = False
                Exit For
              End If
            End If
          End If

          ' Stacked floors move the origin up by their height plus the 400 gap, matching the
          ' drawHeight sum above.
          If _pageMode = CaptureModeDiagramPageSettings.AllFloors Then
            '縦に増やす　次のフロアを開始する
            originPoint.Y += floor.PrintRange.Shape.Height + betweenFloor
          End If

          printedFloorCount += 1
        Next
      End With

      ' Back to the original unit with no transform, so the border and the information column are
      ' drawn in the page's normal coordinates.
      e.Graphics.PageUnit = currentUnit
      e.Graphics.ResetTransform()
      ' The border is drawn addWidthOfHead narrower than _borderRect, for example 660 wide in the
      ' 1000 × 700 example.
      e.Graphics.DrawRectangle(_linePen, Me._borderRect.Left, Me._borderRect.Top, Me._borderRect.Width - addWidthOfHead, Me._borderRect.Height)

      If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
        '配管長未入力メッセージ
        If isEmptyAttachement And Not isEmptyPipeLength Then
          Dim message As String = "配管長が入力されていません。実際に施工される配管長によっては、配管サイズアップが必要となる場合があります。予めご了承ください。"
          _textSize = e.Graphics.MeasureString(message, _normalFont)
          e.Graphics.DrawString(message, _normalFont, Brushes.Black, Me._graphArea.Left + Me._normalFontWidth, Me._graphArea.Bottom + Me._normalFontHeight / 2)
        End If
      End If

      ' The information column is laid out from its top on every page. Blocks already printed are
      ' skipped by the checks below.
      Me._currentY = Me._infoArea.Top
      Me._currentX = _infoArea.Left
      Me._currentTableTopLine = _infoArea.Top
      Me._currentTableUnderLine = Me._currentY

      ' Title and version info go on the first page only, except in SingleFloor mode, where each
      ' floor's page repeats them.
      If (Not Me._outputFlgs(PrintBlockKeys.タイトル) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.タイトル) _
        OrElse _pageMode = CaptureModeDiagramPageSettings.SingleFloor Then
        SetTitle(e)
        Me._lastPrintedBlockKey = PrintBlockKeys.タイトル
        _outputFlgs(PrintBlockKeys.タイトル) = True
        SetVersionInfo(e)
      End If

      ' Each block runs at most once. It needs its flag unset and a key greater than the last
      ' printed key.
      If Not Me._outputFlgs(PrintBlockKeys.限界濃度) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.限界濃度 Then
        SetLimitDensity(e)
        Me._lastPrintedBlockKey = PrintBlockKeys.限界濃度
        _outputFlgs(PrintBlockKeys.限界濃度) = True
      End If

      If Not Me._outputFlgs(PrintBlockKeys.備考) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.備考 Then
        SetNote(e)
        Me._lastPrintedBlockKey = PrintBlockKeys.備考
        Me._lastPageBreak = PrintBlockKeys.None
        _outputFlgs(PrintBlockKeys.備考) = True
      End If

      ' Shown when a block still overflows on the page that was started for it, meaning it cannot
      ' fit the column at all.
      Dim errorMessage As String = "印刷項目：" + Me._ts.SystemName + vbCrLf + _
                      "系統が多すぎるため情報欄の出力が出来ませんでした。" + vbCrLf + _
                      "[系統図印刷項目の編集]をご確認ください。"

      ' Sections disabled in AppConfig are skipped entirely and never set their flags.
      If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_配管サイズ) Then

        If (Not Me._outputFlgs(PrintBlockKeys.配管サイズ) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.配管サイズ) Then

          ' Fit-then-draw pattern: the result of the True call is compared with _infoArea.Bottom.
          ' If the block fits, it is drawn with False. If not, a new page is requested, and a
          ' second overflow at the same block cancels the job.
          If SetTubingSize(e, True) <= Me._infoArea.Bottom Then
            SetTubingSize(e, False)
            Me._lastPrintedBlockKey = PrintBlockKeys.配管サイズ
            Me._lastPageBreak = PrintBlockKeys.None
            _outputFlgs(PrintBlockKeys.配管サイズ) = True

          Else    'setTubingSize(e, True) > Me._infoArea.Bottom
            If _lastPageBreak = PrintBlockKeys.配管サイズ Then

              MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
              e.Cancel = True
              Exit Sub
            End If

            ' Remembering the block lets the next page detect a repeat overflow. The next call
            ' draws its diagram area again before it reaches the remaining blocks.
            Me._lastPageBreak = PrintBlockKeys.配管サイズ
            e.HasMorePages = True
            Exit Sub

          End If

        End If   '.アクティブコンテンツ「配管サイズ」

        ' Renewal blocks print only when the root reports renewal support. The domestic and
        ' overseas modes follow different rules here.
        If _root.RenewalSupported Then
          Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
              If (Not Me._outputFlgs(PrintBlockKeys.Renewal_配管サイズ) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.Renewal_配管サイズ) Then
                If SetRenewalTubingSize(e, True) <= Me._infoArea.Bottom Then
                  SetRenewalTubingSize(e, False)
                  Me._lastPrintedBlockKey = PrintBlockKeys.Renewal_配管サイズ
                  Me._lastPageBreak = PrintBlockKeys.None
                  _outputFlgs(PrintBlockKeys.Renewal_配管サイズ) = True
                Else
                  If Me._lastPageBreak = PrintBlockKeys.Renewal_配管サイズ Then
                    MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    e.Cancel = True
                    Exit Sub
                  End If
                  Me._lastPageBreak = PrintBlockKeys.Renewal_配管サイズ
                  e.HasMorePages = True
                  Exit Sub
                End If
              End If

              If (Not Me._outputFlgs(PrintBlockKeys.Renewal_配管サイズ判定結果) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.Renewal_配管サイズ判定結果) Then
                If SetRenewalSizeJudgeResult(e, True) <= Me._infoArea.Bottom Then
                  SetRenewalSizeJudgeResult(e, False)
                  Me._lastPrintedBlockKey = PrintBlockKeys.Renewal_配管サイズ判定結果
                  _outputFlgs(PrintBlockKeys.Renewal_配管サイズ判定結果) = True
                Else
                  If Me._lastPageBreak = PrintBlockKeys.Renewal_配管サイズ判定結果 Then
                    MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    e.Cancel = True
                    Exit Sub
                  End If
                  Me._lastPageBreak = PrintBlockKeys.Renewal_配管サイズ判定結果
                  e.HasMorePages = True
                  Exit Sub
                End If
              End If

              If (Not Me._outputFlgs(PrintBlockKeys.Renewal_冷凍機油追加チャージ量) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.Renewal_冷凍機油追加チャージ量) Then
                If SetRenewalOilAddVolumes(e, True) <= Me._infoArea.Bottom Then
                  SetRenewalOilAddVolumes(e, False)
                  Me._lastPrintedBlockKey = PrintBlockKeys.Renewal_冷凍機油追加チャージ量
                  _outputFlgs(PrintBlockKeys.Renewal_冷凍機油追加チャージ量) = True
                Else
                  e.HasMorePages = True
                  Exit Sub
                End If
              End If
            ' This branch checks neither _outputFlgs nor _lastPageBreak and records each block
            ' under the 配管サイズ key, so these three blocks are evaluated on every page that reaches
            ' them.
            Case Root.ApplicationModeKeys.海外版
              If SetRenewalTubingSize(e, True) <= Me._infoArea.Bottom Then
                SetRenewalTubingSize(e, False)
                Me._lastPrintedBlockKey = PrintBlockKeys.配管サイズ
              Else
                e.HasMorePages = True
                Exit Sub
              End If

              If SetRenewalSizeJudgeResult(e, True) <= Me._infoArea.Bottom Then
                SetRenewalSizeJudgeResult(e, False)
                Me._lastPrintedBlockKey = PrintBlockKeys.配管サイズ
              Else
                e.HasMorePages = True
                Exit Sub
              End If

              If SetRenewalOilAddVolumes(e, True) <= Me._infoArea.Bottom Then
                SetRenewalOilAddVolumes(e, False)
                Me._lastPrintedBlockKey = PrintBlockKeys.配管サイズ
              Else
                e.HasMorePages = True
                Exit Sub
              End If

          End Select
        End If
      End If

      '海外版のみ、MS3冷凍機油追加
      If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

        ' Tried in overseas mode whatever the renewal support or AppConfig section settings.
        If SetMS3OilAddVolumes(e, True) <= Me._infoArea.Bottom Then
          SetMS3OilAddVolumes(e, False)
          Me._lastPrintedBlockKey = PrintBlockKeys.配管サイズ
        Else
          e.HasMorePages = True
          Exit Sub
        End If
      End If

      ' The section setting and the block state are checked together, so a disabled tubing-length
      ' section neither prints nor triggers paging.
      If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_配管長チェック) AndAlso _
         (Not Me._outputFlgs(PrintBlockKeys.配管長チェック) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.配管長チェック) Then

        If SetRefrigerantTubingLength(e, True) <= Me._infoArea.Bottom Then
          SetRefrigerantTubingLength(e, False)
          Me._lastPrintedBlockKey = PrintBlockKeys.配管長チェック
          Me._lastPageBreak = PrintBlockKeys.None
          _outputFlgs(PrintBlockKeys.配管長チェック) = True

        Else  'SetRefrigerantTubingLength(e, True) > Me._infoArea.Bottom

          If _lastPageBreak = PrintBlockKeys.配管長チェック Then

            MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Exit Sub
          End If

          Me._lastPageBreak = PrintBlockKeys.配管長チェック
          e.HasMorePages = True
          Exit Sub

        End If

      End If '.アクティブコンテンツ「配管長」

      ' The joint list and, after it, the unit list follow the same fit, page-break and cancel
      ' sequence as the tubing-size block.
      If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_継ぎ手一覧) AndAlso _
        (Not Me._outputFlgs(PrintBlockKeys.継手リスト) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.継手リスト) Then

        If SetJointType(e, True) <= Me._infoArea.Bottom Then
          SetJointType(e, False)
          Me._lastPrintedBlockKey = PrintBlockKeys.継手リスト
          _outputFlgs(PrintBlockKeys.継手リスト) = True

        Else
          If Me._lastPageBreak = PrintBlockKeys.継手リスト Then
            MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Exit Sub
          End If
          Me._lastPageBreak = PrintBlockKeys.継手リスト
          e.HasMorePages = True
          Exit Sub

        End If

      End If

      If _root.AppConfig.PrintSystemDiagramSection(SystemDiagramSectionKeys.冷媒配管_機器一覧) AndAlso _
        (Not Me._outputFlgs(PrintBlockKeys.機器リスト) AndAlso Me._lastPrintedBlockKey < PrintBlockKeys.機器リスト) Then

        If SetUnitList(e, True) <= Me._infoArea.Bottom Then
          SetUnitList(e, False)
          Me._lastPrintedBlockKey = PrintBlockKeys.機器リスト
          _outputFlgs(PrintBlockKeys.機器リスト) = True
        Else
          If Me._lastPageBreak = PrintBlockKeys.機器リスト Then
            MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Exit Sub
          End If
          Me._lastPageBreak = PrintBlockKeys.機器リスト
          e.HasMorePages = True
          Exit Sub
        End If
      End If

      ' In AllFloors mode, reaching this point means every block fitted, so the job ends.
      ' SingleFloor keeps the HasMorePages value set by the floor loop.
      If _pageMode = CaptureModeDiagramPageSettings.AllFloors Then
        e.HasMorePages = False
      End If

      ' Preview output refreshes its page count after each page that reaches the end of the block
      ' sequence.
      If Me._outputMode = OutputModes.Preview Then
        PerformPageCountRefresh()
      End If

    End Sub

  End Class
End Namespace
