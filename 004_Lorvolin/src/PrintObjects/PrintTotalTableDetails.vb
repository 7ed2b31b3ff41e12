' Prints the detailed refrigerant piping summary on landscape pages, one group of up to eight
' non-plan-view tubing systems at a time. For each group PrintPageEventHandler fills a
' UnitListManager and stacks four tables under a title block: tube sizes of non-renewal systems,
' tube sizes of renewal systems, joints, and types. A table function returns False when its rows
' pass the page bottom. The handler then ends the page, and _lastPrintBlock, _groupStartIndex and
' the row indexes let the next page redraw the title and resume that table. Pages are labelled by
' group and sub-page, and all counters rewind after the last page.
Imports System.Drawing.Printing
Imports PpgGlobalModule

Namespace PrintObjects

    ''' <summary>
    ''' 「冷媒配管系統図集計表（詳細）」印刷 印刷オブジェクトを定義します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PrintTotalTableDetails
        Inherits PrintDocumentBase

#Region "定義"
        ''' <summary>
        ''' 冷媒配管系統図集計表（詳細）の印刷ブロック定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum PrintBlockKeys
            ''' <summary>
            ''' The members follow the order in which the blocks print, because
            ''' PrintPageEventHandler runs a block only while _lastPrintBlock is less than that
            ''' block's key. None marks that no group is open, so the next page starts a new group.
            ''' タイトル marks a group whose first table has not yet finished.
            ''' </summary>
            None
            タイトル
            配管サイズ
            配管サイズ_リニューアル
            継手類種類
            タイプ
        End Enum

        ''' <summary>
        ''' Title列定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum TitleColumns
            物件名称
            物件名称_名称
            周波数
            ''' <summary>
            ''' max names the last column so loops can run from 0 To max. A column added after 周波数
            ''' needs max moved with it, or the loop will skip that column.
            ''' </summary>
            max = 周波数
        End Enum

        ''' <summary>
        ''' Tubing Size列定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum TubingSizeColumns
            記号
            配管サイズ
            ''' <summary>
            ''' From _1 on, each system owns a pair of columns: _k for its tube length and _k_1 for
            ''' its added charge. The system at position i therefore uses _1 + i * 2 and _1_1 + i *
            ''' 2. For i = 2 that gives value 6, which is _3, and value 7, which is _3_1.
            ''' </summary>
            _1
            _1_1
            _2
            _2_1
            _3
            _3_1
            _4
            _4_1
            _5
            _5_1
            _6
            _6_1
            _7
            _7_1
            _8
            _8_1
            ''' <summary>
            ''' Eight systems of two columns each, plus 記号 and 配管サイズ, make max 18. The vertical-line
            ''' loop draws a divider after every column below this value.
            ''' </summary>
            max = _8_1
        End Enum

        ''' <summary>
        ''' Tubing Size列定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum TubingSizeColumnsTitle
            記号
            配管サイズ
            ''' <summary>
            ''' In the two-row header each of _1 to _8 is one system wide, 1/11 of the page. It
            ''' covers the pair _k and _k_1 of TubingSizeColumns, which split that width into two
            ''' 1/22 columns.
            ''' </summary>
            _1
            _2
            _3
            _4
            _5
            _6
            _7
            _8
            max = _8
        End Enum

        ''' <summary>
        ''' Tubing Size列定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum TubingSizeColumnsTotal
            タイトル
            ''' <summary>
            ''' タイトル is laid out 3/11 wide, the sum of the 記号 and 配管サイズ widths, so _1 to _8 of the
            ''' totals rows line up under the system columns of the header. The system at position i
            ''' uses _1 + i.
            ''' </summary>
            _1
            _2
            _3
            _4
            _5
            _6
            _7
            _8
            max = _8
        End Enum

        ''' <summary>
        ''' Tubing Size列定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum TubingSizeColumnsUnder
            追加ガスチャージ量
            _1
            _2
            _3
            _4
            _5
            _6
            _7
            _8
            max = _8
        End Enum

        ''' <summary>
        ''' Joint Type列定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum JointTypeColumns
            継手類種類
            品番
            ''' <summary>
            ''' _1 to _8 hold one count column per system, and the system at position i of the
            ''' manager uses _1 + i. This stays within _8 because the collection loops never put
            ''' more than eight systems in a group.
            ''' </summary>
            _1
            _2
            _3
            _4
            _5
            _6
            _7
            _8
            max = _8
        End Enum

        ''' <summary>
        ''' Type列定数
        ''' </summary>
        ''' <remarks></remarks>
        Private Enum TypeColumns
            タイプ
            品番
            ''' <summary>
            ''' As in JointTypeColumns, _1 + i addresses the count column of the system at position
            ''' i. The header for _k is drawn only when the group has at least k systems.
            ''' </summary>
            _1
            _2
            _3
            _4
            _5
            _6
            _7
            _8
            max = _8
        End Enum

#End Region

#Region "定数"
        ''' <summary>
        ''' 1ページに描画するシステムの数
        ''' </summary>
        ''' <remarks></remarks>
        Private Const _onePageSystemCount As Integer = 8

        ''' <summary>
        ''' ページヘッダー用文字列（右上扉）
        ''' </summary>
        ''' <remarks></remarks>
        Private Const _pageHeader As String = "D - "


#End Region

#Region "変数"

        ''' <summary>
        ''' Taken from the base class at the start of every page. Every column width, the right-hand
        ''' label box and the page-bottom test are all derived from it.
        ''' </summary>
        Private _drawArea As RectangleF
        ''' <summary>
        ''' Holds the result of the latest MeasureString call and is overwritten by many draws. Each
        ''' DrawString that centres or right-aligns text must therefore use the value measured just
        ''' before it.
        ''' </summary>
        Private _textSize As SizeF
        ''' <summary>
        ''' Vertical pen position on the current page. Each row adds one font height plus top space,
        ''' and the table functions compare it with _drawArea.Bottom before drawing a row.
        ''' </summary>
        Private _currentY As Single
        Private _currentX As Single
        ''' <summary>
        ''' Width of the letter M, measured per page. It is used as a one-character inset when text
        ''' is left-aligned or right-aligned inside a column.
        ''' </summary>
        Private _normalFontWidth As Single
        ''' <summary>
        ''' Height of the letter M. One row is this height plus _normalFontTopSpace, and the two-row
        ''' table headers are twice that.
        ''' </summary>
        Private _normalFontHeight As Single
        ''' <summary>
        ''' Gap added above text so glyphs do not touch the line above, set to 15 percent of the
        ''' measured height. A height of 20 gives 3, so a row is then 23 tall.
        ''' </summary>
        Private _normalFontTopSpace As Single
        ''' <summary>
        ''' Top and bottom edges of the table being drawn. Each table starts half a font height
        ''' below the previous table's bottom, and its outer rectangle spans from this top to that
        ''' bottom.
        ''' </summary>
        Private _currentTableTopLine As Single
        Private _currentTableUnderLine As Single
        ''' <summary>
        ''' Bottom edge of the title table, stored by SetTitle on each page.
        ''' </summary>
        Private _titleTableUnderLine As Single

        ''' <summary>
        ''' Group number shown in the page label. It rises by one when a new group starts and
        ''' returns to 0 after the last page.
        ''' </summary>
        Private _primaryPageNumber As Integer = 0
        ''' <summary>
        ''' Page number within the current group, set to 1 when a group starts and raised on each
        ''' continuation page. With the group number the label reads, for example, D - 2 - 3 for the
        ''' third page of the second group.
        ''' </summary>
        Private _subPageNumber As Integer = 0
        ''' <summary>
        ''' Serves as the loop variable of the system-collecting loops. Afterwards it holds the
        ''' index where the group stopped, which is the first system of the next group, or the
        ''' system count when no systems remain.
        ''' </summary>
        Private _systemIndex As Integer = 0
        ''' <summary>
        ''' First system index of the group being printed. Every block rebuilds the manager from
        ''' this index, so continuation pages see the same group.
        ''' </summary>
        Private _groupStartIndex As Integer = 0
        ''' <summary>
        ''' Row position in TubeList where the next non-renewal tube row is drawn. The drawing loop
        ''' uses it as its loop variable, so a page break leaves it on the first row not yet
        ''' printed.
        ''' </summary>
        Private _tubeListIndex As Integer = 0
        ''' <summary>
        ''' Same resume position for TubeListRenewal. It is kept separately so that the renewal
        ''' table's progress does not disturb the first table's.
        ''' </summary>
        Private _tubeListIndexRenewal As Integer = 0
        ''' <summary>
        ''' Resume positions for JointList and UnitList. All four row indexes return to 0 when a
        ''' group finishes.
        ''' </summary>
        Private _jointListIndex As Integer = 0
        Private _unitListIndex As Integer = 0
        ''' <summary>
        ''' Last block completed for the current group. It advances only after a block has printed
        ''' all its rows, so a page break repeats the unfinished block on the next page.
        ''' </summary>
        Private _lastPrintBlock As PrintBlockKeys = PrintBlockKeys.None
        ''' <summary>
        ''' Holds the systems chosen for the current block, plus the tube, joint and unit lists that
        ''' UpdateUnitList builds from them. It lives for the whole print run and is cleared before
        ''' each rebuild, so the type table reads whatever the last rebuild left.
        ''' </summary>
        Private _ulm As Lorvolin.DocumentObjects.UnitListManager = Nothing

#End Region


#Region "プロパティ"

        ''' <summary>
        ''' 印刷中のシステム
        ''' </summary>
        ''' <remarks></remarks>
        Protected WithEvents _activeSystem As DocumentObjects.TubingSystem = Nothing

#Region "プリントドキュメント用聴取プロパティ"

        ''' <summary>
        ''' ドキュメント名リストを取得します。
        ''' </summary>
        ''' <remarks></remarks>
        Private _documentNames As SortedList(Of Integer, String) = Nothing

        ''' <summary>
        ''' 使用しているシステムリストを取得します。
        ''' </summary>
        ''' <remarks></remarks>
        Private _usedTubingSystems As SortedList(Of Integer, DocumentObjects.TubingSystem) = Nothing

#End Region


#End Region


#Region "コンストラクタ"

        ''' <summary>
        ''' インスタンスを生成します。
        ''' </summary>
        ''' <param name="root"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal root As Root)

            '共通初期設定呼び出し
            MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 14))

            'ドキュメント名リストを作成する
            Me._documentNames = New SortedList(Of Integer, String)

            ' Set on the default page settings, so every page of this document prints landscape.
            ' Column widths are fractions of the resulting draw area.
            Me._pd.DefaultPageSettings.Landscape = True

            '印刷用システムの初期化
            Me._systemIndex = 0
            ' One manager is created per document and reused. The page handler clears and refills
            ' it for each block rather than creating a new one.
            Me._ulm = Me._root.ObjectCreator.CreateUnitListManager(Me._root)

        End Sub

#End Region

#Region "プロパティ・イベントハンドラオーバーライド"

        ''' <summary>
        ''' PrintPageプロパティを返します。
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

            ' The draw area and font metrics are recomputed on each page from that page's
            ' Graphics, before any of the layout that depends on them.
            Me._drawArea = MyBase.GetDrawArea(e)

            ' The width and height of M serve as the character width and row height for every
            ' table on the page.
            Me._textSize = e.Graphics.MeasureString("M", _normalFont)
            Me._normalFontWidth = Me._textSize.Width
            Me._normalFontHeight = Me._textSize.Height
            'フォントの字の上にある空き
            Me._normalFontTopSpace = Me._textSize.Height * 0.15F


            ' _pageNumber comes from the base class and counts every page printed. The group and
            ' sub-page numbers are kept separately for the page label.
            Me._pageNumber += 1

            ' None means the previous page finished a group, or nothing has printed yet. The
            ' manager is cleared, the group starts where the last collection loop stopped, and the
            ' label restarts at sub-page 1 of the next group number. Any other value means this
            ' page continues an unfinished block, so only the sub-page number rises.
            If Me._lastPrintBlock = PrintBlockKeys.None Then
                Me._ulm.Clear()
                Me._groupStartIndex = Me._systemIndex
                Me._lastPrintBlock = PrintBlockKeys.タイトル
                Me._primaryPageNumber += 1
                Me._subPageNumber = 1
            Else
                Me._subPageNumber += 1
            End If

            'タイトル印刷
            SetTitle(e)
            ' The title and version info are redrawn on every page, continuation pages included.
            ' SetTitle leaves _currentTableUnderLine at the bottom of the title table, where the
            ' first table drawn on this page begins.
            SetVersionInfo(e)


            ' ind is the first system index of the current group. Each of the three block loops
            ' restarts from this same index, so each rebuild scans from the same first system.
            Dim ind As Integer = Me._groupStartIndex

            ' Runs on a group's first page and on every page that continues the non-renewal tube
            ' table. The manager is rebuilt from ind each time, and SetTubingList then resumes at
            ' _tubeListIndex in the rebuilt TubeList.
            If Me._lastPrintBlock < PrintBlockKeys.配管サイズ Then
                Me._ulm.Clear()
                Dim groupCount As Integer = 0

                ' Systems drawn as 平面図 are skipped and do not count toward the eight. Example:
                ' with twelve systems of which 3 and 7 are 平面図, the group takes 0, 1, 2, 4, 5, 6,
                ' 8 and 9. The loop exits at 10, and _systemIndex is left at 10 for the next
                ' group.
                For Me._systemIndex = ind To Me._document.TubingSystems.Count - 1
                    If Me._document.TubingSystems.ItemAt(Me._systemIndex).DrawingMode <> DocumentObjects.DrawingModeKeys.平面図 Then

                        ' groupCount counts every non-plan-view system, including those left out
                        ' by the mode test. This loop therefore stops at the same index as the
                        ' joint loop below, which adds all of them, so the three blocks cover one
                        ' identical group.
                        If groupCount >= _onePageSystemCount Then
                            Exit For
                        Else
                            groupCount += 1
                            ' The first block takes only systems whose OperationMode is not
                            ' リニューアル. The second block takes only リニューアル systems, and the joint
                            ' block takes both. Each block therefore fills its columns from a
                            ' different subset of the same group.
                            If Me._document.TubingSystems.ItemAt(Me._systemIndex).OperationMode <> OperationModeKeys.リニューアル Then
                                ' Systems are keyed by IndexOf, so the SortedList orders the
                                ' columns by that key rather than by loop order. Two systems
                                ' sharing an IndexOf would make Add throw.
                                Me._ulm.TubingSystems.Add(Me._document.TubingSystems.ItemAt(Me._systemIndex).IndexOf, Me._document.TubingSystems.ItemAt(Me._systemIndex))
                            End If
                        End If
                    End If
                Next

                ' UpdateUnitList must follow the adds, because the lists the table functions read
                ' are built from the systems present at this point.
                Me._ulm.UpdateUnitList()

                ' False means tube rows remain. The page ends here with more pages requested and
                ' the later blocks skipped. _lastPrintBlock stays below 配管サイズ, so the next page
                ' comes back to this block.
                If Me.SetTubingList(e) = False Then
                    e.HasMorePages = True
                    Exit Sub
                End If

                ' Marking the block done lets the next block draw on the same page, directly below
                ' this table.
                Me._lastPrintBlock = PrintBlockKeys.配管サイズ
            End If


            ' The renewal table follows the same rebuild-and-resume pattern over the same group,
            ' keeping only リニューアル systems. When the group has none, the manager holds no systems,
            ' so the header shows no system labels and the totals loop draws no values.
            If Me._lastPrintBlock < PrintBlockKeys.配管サイズ_リニューアル Then
                Me._ulm.Clear()
                Dim groupCount As Integer = 0

                For Me._systemIndex = ind To Me._document.TubingSystems.Count - 1
                    If Me._document.TubingSystems.ItemAt(Me._systemIndex).DrawingMode <> DocumentObjects.DrawingModeKeys.平面図 Then

                        If groupCount >= _onePageSystemCount Then
                            Exit For
                        Else
                            groupCount += 1
                            If Me._document.TubingSystems.ItemAt(Me._systemIndex).OperationMode = OperationModeKeys.リニューアル Then
                                Me._ulm.TubingSystems.Add(Me._document.TubingSystems.ItemAt(Me._systemIndex).IndexOf, Me._document.TubingSystems.ItemAt(Me._systemIndex))
                            End If
                        End If
                    End If
                Next

                Me._ulm.UpdateUnitList()

                ' A False result ends the page and leaves _lastPrintBlock at 配管サイズ. The next page
                ' skips the finished non-renewal table and resumes this one at
                ' _tubeListIndexRenewal.
                If Me.SetTubingListRenewal(e) = False Then
                    e.HasMorePages = True
                    Exit Sub
                End If

                Me._lastPrintBlock = PrintBlockKeys.配管サイズ_リニューアル
            End If

            ' The joint table takes every non-plan-view system of the group regardless of mode, so
            ' the manager's own count can serve as the eight-system limit.
            If Me._lastPrintBlock < PrintBlockKeys.継手類種類 Then
                Me._ulm.Clear()

                For Me._systemIndex = ind To Me._document.TubingSystems.Count - 1
                    If Me._document.TubingSystems.ItemAt(Me._systemIndex).DrawingMode <> DocumentObjects.DrawingModeKeys.平面図 Then

                        If Me._ulm.TubingSystems.Count >= _onePageSystemCount Then
                            Exit For
                        Else
                            ' On a page where it runs, this loop is the last to assign
                            ' _systemIndex. The value it leaves decides, at the end of the
                            ' handler, whether another group follows.
                            Me._ulm.TubingSystems.Add(Me._document.TubingSystems.ItemAt(Me._systemIndex).IndexOf, Me._document.TubingSystems.ItemAt(Me._systemIndex))
                        End If
                    End If
                Next

                ' The type table below reads the unit list built here, so this one rebuild serves
                ' both the joint and the type tables.
                Me._ulm.UpdateUnitList()

                ' On overflow the next page resumes at _jointListIndex, with _lastPrintBlock still
                ' at 配管サイズ_リニューアル.
                If Me.SetJyointTypeList(e) = False Then
                    e.HasMorePages = True
                    Exit Sub
                End If

                Me._lastPrintBlock = PrintBlockKeys.継手類種類
            End If

            ' No rebuild happens here: the type table uses the manager as the joint block left it.
            ' That holds even on a page that only resumes this table, because the manager keeps
            ' its contents between pages. _lastPrintBlock is not advanced when this table
            ' finishes, since the branch below resets it either way.
            If Me._lastPrintBlock < PrintBlockKeys.タイプ Then

                'タイプ行印刷
                If Me.SetTypeList(e) = False Then
                    e.HasMorePages = True
                    Exit Sub
                End If
            End If

            ' _systemIndex is what the last collection loop left. If it is still inside the list,
            ' another group follows, so the row positions rewind and None makes the next page open
            ' that group at this index.
            If Me._systemIndex <= Me._document.TubingSystems.Count - 1 Then
                e.HasMorePages = True
                Me._tubeListIndex = 0
                Me._tubeListIndexRenewal = 0
                Me._jointListIndex = 0
                Me._unitListIndex = 0
                Me._lastPrintBlock = PrintBlockKeys.None
            Else
                e.HasMorePages = False
                ' The positions are rewound, so a later run with this instance starts again at the
                ' first system.
                Me._systemIndex = 0
                Me._tubeListIndex = 0
                Me._tubeListIndexRenewal = 0
                Me._jointListIndex = 0
                Me._unitListIndex = 0
                Me._lastPrintBlock = PrintBlockKeys.None
                ' _subPageNumber needs no reset here, because it is set to 1 whenever a group
                ' starts.
                Me._primaryPageNumber = 0
            End If

            ' Only in preview, and only once the final page is done, is the base class asked to
            ' refresh its page count.
            If e.HasMorePages = False AndAlso Me._outputMode = OutputModes.Preview Then
                'プレビューの時はページ数の更新処理を行う
                MyBase.PerformPageCountRefresh()
            End If

        End Sub

#End Region

#Region "メソッド"

        ''' <summary>
        ''' 印刷タイトルを設定します。
        ''' </summary>
        ''' <param name="e">PrintPageEventArgs</param>
        ''' <remarks></remarks>
        Private Sub SetTitle(ByVal e As PrintPageEventArgs)

            Dim str As String = ""    '文字列

            With e.Graphics

                '右上扉部分

                Me._currentTableTopLine = Me._drawArea.Top
                Me._currentY = Me._currentTableTopLine
                ' The page-label box sits at the top right, one twentieth of the page wide. Labels
                ' inside it are centred on _currentX plus one fortieth of the width, the box's
                ' midpoint. With a width of 1100 the box runs from 1045 to 1100, and text centres
                ' on 1072.5.
                Me._currentX = Me._drawArea.Right - Me._drawArea.Width / 20

                '見出し部分
                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 2)
                Me._textSize = .MeasureString(str, _normalFont)

                .DrawString(str, _normalFont, Brushes.Black, Me._currentX + Me._drawArea.Width / 40 - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
                ' The rule under the heading splits the box into two rows: the heading text above
                ' and the page label below.
                .DrawLine(Me._linePen, Me._currentX, Me._currentY + Me._textSize.Height + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._textSize.Height + Me._normalFontTopSpace)

                ' Builds the label from the group and sub-page numbers, for example D - 1 - 2 for
                ' the second page of the first group.
                str = _pageHeader + Me._primaryPageNumber.ToString + " - " + Me._subPageNumber.ToString
                Me._textSize = .MeasureString(str, _normalFont)

                .DrawString(str, _normalFont, Brushes.Black, Me._currentX + Me._drawArea.Width / 40 - Me._textSize.Width / 2, Me._currentY + Me._textSize.Height + Me._normalFontTopSpace)

                ' Two label-text heights below the top form the box's bottom, and the rectangle is
                ' drawn to that height.
                Me._currentTableUnderLine = Me._currentY + (Me._textSize.Height * 2) + Me._normalFontTopSpace
                .DrawRectangle(Me._linePen, Me._currentX, Me._drawArea.Top, Me._drawArea.Width / 20, Me._currentTableUnderLine - Me._drawArea.Top)

                '左上部分
                str = " " + _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 0)
                Me._textSize = .MeasureString(str, _titleFont)

                ' The document title is drawn at the top left in the title font, with a leading
                ' space as a small inset. The rule beneath it is 5/11 of the page wide, the same
                ' width as the info table below.
                .DrawString(str, _titleFont, Brushes.Black, Me._drawArea.Left, Me._drawArea.Top + Me._normalFontTopSpace)

                Me._currentY = Me._drawArea.Top + Me._textSize.Height + Me._normalFontTopSpace
                .DrawLine(Me._linePen, Me._drawArea.Left, Me._currentY, Me._drawArea.Left + Me._drawArea.Width * 5 / 11, Me._currentY)


                Dim tTitleColumnsList As New SortedList(Of TitleColumns, PrintDocumentBase.ColumnInfo)

                ' The info table is 5/11 of the page wide, split 10, 70 and 20 percent. With a
                ' width of 1100 the table is 500 wide, with columns of 50, 350 and 100.
                Dim tColumnInfo As New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 5 / 11 * 0.1)
                tTitleColumnsList.Add(TitleColumns.物件名称, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 5 / 11 * 0.7)
                tTitleColumnsList.Add(TitleColumns.物件名称_名称, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 5 / 11 * 0.2)
                tTitleColumnsList.Add(TitleColumns.周波数, tColumnInfo)

                Me._currentX = Me._drawArea.Left

                ' Each pass picks the cell text, then draws it. The label and the 周波数 value are
                ' centred, while the subject name is left-aligned with a one-character inset so
                ' long names start at a fixed place.
                For ndx As TitleColumns = 0 To TitleColumns.max
                    Select Case ndx
                        Case TitleColumns.物件名称
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 1)

                        Case TitleColumns.物件名称_名称
                            str = Me._document.Properties.SubjectName
                        Case TitleColumns.周波数
                            str = Me._document.Properties.Cycle.ToString
                    End Select
                    Me._textSize = .MeasureString(str, _normalFont)
                    If ndx = TitleColumns.物件名称 Or ndx = TitleColumns.周波数 Then
                        .DrawString(str, _normalFont, Brushes.Black, tTitleColumnsList(ndx).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)
                    Else
                        .DrawString(str, _normalFont, Brushes.Black, tTitleColumnsList(ndx).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)
                    End If
                    ' Dividers are drawn after every column but the last, whose right side is the
                    ' table's outer rectangle.
                    If ndx < TitleColumns.周波数 Then
                        .DrawLine(Me._linePen, tTitleColumnsList(ndx).Left + tTitleColumnsList(ndx).Width, Me._currentY, tTitleColumnsList(ndx).Left + tTitleColumnsList(ndx).Width, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                    End If
                Next


                ' The info row's bottom becomes the title table's bottom. Both SetTitle's
                ' rectangle and the first table's top offset use it.
                Me._currentTableUnderLine = Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace
                Me._titleTableUnderLine = Me._currentTableUnderLine
                Me._currentY += Me._normalFontHeight * 2 'ここ注意！

                ' The outer rectangle starts at the page top, so it frames both the title line and
                ' the info row.
                .DrawRectangle(Me._linePen, Me._drawArea.Left, Me._currentTableTopLine, Me._drawArea.Width * 5 / 11, Me._currentTableUnderLine - Me._currentTableTopLine)

            End With


        End Sub

        ''' <summary>
        ''' Draws the non-renewal tube table for the group in the manager: a two-row header, one row
        ''' per tube from _tubeListIndex until the rows or the page run out, then a block of
        ''' per-system added-charge totals. Returns True only when every tube row has been printed.
        ''' A False result leaves _tubeListIndex on the first row still to print.
        ''' </summary>
        Private Function SetTubingList(ByVal e As PrintPageEventArgs) As Boolean

            Dim str As String = ""    '文字列
            Dim delimiterMark As String = ""

            ' The separator between pipe sizes follows the application mode. In any other mode it
            ' stays empty and the sizes run together.
            Select Case Me._root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    delimiterMark = " × "
                Case Root.ApplicationModeKeys.海外版
                    delimiterMark = " x "
            End Select


            'Total行にAddChargeを表示する必要があるか？
            Dim isDrawGrandTotalAddCharge As Boolean = False
            Dim item As KeyValuePair(Of Integer, DocumentObjects.TubingSystem)
            ' The grand-total row is drawn only when at least one 通常 system in the manager asks
            ' for it, and then for every system column at once.
            For Each item In Me._ulm.TubingSystems
                If item.Value.OperationMode = OperationModeKeys.通常 Then
                    If item.Value.IsDrawGrandTotalAddCharge(item.Value) Then
                        isDrawGrandTotalAddCharge = True
                        Exit For
                    End If
                End If
            Next


            With e.Graphics

                ' The table starts half a font height below the bottom of whatever was drawn last
                ' on this page, which is the title table on a group's first page.
                Me._currentTableTopLine = Me._currentTableUnderLine + Me._normalFontHeight / 2
                Me._currentY = Me._currentTableTopLine

                Dim TubeSizeColumnsListTitle As New SortedList(Of TubingSizeColumnsTitle, PrintDocumentBase.ColumnInfo)

                ' Header columns are 1/11, 2/11 and eight of 1/11, which together fill the draw
                ' area exactly.
                Dim tColumnInfo As New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle.記号, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 2 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle.配管サイズ, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._8, tColumnInfo)

                Me._currentX = Me._drawArea.Left

                For ndx As TubingSizeColumnsTitle = 0 To TubingSizeColumnsTitle.max

                    Select Case ndx
                        Case TubingSizeColumnsTitle.記号
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 11)
                        Case TubingSizeColumnsTitle.配管サイズ
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 12)
                        Case Else
                            ' System column _k, where ndx - 1 equals k, shows a label only when
                            ' the group holds at least k systems. Its key is Keys(k - 1), shown
                            ' plus one in two digits. With keys 8, 9 and 11, the first three
                            ' headers read [09], [10] and [12], and the other five stay blank.
                            If (ndx - 1) <= Me._ulm.TubingSystems.Count Then
                                Dim keyIndex As Integer = Me._ulm.TubingSystems.Keys(ndx - 1 - 1)
                                str = "[" & (Me._ulm.TubingSystems.Keys(ndx - 1 - 1) + 1).ToString("00") & "]"
                            Else
                                str = ""
                            End If
                    End Select
                    If str.Length > 0 Then
                        Me._textSize = .MeasureString(str, _normalFont)
                        ' 記号 is centred down both header rows, 配管サイズ takes two lines of text with
                        ' one per row, and each system label sits in the lower row.
                        If ndx = TubingSizeColumnsTitle.記号 Then
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
                        ElseIf ndx = TubingSizeColumnsTitle.配管サイズ Then
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontTopSpace)
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 13)
                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                        Else
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                            If ndx = TubingSizeColumnsTitle._1 Then
                                '追加ガスチャージ量
                                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 3)
                                Me._textSize = .MeasureString(str, _normalFont)
                                ' The group heading is drawn once, when the first system column is
                                ' reached, centred over the span from _1 to _8. Since _1 starts
                                ' where 配管サイズ ends, the centre is that edge plus half the span:
                                ' 300 + 800 / 2 = 700 on a page 1100 wide. It is skipped when the
                                ' manager holds no systems, because the branch needs a non-empty
                                ' label.
                                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(TubingSizeColumnsTitle.配管サイズ).Right + (TubeSizeColumnsListTitle(TubingSizeColumnsTitle._8).Right - TubeSizeColumnsListTitle(TubingSizeColumnsTitle._1).Left) / 2 - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontTopSpace)

                            End If
                        End If
                    End If

                    ' The 記号 and 配管サイズ dividers run the full two-row height. System dividers cover
                    ' only the lower row, leaving the upper row open for the group heading.
                    If ndx < TubingSizeColumnsTitle.max Then
                        If ndx = TubingSizeColumnsTitle.記号 Or ndx = TubingSizeColumnsTitle.配管サイズ Then
                            .DrawLine(Me._linePen, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        Else
                            .DrawLine(Me._linePen, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        End If
                    End If
                Next

                ' This rule separates the two header rows only across the system columns, from the
                ' right of 配管サイズ to the page's right edge.
                .DrawLine(Me._linePen, TubeSizeColumnsListTitle(TubingSizeColumnsTitle.配管サイズ).Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                Me._currentY = Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2


                Dim TubeSizeColumnsList As New SortedList(Of TubingSizeColumns, PrintDocumentBase.ColumnInfo)

                ' Data rows split each 1/11 system column into two 1/22 halves, so the outer edges
                ' of each pair line up with the header column above.
                tColumnInfo = New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsList.Add(TubingSizeColumns.記号, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 2 / 11)
                TubeSizeColumnsList.Add(TubingSizeColumns.配管サイズ, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._1_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._2_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._3_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._4_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._5_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._6_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._7_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._8, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._8_1, tColumnInfo)

                Me._currentX = Me._drawArea.Left

                ' fromY marks the top of the data rows, where the vertical dividers of the row
                ' area begin.
                Dim fromY As Single = Me._currentY

                Dim unit As DocumentObjects.UnitListItem

                'チューブのアイテムを描画
                For Me._tubeListIndex = Me._tubeListIndex To Me._ulm.TubeList.Count - 1
                    '描画スペースに収まらなくなったので終わり
                    If Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace > Me._drawArea.Bottom Then Exit For

                    ' Reached only when a full row still fits above the page bottom. The unit is
                    ' read by position, so _tubeListIndex can resume from it on the next page.
                    unit = Me._ulm.TubeList.Values(Me._tubeListIndex)
                    ' Each tube unit links to a FixedTube. Its text fills 記号, and its pipe sizes
                    ' fill 配管サイズ.
                    Dim fixedTube As FixedDataObjects.FixedTube = CType(unit.LinkObject, Lorvolin.FixedDataObjects.FixedTube)

                    .DrawLine(Me._linePen, TubeSizeColumnsList(TubingSizeColumns.記号).Left, Me._currentY, TubeSizeColumnsList(TubingSizeColumns._8_1).Right, Me._currentY)

                    str = fixedTube.Text
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    ' Sizes print with two decimals joined by the mode's separator. Gas 15.88 and
                    ' liquid 9.52 give 15.88 × 9.52 in 国内 mode, and a 3Way tube appends its
                    ' discharge size as a third value.
                    str = fixedTube.GasPipeSize.ToString("0.00") + delimiterMark
                    str += fixedTube.LiquidPipeSize.ToString("0.00")
                    If fixedTube.TubeType = PpgGlobalModule.TubeTypes._3Way Then
                        str += delimiterMark + fixedTube.DischargePipeSize.ToString("0.00")
                    End If


                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    ' Columns follow the manager's order, so position i here matches the header
                    ' label built from Keys(i).
                    For i As Integer = 0 To Me._ulm.TubingSystems.Count - 1

                        Dim systemNo As Integer = Me._ulm.TubingSystems.Values(i).Key

                        ' A system that does not use this tube leaves both of its cells blank.
                        ' Only a positive length prints the length and the added charge.
                        If unit.Length(systemNo) > 0 Then
                            '長さ
                            str = unit.Length(systemNo).ToString(PpgGlobalModule.ConvertFormat("0.0"))

                            Me._textSize = .MeasureString(str, _normalFont)
                            ' Numbers are right-aligned one character in from the column's right
                            ' edge: x = Right - width of M - text width.
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns._1 + i * 2).Right - Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)

                            '追加ガスチャージ量
                            str = unit.AddCharge(systemNo).ToString(PpgGlobalModule.ConvertFormat("0.000"))

                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns._1_1 + i * 2).Right - Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
                        End If
                    Next

                    ' Advancing by one row height here is what the page-bottom test at the top of
                    ' the loop measures against.
                    Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace
                Next

                Dim TubeSizeColumnsListTotal As New SortedList(Of TubingSizeColumnsTotal, PrintDocumentBase.ColumnInfo)

                ' The totals rows divide the page width into 3/11 for labels and eight columns of
                ' 1/11, so each value sits under its system's header column.
                tColumnInfo = New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 3 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal.タイトル, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._8, tColumnInfo)

                Me._currentX = Me._drawArea.Left

                ' fromY2 marks where the data rows ended. The per-system values below are placed
                ' at fixed offsets from it, and the totals dividers start from it.
                Dim fromY2 As Single = Me._currentY

                '総冷媒量・・ｘｘｘキロ　と　追加冷媒量・・ｘｘｘキロの計算結果を表示する
                Me._currentY += Me._normalFontTopSpace

                '総冷媒量・・ｘｘｘキロ（工場引き出し量を含まず＝追加冷媒量）

                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                ' Each label row is drawn at _currentY plus the top space, with a rule across the
                ' full width at its top edge. The value offsets further down are computed from
                ' fromY2 to land on these rows, so any spacing change here needs the same change
                ' there.
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace


                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)


                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace

                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace


                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                ' The extra top space before the total row, and the note line after it with no
                ' rule, give the total a two-line cell. The total's value is placed half a text
                ' height lower so it sits between the two lines.
                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace * 2

                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                Me._currentY += Me._normalFontHeight
                str = "（工場出荷時封入量は含まず）"
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                ' The grand-total label row exists only when the flag computed above is set. When
                ' it does, the table bottom, and so the outer rectangle, move down by one row.
                If isDrawGrandTotalAddCharge Then
                    Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace

                    str = "総冷媒量"
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)
                End If

                ' This step leaves _currentY at the bottom of the totals block, which becomes the
                ' table's bottom edge.
                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace

                ' Starts False on each call and carries across systems. Among systems flagged
                ' IsUXEquipment1600, the first uses result set 1, the next set 2, then 1 again,
                ' and so on. Unflagged systems use set 0 and leave the alternation where it was.
                Dim isSecondDevise As Boolean = False

                For i As Integer = 0 To Me._ulm.TubingSystems.Count - 1

                    '系統情報
                    Dim tubingSystem As DocumentObjects.TubingSystem = Me._ulm.TubingSystems.Values(i)

                    Dim results As DocumentObjects.TubingSystem.AddChargeResult = tubingSystem.CalcAddChargeResults(0)

                    If tubingSystem.IsUXEquipment1600 Then
                        '１つはHBC100,１つはREF1600の場合
                        If isSecondDevise Then
                            results = tubingSystem.CalcAddChargeResults(2)
                            isSecondDevise = False
                        Else
                            results = tubingSystem.CalcAddChargeResults(1)
                            isSecondDevise = True
                        End If

                    End If

                    '配管追加冷媒量
                    If results.TubeAddCharge = 0 Then
                        ' A zero amount prints as a dash, and each of the amounts below follows
                        ' the same rule.
                        str = "-"
                    Else
                        str = results.TubeAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    ' Each value row is offset from fromY2 by its row count: row n, counted from
                    ' 0, sits at n font heights plus n + 2 top spaces. That matches where the
                    ' label loop drew that row's text.
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontTopSpace * 2)

                    '室外機 （屋外設置分）
                    If results.OutdoorUnitsAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.OutdoorUnitsAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight + Me._normalFontTopSpace * 3)

                    '室内機
                    If results.IndoorUnitsAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.IndoorUnitsAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 4)

                    'RLA
                    If results.StorageUnitsAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.StorageUnitsAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 3 + Me._normalFontTopSpace * 5)

                    '追加冷媒量合計
                    If results.TotalAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.TotalAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    ' The total sits at 4 heights plus 6 top spaces plus half its own height,
                    ' between the label line and the note line beneath it.
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 4 + Me._normalFontTopSpace * 6 + Me._textSize.Height / 2)

                    If isDrawGrandTotalAddCharge Then
                        '総冷媒量
                        If results.GrandTotalAddCharge = 0 Then
                            str = "-"
                        Else
                            str = results.GrandTotalAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                        End If
                        Me._textSize = .MeasureString(str, _normalFont)
                        ' The grand total, at 5.5 heights plus 7 top spaces plus half its height,
                        ' comes to about six heights plus seven top spaces, level with the top of
                        ' the grand-total row.
                        .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 5.5F + Me._normalFontTopSpace * 7 + Me._textSize.Height / 2)
                    End If

                Next

                ' The table bottom is stored for the next table on this page, which starts half a
                ' font height below it.
                Me._currentTableUnderLine = Me._currentY

                '縦線
                For ndx As TubingSizeColumns = 0 To TubingSizeColumns.max
                    If ndx < TubingSizeColumns.max Then
                        ' Row-area dividers run from fromY to fromY2 on every column edge but the
                        ' last, covering only the rows drawn on this page.
                        .DrawLine(Me._linePen, TubeSizeColumnsList(ndx).Right, fromY, TubeSizeColumnsList(ndx).Right, fromY2)
                    End If
                Next
                '縦線2
                For ndx As TubingSizeColumnsTotal = 0 To TubingSizeColumnsTotal.max
                    If ndx < TubingSizeColumnsTotal.max Then
                        ' Totals-area dividers use the coarser totals columns and run from fromY2
                        ' down to the table bottom.
                        .DrawLine(Me._linePen, TubeSizeColumnsListTotal(ndx).Right, fromY2, TubeSizeColumnsListTotal(ndx).Right, Me._currentY)
                    End If
                Next

                ' The outer frame spans the full draw width, from the header top to the totals
                ' bottom.
                .DrawRectangle(Me._linePen, Me._drawArea.Left, Me._currentTableTopLine, Me._drawArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)

            End With

            ' After a complete loop _tubeListIndex equals the list count, so the test is True.
            ' After an early exit it points at an unprinted row, so the test is False. An empty
            ' list also gives True.
            Return Me._tubeListIndex > Me._ulm.TubeList.Count - 1

        End Function

        ''' <summary>
        ''' Draws the renewal tube table in the same layout as SetTubingList, but reads
        ''' TubeListRenewal and resumes at _tubeListIndexRenewal. Its first two header labels are
        ''' fixed strings, and it uses no pipe-size separator. Each row shows a dash in the first
        ''' column and the unit's ModelName in the size column.
        ''' </summary>
        Private Function SetTubingListRenewal(ByVal e As PrintPageEventArgs) As Boolean

            Dim str As String = ""    '文字列


            'Total行にAddChargeを表示する必要があるか？
            Dim isDrawGrandTotalAddCharge As Boolean = False
            Dim item As KeyValuePair(Of Integer, DocumentObjects.TubingSystem)
            For Each item In Me._ulm.TubingSystems
                ' Only リニューアル systems decide the grand-total row here, matching the subset the
                ' page handler put in the manager for this table.
                If item.Value.OperationMode = OperationModeKeys.リニューアル Then
                    If item.Value.IsDrawGrandTotalAddCharge(item.Value) Then
                        isDrawGrandTotalAddCharge = True
                        Exit For
                    End If
                End If
            Next


            With e.Graphics

                Me._currentTableTopLine = Me._currentTableUnderLine + Me._normalFontHeight / 2
                Me._currentY = Me._currentTableTopLine

                Dim TubeSizeColumnsListTitle As New SortedList(Of TubingSizeColumnsTitle, PrintDocumentBase.ColumnInfo)

                Dim tColumnInfo As New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle.記号, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 2 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle.配管サイズ, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTitle.Add(TubingSizeColumnsTitle._8, tColumnInfo)

                Me._currentX = Me._drawArea.Left

                For ndx As TubingSizeColumnsTitle = 0 To TubingSizeColumnsTitle.max

                    Select Case ndx
                        Case TubingSizeColumnsTitle.記号
                            str = "リニューアル"
                        Case TubingSizeColumnsTitle.配管サイズ
                            str = "液管サイズ"
                        Case Else
                            ' Same header rule as SetTubingList: system column k is labelled only
                            ' if the manager holds at least k renewal systems.
                            If (ndx - 1) <= Me._ulm.TubingSystems.Count Then
                                Dim keyIndex As Integer = Me._ulm.TubingSystems.Keys(ndx - 1 - 1)
                                str = "[" & (Me._ulm.TubingSystems.Keys(ndx - 1 - 1) + 1).ToString("00") & "]"
                            Else
                                str = ""
                            End If
                    End Select
                    If str.Length > 0 Then
                        Me._textSize = .MeasureString(str, _normalFont)
                        If ndx = TubingSizeColumnsTitle.記号 Then
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
                        ElseIf ndx = TubingSizeColumnsTitle.配管サイズ Then
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontTopSpace)
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 13)
                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                        Else
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                            If ndx = TubingSizeColumnsTitle._1 Then
                                '追加ガスチャージ量
                                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 3)
                                Me._textSize = .MeasureString(str, _normalFont)
                                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTitle(TubingSizeColumnsTitle.配管サイズ).Right + (TubeSizeColumnsListTitle(TubingSizeColumnsTitle._8).Right - TubeSizeColumnsListTitle(TubingSizeColumnsTitle._1).Left) / 2 - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontTopSpace)

                            End If
                        End If
                    End If

                    If ndx < TubingSizeColumnsTitle.max Then
                        If ndx = TubingSizeColumnsTitle.記号 Or ndx = TubingSizeColumnsTitle.配管サイズ Then
                            .DrawLine(Me._linePen, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        Else
                            .DrawLine(Me._linePen, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, TubeSizeColumnsListTitle(ndx).Left + TubeSizeColumnsListTitle(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        End If
                    End If
                Next

                .DrawLine(Me._linePen, TubeSizeColumnsListTitle(TubingSizeColumnsTitle.配管サイズ).Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)
                Me._currentY = Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2


                Dim TubeSizeColumnsList As New SortedList(Of TubingSizeColumns, PrintDocumentBase.ColumnInfo)

                tColumnInfo = New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsList.Add(TubingSizeColumns.記号, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 2 / 11)
                TubeSizeColumnsList.Add(TubingSizeColumns.配管サイズ, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._1_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._2_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._3_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._4_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._5_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._6_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._7_1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._8, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 22)
                TubeSizeColumnsList.Add(TubingSizeColumns._8_1, tColumnInfo)

                Me._currentX = Me._drawArea.Left

                Dim fromY As Single = Me._currentY

                Dim unit As DocumentObjects.UnitListItem

                'チューブのアイテムを描画
                For Me._tubeListIndexRenewal = Me._tubeListIndexRenewal To Me._ulm.TubeListRenewal.Count - 1
                    '描画スペースに収まらなくなったので終わり
                    If Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace > Me._drawArea.Bottom Then Exit For

                    ' Rows come from TubeListRenewal by position, so the renewal index resumes
                    ' independently of the non-renewal one.
                    unit = Me._ulm.TubeListRenewal.Values(Me._tubeListIndexRenewal)
                    Dim fixedTube As FixedDataObjects.FixedTube = CType(unit.LinkObject, Lorvolin.FixedDataObjects.FixedTube)

                    .DrawLine(Me._linePen, TubeSizeColumnsList(TubingSizeColumns.記号).Left, Me._currentY, TubeSizeColumnsList(TubingSizeColumns._8_1).Right, Me._currentY)

                    'リニューアル
                    str = "-"
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns.記号).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    ' The size column shows the unit's ModelName rather than pipe sizes read from
                    ' the FixedTube.
                    str = unit.ModelName
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns.配管サイズ).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    For i As Integer = 0 To Me._ulm.TubingSystems.Count - 1

                        Dim systemNo As Integer = Me._ulm.TubingSystems.Values(i).Key

                        ' As in the first table, a system's length and added charge print only
                        ' when its length for this unit is positive.
                        If unit.Length(systemNo) > 0 Then
                            '長さ
                            str = unit.Length(systemNo).ToString(PpgGlobalModule.ConvertFormat("0.0"))

                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns._1 + i * 2).Right - Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)

                            '追加ガスチャージ量
                            str = unit.AddCharge(systemNo).ToString(PpgGlobalModule.ConvertFormat("0.000"))

                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsList(TubingSizeColumns._1_1 + i * 2).Right - Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
                        End If
                    Next

                    Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace
                Next

                Dim TubeSizeColumnsListTotal As New SortedList(Of TubingSizeColumnsTotal, PrintDocumentBase.ColumnInfo)

                tColumnInfo = New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 3 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal.タイトル, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TubeSizeColumnsListTotal.Add(TubingSizeColumnsTotal._8, tColumnInfo)

                Me._currentX = Me._drawArea.Left

                ' fromY2 anchors both the totals dividers and the fixed value offsets below,
                ' exactly as in SetTubingList.
                Dim fromY2 As Single = Me._currentY

                '総冷媒量・・ｘｘｘキロ　と　追加冷媒量・・ｘｘｘキロの計算結果を表示する
                Me._currentY += Me._normalFontTopSpace

                '総冷媒量・・ｘｘｘキロ（工場引き出し量を含まず＝追加冷媒量）

                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 41)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace


                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 50)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)


                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace

                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 51)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace


                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 52)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace * 2

                str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 44)
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)

                Me._currentY += Me._normalFontHeight
                str = "（工場出荷時封入量は含まず）"
                Me._textSize = .MeasureString(str, _normalFont)
                .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                If isDrawGrandTotalAddCharge Then
                    Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace

                    str = "総冷媒量"
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Center - Me._textSize.Width / 2, Me._currentY + Me._normalFontTopSpace)

                    .DrawLine(Me._linePen, TubeSizeColumnsListTotal(TubingSizeColumnsTotal.タイトル).Left, Me._currentY, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._8).Right, Me._currentY)
                End If

                Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace

                ' The IsUXEquipment1600 alternation works as in SetTubingList, restarting on each
                ' call and running over the renewal systems only.
                Dim isSecondDevise As Boolean = False

                For i As Integer = 0 To Me._ulm.TubingSystems.Count - 1

                    '系統情報
                    Dim tubingSystem As DocumentObjects.TubingSystem = Me._ulm.TubingSystems.Values(i)

                    Dim results As DocumentObjects.TubingSystem.AddChargeResult = tubingSystem.CalcAddChargeResults(0)

                    If tubingSystem.IsUXEquipment1600 Then
                        '１つはHBC100,１つはREF1600の場合
                        If isSecondDevise Then
                            results = tubingSystem.CalcAddChargeResults(2)
                            isSecondDevise = False
                        Else
                            results = tubingSystem.CalcAddChargeResults(1)
                            isSecondDevise = True
                        End If

                    End If

                    '配管追加冷媒量
                    If results.TubeAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.TubeAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontTopSpace * 2)

                    '室外機 （屋外設置分）
                    If results.OutdoorUnitsAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.OutdoorUnitsAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight + Me._normalFontTopSpace * 3)

                    '室内機
                    If results.IndoorUnitsAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.IndoorUnitsAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 4)

                    'RLA
                    If results.StorageUnitsAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.StorageUnitsAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 3 + Me._normalFontTopSpace * 5)

                    '追加冷媒量合計
                    If results.TotalAddCharge = 0 Then
                        str = "-"
                    Else
                        str = results.TotalAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                    End If
                    Me._textSize = .MeasureString(str, _normalFont)
                    .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 4 + Me._normalFontTopSpace * 6 + Me._textSize.Height / 2)

                    If isDrawGrandTotalAddCharge Then
                        '総冷媒量
                        If results.GrandTotalAddCharge = 0 Then
                            str = "-"
                        Else
                            str = results.GrandTotalAddCharge.ToString(PpgGlobalModule.ConvertFormat("0.000"))
                        End If
                        Me._textSize = .MeasureString(str, _normalFont)
                        .DrawString(str, _normalFont, Brushes.Black, TubeSizeColumnsListTotal(TubingSizeColumnsTotal._1 + i).Center - Me._textSize.Width / 2, fromY2 + Me._normalFontHeight * 5.5F + Me._normalFontTopSpace * 7 + Me._textSize.Height / 2)
                    End If

                Next

                ' The bottom stored here is where the joint table, drawn next on the same page,
                ' takes its top offset from.
                Me._currentTableUnderLine = Me._currentY

                '縦線
                For ndx As TubingSizeColumns = 0 To TubingSizeColumns.max
                    If ndx < TubingSizeColumns.max Then
                        .DrawLine(Me._linePen, TubeSizeColumnsList(ndx).Right, fromY, TubeSizeColumnsList(ndx).Right, fromY2)
                    End If
                Next
                '縦線2
                For ndx As TubingSizeColumnsTotal = 0 To TubingSizeColumnsTotal.max
                    If ndx < TubingSizeColumnsTotal.max Then
                        .DrawLine(Me._linePen, TubeSizeColumnsListTotal(ndx).Right, fromY2, TubeSizeColumnsListTotal(ndx).Right, Me._currentY)
                    End If
                Next

                .DrawRectangle(Me._linePen, Me._drawArea.Left, Me._currentTableTopLine, Me._drawArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)

            End With

            ' True once every renewal row has been printed, including when the list is empty.
            Return Me._tubeListIndexRenewal > Me._ulm.TubeListRenewal.Count - 1

        End Function

        ''' <summary>
        ''' 継手行を設定します。
        ''' </summary>
        ''' <param name="e">PrintPageEventArgs</param>
        ''' <remarks></remarks>
        Private Function SetJyointTypeList(ByVal e As PrintPageEventArgs) As Boolean
            '継手
            '項目があるものだけを一覧にして表示
            Dim org_position As Single
            ' Draws the joint table: a two-row header, then one row per JointList entry from
            ' _jointListIndex with its division, model and per-system counts, stopping at the page
            ' bottom. Returns True once every entry is printed, so the page handler can move on to
            ' the type table.
            With e.Graphics
                Me._currentTableTopLine = Me._currentTableUnderLine + Me._normalFontHeight / 2
                Me._currentY = Me._currentTableTopLine
                Dim str As String = ""

                Dim JointTypeColumnsList As New SortedList(Of JointTypeColumns, PrintDocumentBase.ColumnInfo)
                ' Two 1.5/11 label columns and eight 1/11 count columns add up to the full width.
                Dim tColumnInfo As New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 1.5F / 11)
                JointTypeColumnsList.Add(JointTypeColumns.継手類種類, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1.5F / 11)
                JointTypeColumnsList.Add(JointTypeColumns.品番, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                JointTypeColumnsList.Add(JointTypeColumns._8, tColumnInfo)


                Me._currentX = Me._drawArea.Left

                For ndx As JointTypeColumns = 0 To JointTypeColumns.max
                    Select Case ndx
                        Case JointTypeColumns.継手類種類
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 7)
                        Case JointTypeColumns.品番
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 9)
                        Case Else
                            ' System column k is labelled only when the manager holds at least k
                            ' systems. Unlike the tube tables, empty labels are still measured and
                            ' drawn, which leaves the cell blank.
                            If (ndx - 1) <= Me._ulm.TubingSystems.Count Then
                                Dim keyIndex As Integer = Me._ulm.TubingSystems.Keys(ndx - 1 - 1)
                                str = "[" & (Me._ulm.TubingSystems.Keys(ndx - 1 - 1) + 1).ToString("00") & "]"
                            Else
                                str = ""
                            End If
                    End Select
                    Me._textSize = .MeasureString(str, _normalFont)
                    If ndx = JointTypeColumns.継手類種類 Or ndx = JointTypeColumns.品番 Then
                        ' The two label headings are centred down both header rows, and system
                        ' labels go in the lower row. The group heading, drawn when _1 is reached,
                        ' is centred over the count columns in the upper row.
                        .DrawString(str, _normalFont, Brushes.Black, JointTypeColumnsList(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
                    Else
                        .DrawString(str, _normalFont, Brushes.Black, JointTypeColumnsList(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                        If ndx = JointTypeColumns._1 Then
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 10)
                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, JointTypeColumnsList(JointTypeColumns.品番).Right + (JointTypeColumnsList(JointTypeColumns._8).Right - JointTypeColumnsList(JointTypeColumns._1).Left) / 2 - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontTopSpace)

                        End If
                    End If
                    If ndx < JointTypeColumns.max Then
                        If ndx = JointTypeColumns.継手類種類 Or ndx = JointTypeColumns.品番 Then
                            .DrawLine(Me._linePen, JointTypeColumnsList(ndx).Left + JointTypeColumnsList(ndx).Width, Me._currentY, JointTypeColumnsList(ndx).Left + JointTypeColumnsList(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        Else
                            .DrawLine(Me._linePen, JointTypeColumnsList(ndx).Left + JointTypeColumnsList(ndx).Width, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, JointTypeColumnsList(ndx).Left + JointTypeColumnsList(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        End If
                    End If
                Next

                ' The rule starts after the two label columns so their cells stay merged across
                ' both header rows.
                .DrawLine(Me._linePen, Me._drawArea.Left + JointTypeColumnsList(JointTypeColumns.継手類種類).Width + JointTypeColumnsList(JointTypeColumns.品番).Width, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)

                Me._currentY = Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2

                ' org_position marks the top of the data rows, where the vertical dividers begin.
                org_position = Me._currentY

                ' Reset on each call, so the first row on a continuation page always prints its
                ' division name in full.
                Dim pre_str As String = ""
                Dim jointList As DocumentObjects.UnitListItem
                For Me._jointListIndex = Me._jointListIndex To Me._ulm.JointList.Count - 1
                    '描画スペースに収まらなくなったので終わり
                    If Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace > Me._drawArea.Bottom Then Exit For
                    ' Reached only while a whole row still fits above the page bottom. An early
                    ' exit leaves _jointListIndex on the first unprinted entry.
                    jointList = Me._ulm.JointList.Values(Me._jointListIndex)
                    '継手類
                    .DrawLine(Me._linePen, JointTypeColumnsList(JointTypeColumns.継手類種類).Left, Me._currentY, JointTypeColumnsList(JointTypeColumns._8).Right, Me._currentY)

                    '継手さんからヒアリングをしたら、全て表示という結論になったので変更
                    str = jointList.DivisionName
                    ' In 国内 mode, a division name equal to the one in the row above is replaced by
                    ' the Ditto text. In 海外版 mode the name prints in full on every row. Example:
                    ' divisions A, A, B print as A, ditto, B in 国内 and as A, A, B in 海外版.
                    If str = pre_str Then
                        Select Case Me._root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                str = _root.TextManager.GetText(TextResourceKeys.Ditto)
                            Case Root.ApplicationModeKeys.海外版
                                pre_str = jointList.DivisionName

                        End Select
                    Else
                        pre_str = jointList.DivisionName
                    End If


                    ' Division and model names are left-aligned one character in from their
                    ' column's left edge.
                    .DrawString(str, _normalFont, Brushes.Black, JointTypeColumnsList(JointTypeColumns.継手類種類).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)

                    str = jointList.ModelName
                    .DrawString(str, _normalFont, Brushes.Black, JointTypeColumnsList(JointTypeColumns.品番).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)

                    For i As Integer = 0 To Me._ulm.TubingSystems.Count - 1

                        Dim systemNo As Integer = Me._ulm.TubingSystems.Values(i).Key

                        ' The entry's default property gives its count for a system key, and zero
                        ' counts leave the cell blank.
                        If jointList(systemNo) > 0 Then
                            str = jointList(systemNo).ToString

                            Me._textSize = .MeasureString(str, _normalFont)
                            ' The count's right edge sits one character right of the column
                            ' centre, so counts of different widths line up on their last digit.
                            .DrawString(str, _normalFont, Brushes.Black, JointTypeColumnsList(JointTypeColumns._1 + i).Center + Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
                        End If
                    Next

                    Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace
                Next

                ' The bottom of the last row drawn becomes the table's bottom, both for the frame
                ' and for the type table, which starts half a font height below it.
                Me._currentTableUnderLine = Me._currentY

                '縦線
                For ndx As JointTypeColumns = 0 To JointTypeColumns.max
                    If ndx < TubingSizeColumns.max Then
                        ' Dividers run down the data rows only, from org_position to the table
                        ' bottom.
                        .DrawLine(Me._linePen, JointTypeColumnsList(ndx).Right, org_position, JointTypeColumnsList(ndx).Right, Me._currentTableUnderLine)
                    End If
                Next


                ' The frame spans from the header top to the last row drawn on this page.
                .DrawRectangle(Me._linePen, Me._drawArea.Left, Me._currentTableTopLine, Me._drawArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)

            End With

            ' True when the loop ran past the last entry. An early exit for lack of space gives
            ' False, and the handler continues this table on the next page.
            Return Me._jointListIndex > Me._ulm.JointList.Count - 1

        End Function

        ''' <summary>
        ''' タイプ行を設定します。
        ''' </summary>
        ''' <param name="e">PrintPageEventArgs</param>
        ''' <remarks></remarks>
        Private Function SetTypeList(ByVal e As PrintPageEventArgs) As Boolean
            ' Draws the type table in the same layout as the joint table, reading UnitList from
            ' _unitListIndex. It is the last table of a group, and its True result lets the page
            ' handler decide whether another group follows.
            Dim org_position As Single
            With e.Graphics
                Me._currentTableTopLine = Me._currentTableUnderLine + Me._normalFontHeight / 2
                Me._currentY = Me._currentTableTopLine
                Dim str As String = ""

                Dim TypeColumnsList As New SortedList(Of TypeColumns, PrintDocumentBase.ColumnInfo)
                ' Same widths as the joint table: 1.5/11, 1.5/11 and eight of 1/11.
                Dim tColumnInfo As New PrintDocumentBase.ColumnInfo(Me._drawArea.Left, Me._drawArea.Width * 1.5F / 11)
                TypeColumnsList.Add(TypeColumns.タイプ, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1.5F / 11)
                TypeColumnsList.Add(TypeColumns.品番, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._1, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._2, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._3, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._4, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._5, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._6, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._7, tColumnInfo)
                tColumnInfo = New PrintDocumentBase.ColumnInfo(tColumnInfo.Left + tColumnInfo.Width, Me._drawArea.Width * 1 / 11)
                TypeColumnsList.Add(TypeColumns._8, tColumnInfo)


                Me._currentX = Me._drawArea.Left

                For ndx As TypeColumns = 0 To TypeColumns.max
                    Select Case ndx
                        Case TypeColumns.タイプ
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 8)
                        Case TypeColumns.品番
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 9)
                        Case Else
                            If (ndx - 1) <= Me._ulm.TubingSystems.Count Then
                                Dim keyIndex As Integer = Me._ulm.TubingSystems.Keys(ndx - 1 - 1)
                                str = "[" & (Me._ulm.TubingSystems.Keys(ndx - 1 - 1) + 1).ToString("00") & "]"
                            Else
                                str = ""
                            End If
                    End Select
                    Me._textSize = .MeasureString(str, _normalFont)
                    If ndx = TypeColumns.タイプ Or ndx = TypeColumns.品番 Then
                        .DrawString(str, _normalFont, Brushes.Black, TypeColumnsList(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontTopSpace)
                    Else
                        .DrawString(str, _normalFont, Brushes.Black, TypeColumnsList(ndx).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontTopSpace * 2)
                        If ndx = TypeColumns._1 Then
                            str = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 10)
                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, TypeColumnsList(TypeColumns.品番).Right + (TypeColumnsList(TypeColumns._8).Right - TypeColumnsList(TypeColumns._1).Left) / 2 - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontTopSpace)

                        End If
                    End If
                    If ndx < TypeColumns.max Then
                        If ndx = TypeColumns.タイプ Or ndx = TypeColumns.品番 Then
                            .DrawLine(Me._linePen, TypeColumnsList(ndx).Left + TypeColumnsList(ndx).Width, Me._currentY, TypeColumnsList(ndx).Left + TypeColumnsList(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        Else
                            .DrawLine(Me._linePen, TypeColumnsList(ndx).Left + TypeColumnsList(ndx).Width, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, TypeColumnsList(ndx).Left + TypeColumnsList(ndx).Width, Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2)
                        End If
                    End If
                Next

                ' 3/11 of the width is the sum of the two 1.5/11 label columns, so the rule
                ' between the header rows starts at the first count column.
                .DrawLine(Me._linePen, Me._drawArea.Left + (Me._drawArea.Width * 3 / 11), Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace, Me._drawArea.Right, Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace)

                Me._currentY = Me._currentY + Me._normalFontHeight * 2 + Me._normalFontTopSpace * 2
                org_position = Me._currentY

                ' Reset per call, so the ditto replacement never carries over from the previous
                ' page.
                Dim pre_str As String = ""
                Dim unit As DocumentObjects.UnitListItem
                For Me._unitListIndex = Me._unitListIndex To Me._ulm.UnitList.Count - 1
                    '描画スペースに収まらなくなったので終わり
                    If Me._currentY + Me._normalFontHeight + Me._normalFontTopSpace > Me._drawArea.Bottom Then Exit For
                    ' An early exit for lack of space leaves _unitListIndex on the first unprinted
                    ' unit.
                    unit = Me._ulm.UnitList.Values(Me._unitListIndex)
                    .DrawLine(Me._linePen, TypeColumnsList(TypeColumns.タイプ).Left, Me._currentY, TypeColumnsList(TypeColumns._8).Right, Me._currentY)
                    '継手さんからヒアリングをしたら、全て表示という結論になったので変更
                    str = unit.DivisionName
                    ' Same ditto rule as the joint table: only in 国内 mode is a repeated division
                    ' name replaced.
                    If str = pre_str Then
                        Select Case Me._root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                str = _root.TextManager.GetText(TextResourceKeys.Ditto)
                            Case Root.ApplicationModeKeys.海外版
                                pre_str = unit.DivisionName

                        End Select
                    Else
                        pre_str = unit.DivisionName
                    End If

                    .DrawString(str, _normalFont, Brushes.Black, TypeColumnsList(TypeColumns.タイプ).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)

                    str = unit.ModelName
                    .DrawString(str, _normalFont, Brushes.Black, TypeColumnsList(TypeColumns.品番).Left + Me._normalFontWidth, Me._currentY + Me._normalFontTopSpace)

                    For i As Integer = 0 To Me._ulm.TubingSystems.Count - 1

                        Dim systemNo As Integer = Me._ulm.TubingSystems.Values(i).Key

                        ' Only counts above zero print, with their right edge one character past
                        ' the column centre.
                        If unit(systemNo) > 0 Then
                            str = unit(systemNo).ToString

                            Me._textSize = .MeasureString(str, _normalFont)
                            .DrawString(str, _normalFont, Brushes.Black, TypeColumnsList(TypeColumns._1 + i).Center + Me._normalFontWidth - Me._textSize.Width, Me._currentY + Me._normalFontTopSpace)
                        End If
                    Next

                    Me._currentY += Me._normalFontHeight + Me._normalFontTopSpace
                Next

                Me._currentTableUnderLine = Me._currentY

                '縦線
                For ndx As TypeColumns = 0 To TypeColumns.max
                    If ndx < TypeColumns.max Then
                        ' Dividers run from org_position to the bottom of the last row drawn. The
                        ' last column's right edge is left to the outer rectangle.
                        .DrawLine(Me._linePen, TypeColumnsList(ndx).Left + TypeColumnsList(ndx).Width, org_position, TypeColumnsList(ndx).Left + TypeColumnsList(ndx).Width, Me._currentTableUnderLine)
                    End If
                Next


                .DrawRectangle(Me._linePen, Me._drawArea.Left, Me._currentTableTopLine, Me._drawArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)


            End With

            ' True once every unit has printed. The handler then either opens the next group or
            ' ends the document.
            Return Me._unitListIndex > Me._ulm.UnitList.Count - 1

        End Function

#End Region

    End Class
End Namespace
