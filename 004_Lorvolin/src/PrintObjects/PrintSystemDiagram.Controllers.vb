' Draws two tables of a printed system diagram, or only measures how tall they would be, on the
' page graphics of a PrintPageEventArgs. SetRemoteController prints the controller-count table in
' blocks of up to four tubing systems. SetController prints one row per master-data record. Each
' function lays out its columns from _infoArea and advances the shared fields _currentY,
' _currentTableTopLine and _currentTableUnderLine as it goes. When getBlockSize is True, nothing
' is drawn, the three fields are put back to their entry values, and only the bottom position is
' returned, so a caller can measure a table before drawing it.
Imports System.Drawing
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.MethodExtend_Diagram
Namespace PrintObjects
Partial Public Class PrintSystemDiagram
    Inherits PrintDocumentBase

#Region "プロパティ"

#End Region

#Region "操作・リモコン表"

    ''' <summary>
    ''' 操作・リモコン表印刷
    ''' </summary>
    ''' <param name="e">印刷イベント引数</param>
    ''' <param name="getBlockSize">True:描いたように見せて実は描いていない(位置計算のみ)</param>
    ''' <returns>描画を行った最下端の位置</returns>
    ''' <remarks></remarks>
    Private Function SetRemoteController(ByVal e As PrintPageEventArgs, _
        Optional ByVal getBlockSize As Boolean = False) As Single

        ' Entry values of the three shared position fields are kept here so a measuring call
        ' (getBlockSize True) can restore them before returning.
        Dim currentY As Single = _currentY

        Dim currentTableUnderLine As Single = Me._currentTableUnderLine
        Dim currentTableTopLine As Single = Me._currentTableTopLine

        Dim displayText As String = ""
        Dim g As Graphics = e.Graphics
        Dim i As Integer = 0
        ' Adds a half-line gap above the first block only. Later blocks start exactly at the
        ' previous block's bottom, so adjacent blocks share a border line.
        Me._currentTableUnderLine += _normalFontHeight / 2

        ' Column widths are fractions of _infoArea.Width that add up to 1.0 (0.4 + 0.3 + 4 ×
        ' 0.075). With a width of 1000 and Left 0, タイプ spans 0–400, 品番 spans 400–700, and the four
        ' count columns span 700–775, 775–850, 850–925 and 925–1000.
        Dim columns As SortedList(Of UnitListColumns, ColumnInfo) = New SortedList(Of UnitListColumns, ColumnInfo)
        ''列の情報を作成する
        Dim cell As ColumnInfo = New ColumnInfo(Me._infoArea.Left, Me._infoArea.Width * 0.4)
        columns.Add(UnitListColumns.タイプ, cell)
        cell = New ColumnInfo(cell.Left + cell.Width, Me._infoArea.Width * 0.3)
        columns.Add(UnitListColumns.品番, cell)
        cell = New ColumnInfo(cell.Left + cell.Width, Me._infoArea.Width * 0.075)
        columns.Add(UnitListColumns._1, cell)
        cell = New ColumnInfo(cell.Left + cell.Width, Me._infoArea.Width * 0.075)
        columns.Add(UnitListColumns._2, cell)
        cell = New ColumnInfo(cell.Left + cell.Width, Me._infoArea.Width * 0.075)
        columns.Add(UnitListColumns._3, cell)
        cell = New ColumnInfo(cell.Left + cell.Width, Me._infoArea.Width * 0.075)
        columns.Add(UnitListColumns._4, cell)

        ' Each pass prints one table block covering up to four consecutive entries of
        ' _usedTubingSystems. The index i advances by 4 at the end of each pass, so the loop runs
        ' _rowCount times.
        For dataRowCount As Integer = 1 To _rowCount
            ''行の前段端の罫線を設定
            Dim tubingSystemCount As Integer = i
            Me._currentTableTopLine = Me._currentTableUnderLine
            ' The two-line header is drawn only on a real print pass. Its height is still counted
            ' at the _currentY assignment further down, so measured and drawn heights match.
            If getBlockSize = False Then
                '' -----------------------------------------------------
                '' 室内機の配管系統matrixの次は操作・リモコン表を印刷
                '' -----------------------------------------------------
                ''一行目
                displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 54)
                _textSize = g.MeasureString(displayText, _normalFont)
                g.DrawString(displayText, _normalFont, Brushes.Black, _
                    columns(UnitListColumns.タイプ).Center - _textSize.Width / 2, _
                    Me._currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 55)
                _textSize = g.MeasureString(displayText, _normalFont)
                g.DrawString(displayText, _normalFont, Brushes.Black, _
                    columns(UnitListColumns.品番).Center - _textSize.Width / 2, _
                    Me._currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 56)
                _textSize = g.MeasureString(displayText, _normalFont)
                ' This heading is centred across all four count columns: Left of _1 plus half of
                ' (four column widths minus the text width). With the example widths and a text 60
                ' wide, x = 700 + (300 − 60) / 2 = 820.
                g.DrawString(displayText, _normalFont, Brushes.Black, _
                    columns(UnitListColumns._1).Left + (columns(UnitListColumns._1).Width * 4 - _textSize.Width) / 2, _
                    Me._currentTableTopLine + _normalFontMarginTop)

                '' ---------------------------------------------------------
                '' 二行目
                For k As Integer = 0 To 3
                    ' The last block can hold fewer than four systems. Its remaining count columns
                    ' are then left empty.
                    If i > _usedTubingSystems.Count - 1 Then
                        Exit For
                    End If
                    Dim ts As DocumentObjects.TubingSystem
                    ts = _usedTubingSystems.Values(i)
                    ' The label is the system's one-based position in its own owner collection,
                    ' formatted to two digits. A system at index 4 prints as "[05]".
                    displayText = "[" + (ts.OwnerCollection.IndexOf(ts) + 1).ToString("00") + "]"
                    _textSize = g.MeasureString(displayText, _normalFont)
                    g.DrawString(displayText, _normalFont, Brushes.Black, _
                        columns(UnitListColumns._1 + k).Center - _textSize.Width / 2, _
                        Me._currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                    i += 1
                Next
                ' Restores i so the row-collection loop below starts again from the block's first
                ' system.
                i = tubingSystemCount

                ' The first line runs only under the count columns, below the merged heading. The
                ' second line runs across the full width and closes the header.
                g.DrawLine(_linePen, _
                    columns(UnitListColumns._1).Left, Me._currentTableTopLine + _normalFontHeight, _
                    Me._infoArea.Right, Me._currentTableTopLine + _normalFontHeight)
                g.DrawLine(_linePen, _
                    Me._infoArea.Left, Me._currentTableTopLine + _normalFontHeight * 2, _
                    Me._infoArea.Right, Me._currentTableTopLine + _normalFontHeight * 2)
            End If

            ' Rows start two line heights below the block top, whether or not the header was
            ' drawn.
            Me._currentY = Me._currentTableTopLine + _normalFontHeight * 2
            '' ---------------------------------------------------------
            '' 三行目以降
            Dim idList As New SortedList(Of Integer, Object)
            For j As Integer = 0 To 3
                If i > _usedTubingSystems.Count - 1 Then
                    Exit For
                End If
                Dim ts As TubingSystem = _usedTubingSystems.Values(i)
                For Each IDU As IndoorUnit In ts.IndoorUnits
                    ' A part is added once per block. It is skipped if the same object is already
                    ' listed. It is also skipped if another object already holds its key, so Add
                    ' never throws on a duplicate key.
                    If IDU.Panel IsNot Nothing AndAlso _
                            Not idList.ContainsValue(IDU.Panel) AndAlso Not idList.ContainsKey(IDU.Panel.Key) Then
                        idList.Add(IDU.Panel.Key, IDU.Panel)
                    End If
                    If IDU.MainRemoteController IsNot Nothing AndAlso _
                            Not idList.ContainsValue(IDU.MainRemoteController) AndAlso Not idList.ContainsKey(IDU.MainRemoteController.Key) Then
                        idList.Add(IDU.MainRemoteController.Key, IDU.MainRemoteController)
                    End If
                    If IDU.MainRmOption IsNot Nothing AndAlso _
                            Not idList.ContainsValue(IDU.MainRmOption) AndAlso Not idList.ContainsKey(IDU.MainRmOption.Key) Then
                        idList.Add(IDU.MainRmOption.Key, IDU.MainRmOption)
                    End If
                    If IDU.SubRemoteController IsNot Nothing AndAlso _
                            Not idList.ContainsValue(IDU.SubRemoteController) AndAlso Not idList.ContainsKey(IDU.SubRemoteController.Key) Then
                        idList.Add(IDU.SubRemoteController.Key, IDU.SubRemoteController)
                    End If
                    If IDU.SubRmOption IsNot Nothing AndAlso _
                            Not idList.ContainsValue(IDU.SubRmOption) AndAlso Not idList.ContainsKey(IDU.SubRmOption.Key) Then
                        idList.Add(IDU.SubRmOption.Key, IDU.SubRmOption)
                    End If
                    ' Relay boards have no object of their own. One string sentinel row is added
                    ' under Integer.MaxValue when any indoor unit in the block has the flag set.
                    If IDU.RelayBoard Then
                        If Not idList.ContainsKey(Integer.MaxValue) Then
                            idList.Add(Integer.MaxValue, "IndoorUnitRelayBoard")
                        End If
                    End If
                Next

                For Each cA As ControllerAdaptor In ts.ControllerAdaptors
                    ' The 1000 offset keeps adaptor keys apart from remote-controller and panel
                    ' keys, so adaptor rows sort after them whenever the raw keys are below 1000.
                    If cA.Master IsNot Nothing AndAlso _
                            Not idList.ContainsValue(cA.Master) AndAlso Not idList.ContainsKey(1000 + cA.Master.Key) Then
                        idList.Add(1000 + cA.Master.Key, cA.Master)
                    End If
                    If cA.AdaptorOptionMaster IsNot Nothing AndAlso _
                            Not idList.ContainsValue(cA.AdaptorOptionMaster) AndAlso Not idList.ContainsKey(1000 + cA.AdaptorOptionMaster.Key) Then
                        idList.Add(1000 + cA.AdaptorOptionMaster.Key, cA.AdaptorOptionMaster)
                    End If
                Next

                For Each odu As OutdoorUnit In ts.OutdoorUnits
                    If odu.RelayBoard Then
                        ' Integer.MaxValue − 1 sorts the outdoor relay-board row just before the
                        ' indoor relay-board row.
                        If Not idList.ContainsKey(Integer.MaxValue - 1) Then
                            idList.Add(Integer.MaxValue - 1, "OutdooUnitRelayBoard")
                        End If
                    End If
                Next
                i += 1
            Next
            ' Restores i again, because each row's count sweep below must begin at the block's
            ' first system.
            i = tubingSystemCount
            ' Holds the previous row's category name across rows of both part kinds. A repeated
            ' name in the next row can then be shown as a ditto mark.
            Dim type As String = ""
            For Each item As Object In idList.Values
                If getBlockSize = False Then
                    '' ---------------------------------------------------------
                    '' typeコラム
                    If TypeOf item Is FixedDataObjects.FixedRemoteController Then
                        Dim tmp As FixedDataObjects.FixedRemoteController = CType(item, FixedDataObjects.FixedRemoteController)
                        Dim left As Single = columns(UnitListColumns.タイプ).Left + _normalFontWidth / 2
                        displayText = tmp.CategoryName
                        ' In 国内 mode a repeated category is replaced by the Ditto text, centred
                        ' under where the previous name's centre was. For example, with a previous
                        ' name 80 wide and a ditto 10 wide, left = column Left + half a character
                        ' + 40 − 5. The variable type is left unchanged, so a run of equal names
                        ' all get the ditto.
                        If displayText = type Then
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    _textSize = g.MeasureString(type, _normalFont)
                                    left += _textSize.Width / 2
                                    displayText = _root.TextManager.GetText(TextResourceKeys.Ditto)
                                    _textSize = g.MeasureString(displayText, _normalFont)
                                    left -= _textSize.Width / 2
                                ' In 海外版 mode the repeated name is printed in full.
                                Case Root.ApplicationModeKeys.海外版
                                    type = displayText
                            End Select
                        Else
                            type = displayText
                        End If
                        g.DrawString(displayText, _normalFont, Brushes.Black, left, _currentY + _normalFontMarginTop)
                        '' 品番コラム
                        displayText = tmp.ModelNumber
                        _textSize = g.MeasureString(displayText, _normalFont)
                        g.DrawString(displayText, _normalFont, Brushes.Black, _
                            columns(UnitListColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                        '' ---------------------------------------------------------
                        '' 接続台数コラム
                        Dim count As Integer
                        ' One sweep over the block's systems (up to four) fills the count columns
                        ' for this row. Column k belongs to system i.
                        For k As Integer = 0 To 3
                            If i > _usedTubingSystems.Count - 1 Then
                                Exit For
                            End If
                            Dim ts As TubingSystem = _usedTubingSystems.Values(i)
                            count = 0
                            For Each idu As IndoorUnit In ts.IndoorUnits
                                ' Counting uses reference identity. The same object placed in two
                                ' slots of one indoor unit is counted twice.
                                If idu.Panel Is item Then
                                    count += 1
                                End If
                                If idu.MainRemoteController Is item Then
                                    count += 1
                                End If
                                If idu.MainRmOption Is item Then
                                    count += 1
                                End If
                                If idu.SubRemoteController Is item Then
                                    count += 1
                                End If
                                If idu.SubRmOption Is item Then
                                    count += 1
                                End If
                            Next
                            ' A zero count leaves the cell blank rather than printing 0.
                            If count > 0 Then
                                displayText = count.ToString
                                _textSize = g.MeasureString(displayText, _normalFont)
                                ' Counts are right-aligned with half a character of padding: x =
                                ' column Right − text width − _normalFontWidth / 2.
                                g.DrawString(displayText, _normalFont, Brushes.Black, _
                                    columns(UnitListColumns._1 + k).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                            End If
                            i += 1
                        Next
                        ' Restores i for the next row's sweep.
                        i = tubingSystemCount
                    ElseIf TypeOf item Is FixedDataObjects.FixedControllerAdaptor Then
                        Dim tmp As FixedDataObjects.FixedControllerAdaptor = _
                            CType(item, FixedDataObjects.FixedControllerAdaptor)
                        Dim left As Single = columns(UnitListColumns.タイプ).Left + _normalFontWidth / 2
                        displayText = tmp.CategoryName
                        If displayText = type Then
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    _textSize = g.MeasureString(type, _normalFont)
                                    left += _textSize.Width / 2
                                    displayText = _root.TextManager.GetText(TextResourceKeys.Ditto)
                                    _textSize = g.MeasureString(displayText, _normalFont)
                                    left -= _textSize.Width / 2
                                Case Root.ApplicationModeKeys.海外版
                                    type = displayText
                            End Select
                        Else
                            type = displayText
                        End If
                        g.DrawString(displayText, _normalFont, Brushes.Black, left, _currentY + _normalFontMarginTop)
                        '' 品番コラム
                        displayText = tmp.ModelNumber
                        _textSize = g.MeasureString(displayText, _normalFont)
                        g.DrawString(displayText, _normalFont, Brushes.Black, _
                            columns(UnitListColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                        '' ---------------------------------------------------------
                        '' 接続台数コラム
                        Dim count As Integer
                        For k As Integer = 0 To 3
                            If i > _usedTubingSystems.Count - 1 Then
                                Exit For
                            End If
                            Dim ts As TubingSystem = _usedTubingSystems.Values(i)
                            count = 0
                            ' For an adaptor part, the count is the number of Master and
                            ' AdaptorOptionMaster slots in the system's adaptors that refer to
                            ' this object.
                            For Each ca As ControllerAdaptor In ts.ControllerAdaptors
                                If item Is ca.Master Then
                                    count += 1
                                End If
                                If item Is ca.AdaptorOptionMaster Then
                                    count += 1
                                End If
                            Next
                            If count > 0 Then
                                displayText = count.ToString
                                _textSize = g.MeasureString(displayText, _normalFont)
                                g.DrawString(displayText, _normalFont, Brushes.Black, _
                                    columns(UnitListColumns._1 + k).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                            End If
                            i += 1
                        Next
                        i = tubingSystemCount
                        ''リレーボード
                    ElseIf TypeOf item Is String Then
                        Dim tmpStr As String = CType(item, String)
                        If tmpStr = "IndoorUnitRelayBoard" Then
                            Dim left As Single = columns(UnitListColumns.タイプ).Left + _normalFontWidth / 2
                            displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 57)
                            g.DrawString(displayText, _normalFont, Brushes.Black, left, _currentY + _normalFontMarginTop)

                            ' The model column text depends on the application mode. 国内 uses the
                            ' literal string, and other modes use a text resource.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                displayText = "CZ-01APC3"
                            Else
                                displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 58)
                            End If
                            _textSize = g.MeasureString(displayText, _normalFont)
                            g.DrawString(displayText, _normalFont, Brushes.Black, _
                                columns(UnitListColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                            '' ---------------------------------------------------------
                            '' 接続台数コラム
                            Dim count As Integer
                            For k As Integer = 0 To 3
                                If i > _usedTubingSystems.Count - 1 Then
                                    Exit For
                                End If
                                Dim ts As TubingSystem = _usedTubingSystems.Values(i)
                                count = 0
                                ' The count is the number of indoor units in this system with
                                ' RelayBoard set.
                                For Each idu As IndoorUnit In ts.IndoorUnits
                                    If idu.RelayBoard Then
                                        count += 1
                                    End If
                                Next
                                If count > 0 Then
                                    displayText = count.ToString
                                    _textSize = g.MeasureString(displayText, _normalFont)
                                    g.DrawString(displayText, _normalFont, Brushes.Black, _
                                        columns(UnitListColumns._1 + k).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                End If
                                i += 1
                            Next
                            i = tubingSystemCount
                        ElseIf tmpStr = "OutdooUnitRelayBoard" Then
                            Dim left As Single = columns(UnitListColumns.タイプ).Left + _normalFontWidth / 2
                            displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 59)
                            g.DrawString(displayText, _normalFont, Brushes.Black, left, _currentY + _normalFontMarginTop)

                            displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 58)
                            _textSize = g.MeasureString(displayText, _normalFont)
                            g.DrawString(displayText, _normalFont, Brushes.Black, _
                                columns(UnitListColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                            '' ---------------------------------------------------------
                            '' 接続台数コラム
                            Dim count As Integer
                            For k As Integer = 0 To 3
                                If i > _usedTubingSystems.Count - 1 Then
                                    Exit For
                                End If
                                Dim ts As TubingSystem = _usedTubingSystems.Values(i)
                                count = 0
                                ' The count is the number of outdoor units in this system with
                                ' RelayBoard set.
                                For Each odu As OutdoorUnit In ts.OutdoorUnits
                                    If odu.RelayBoard Then
                                        count += 1
                                    End If
                                Next
                                If count > 0 Then
                                    displayText = count.ToString
                                    _textSize = g.MeasureString(displayText, _normalFont)
                                    g.DrawString(displayText, _normalFont, Brushes.Black, _
                                        columns(UnitListColumns._1 + k).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                End If
                                i += 1
                            Next
                            i = tubingSystemCount
                        End If
                    End If
                End If
                ''１行送る
                Me._currentY += Me._normalFontHeight
            Next
            ' The block's bottom line sits after its last row. With no rows, the block is only the
            ' two header lines high.
            Me._currentTableUnderLine = Me._currentY
            If getBlockSize = False Then
                g.DrawLine(_linePen, _
                    columns(UnitListColumns.品番).Left, Me._currentTableTopLine, _
                    columns(UnitListColumns.品番).Left, Me._currentTableUnderLine)
                g.DrawLine(_linePen, _
                    columns(UnitListColumns._1).Left, Me._currentTableTopLine, _
                    columns(UnitListColumns._1).Left, Me._currentTableUnderLine)

                ' The lines before count columns 2 to 4 start one line below the top, which leaves
                ' the merged heading undivided.
                For k As Integer = 0 To 2
                    g.DrawLine(_linePen, _
                        columns(UnitListColumns._2 + k).Left, Me._currentTableTopLine + _normalFontHeight, _
                        columns(UnitListColumns._2 + k).Left, Me._currentTableUnderLine)
                Next
                ' The outer border is drawn last, around the whole block from its top line to its
                ' bottom line.
                g.DrawRectangle(_linePen, Me._infoArea.Left, Me._currentTableTopLine, _
                                    Me._infoArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)
            End If

            ' The next block begins at this block's bottom. i then moves on to the next group of
            ' four systems.
            Me._currentY = Me._currentTableUnderLine
            i += 4
        Next

        g = Nothing
        ''返却値を設定する
        Dim functionReturnValue As Single = Me._currentTableUnderLine
        ' In measuring mode the shared fields are reset so the call leaves no trace. The bottom
        ' found is still returned.
        If getBlockSize = True Then
            Me._currentY = currentY

            Me._currentTableTopLine = currentTableTopLine

            Me._currentTableUnderLine = currentTableUnderLine
        End If
        Return functionReturnValue
    End Function
#End Region

#Region "室外機"

    ''' <summary>
    ''' コントローラ設定
    ''' </summary>
    ''' <param name="e">印刷イベント</param>
    ''' <param name="getBlockSize">True:描いたように見せて実は描いていない(位置計算のみ)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetController(ByVal e As PrintPageEventArgs, _
            Optional ByVal getBlockSize As Boolean = False) As Single

        ' Entry values are kept so a measuring call can restore the shared position fields at the
        ' end.
        Dim currentY As Single = _currentY

        Dim currentTableUnderLine As Single = Me._currentTableUnderLine
        Dim currentTableTopLine As Single = Me._currentTableTopLine


        Dim displayText As String = ""
        Dim g As Graphics = e.Graphics
        ''列の一番上の罫線の位置を設定
        Me._currentTableTopLine = Me._currentTableUnderLine + _normalFontHeight / 2
        ''列の情報を作成する
        Dim columns As SortedList(Of ControllerColumns, ColumnInfo) = New SortedList(Of ControllerColumns, ColumnInfo)
        ' The three columns take 10 %, 30 % and 60 % of _infoArea.Width. For a width of 1000
        ' starting at 0, 記号 spans 0–100, the name column spans 100–400 and 品番 spans 400–1000.
        Dim cell As ColumnInfo = New ColumnInfo(Me._infoArea.Left, Me._infoArea.Width * 0.1)
        columns.Add(ControllerColumns.記号, cell)
        cell = New ColumnInfo(cell.Left + cell.Width, Me._infoArea.Width * 0.3)
        columns.Add(ControllerColumns.コントローラ等の名称, cell)
        cell = New ColumnInfo(cell.Left + cell.Width, Me._infoArea.Width * 0.6)
        columns.Add(ControllerColumns.品番, cell)

        ' The one-line header is drawn only when printing. The _currentY assignment after it
        ' advances one line in both modes, so the header is still measured.
        If getBlockSize = False Then
            '' --------------------------------------------------------------------
            '' ※１－４～１－６まで同じ形式なので、まとめてひとつの印刷処理にしてある

            '' タイトル（１－４参）
            displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 20)
            _textSize = g.MeasureString(displayText, _normalFont)
            g.DrawString(displayText, _normalFont, Brushes.Black, _
                        columns(ControllerColumns.記号).Center - _textSize.Width / 2, _
                        Me._currentTableTopLine + _normalFontMarginTop)

            ''（１－５参）
            displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 21)
            _textSize = g.MeasureString(displayText, _normalFont)
            g.DrawString(displayText, _normalFont, Brushes.Black, _
                columns(ControllerColumns.コントローラ等の名称).Center - _textSize.Width / 2, _
                Me._currentTableTopLine + _normalFontMarginTop)

            '' 品番（１－６参）
            displayText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 22)
            _textSize = g.MeasureString(displayText, _normalFont)
            g.DrawString(displayText, _normalFont, Brushes.Black, _
                columns(ControllerColumns.品番).Center - _textSize.Width / 2, _
                Me._currentTableTopLine + _normalFontMarginTop)

            ' The rule under the header spans the full table width.
            g.DrawLine(_linePen, _
                Me._infoArea.Left, Me._currentTableTopLine + _normalFontHeight, _
                Me._infoArea.Right, Me._currentTableTopLine + _normalFontHeight)
        End If

        ''１行送る
        Me._currentY = Me._currentTableTopLine + _normalFontHeight
        '' --------------------------------------------------------------------
        '' ※１－４～１－６まで同じ形式なので、まとめてひとつの印刷処理にしてある
        Dim controllerList As List(Of FixedDataObjects.ExcelMasterDatabase.Record) = _root.MasterData.Tables("For Printing Diagram").RecordSet
        ' Rows follow the master table "For Printing Diagram" sorted ascending by its "Order"
        ' field, not the stored record order.
        Dim query As IEnumerable(Of FixedDataObjects.ExcelMasterDatabase.Record) = From record As FixedDataObjects.ExcelMasterDatabase.Record In controllerList Order By record.Item("Order") Ascending Select record
        For Each rec As FixedDataObjects.ExcelMasterDatabase.Record In query
            ' The symbol and name cells are drawn only when printing. They never wrap, so they add
            ' no height.
            If getBlockSize = False Then
                '' 記号（１－４参）
                Dim n1 As String = rec.Item("ImageName1").ToString()
                Dim n2 As String = rec.Item("ImageName2").ToString()
                ' Counts how many of the two image names are non-empty. This sets how wide the
                ' icon group is for centring.
                Dim count As Integer = 0
                If n1.Length > 0 Then
                    count += 1
                End If
                If n2.Length > 0 Then
                    count += 1
                End If
                If count > 0 Then
                    ' Icons are squares of side w = line height − top margin, placed side by side
                    ' and centred as a group in the 記号 column. With a column centre of 50, w = 10
                    ' and two icons, the first starts at 40 and the second at 50.
                    Dim x As Single = columns(ControllerColumns.記号).Left + columns(ControllerColumns.記号).Width / 2
                    Dim w As Single = _normalFontHeight - _normalFontMarginTop
                    x -= w * count / 2
                    Dim rect As New RectangleF(x, _currentY + _normalFontMarginTop / 2, w, w)
                    g.DrawImage(_root.ImageManager.GetImage(n1), rect)
                    If n2.Length > 0 Then
                        rect.Offset(w, 0)
                        g.DrawImage(_root.ImageManager.GetImage(n2), rect)
                    End If
                End If
                ''（１－５参）
                displayText = rec.Item("DivisionName").ToString()
                _textSize = g.MeasureString(displayText, _normalFont)
                g.DrawString(displayText, _normalFont, Brushes.Black, _
                    columns(ControllerColumns.コントローラ等の名称).Left + _normalFontWidth / 2, _
                    Me._currentY + _normalFontMarginTop)
            End If
                '' 品番（１－６参）
                displayText = rec.Item("ModelName").ToString()
                _textSize = g.MeasureString(displayText, _normalFont)
                Dim modelText As String = ""
                ' The wrap limit is the full 品番 column width, even though text is drawn half a
                ' character in from Left.
                Dim width As Single = columns(ControllerColumns.品番).Right - columns(ControllerColumns.品番).Left
                Dim start As Integer = 0
                Dim lastDelimittedPos As Integer = 0
                ' Word-wraps the model name. Each step measures the current segment, from start
                ' through tmpCount characters. The part of the name through the most recent comma
                ' is kept as the preferred break point. This runs in both modes, because wrapped
                ' lines change _currentY.
                For tmpCount As Integer = 1 To displayText.Length
                    Dim splicedTextLength As Integer = tmpCount - start
                    Dim tmpText As String = displayText.Substring(0, tmpCount)
                    ' A comma ending the current prefix records the segment through that comma and
                    ' the position just after it. A later overflow can then break there, and the
                    ' comma stays on the finished line.
                    If tmpText.EndsWith(",") Then
                        modelText = displayText.Substring(start, splicedTextLength)
                        lastDelimittedPos = tmpCount
                    End If

                    ' Overflow is checked after the comma check. If the character that overflows
                    ' is itself a comma, the break is made right after it.
                    If g.MeasureString(displayText.Substring(start, splicedTextLength), _normalFont).Width >= width Then
                        ' With no comma in the segment, the line breaks just before the character
                        ' that caused the overflow. That character then begins the next segment.
                        If modelText = "" Then
                            If getBlockSize = False Then
                                g.DrawString(displayText.Substring(start, splicedTextLength - 1), _normalFont, Brushes.Black,
                                             columns(ControllerColumns.品番).Left + _normalFontWidth / 2,
                                             _currentY + _normalFontMarginTop)
                            End If
                            start = tmpCount - 1
                            _currentY += _normalFontHeight
                        Else
                            ' With a comma available, the line is printed through that comma and
                            ' the next segment starts after it. Characters already read past the
                            ' comma carry over into the new segment.
                            If getBlockSize = False Then
                                g.DrawString(modelText, _normalFont, Brushes.Black, columns(ControllerColumns.品番).Left + _normalFontWidth / 2,
                                             _currentY + _normalFontMarginTop)
                            End If
                            start = lastDelimittedPos
                            modelText = ""
                            _currentY += _normalFontHeight
                        End If
                    End If
                Next

            ' The unprinted rest of the name, from start to the end, is drawn on the current line.
            ' For "AB,CD,EF" with a break after "AB,CD,", the rest printed here is "EF".
            If getBlockSize = False Then
                g.DrawString(displayText.Substring(start), _normalFont, Brushes.Black,
                             columns(ControllerColumns.品番).Left + _normalFontWidth / 2,
                             _currentY + _normalFontMarginTop)
            End If
            ' Every record adds one line height. Wrapped lines are added inside the loop in
            ' both drawing and measuring passes.
            _currentY += _normalFontHeight
        Next
        ' The table bottom is taken after the last record line, wrapped lines included.
        Me._currentTableUnderLine = Me._currentY
        ' Two vertical rules split the columns along the full table height, header included,
        ' before the outer border is drawn.
        If getBlockSize = False Then
            g.DrawLine(_linePen, _
                columns(ControllerColumns.コントローラ等の名称).Left, Me._currentTableTopLine, _
                columns(ControllerColumns.コントローラ等の名称).Left, Me._currentTableUnderLine)
            g.DrawLine(_linePen, _
                columns(ControllerColumns.品番).Left, Me._currentTableTopLine, _
                columns(ControllerColumns.品番).Left, Me._currentTableUnderLine)
            g.DrawRectangle(_linePen, Me._infoArea.Left, Me._currentTableTopLine, _
                                Me._infoArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)
        End If

        g = Nothing
        Dim functionReturnValue As Single = Me._currentTableUnderLine

        ' Measuring mode restores the shared fields. The returned bottom still includes every
        ' wrapped line.
        If getBlockSize = True Then
            Me._currentY = currentY
            Me._currentTableTopLine = currentTableTopLine
            Me._currentTableUnderLine = currentTableUnderLine
        End If
        Return functionReturnValue
    End Function
#End Region

End Class
End Namespace
