' Lays out two tables for a printed system diagram: a unit list that counts each unit model per
' tubing system, and a legend of control-wire line styles. Both functions start below the shared
' `_currentTableUnderLine` and move `_currentY`, `_currentTableTopLine` and
' `_currentTableUnderLine` down as they go. Each returns the bottom edge it reached. When
' `getBlockSize` is True, no drawing happens and the three fields are restored before returning,
' so the same layout code measures the block without moving the page cursor. The unit list takes
' its data from `_usedTubingSystems` and runs `_rowCount` times, with up to four count columns per
' group.
Imports System.Drawing.Printing

Namespace PrintObjects
Partial Public Class PrintSystemDiagram
    Inherits PrintDocumentBase

#Region " メンバー変数 "

#End Region

#Region " 機器リスト "

    ''' <summary>
    ''' Builds one table per group of systems. Each table has a two-row header, then one row per
    ''' distinct unit model used by that group's systems, with a count under each system column. The
    ''' header pass, the collection pass and each row's count pass all walk the same systems from
    ''' the same starting index, so they must step the index identically. Returns the bottom of the
    ''' last table.
    ''' </summary>
    Private Function SetUnitList(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

        ' Snapshot of the shared layout fields, written back at the end only when measuring. This
        ' keeps a measuring call from moving the cursor.
        Dim _tempY As Single = _currentY
        Dim _tempTableUnderLine As Single = _currentTableUnderLine
        Dim _tempTableTopLine As Single = _currentTableTopLine

        Dim _printText As String = ""

        ' True when any used system needs two columns (a domestic-mode UX 1600 system). Only in
        ' that case is the next group's start index taken from a saved value instead of adding 4.
        Dim uxblEq1600 As Boolean = False


        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each kvp As KeyValuePair(Of Integer, DocumentObjects.TubingSystem) In _usedTubingSystems
                If kvp.Value.IsUXEquipment1600 Then
                    uxblEq1600 = True
                    Exit For
                End If
            Next

        End If

        With e.Graphics

            ' 印刷開始行カウンター
            Dim _equipmentIndex As Integer = 0
            ' Tells whether the current UX 1600 system has already filled its first column. False
            ' means the next column shows its first half (①), and True means its second half (②).
            ' The index only advances when this flag is False again.
            Dim _readyEq1600_AB As Boolean = False

            ' タイトル
            _currentTableUnderLine += _normalFontHeight / 2


            ' 各行パース
            Dim _columns As New SortedList(Of UnitListColumns, ColumnInfo)
            Dim _current As ColumnInfo

            ' The four count columns get 7.5% each, so with the 40% type column and the 30% model
            ' column the widths add up to the full info area.
            _current = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.4)
            _columns.Add(UnitListColumns.タイプ, _current)

            _current = New ColumnInfo(_current.Left + _current.Width, _infoArea.Width * 0.3)
            _columns.Add(UnitListColumns.品番, _current)

            _current = New ColumnInfo(_current.Left + _current.Width, _infoArea.Width * 0.075)
            _columns.Add(UnitListColumns._1, _current)

            _current = New ColumnInfo(_current.Left + _current.Width, _infoArea.Width * 0.075)
            _columns.Add(UnitListColumns._2, _current)

            _current = New ColumnInfo(_current.Left + _current.Width, _infoArea.Width * 0.075)
            _columns.Add(UnitListColumns._3, _current)

            _current = New ColumnInfo(_current.Left + _current.Width, _infoArea.Width * 0.075)
            _columns.Add(UnitListColumns._4, _current)


            ' Each pass draws one stacked table. The group's first system is the index left by the
            ' previous pass, or 0 for the first group. If the systems run out before `_rowCount`
            ' is reached, the later tables get only headers and no unit rows.
            For _indexColumnGroup As Integer = 1 To _rowCount Step 1

                ' 印刷開始行退避
                Dim _equipmentIndexBuffer As Integer = _equipmentIndex
                ' The index and flag as they stand at the start of this group. Every pass over the
                ' group's columns rewinds to these values, so the header, the collection and each
                ' unit row all see the same systems in the same columns.
                Dim _readyEq1600Buffer As Boolean = _readyEq1600_AB

                ' Where the next group starts and what flag it starts with. These are recorded
                ' after a full four-column walk, because with UX 1600 systems the index does not
                ' simply move by 4.
                Dim _readyEq1600Temp As Integer = 0
                Dim readyEq1600 As Boolean = False
                ' Tables are stacked with no gap, so each group's top edge is the previous group's
                ' bottom edge.
                _currentTableTopLine = _currentTableUnderLine
                If Not getBlockSize Then
                    ' タイトル
                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 30)
                    _textSize = .MeasureString(_printText, _normalFont)
                    ' The type and model titles are placed half a font height down, so they sit
                    ' centred across both header rows.
                    .DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns.タイプ).Center - (_textSize.Width / 2), _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)
                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 31)
                    _textSize = .MeasureString(_printText, _normalFont)
                    .DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns.品番).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)
                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 32)
                    _textSize = .MeasureString(_printText, _normalFont)
                    ' This title is centred over all four count columns together (width × 4) and
                    ' sits in the first header row only.
                    .DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns._1).Left + (_columns(UnitListColumns._1).Width * 4 - _textSize.Width) / 2, _currentTableTopLine + _normalFontMarginTop)

                    For _columnIndex As Integer = 0 To 3 Step 1

                        If _equipmentIndex > _usedTubingSystems.Count - 1 Then Exit For

                        With _usedTubingSystems.Values(_equipmentIndex)

                            ' The number shown is the system's 1-based position in its owner
                            ' collection, zero-padded to two digits (e.g. position 3 gives
                            ' "[03]"). It is not the position within `_usedTubingSystems`.
                            _printText = "[" & (.OwnerCollection.IndexOf(_usedTubingSystems.Values(_equipmentIndex)) + 1).ToString("00") & "]"
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                ' A UX 1600 system takes two adjacent columns, marked ① then ②.
                                ' The flag toggles on each visit, so a third visit to the same
                                ' system cannot happen.
                                If .IsUXEquipment1600 Then
                                    If Not _readyEq1600_AB Then
                                        _printText = _printText & "①"
                                        _readyEq1600_AB = True
                                    Else
                                        _printText = _printText & "②"
                                        _readyEq1600_AB = False
                                    End If

                                End If
                            End If

                            _textSize = e.Graphics.MeasureString(_printText, _normalFont)
                            e.Graphics.DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns._1 + _columnIndex).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                            ' Example in domestic mode with systems A, B (UX 1600), C and D. A is
                            ' drawn and the index becomes 1. B gets ①, the flag turns True and the
                            ' index stays 1. B gets ②, the flag turns False and the index becomes
                            ' 2. C is drawn and the index becomes 3. The next group therefore
                            ' begins at D. Overseas mode always advances by one.
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If Not _readyEq1600_AB Then
                                        _equipmentIndex += 1
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    _equipmentIndex += 1
                            End Select

                        End With

                    Next

                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If uxblEq1600 Then
                            ' Saved here in the header pass (and in the collection pass when
                            ' measuring), and used at the end of the group to set where the next
                            ' group starts. The count passes below put the index back instead of
                            ' keeping it.
                            _readyEq1600Temp = _equipmentIndex
                            readyEq1600 = _readyEq1600_AB
                        End If

                        ' Rewinds the flag so the collection pass below starts this group in the
                        ' same state the header pass did.
                        _readyEq1600_AB = _readyEq1600Buffer
                    End If

                    _equipmentIndex = _equipmentIndexBuffer

                    ' The first rule spans only the count columns, under the spanning title. The
                    ' second spans the full width, under the system numbers.
                    .DrawLine(_linePen, _columns(UnitListColumns._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)

                End If

                ' Unit rows begin below the two header rows. This is set in the measuring pass
                ' too, so measured heights include the header.
                _currentY = _currentTableTopLine + _normalFontHeight * 2

                ' Collects each distinct unit model across the group's systems. Because the list
                ' is sorted, rows print in ascending key order, not in the order the units are
                ' found.
                Dim _generalUnits As New SortedList(Of Integer, Object)
                ' 機器リスト取得パース
                For _columnIndex As Integer = 0 To 3 Step 1

                    If _equipmentIndex > _usedTubingSystems.Count - 1 Then Exit For

                    With _usedTubingSystems.Values(_equipmentIndex)

                        ' A unit with no master model is left out of the list. `ContainsValue`
                        ' skips a model already listed. `ContainsKey` skips a model whose computed
                        ' key is already taken, so `Add` never throws on a duplicate.
                        For Each _ou As DocumentObjects.OutdoorUnit In .OutdoorUnits
                            If _ou.Master Is Nothing Then Continue For
                            If _generalUnits.ContainsValue(_ou.Master) Then Continue For
                            If _generalUnits.ContainsKey(_ou.Master.Key) Then Continue For
                            _generalUnits.Add(_ou.Master.Key, _ou.Master)
                        Next

                        For Each _iu As DocumentObjects.IndoorUnit In .IndoorUnits
                            If _iu.Master Is Nothing Then Continue For
                            If _generalUnits.ContainsValue(_iu.Master) Then Continue For
                            ' Indoor keys combine category and model key. For example, category 2
                            ' with key 15 gives 20015. This groups indoor models by category in
                            ' the sorted order.
                            If _generalUnits.ContainsKey(_iu.Master.Division.CategoryKey * 10000 + _iu.Master.Key) Then Continue For
                            _generalUnits.Add(_iu.Master.Division.CategoryKey * 10000 + _iu.Master.Key, _iu.Master)
                        Next

                        For Each _its As DocumentObjects.IceThermalStorageUnit In .IceThermalStorageUnits
                            If _its.Master Is Nothing Then Continue For
                            If _generalUnits.ContainsValue(_its.Master) Then Continue For
                            ' Ice thermal storage keys are offset by 5000. For example, key 3
                            ' becomes 5003.
                            If _generalUnits.ContainsKey(5000 + _its.Master.Key) Then Continue For
                            _generalUnits.Add(5000 + _its.Master.Key, _its.Master)
                        Next

                    End With

                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' Steps through the systems exactly as the header pass did, so that both
                        ' passes cover the same systems.
                        If uxblEq1600 AndAlso CType(_usedTubingSystems.Values(_equipmentIndex), DocumentObjects.TubingSystem).IsUXEquipment1600 Then
                            If Not _readyEq1600_AB Then
                                _readyEq1600_AB = True
                            Else
                                _readyEq1600_AB = False
                            End If
                        End If
                    End If

                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If Not _readyEq1600_AB Then
                                _equipmentIndex += 1
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            _equipmentIndex += 1

                    End Select

                Next

                ' In measuring mode the header pass did not run, so the next group's start is
                ' taken from this pass instead. Both passes step identically, so the value is the
                ' same either way.
                If getBlockSize AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If uxblEq1600 Then
                        _readyEq1600Temp = _equipmentIndex
                        readyEq1600 = _readyEq1600_AB
                    End If
                End If

                ' Rewinds again, because every unit row walks the group's columns from the start.
                _equipmentIndex = _equipmentIndexBuffer

                ' uxblEq1600 
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    _readyEq1600_AB = _readyEq1600Buffer
                End If

                Dim _temp As String = ""

                ' When measuring, the body is skipped and only the row height is added. The table
                ' height therefore depends only on the number of distinct models.
                For Each sm As Object In _generalUnits.Values
                    If Not getBlockSize Then
                        If TypeOf sm Is FixedDataObjects.FixedOutdoorUnit Then
                            Dim _printX As Single = _columns(UnitListColumns.タイプ).Left + _normalFontWidth / 2
                            _printText = _root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機)
                            ' `_temp` holds the type label of the previous row, across all three
                            ' unit kinds. In domestic mode a repeated label is replaced by a ditto
                            ' mark. In overseas mode the full label is printed again.
                            If _printText <> _temp Then
                                _temp = _printText
                            Else
                                Select Case _root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        ' These steps centre the ditto mark under the previous
                                        ' label. For example, with a start x of L+4, a label width
                                        ' of 40 and a ditto width of 10, x becomes L+4+20−5 =
                                        ' L+19. The mark's centre is then L+24, the same as the
                                        ' label's centre.
                                        _textSize = .MeasureString(_temp, _normalFont)
                                        _printX += _textSize.Width / 2
                                        _printText = _root.TextManager.GetText(TextResourceKeys.Ditto)
                                        _textSize = .MeasureString(_printText, _normalFont)
                                        _printX -= _textSize.Width / 2

                                    Case Root.ApplicationModeKeys.海外版
                                        _temp = _printText

                                End Select
                            End If

                            .DrawString(_printText, _normalFont, Brushes.Black, _printX, _currentY + _normalFontMarginTop)
                            _printText = CType(sm, FixedDataObjects.FixedOutdoorUnit).ModelName
                            _textSize = .MeasureString(_printText, _normalFont)
                            .DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                            ' Prints this model's count in each system column of the group,
                            ' stepping the index and flag exactly as the header did.
                            For _columnIndex As Integer = 0 To 3 Step 1

                                If _equipmentIndex > _usedTubingSystems.Count - 1 Then Exit For

                                With _usedTubingSystems.Values(_equipmentIndex)
                                    Dim specifiedCount As Integer = 0

                                    For Each _ou As DocumentObjects.OutdoorUnit In .OutdoorUnits

                                        Select Case _root.ApplicationMode

                                            Case Root.ApplicationModeKeys.国内
                                                ' 1-1 ブロック分館
                                                If _usedTubingSystems.Values(_equipmentIndex).IsUXEquipment1600 Then
                                                    If Not _readyEq1600_AB Then
                                                        ' For a UX 1600 system, the ① column counts only
                                                        ' outdoor units in `Eq1600Ous1`, and the ② column
                                                        ' counts only outdoor units outside it. The two
                                                        ' halves show separate outdoor sets for the same
                                                        ' system.
                                                        If _ou.Master Is sm AndAlso _usedTubingSystems.Values(_equipmentIndex).Eq1600Ous1.Contains(_ou) Then
                                                            specifiedCount += 1
                                                        End If
                                                    Else
                                                        If _ou.Master Is sm AndAlso Not _usedTubingSystems.Values(_equipmentIndex).Eq1600Ous1.Contains(_ou) Then
                                                            specifiedCount += 1
                                                        End If
                                                    End If
                                                Else
                                                    If _ou.Master Is sm Then
                                                        specifiedCount += 1
                                                    End If
                                                End If

                                            Case Root.ApplicationModeKeys.海外版
                                                ' 2-1 ブロック分館
                                                If _ou.Master Is sm Then
                                                    specifiedCount += 1
                                                End If
                                        End Select

                                    Next

                                    ' A zero count leaves the cell blank. Counts are right-aligned
                                    ' with half a character of padding.
                                    If 0 < specifiedCount Then
                                        _printText = specifiedCount.ToString
                                        _textSize = e.Graphics.MeasureString(_printText, _normalFont)
                                        e.Graphics.DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns._1 + _columnIndex).Right - (_textSize.Width + _normalFontWidth / 2), _currentY + _normalFontMarginTop)
                                    End If

                                    ' The toggle happens after counting, because the branch above
                                    ' relies on the flag's value before this column was drawn.
                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                        If .IsUXEquipment1600 Then
                                            If Not _readyEq1600_AB Then
                                                _readyEq1600_AB = True
                                            Else
                                                _readyEq1600_AB = False
                                            End If
                                        End If
                                    End If


                                    Select Case _root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            If Not _readyEq1600_AB Then
                                                _equipmentIndex += 1
                                            End If
                                        Case Root.ApplicationModeKeys.海外版
                                            _equipmentIndex += 1

                                    End Select
                                End With

                            Next
                            ' Rewinds so the next unit row starts from the group's first column
                            ' again.
                            _equipmentIndex = _equipmentIndexBuffer

                            ' uxblEq1600 
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                _readyEq1600_AB = _readyEq1600Buffer
                            End If


                        ElseIf TypeOf sm Is FixedDataObjects.FixedIndoorUnit Then
                            Dim _iu As FixedDataObjects.FixedIndoorUnit = DirectCast(sm, FixedDataObjects.FixedIndoorUnit)

                            Dim _printX As Single = _columns(UnitListColumns.タイプ).Left + _normalFontWidth / 2

                            ' Indoor rows are labelled by their division's short name, so
                            ' consecutive models of one division share a ditto mark.
                            _printText = _iu.Division.ShortDivisionName
                            If _printText <> _temp Then
                                _temp = _printText
                            Else
                                Select Case _root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        _textSize = .MeasureString(_temp, _normalFont)
                                        _printX += _textSize.Width / 2

                                        _printText = _root.TextManager.GetText(TextResourceKeys.Ditto)
                                        _textSize = .MeasureString(_printText, _normalFont)
                                        _printX -= _textSize.Width / 2

                                    Case Root.ApplicationModeKeys.海外版
                                        _temp = _printText

                                End Select
                            End If

                            .DrawString(_printText, _normalFont, Brushes.Black, _printX, _currentY + _normalFontMarginTop)

                            _printText = _iu.ModelName
                            _textSize = .MeasureString(_printText, _normalFont)
                            .DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                            For _columnIndex As Integer = 0 To 3 Step 1

                                If _equipmentIndex > _usedTubingSystems.Count - 1 Then Exit For

                                With _usedTubingSystems.Values(_equipmentIndex)

                                    Dim specifiedCount As Integer = 0

                                    For Each _iu2 As DocumentObjects.IndoorUnit In .IndoorUnits
                                        If _iu2.Master Is sm Then
                                            specifiedCount += 1
                                        End If
                                    Next

                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                        If .IsUXEquipment1600 Then
                                            If Not _readyEq1600_AB Then
                                                _readyEq1600_AB = True
                                            Else
                                                ' For a UX 1600 system, indoor units are counted
                                                ' only in the ① column. The ② column is blanked by
                                                ' zeroing the count.
                                                specifiedCount = 0
                                                _readyEq1600_AB = False
                                            End If
                                        End If
                                    End If

                                    If 0 < specifiedCount Then
                                        _printText = specifiedCount.ToString
                                        _textSize = e.Graphics.MeasureString(_printText, _normalFont)
                                        e.Graphics.DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns._1 + _columnIndex).Right - (_textSize.Width + _normalFontWidth / 2), _currentY + _normalFontMarginTop)
                                    End If


                                    Select Case _root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            If Not _readyEq1600_AB Then
                                                _equipmentIndex += 1
                                            End If
                                        Case Root.ApplicationModeKeys.海外版
                                            _equipmentIndex += 1

                                    End Select

                                End With

                            Next
                            _equipmentIndex = _equipmentIndexBuffer

                            ' uxblEq1600 
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                _readyEq1600_AB = _readyEq1600Buffer
                            End If

                        ElseIf TypeOf sm Is FixedDataObjects.FixedIceThermalStorageUnit Then

                            Dim _printX As Single = _columns(UnitListColumns.タイプ).Left + _normalFontWidth / 2

                            _printText = _root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽)
                            If _printText <> _temp Then
                                _temp = _printText
                            Else
                                Select Case _root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        _textSize = .MeasureString(_temp, _normalFont)
                                        _printX += _textSize.Width / 2
                                        _printText = _root.TextManager.GetText(TextResourceKeys.Ditto)
                                        _textSize = .MeasureString(_printText, _normalFont)
                                        _printX -= _textSize.Width / 2

                                    Case Root.ApplicationModeKeys.海外版
                                        _temp = _printText

                                End Select
                            End If

                            .DrawString(_printText, _normalFont, Brushes.Black, _printX, _currentY + _normalFontMarginTop)

                            _printText = CType(sm, FixedDataObjects.FixedIceThermalStorageUnit).ModelName
                            _textSize = .MeasureString(_printText, _normalFont)
                            .DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)


                            For _columnIndex As Integer = 0 To 3 Step 1

                                If _equipmentIndex > _usedTubingSystems.Count - 1 Then Exit For

                                With _usedTubingSystems.Values(_equipmentIndex)

                                    Dim specifiedCount As Integer = 0

                                    For Each _its As DocumentObjects.IceThermalStorageUnit In .IceThermalStorageUnits
                                        If _its.Master Is sm Then
                                            specifiedCount += 1
                                        End If
                                    Next

                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                        If .IsUXEquipment1600 Then
                                            If Not _readyEq1600_AB Then
                                                _readyEq1600_AB = True
                                            Else
                                                ' Ice thermal storage units follow the indoor rule:
                                                ' counted under ① only, with the ② column left
                                                ' blank.
                                                specifiedCount = 0
                                                _readyEq1600_AB = False
                                            End If
                                        End If
                                    End If

                                    If 0 < specifiedCount Then
                                        _printText = specifiedCount.ToString
                                        _textSize = e.Graphics.MeasureString(_printText, _normalFont)
                                        e.Graphics.DrawString(_printText, _normalFont, Brushes.Black, _columns(UnitListColumns._1 + _columnIndex).Right - (_textSize.Width + _normalFontWidth / 2), _currentY + _normalFontMarginTop)
                                    End If

                                    Select Case _root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            If Not _readyEq1600_AB Then
                                                _equipmentIndex += 1
                                            End If
                                        Case Root.ApplicationModeKeys.海外版
                                            _equipmentIndex += 1

                                    End Select

                                End With

                            Next
                            _equipmentIndex = _equipmentIndexBuffer
                            ' uxblEq1600 
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                _readyEq1600_AB = _readyEq1600Buffer
                            End If
                        End If
                    End If
                    ' This advance runs whether or not anything was drawn, so measuring and
                    ' drawing reach the same bottom.
                    _currentY += _normalFontHeight
                Next

                _currentTableUnderLine = _currentY

                If Not getBlockSize Then

                    '各列の区切り線
                    .DrawLine(_linePen, _columns(UnitListColumns.品番).Left, _currentTableTopLine, _columns(UnitListColumns.品番).Left, _currentTableUnderLine)
                    ' The lines before the model column and before the first count column run the
                    ' full height of the table.
                    .DrawLine(_linePen, _columns(UnitListColumns._1).Left, _currentTableTopLine, _columns(UnitListColumns._1).Left, _currentTableUnderLine)
                    For _colIndex As Integer = 0 To 2 Step 1
                        ' The dividers between count columns start one font height down, so they
                        ' do not cut through the title that spans all four columns.
                        .DrawLine(_linePen, _columns(UnitListColumns._2 + _colIndex).Left, _currentTableTopLine + _normalFontHeight, _columns(UnitListColumns._2 + _colIndex).Left, _currentTableUnderLine)
                    Next

                    '外枠
                    .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

                End If

                ' The next group's table starts at this table's bottom edge.
                _currentY = _currentTableUnderLine

                '=============================================================================================
                ' TT改造          :   _equipmentIndex 計算箇所に差分追記
                '                     但しTT改造 と UX-1600対応は別々に発生するため、 _equipmentIndex + 4 がXであることは無い
                '---------------------------------------------------------------------------------------------
                _equipmentIndex += 4
                '=============================================================================================
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    ' When any UX 1600 system is used, the saved walk result replaces the plain +4
                    ' step. For example, in the A/B/C/D case above, the next group starts at index
                    ' 3, not 4.
                    If uxblEq1600 Then
                        _equipmentIndex = _readyEq1600Temp
                        _readyEq1600_AB = readyEq1600

                    End If
                End If

            Next

        End With
        ' The bottom edge is captured before the fields are restored, so a measuring call still
        ' reports the height the tables would reach.
        Dim rtn As Single = _currentTableUnderLine
        If getBlockSize Then
            _currentY = _tempY
            _currentTableTopLine = _tempTableTopLine
            _currentTableUnderLine = _tempTableUnderLine
        End If
        Return rtn

    End Function

#End Region

#Region " 操作配線 "

    ''' <summary>
    ''' Draws the control-wire legend. A header row is followed by one row per wire style, each
    ''' showing a sample line with slash ticks next to its name. It shares the cursor fields and the
    ''' `getBlockSize` measuring rule with `SetUnitList`.
    ''' </summary>
    Private Function SetControlWireType(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

        Dim _tempY As Single = _currentY
        Dim _tempTableUnderLine As Single = _currentTableUnderLine
        Dim _tempTableTopLine As Single = _currentTableTopLine

        Dim _printText As String = ""

        With e.Graphics

            ' Leaves half a font height of space below whatever was drawn last.
            _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2

            Dim _columns As New SortedList(Of ControlWireColumns, ColumnInfo)

            ' There are two columns: 20% for the line sample and 80% for the wire name.
            Dim _current As ColumnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.2)
            _columns.Add(ControlWireColumns.図面線種, _current)

            _current = New ColumnInfo(_current.Left + _current.Width, _infoArea.Width * 0.8)
            _columns.Add(ControlWireColumns.操作線の名称, _current)

            If Not getBlockSize Then
                _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 10)
                _textSize = .MeasureString(_printText, _normalFont)
                .DrawString(_printText, _normalFont, Brushes.Black, _columns(ControlWireColumns.図面線種).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 11)
                _textSize = .MeasureString(_printText, _normalFont)
                .DrawString(_printText, _normalFont, Brushes.Black, _columns(ControlWireColumns.操作線の名称).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)

                .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
            End If

            ' The first legend row starts below the one-row header.
            _currentY = _currentTableTopLine + _normalFontHeight

            Dim _scanNumber As Integer = 0
            ' The loop bound is inclusive, so domestic mode gives four rows (0 to 3) and overseas
            ' mode gives three (0 to 2).
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    _scanNumber = 3
                Case Root.ApplicationModeKeys.海外版
                    _scanNumber = 2
            End Select

            For _index As Integer = 0 To _scanNumber Step 1

                If Not getBlockSize Then

                    ' This is the number of slash ticks on the sample line. Every row gets 2
                    ' except the first domestic row, which gets 3.
                    Dim _cwl As Integer = 2

                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            ' The overseas rows use the same texts as domestic rows 1 to 3, in the
                            ' same order. Both lists therefore end with the text at offset 15.
                            Select Case _index
                                Case 0
                                    _cwl = 3
                                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 13)
                                Case 1
                                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 12)
                                Case 2
                                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 14)
                                Case 3
                                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 15)
                            End Select
                        Case Root.ApplicationModeKeys.海外版
                            Select Case _index
                                Case 0
                                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 12)
                                Case 1
                                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 14)
                                Case 2
                                    _printText = _root.TextManager.GetText(TextResourceKeys.印刷_操作配線系統図, TestResourceOffsetKeys.Base, 15)
                            End Select
                    End Select

                    ' In colour mode the last row is drawn in the grouping-wire colour and the
                    ' others in the control-wire colour. In monochrome all rows are black. A pen
                    ' width of 0 draws the thinnest line the device supports.
                    Using _cwp As New Pen(If(_root.AppConfig.Print_ColorMode, If(_index = _scanNumber, PpgGlobalModule.SpgDrawingConfig.GroupingWire, PpgGlobalModule.SpgDrawingConfig.ControlWire), Color.Black), 0)
                        ' 各種線
                        .DrawLine(_cwp, _columns(ControlWireColumns.図面線種).Left + _normalFontWidth, _currentY + _normalFontHeight / 2, _columns(ControlWireColumns.図面線種).Left + _columns(ControlWireColumns.図面線種).Width - _normalFontWidth, _currentY + _normalFontHeight / 2)

                        ' 斜線
                        Dim _obliqueWidth As Single = _normalFontWidth / 3
                        ' The ticks are laid out from the column centre. For example, with a
                        ' character width of 9, each tick is 3 wide; three ticks give a group 9
                        ' wide, and `_left` starts 4.5 left of the centre.
                        Dim _obliqueLinesWidth As Single = _cwl * _obliqueWidth
                        Dim _left As Single = _columns(ControlWireColumns.図面線種).Left + _columns(ControlWireColumns.図面線種).Width / 2 - _obliqueLinesWidth / 2
                        For _obliquePosition As Integer = 0 To _cwl - 1 Step 1
                            ' Each tick runs from lower left to upper right and covers half a font
                            ' height vertically around the sample line.
                            .DrawLine(_cwp, _left - _obliqueWidth / 2, _currentY + _normalFontHeight / 2 + _normalFontHeight / 4, _left + _obliqueWidth / 2, _currentY + _normalFontHeight / 2 - _normalFontHeight / 4)
                            _left += _obliqueWidth
                        Next
                    End Using

                    ' 名称 
                    _textSize = .MeasureString(_printText, _normalFont)
                    ' The name is left-aligned in its column with half a character of padding.
                    .DrawString(_printText, _normalFont, Brushes.Black, _columns(ControlWireColumns.操作線の名称).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                End If

                ' The cursor advances even when measuring, so the returned height counts every
                ' row.
                _currentY += _normalFontHeight

            Next

            ' The vertical divider and the outer frame are drawn only after the loop, because they
            ' need the final bottom edge.
            _currentTableUnderLine = _currentY
            If Not getBlockSize Then
                ' 中線
                .DrawLine(_linePen, _columns(ControlWireColumns.操作線の名称).Left, _currentTableTopLine, _columns(ControlWireColumns.操作線の名称).Left, _currentTableUnderLine)
                '外枠
                .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
            End If
        End With
        ' As in `SetUnitList`, the bottom edge is read before a measuring call restores the cursor
        ' fields.
        Dim rtn As Single = _currentTableUnderLine
        If getBlockSize Then
            _currentY = _tempY
            _currentTableTopLine = _tempTableTopLine
            _currentTableUnderLine = _tempTableUnderLine
        End If
        Return rtn
    End Function


#End Region


End Class

End Namespace
