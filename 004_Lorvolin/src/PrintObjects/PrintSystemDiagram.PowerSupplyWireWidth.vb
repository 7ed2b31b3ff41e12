' Prints a table of power supply wire thicknesses, one block of rows for each used tubing system
' that has an outdoor unit division, and can also measure that table without drawing anything.
' SetPowerSupplyWireWidth first lays out nine columns across the info area. It writes a header row
' whenever the layout kind changes between the per-switch length layout and the PAC E-type layout.
' It then builds PowerSupplyWiringItem rows from computed cross sections, fixed table entries or
' unit master data, and draws them. It moves the shared cursor fields _currentY,
' _currentTableTopLine and _currentTableUnderLine down the page, and in measuring mode it restores
' all three before returning the bottom position. Three flags, taken from marker characters in the
' printed values, choose the footnotes, and PowerWireNoteRows turns them into the number of rows
' reserved, so measuring and printing agree on the height.
Option Strict Off
Option Explicit On

Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports System.Drawing.Printing
Imports System.Drawing


Namespace PrintObjects

    Partial Public Class PrintSystemDiagram
        Inherits PrintDocumentBase

        '-------------------------------------------------------------------------------
        '　電源幹線の太さ一覧表印刷
        '
        '　〔引　数〕　e       : イベント
        '　〔戻り値〕　描画した高さ
        '-------------------------------------------------------------------------------
        Private Function SetPowerSupplyWireWidth(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

            ' Snapshots of the three cursor fields. They are written back at the end only in
            ' measuring mode, so a size query leaves the caller's page position exactly as it was.
            Dim blockSizeCurrentY As Single
            blockSizeCurrentY = _currentY

            Dim tableUnderLine2 As Single
            tableUnderLine2 = _currentTableUnderLine

            Dim tableTopLine2 As Single
            tableTopLine2 = _currentTableTopLine

            ' Scratch text reused for every label and every cell value in the method, including
            ' the footnote block at the end.
            Dim str As String = ""

            ' Layout kind of the last header handled. It is 0 before any header, 1 for the
            ' per-switch length layout and 2 for the PAC E-type layout. Comparing it with denGen
            ' decides when a new header row is needed.
            Dim beforeDenGenn As Integer = 0

            With e.Graphics

                ' The table starts half a font height below the previous table's bottom line. The
                ' first band, from here down one font height, holds the title.
                _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2

                '列幅リスト定義 
                Dim columnInfoList As New SortedList(Of PowerWireWidthColumns, ColumnInfo)

                '列情報を作成してリストに登録
                '項目　系統
                Dim columnInfo As ColumnInfo
                ' Widths are fractions of the info area: 10% system, 10% code, 16% minimum size,
                ' and the remaining 64% split evenly over six length columns. Each column starts
                ' where the previous one ends, so the order of creation matters. With a width of
                ' 1000 the columns start at offsets 0, 100, 200, 360, about 466.7 and so on, and
                ' each length column is about 106.7 wide.
                columnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.1)
                columnInfoList.Add(PowerWireWidthColumns.系統, columnInfo)

                '項目　記号
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.1)
                columnInfoList.Add(PowerWireWidthColumns.記号, columnInfo)

                '項目　最小太さ
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * 0.16)
                columnInfoList.Add(PowerWireWidthColumns.最小太さ, columnInfo)

                '項目　太さ
                Dim wHokuan As Single
                For i As Integer = 0 To 5
                    ' (W − 0.36W) / 6 is the same for every pass; it fills the space left after
                    ' the three fixed columns.
                    wHokuan = (_infoArea.Width - _infoArea.Width * 0.36) / 6
                    columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, wHokuan)
                    ' Length columns are keyed by the integers 3 to 8, converted to
                    ' PowerWireWidthColumns under Option Strict Off. Later code reaches them as
                    ' columnInfoList(3 + i) and (3 + j), and the vertical-line loops walk keys 1
                    ' to 8.
                    columnInfoList.Add(3 + i, columnInfo)
                Next

                ' Footnote flags. The first is raised when a printed value starts with ※, the
                ' second when one ends with *, and the third when one ends with #. They select the
                ' notes under the box and the rows reserved for them.
                Dim KaMokStarflag As Boolean = False
                Dim KaMokStarflag2 As Boolean = False
                Dim KaMokStarflag3 As Boolean = False
                ' Becomes True once the first header is handled, in both modes. It keeps the title
                ' from being drawn twice, and at the end it signals that at least one system
                ' produced a header, so the box and notes are added.
                Dim mokuromiflag As Boolean = False  '目視確認対応2018 2/21

                ' Rows begin one font height below the table top, leaving the title band above
                ' them.
                _currentY = _currentTableTopLine + _normalFontHeight

                For tsIndex As Integer = 0 To _usedTubingSystems.Count - 1
                    ' Systems are visited in the key order of _usedTubingSystems, fetching each
                    ' value through Keys(tsIndex).
                    Dim tubingSystem As TubingSystem = _usedTubingSystems(_usedTubingSystems.Keys(tsIndex))

                    ' A system without an outdoor unit division produces no header, no separator
                    ' and no rows.
                    If tubingSystem.OutdoorUnitDivision IsNot Nothing Then

                        ' denGen selects the layout. Value 1 prints a row per power switch with
                        ' lengths from 10 to 200 m and no minimum-size cell. Value 2 prints fixed
                        ' rows a and ｂ with a minimum size and lengths from 10 to 80 m.
                        Dim denGen As Integer = 1

                        ' Top of this system's block, above its header row if one is drawn. The
                        ' column lines drawn after the rows start here, so they cover the header
                        ' too.
                        Dim KaMokCurrentY As Single
                        KaMokCurrentY = _currentY

                        '2019/6 PAC_E形だけは分岐ヘッダへ分岐を別記載出来るようにする
                        If tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ Then
                            ' A PAC E-type system whose typical master has an empty minimum width
                            ' is skipped entirely, before any header or separator is drawn.
                            If tubingSystem.OutdoorUnits.Typical.Master.PowerSourceMinWidth = "" Then
                                Continue For
                            Else
                                denGen = 2
                            End If
                        End If

                        ' A header row is written when this system's layout kind differs from the
                        ' last one drawn. beforeDenGenn starts at 0, so the first printed system
                        ' always gets one, and it is updated in both modes.
                        If denGen <> beforeDenGenn Then
                            ' In measuring mode no header is drawn, but the state updates after
                            ' this block still run, so the measured height matches the printed
                            ' one.
                            If Not getBlockSize Then  'PDF,PPT用 2020/11

                                ' The title is drawn only once per table, centred on the info area
                                ' above the first header, with a line under its band.
                                If mokuromiflag = False Then  '目視確認対応2018 2/21
                                    str = "電源配線こう長による太さ"
                                    _textSize = .MeasureString(str, _normalFont)
                                    .DrawString(str, _normalFont, Brushes.Black, _
                                                 _infoArea.Left + _infoArea.Width / 2 - _textSize.Width / 2, _
                                                 _currentTableTopLine + _normalFontMarginTop)

                                    .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)

                                    mokuromiflag = True
                                End If

                                ' A full-width separator is drawn above a second or later header,
                                ' which happens when consecutive printed systems use different
                                ' layouts.
                                If beforeDenGenn > 0 Then
                                    .DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)
                                End If

                                str = "系統"
                                _textSize = .MeasureString(str, _normalFont)
                                .DrawString(str, _normalFont, Brushes.Black, _
                                            columnInfoList(PowerWireWidthColumns.系統).Center - _textSize.Width / 2, _
                                            _currentY + _normalFontMarginTop)

                                ' In layout 1 the code header is centred across the combined code
                                ' and minimum-size columns. That layout has no minimum-size cell
                                ' and no dividing line between the two.
                                If denGen = 1 Then
                                    str = "記号＼こう長"
                                    _textSize = .MeasureString(str, _normalFont)
                                    .DrawString(str, _normalFont, Brushes.Black, _
                                                columnInfoList(PowerWireWidthColumns.記号).Left + (columnInfoList(PowerWireWidthColumns.記号).Width + columnInfoList(PowerWireWidthColumns.最小太さ).Width) / 2 - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)
                                Else
                                    str = "記号"
                                    _textSize = .MeasureString(str, _normalFont)
                                    .DrawString(str, _normalFont, Brushes.Black, _
                                                columnInfoList(PowerWireWidthColumns.記号).Center - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)

                                    str = "最小太さ"
                                    _textSize = .MeasureString(str, _normalFont)
                                    .DrawString(str, _normalFont, Brushes.Black, _
                                                columnInfoList(PowerWireWidthColumns.最小太さ).Center - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)
                                End If

                                'ずんの距離のヘッダ作成
                                For i As Integer = 0 To 5
                                    Dim leng As Integer = 0

                                    ' Layout 1 headings are 10, 25, 50, 75, 100 and 200 m,
                                    ' matching the lengths used in the calculation below. Layout 2
                                    ' headings are 10, 20, 25, 30, 50 and 80 m.
                                    If denGen = 1 Then
                                        Select Case i
                                            Case 0
                                                leng = 10
                                            Case 1
                                                leng = 25
                                            Case 2
                                                leng = 50
                                            Case 3
                                                leng = 75
                                            Case 4
                                                leng = 100
                                            Case 5
                                                leng = 200
                                        End Select
                                    Else
                                        Select Case i
                                            Case 0
                                                leng = 10
                                            Case 1
                                                leng = 20
                                            Case 2
                                                leng = 25
                                            Case 3
                                                leng = 30
                                            Case 4
                                                leng = 50
                                            Case 5
                                                leng = 80
                                        End Select

                                    End If

                                    ' For example, leng 25 gives the label "25m迄".
                                    str = leng.ToString & "m迄"
                                    _textSize = .MeasureString(str, _normalFont)
                                    .DrawString(str, _normalFont, Brushes.Black, _
                                                columnInfoList(3 + i).Center - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)
                                Next

                                ' Line under the header row, across the whole table width.
                                .DrawLine(_linePen, _infoArea.Left, _currentY + _normalFontHeight, _infoArea.Right, _currentY + _normalFontHeight)

                                ' Vertical lines inside the header row, at the left edge of each
                                ' column keyed 1 to 8. In layout 1 the minimum-size column's left
                                ' edge is left out, so the code header spans both cells. The lines
                                ' after the rows follow the same rule.
                                For i As Integer = 1 To 8
                                    Dim TPww As PowerWireWidthColumns = 0 + i
                                    'ここで太さ項目を抜かせばいい
                                    If denGen = 2 Or TPww <> PowerWireWidthColumns.最小太さ Then
                                        .DrawLine(_linePen, _
                                                  columnInfoList(TPww).Left, _currentY, _
                                                  columnInfoList(TPww).Left, _currentY + _normalFontHeight)
                                    End If
                                Next i

                            End If 'PDF,PPT用 2020/11
                            ' Recorded in both modes, so measuring sees the same header breaks as
                            ' printing.
                            beforeDenGenn = denGen
                            mokuromiflag = True
                            ' The header row takes one font height in both modes.
                            _currentY += _normalFontHeight
                        Else
                            If Not getBlockSize Then  'PDF,PPT用 2020/11
                                ' Systems that share the previous layout kind are divided by a
                                ' full-width line instead of a new header.
                                If tsIndex > 0 Then
                                    .DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)
                                End If
                            End If 'PDF,PPT用 2020/11
                        End If

                        ' Rows of this system, keyed 1, 2, 3 and so on in the order they are
                        ' added. They are later drawn by iterating Values.
                        Dim powerSwitchList As New Dictionary(Of Integer, PowerSupplyWiringItem)

                        ' Layout 1 gives one row per power switch. Each length cell is either read
                        ' from outdoor unit master data or computed from the current downstream of
                        ' the switch.
                        If denGen = 1 Then
                            '個別のボックスから求める
                            For Each powerSwitch As PowerSwitch In tubingSystem.PowerSwitches

                                Dim codeMoji As Char
                                ' The row code is a lowercase letter taken from the switch's
                                ' IndexOf: 0 gives "a", 1 gives "b" and 2 gives "c".
                                codeMoji = Chr(97 + powerSwitch.IndexOf)
                                Dim pswi As New PowerSupplyWiringItem(codeMoji.ToString)

                                ' The wire type defaults to single phase. If the switch's first
                                ' output is a PowerWire, that wire's Type chooses the coefficient
                                ' used below instead.
                                Dim pwt As PowerWireTypeKeys
                                pwt = PowerWireTypeKeys.単相
                                If powerSwitch.PWOutItems.Count > 0 AndAlso TypeOf powerSwitch.PWOutItems(0) Is PowerWire Then
                                    pwt = CType(powerSwitch.PWOutItems(0), PowerWire).Type
                                End If

                                Dim ot As ObjectTypeKeys
                                ' Type of the object at the bottom of this switch's wiring. Only
                                ' 室外機 allows the widths to be read from master data.
                                ot = tubingSystem.Connection.GetPowerSupplyWiringBottomConnectedObjectType(powerSwitch)

                                Dim disc As Double
                                ' Design current is the total downstream current × 1.2, then ×
                                ' 1.25 if that result is below 50, otherwise × 1.1. The threshold
                                ' is tested after the first factor. For example, 40 A becomes 48
                                ' and then 60, while 45 A becomes 54 and then 59.4.
                                disc = tubingSystem.Connection.GetBottomConnectedTotalElectricCurrent(powerSwitch)
                                disc *= 1.2

                                If disc < 50.0 Then
                                    disc *= 1.25
                                Else
                                    disc *= 1.1
                                End If

                                ' j runs from 1 to 6, one pass per length column, and stores into
                                ' Width(j - 1). The lengths match the layout 1 headings.
                                For j As Integer = 1 To 6

                                    Dim leng As Double = 0

                                    Select Case j
                                        Case 1
                                            leng = 10
                                        Case 2
                                            leng = 25
                                        Case 3
                                            leng = 50
                                        Case 4
                                            leng = 75
                                        Case 5
                                            leng = 100
                                        Case 6
                                            leng = 200
                                    End Select

                                    ' Domestic mode prefers the outdoor unit wired to this switch.
                                    ' Overseas mode always uses the system's typical master.
                                    Select Case _root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            Dim master As FixedOutdoorUnit
                                            '国内では産機の考慮のため、接続の室内機のPWの型番と電流、容量から計算とする
                                            master = tubingSystem.GetOutdoorUnitConectedToPowerSwitch(powerSwitch)
                                            If master Is Nothing Then
                                                ' Falls back to the typical master when no outdoor
                                                ' unit is found for the switch.
                                                master = tubingSystem.OutdoorUnits.Typical.Master
                                            End If

                                            ' Master widths are used only when the wiring ends at
                                            ' an outdoor unit and the first width entry is
                                            ' non-empty. Otherwise the size is computed from
                                            ' current and length.
                                            If ot = ObjectTypeKeys.室外機 AndAlso master.PowerSourceWidth(0).Length > 0 Then
                                                ' Only lengths 10, 25, 50 and 75 have master values,
                                                ' read from positions 0, 2, 4 and 5. Lengths 100 and
                                                ' 200 show "－". In the two-wire layout the same six
                                                ' positions print under the 10, 20, 25, 30, 50 and
                                                ' 80 m headings.
                                                Select Case leng
                                                    Case 10
                                                        str = master.PowerSourceWidth(0)
                                                    Case 25
                                                        str = master.PowerSourceWidth(2)
                                                    Case 50
                                                        str = master.PowerSourceWidth(4)
                                                    Case 75
                                                        str = master.PowerSourceWidth(5)
                                                    Case Else
                                                        str = "－"
                                                End Select

                                                ' The marker checks read Chars(0), so every value
                                                ' checked here must be non-empty. Their results only
                                                ' raise the footnote flags.
                                                If str.Chars(0) = "※" Then
                                                    KaMokStarflag = True
                                                End If
                                                If str.EndsWith("*") Then
                                                    KaMokStarflag2 = True
                                                End If
                                                If str.EndsWith("#") Then
                                                    KaMokStarflag3 = True
                                                End If

                                            Else
                                                Dim density As Double = 0.0

                                                ' The required cross section is coefficient × design
                                                ' current × length / 4000, with 35.6 for single
                                                ' phase and 30.8 for three phase. Any other wire
                                                ' type leaves it at 0. For example, single phase
                                                ' with 30 A over 50 m gives 35.6 × 30 × 50 / 4000 =
                                                ' 13.35.
                                                Select Case pwt
                                                    Case PowerWireTypeKeys.単相
                                                        density = 35.6 * disc * leng / 4000
                                                    Case PowerWireTypeKeys.三相
                                                        density = 30.8 * disc * leng / 4000
                                                End Select

                                                Dim crossSection As Double = 0.0
                                                Dim pwccount As Integer = 0
                                                pwccount = FixedDatas.PowerSupplyWireCrossSection.Count
                                                ' Takes the first entry of
                                                ' FixedDatas.PowerSupplyWireCrossSection, read at
                                                ' positions 1 to Count, that is at least the
                                                ' required value. The result stays 0 when no entry
                                                ' is large enough.
                                                For k As Integer = 1 To pwccount
                                                    If density <= FixedDatas.PowerSupplyWireCrossSection(k) Then
                                                        crossSection = FixedDatas.PowerSupplyWireCrossSection(k)
                                                        Exit For
                                                    End If
                                                Next

                                                ' No fitting entry, or an entry of 999 or more, is
                                                ' shown as "－". Otherwise the value prints with one
                                                ' decimal and "mm2", so an entry of 14 prints as
                                                ' "14.0mm2".
                                                If crossSection = 0.0 Or crossSection >= 999.0 Then
                                                    str = "－"
                                                Else
                                                    str = crossSection.ToString("0.0") & "mm2"
                                                End If

                                                If str.Chars(0) = "※" Then
                                                    KaMokStarflag = True
                                                End If
                                                If str.EndsWith("*") Then
                                                    KaMokStarflag2 = True
                                                End If
                                                If str.EndsWith("#") Then
                                                    KaMokStarflag3 = True
                                                End If
                                            End If
                                        Case Root.ApplicationModeKeys.海外版
                                            ' Overseas mode makes the same choice and calculation
                                            ' as the domestic branch, but only with the typical
                                            ' master, and its values do not raise the footnote
                                            ' flags.
                                            If ot = ObjectTypeKeys.室外機 AndAlso tubingSystem.OutdoorUnits.Typical.Master.PowerSourceWidth(0).Length > 0 Then
                                                Select Case leng
                                                    Case 10
                                                        str = tubingSystem.OutdoorUnits.Typical.Master.PowerSourceWidth(0)
                                                    Case 25
                                                        str = tubingSystem.OutdoorUnits.Typical.Master.PowerSourceWidth(2)
                                                    Case 50
                                                        str = tubingSystem.OutdoorUnits.Typical.Master.PowerSourceWidth(4)
                                                    Case 75
                                                        str = tubingSystem.OutdoorUnits.Typical.Master.PowerSourceWidth(5)
                                                    Case Else
                                                        str = "－"
                                                End Select
                                            Else
                                                Dim density As Double = 0.0
                                                Select Case pwt
                                                    Case PowerWireTypeKeys.単相
                                                        density = 35.6 * disc * leng / 4000
                                                    Case PowerWireTypeKeys.三相
                                                        density = 30.8 * disc * leng / 4000
                                                End Select
                                                Dim crossSection As Double = 0.0

                                                Dim pwccount As Integer = 0
                                                pwccount = FixedDatas.PowerSupplyWireCrossSection.Count
                                                For k As Integer = 1 To pwccount
                                                    If density <= FixedDatas.PowerSupplyWireCrossSection(k) Then
                                                        crossSection = FixedDatas.PowerSupplyWireCrossSection(k)
                                                        Exit For
                                                    End If
                                                Next

                                                If crossSection = 0.0 Or crossSection >= 999.0 Then
                                                    str = "－"
                                                Else
                                                    str = crossSection.ToString("0.0") & "mm2"
                                                End If
                                            End If

                                    End Select

                                    ' Whatever str holds after the mode branch becomes the cell
                                    ' for this length.
                                    pswi.Width(j - 1) = str

                                Next

                                ' The key is Count + 1, so keys run 1, 2, 3 in insertion order,
                                ' one per switch.
                                If powerSwitchList.ContainsKey(powerSwitchList.Count + 1) = False Then
                                    powerSwitchList.Add(powerSwitchList.Count + 1, pswi)
                                End If
                            Next

                        Else '記載がある場合
                            ' Layout 2 depends on the wiring type. A non-two-wire system takes its
                            ' rows from FixedDatas.PowerSupplyTable, and a two-wire system takes
                            ' them from the master data of the units wired to its switches.
                            If tubingSystem.PowerSupplyWiringType <> PowerSupplyWiringTypeKeys.電源配線2線式 Then
                                '2015load追加
                                '必要情報の取得 ☆E形主幹線
                                Dim mainIndoorUnit As Lorvolin.DocumentObjects.IndoorUnit
                                ' If no main indoor unit is found, or no table entry matches, this
                                ' system gets no rows. Only its header, if one is due, and its
                                ' column lines appear.
                                mainIndoorUnit = tubingSystem.GetEtypeMainIndoorUnit

                                If mainIndoorUnit IsNot Nothing Then
                                    'divisionが取得できない可能性有り
                                    Dim pwtkMaster As Integer
                                    pwtkMaster = mainIndoorUnit.Master.PowerSupplyWiringTypeID
                                    ' A wiring type ID of 0 on the indoor master is treated as
                                    ' unset, and the division master's ID is used instead.
                                    If pwtkMaster = 0 Then
                                        pwtkMaster = mainIndoorUnit.MasterDivision.PowerSupplyWiringTypeID
                                    End If
                                    ' The lookup key combines the wiring type ID, the model name
                                    ' of the typical outdoor master and the number of indoor
                                    ' units.
                                    Dim key As String = MakePowerSupplyTableKey(pwtkMaster, tubingSystem.OutdoorUnits.Typical.Master.ModelName, tubingSystem.IndoorUnits.Count)

                                    If FixedDatas.PowerSupplyTable.ContainsKey(key) Then
                                        Dim powerSupplyTableItem As FixedPowerSupplyTableItem = FixedDatas.PowerSupplyTable(key)
                                        ' Row "a" takes the Out values and row "ｂ" (a full-width
                                        ' letter) takes the In values of the same table entry.
                                        ' Each row has one minimum size and six length cells, all
                                        ' checked for footnote markers.
                                        Dim pswi As New PowerSupplyWiringItem("a")

                                        pswi.MinWidth = powerSupplyTableItem.OutMinWidth   '2019/06後には最小太さ参照項目"A"がある。表記ミス？
                                        If pswi.MinWidth.Chars(0) = "※" Then
                                            KaMokStarflag = True
                                        End If
                                        If pswi.MinWidth.EndsWith("*") Then
                                            KaMokStarflag2 = True
                                        End If
                                        If pswi.MinWidth.EndsWith("#") Then
                                            KaMokStarflag3 = True
                                        End If

                                        For j As Integer = 0 To 5
                                            pswi.Width(j) = powerSupplyTableItem.OutLength(j)
                                            If pswi.Width(j).Chars(0) = "※" Then
                                                KaMokStarflag = True
                                            End If
                                            If pswi.Width(j).EndsWith("*") Then
                                                KaMokStarflag2 = True
                                            End If
                                            If pswi.Width(j).EndsWith("#") Then
                                                KaMokStarflag3 = True
                                            End If
                                        Next

                                        If powerSwitchList.ContainsKey(powerSwitchList.Count + 1) = False Then
                                            powerSwitchList.Add(powerSwitchList.Count + 1, pswi)
                                        End If


                                        pswi = New PowerSupplyWiringItem("ｂ")
                                        pswi.MinWidth = powerSupplyTableItem.InMinWidth   '2019/06後には最小太さ参照項目"C"がある。表記ミス？
                                        If pswi.MinWidth.Chars(0) = "※" Then
                                            KaMokStarflag = True
                                        End If
                                        If pswi.MinWidth.EndsWith("*") Then
                                            KaMokStarflag2 = True
                                        End If
                                        If pswi.MinWidth.EndsWith("#") Then
                                            KaMokStarflag3 = True
                                        End If

                                        For j As Integer = 0 To 5
                                            pswi.Width(j) = powerSupplyTableItem.InLength(j)
                                            If pswi.Width(j).Chars(0) = "※" Then
                                                KaMokStarflag = True
                                            End If
                                            If pswi.Width(j).EndsWith("*") Then
                                                KaMokStarflag2 = True
                                            End If
                                            If pswi.Width(j).EndsWith("#") Then
                                                KaMokStarflag3 = True
                                            End If
                                        Next

                                        If powerSwitchList.ContainsKey(powerSwitchList.Count + 1) = False Then
                                            powerSwitchList.Add(powerSwitchList.Count + 1, pswi)
                                        End If

                                    End If



                                End If



                            Else

                                Dim masterOutdoorUnit As OutdoorUnit = Nothing
                                Dim masterIndoorUnit As IndoorUnit = Nothing
                                ' Scans each switch whose first output is a PowerWire and records
                                ' the unit at that wire's first output. Later switches overwrite
                                ' earlier ones, so the last outdoor unit and the last indoor unit
                                ' found are used.
                                For Each powerSwitch As PowerSwitch In tubingSystem.PowerSwitches
                                    If powerSwitch.PWOutItems.Count > 0 AndAlso TypeOf powerSwitch.PWOutItems(0) Is PowerWire Then
                                        Dim powerWire As PowerWire = CType(powerSwitch.PWOutItems(0), PowerWire)

                                        If powerWire.PWOutItems.Count > 0 AndAlso TypeOf powerWire.PWOutItems(0) Is OutdoorUnit Then
                                            masterOutdoorUnit = CType(powerWire.PWOutItems(0), OutdoorUnit)

                                        End If

                                    End If
                                    If powerSwitch.PWOutItems.Count > 0 AndAlso TypeOf powerSwitch.PWOutItems(0) Is PowerWire Then
                                        Dim powerWire As PowerWire = CType(powerSwitch.PWOutItems(0), PowerWire)
                                        If powerWire.PWOutItems.Count > 0 AndAlso TypeOf powerWire.PWOutItems(0) Is IndoorUnit Then
                                            masterIndoorUnit = CType(powerWire.PWOutItems(0), IndoorUnit)
                                        End If
                                    End If
                                Next

                                Dim powerSwitchItem As PowerSupplyWiringItem

                                ' Row "a" is added even when no outdoor unit was found. Its cells
                                ' are then whatever a new PowerSupplyWiringItem holds.
                                powerSwitchItem = New PowerSupplyWiringItem("a")
                                If masterOutdoorUnit IsNot Nothing Then
                                    powerSwitchItem.MinWidth = masterOutdoorUnit.Master.PowerSourceMinWidth

                                    If powerSwitchItem.MinWidth.Chars(0) = "※" Then
                                        KaMokStarflag = True
                                    End If
                                    If powerSwitchItem.MinWidth.EndsWith("*") Then
                                        KaMokStarflag2 = True
                                    End If
                                    If powerSwitchItem.MinWidth.EndsWith("#") Then
                                        KaMokStarflag3 = True
                                    End If

                                    ' The six master widths are copied in order into the six
                                    ' length columns, under the 10 to 80 m headings.
                                    For j As Integer = 0 To 5
                                        str = masterOutdoorUnit.Master.PowerSourceWidth(j)
                                        powerSwitchItem.Width(j) = str
                                        If str.Chars(0) = "※" Then
                                            KaMokStarflag = True
                                        End If
                                        If str.EndsWith("*") Then
                                            KaMokStarflag2 = True
                                        End If
                                        If str.EndsWith("#") Then
                                            KaMokStarflag3 = True
                                        End If
                                    Next

                                End If


                                If powerSwitchList.ContainsKey(powerSwitchList.Count + 1) = False Then
                                    powerSwitchList.Add(powerSwitchList.Count + 1, powerSwitchItem)
                                End If

                                ' Row "ｂ" is also added whether or not its values are filled in
                                ' below.
                                powerSwitchItem = New PowerSupplyWiringItem("ｂ") 'TRAC関連部分

                                ' The indoor row is filled only for 1 to 4 indoor units, and the
                                ' unit count picks the entry. For example, 3 indoor units read
                                ' PowerSupplyWiringItem(2).
                                If tubingSystem.IndoorUnits.Count >= 1 And tubingSystem.IndoorUnits.Count <= 4 AndAlso masterIndoorUnit IsNot Nothing Then

                                    powerSwitchItem.MinWidth = masterIndoorUnit.Master.PowerSupplyWiringItem(tubingSystem.IndoorUnits.Count - 1).MinWidth

                                    If powerSwitchItem.MinWidth.Chars(0) = "※" Then
                                        KaMokStarflag = True
                                    End If
                                    If powerSwitchItem.MinWidth.EndsWith("*") Then
                                        KaMokStarflag2 = True
                                    End If
                                    If powerSwitchItem.MinWidth.EndsWith("#") Then
                                        KaMokStarflag3 = True
                                    End If

                                    For j As Integer = 0 To 5
                                        powerSwitchItem.Width(j) = masterIndoorUnit.Master.PowerSupplyWiringItem(tubingSystem.IndoorUnits.Count - 1).Width(j)
                                        If powerSwitchItem.Width(j).Chars(0) = "※" Then
                                            KaMokStarflag = True
                                        End If
                                        If powerSwitchItem.Width(j).EndsWith("*") Then
                                            KaMokStarflag2 = True
                                        End If
                                        If powerSwitchItem.Width(j).EndsWith("#") Then
                                            KaMokStarflag3 = True
                                        End If
                                    Next


                                End If

                                If powerSwitchList.ContainsKey(powerSwitchList.Count + 1) = False Then
                                    powerSwitchList.Add(powerSwitchList.Count + 1, powerSwitchItem)
                                End If

                            End If

                        End If


                        ' The first row of a system carries the system number. Each later row gets
                        ' a line only from the code column to the right edge, so the system cell
                        ' stays merged across the block.
                        Dim firstTime As Boolean = True

                        For Each powerSwitch As PowerSupplyWiringItem In powerSwitchList.Values

                            If Not getBlockSize Then  'PDF,PPT用 2020/11

                                If firstTime = True Then
                                    ' The number is IndexOf + 1 with two digits, so IndexOf 4
                                    ' prints as "[05]".
                                    str = "[" & (tubingSystem.IndexOf + 1).ToString("00") & "]"
                                    _textSize = .MeasureString(str, _normalFont)
                                    .DrawString(str, _normalFont, Brushes.Black, _
                                                 columnInfoList(PowerWireWidthColumns.系統).Center - _textSize.Width / 2, _
                                                 _currentY + _normalFontMarginTop)
                                    firstTime = False
                                Else
                                    .DrawLine(_linePen, _
                                     columnInfoList(PowerWireWidthColumns.記号).Left, _currentY, _infoArea.Right, _currentY)
                                End If

                                _textSize = .MeasureString(powerSwitch.Code, _normalFont)

                                ' The code cell is placed the same way as its header: spread over
                                ' two columns in layout 1, and in its own column with a
                                ' minimum-size cell in layout 2.
                                If denGen = 1 Then
                                    .DrawString(powerSwitch.Code, _normalFont, Brushes.Black, _
                                                columnInfoList(PowerWireWidthColumns.記号).Left + (columnInfoList(PowerWireWidthColumns.記号).Width + columnInfoList(PowerWireWidthColumns.最小太さ).Width) / 2 - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)
                                Else
                                    .DrawString(powerSwitch.Code, _normalFont, Brushes.Black, _
                                                columnInfoList(PowerWireWidthColumns.記号).Center - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)

                                    _textSize = .MeasureString(powerSwitch.MinWidth, _normalFont)

                                    .DrawString(powerSwitch.MinWidth, _normalFont, Brushes.Black, _
                                                columnInfoList(PowerWireWidthColumns.最小太さ).Center - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)
                                End If

                                ' The six length cells go into the columns keyed 3 to 8, centred
                                ' in each.
                                For j As Integer = 0 To 5
                                    _textSize = .MeasureString(powerSwitch.Width(j), _normalFont)

                                    .DrawString(powerSwitch.Width(j), _normalFont, Brushes.Black, _
                                                columnInfoList(3 + j).Center - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)
                                Next

                            End If 'PDF,PPT用 2020/11

                            ' Each row is one font height and is counted in both modes, so
                            ' measuring returns the same bottom as printing.
                            _currentY += _normalFontHeight

                        Next

                        If Not getBlockSize Then  'PDF,PPT用 2020/11

                            '列の縦線
                            For i As Integer = 1 To 8
                                Dim TPww As PowerWireWidthColumns = 0 + i

                                'ここで太さ項目を抜かせばいい
                                If denGen = 2 Or TPww <> PowerWireWidthColumns.最小太さ Then
                                    ' Column lines run from the top of this system's block, header
                                    ' included, down to below its last row.
                                    .DrawLine(_linePen, _
                                              columnInfoList(TPww).Left, KaMokCurrentY, _
                                              columnInfoList(TPww).Left, _currentY)
                                End If
                            Next i

                        End If

                    End If

                Next

                ' Bottom of the rows, before any note rows are added.
                _currentTableUnderLine = _currentY

                If Not getBlockSize Then  'PDF,PPT用 2020/11

                    ' The box and notes appear only when at least one header was produced. An
                    ' empty table draws nothing, but in printing mode _currentY still ends 1.5
                    ' font heights below the old table bottom.
                    If mokuromiflag = True Then  '目視確認対応2018 2/21

                        ' The rectangle encloses the title, headers and rows. It is drawn before
                        ' the note rows are counted, so the notes sit below the box.
                        .DrawRectangle(_linePen, _
                                       _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

                        ' The note text has one line per raised flag, then a blank line, then the
                        ' closing reminder to check the values against technical data.
                        str = ""
                        If KaMokStarflag = True Then
                            str = "　※電源端子板の最大太さを超える接続になるため、ユニット近傍にプルボックス（現地調達）を使用してください。"
                            str &= vbLf
                        End If
                        If KaMokStarflag2 = True Then
                            str &= "　* PQ線図（風量-機外静圧）の設定が高風量ゾーンの場合は技術資料の数値を確認してください。"
                            str &= vbLf
                        End If
                        If KaMokStarflag3 = True Then
                            str &= "　# 風量、機外静圧のどちらか一方でも定格を超える場合は技術資料の数値を確認してください。"
                            str &= vbLf
                        End If
                        str &= vbLf
                        str &= "この資料の数値については技術資料等で再度確認してください。"

                        .DrawString(str, _normalFont, Brushes.Black, columnInfoList(PowerWireWidthColumns.系統).Left, _currentY + _normalFontMarginTop)

                        ' For example, with no flags the text is two lines but three rows are
                        ' reserved. With two flags it is four lines and four rows.
                        _currentY += _normalFontHeight * PowerWireNoteRows(KaMokStarflag, KaMokStarflag2, KaMokStarflag3)
                        _currentTableUnderLine = _currentY

                    End If

                ElseIf mokuromiflag = True Then
                    ' Measuring reserves the same note rows as printing.
                    _currentY += _normalFontHeight * PowerWireNoteRows(KaMokStarflag, KaMokStarflag2, KaMokStarflag3)
                    _currentTableUnderLine = _currentY
                End If 'PDF,PPT用 2020/11

            End With

            ' In measuring mode this is the bottom that printing would reach, captured before the
            ' cursor fields are restored.
            Dim bottom As Single = _currentTableUnderLine

            If getBlockSize Then
                _currentY = blockSizeCurrentY
                _currentTableTopLine = tableTopLine2
                _currentTableUnderLine = tableUnderLine2
            End If

            ' The return value is the absolute y of the table bottom, notes included, in both
            ' modes.
            Return bottom

        End Function

        ''' <summary>
        ''' Rows reserved for the notes: 2 for the blank line and the closing reminder, plus one per
        ''' raised flag, and never fewer than 3. For example, (True, False, True) gives 4, and no
        ''' flags gives 3.
        ''' </summary>
        Private Function PowerWireNoteRows(ByVal flag1 As Boolean, ByVal flag2 As Boolean, ByVal flag3 As Boolean) As Integer
            Dim rows As Integer = 2
            If flag1 Then rows += 1
            If flag2 Then rows += 1
            If flag3 Then rows += 1
            Return Math.Max(3, rows)
        End Function

    End Class

End Namespace
