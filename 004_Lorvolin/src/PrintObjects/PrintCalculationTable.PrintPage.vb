' Prints one page of the capacity calculation table each time the PrintPage event fires, taking up
' again at the tubing system held in _systemIndex and walking forward through the document's
' tubing systems. For each printable system it picks one of five layouts. When the layout changes
' it closes the page with that layout's notes. It builds and caches the layout's column positions
' on first use, prints the title and version once per page, and passes the system to the layout's
' details routine. When a details routine returns False the page is full, so another page is
' requested and the row indices are left in place for the next call. Footer notes close the last
' page, and in preview mode the page count is refreshed once no pages remain.
Imports System.Text.RegularExpressions
Imports Lorvolin.PrintObjects.Layout
Imports Lorvolin.DocumentObjects
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Belnedex.CadDrawing
Imports C1.C1Excel
Imports System.Drawing

Namespace PrintObjects

    Partial Friend Class PrintCalculationTable
        Inherits PrintDocumentBase


        ''' <summary>
        ''' Runs once per printed page. Progress across pages lives entirely in fields:
        ''' _systemIndex, _currentLayoutKey, _OutdoorIndex, _IndoorIndex, _systemCount and the
        ''' cached column tables. The method must therefore never reset them on entry, or every page
        ''' would start again from the first system.
        ''' </summary>
        Protected Overrides Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            ' Counts every page this handler produces, including a page that ends early because
            ' the next system needs a different layout.
            _pageNumber += 1

            Dim isTitleSet As Boolean

            _drawArea = MyBase.GetDrawArea(e)

            ' The width and height of a single "M" in the normal font serve as the unit for
            ' character width and line spacing on this page.
            _textSize = e.Graphics.MeasureString("M", Me._normalFont)
            _normalFontWidth = _textSize.Width
            ' Line pitch is the glyph height plus 20 percent, with a quarter of the height as top
            ' padding. For example, an "M" that measures 15 high gives a pitch of 18 and top space
            ' of 3.75.
            _normalFontHeight = _textSize.Height * 1.2F
            _normalFontTopSpace = _textSize.Height * 0.25F

            isTitleSet = False
            ' Starts as All on every page. In domestic mode it then follows the energy type of
            ' each system examined. In overseas mode it stays All.
            Dim energy As PpgGlobalModule.EnergyTypes = PpgGlobalModule.EnergyTypes.All

            ' The loop variable is the _systemIndex field itself. Exiting early therefore leaves
            ' it pointing at the system that still has to be printed. When the loop runs to
            ' completion it ends equal to the system count, so a later call prints nothing more.
            For _systemIndex = _systemIndex To Me._document.TubingSystems.Count - 1
                Dim tubingSystem As TubingSystem = Me._document.TubingSystems.ItemAt(_systemIndex)

                ' Systems in this drawing mode have no row in the table.
                If tubingSystem.DrawingMode = DrawingModeKeys.平面図 Then Continue For
                ' Without an outdoor unit division there is no type, calculation pattern or group
                ' to choose a layout from, so the system is skipped.
                If tubingSystem.OutdoorUnitDivision Is Nothing Then Continue For
                ' Snapshot taken before energy is overwritten. It holds the type of the previous
                ' printable system, or All for the first system examined in this call. That
                ' previous system is the one whose layout the page is using when a layout change
                ' is found below.
                Dim pageEnergy As PpgGlobalModule.EnergyTypes = energy
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then energy = tubingSystem.OutdoorUnitDivision.Type

                Dim layoutKey As LayoutKeys
                ' The tests run in priority order, and the first match wins. A cancel flag beats
                ' everything. The DLL calculation pattern beats the new-layout flag, and the
                ' new-layout flag beats the PAC type. A PAC system with IsActualCapacityNewLayout
                ' set therefore gets the new layout, not the old one. Any system matching none of
                ' these falls through to one of the two GHP layouts.
                If tubingSystem.IsCancelActualCapacity Then
                    layoutKey = LayoutKeys.旧レイアウト
                ElseIf tubingSystem.OutdoorUnitDivision.CalcPatternKey = PpgGlobalModule.CalcPatternKeys.能力計算DLL Then
                    layoutKey = LayoutKeys.能力計算DLL
                ElseIf tubingSystem.IsActualCapacityNewLayout Then
                    layoutKey = LayoutKeys.新レイアウト
                ElseIf tubingSystem.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.PAC Then
                    layoutKey = LayoutKeys.旧レイアウト
                Else
                    ' Becomes True if at least one outdoor unit in a hybrid group has master text
                    ' of the pattern checked below. That one match switches the whole system to
                    ' the hybrid GHP layout.
                    Dim hasElectrical As Boolean = False
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                                For Each outdoorUnit As OutdoorUnit In tubingSystem.OutdoorUnits
                                    ' The pattern requires a hyphen as the second character and E
                                    ' as the third. "A-E56" matches, but "AB-E56" and "A-X56" do
                                    ' not.
                                    If Regex.IsMatch(outdoorUnit.Master.Text, "^.-E") Then hasElectrical = True
                                Next
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            If tubingSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.GHP_ハイブリッド Then
                                For Each outdoorUnit As OutdoorUnit In tubingSystem.OutdoorUnits
                                    ' The pattern requires a hyphen as the second character and M
                                    ' as the fifth, with any two characters between. "A-12M"
                                    ' matches, but "A-1M2" does not.
                                    If Regex.IsMatch(outdoorUnit.Master.Text, "^.-..M") Then hasElectrical = True
                                Next
                            End If
                    End Select
                    If hasElectrical Then
                        layoutKey = LayoutKeys.GHPレイアウト_ハイブリッド
                    Else
                        layoutKey = LayoutKeys.GHPレイアウト
                    End If
                End If

                'ページが変わる場合は終了
                If layoutKey <> _currentLayoutKey And _currentLayoutKey <> LayoutKeys.None Then
                    ' Reached only when this system's layout differs from the layout already on
                    ' the page. The page is finished with the notes that belong to the page's
                    ' layout, not the new one. In overseas mode only the new layout gets notes
                    ' here.
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            Select Case _currentLayoutKey
                                Case LayoutKeys.新レイアウト
                                    SetNotes_B(e)
                                Case LayoutKeys.GHPレイアウト
                                    SetNotes_C(e)
                                Case LayoutKeys.GHPレイアウト_ハイブリッド
                                    SetNotes_E(e)
                                Case LayoutKeys.旧レイアウト
                                    ' Uses pageEnergy because energy already holds the type of the
                                    ' system that triggered the break, not the one printed on this
                                    ' page.
                                    If pageEnergy = PpgGlobalModule.EnergyTypes.PAC Then
                                        SetNotes_A(e)
                                    End If
                            End Select
                        Case Root.ApplicationModeKeys.海外版
                            If _currentLayoutKey = LayoutKeys.新レイアウト Then
                                SetNotes_B(e)
                            End If
                    End Select
                    '改ページ
                    e.HasMorePages = True
                    ' Clearing the key means the next page's first system simply adopts its layout
                    ' instead of triggering another break. _systemIndex is not advanced, so this
                    ' same system opens the next page. Exit Sub skips the footer section below,
                    ' because the notes were already written above.
                    _currentLayoutKey = LayoutKeys.None
                    Exit Sub
                Else '改ページしない場合はレイアウトキーを設定
                    ' Either the layout is unchanged or this is the first system on a fresh page.
                    ' The key is kept across calls, so a page that ended because it was full
                    ' continues with the same layout.
                    _currentLayoutKey = layoutKey
                End If

                ' The title and version are printed once per page, just before the first system's
                ' details. Later systems on the same page skip this block.
                If isTitleSet = False Then
                    Select Case _currentLayoutKey
                        Case LayoutKeys.旧レイアウト
                            'エクセル罫線が無いので幅は適当な値
                            If _colsA Is Nothing Then
                                ' The width factors added below sum exactly to this count: 51
                                ' normally, and 60 when the sensible-heat display splits the
                                ' rating and actual-capacity columns. Changing a factor without
                                ' changing the count shifts the right edge of the table.
                                Dim colCount As Integer = 51
                                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                                    colCount = 60
                                End If
                                ' Only 90 percent of the draw area is used, with a 5 percent
                                ' margin on each side. For example, a width of 1000 with 51 units
                                ' gives w of about 17.65. The first column starts at Left + 50
                                ' with width about 158.8, and the last column ends at Left + 950.
                                Dim w As Single = _drawArea.Width * 0.9F / colCount
                                ' The list is keyed by column enum, so entries are found by key,
                                ' and their order follows the enum values rather than the order of
                                ' insertion.
                                _colsA = New SortedList(Of AColKeys, ColumnInfo)
                                Dim colInfo As ColumnInfo
                                ' Each ColumnInfo after this one starts at the previous column's
                                ' Right. Inserting or removing a column therefore moves every
                                ' column to its right.
                                colInfo = New ColumnInfo(_drawArea.Left + _drawArea.Width * 0.05F, w * 9.0F)
                                _colsA.Add(AColKeys.系統名, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsA.Add(AColKeys.番号_機番, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 5.5F)
                                _colsA.Add(AColKeys.室名_品名, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 1.5F)
                                _colsA.Add(AColKeys.冷暖房, colInfo)
                                ' In sensible-heat display mode the rated capacity becomes two
                                ' columns, one for each heat component, under different keys. Code
                                ' that reads the table must use the key set that matches the mode.
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3F)
                                    _colsA.Add(AColKeys.定格能力, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3F)
                                    _colsA.Add(AColKeys.定格能力_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3F)
                                    _colsA.Add(AColKeys.定格能力_顕熱表示用_顕熱, colInfo)
                                End If
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.5F)
                                    _colsA.Add(AColKeys.室内ユニット補正能力, colInfo)
                                Else
                                    ' This column gets 4 units instead of 3.5 in sensible-heat
                                    ' display mode. That extra half unit is part of how the mode's
                                    ' total reaches 60.
                                    colInfo = New ColumnInfo(colInfo.Right, w * 4F)
                                    _colsA.Add(AColKeys.室内ユニット補正能力, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsA.Add(AColKeys.室内温湿度条件, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 4.5F)
                                _colsA.Add(AColKeys.温度条件による能力補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsA.Add(AColKeys.配管相当長_高低差, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsA.Add(AColKeys.配管相当長_相当長, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsA.Add(AColKeys.配管相当長_補正係数, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsA.Add(AColKeys.実能力_kW, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.5F)
                                    _colsA.Add(AColKeys.実能力_kcal_h, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsA.Add(AColKeys.実能力_kW_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.5F)
                                    _colsA.Add(AColKeys.実能力_kcal_h_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsA.Add(AColKeys.実能力_kW_顕熱表示用_顕熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                    _colsA.Add(AColKeys.実能力_kcal_h_顕熱表示用_顕熱, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.5F)
                                _colsA.Add(AColKeys.電気ヒータ, colInfo)
                            End If
                            ' The title is drawn after the columns exist, so the title routine can
                            ' position headers from _colsA.
                            SetActualCapacityOfIndoorAndOutdoorUnitsTitle_A(e)
                        Case LayoutKeys.新レイアウト
                            ' The table is built only once per print and reused on every later
                            ' page. The draw-area width and SHDisplayMode seen on the first build
                            ' therefore fix the columns for the whole run.
                            If _colsB Is Nothing Then
                                ' The factors below sum to 57, or to 65 in sensible-heat display
                                ' mode. The columns then span the full draw width from its left
                                ' edge with no margin.
                                Dim colCount As Integer = 57
                                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                                    colCount = 65 ' 200414 ADD 顕熱表示用対応
                                End If
                                ' For example, a width of 1140 divided into 57 units gives w = 20,
                                ' so the system-name column is 135 wide and the number column is
                                ' 45 wide.
                                Dim w As Single = _drawArea.Width / colCount
                                _colsB = New SortedList(Of BColKeys, ColumnInfo)
                                Dim colInfo As ColumnInfo
                                colInfo = New ColumnInfo(_drawArea.Left, w * 6.75F)
                                _colsB.Add(BColKeys.系統名, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.25F)
                                _colsB.Add(BColKeys.番号_図番, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 4.75F) ' 品番_室名
                                _colsB.Add(BColKeys.品番_室名, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 1.5F)
                                _colsB.Add(BColKeys.冷暖房, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.75F) ' 200413 ADD 顕熱表示用対応
                                    _colsB.Add(BColKeys.定格能力, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.75F) ' 200413 ADD 顕熱表示用対応
                                    _colsB.Add(BColKeys.定格能力_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.75F) ' 200413 ADD 顕熱表示用対応
                                    _colsB.Add(BColKeys.定格能力_顕熱表示用_顕熱, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsB.Add(BColKeys.機種による能力補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsB.Add(BColKeys.空気条件_温湿度, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsB.Add(BColKeys.空気条件_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsB.Add(BColKeys.配管相当長_高低差, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsB.Add(BColKeys.配管相当長_相当長, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsB.Add(BColKeys.配管相当長_補正係数, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.5F) '200414 Changed
                                    _colsB.Add(BColKeys.着霜除霜_補正係数, colInfo)
                                Else
                                    ' This column is a quarter unit wider in sensible-heat display
                                    ' mode. That quarter unit is needed for the mode's factors to
                                    ' total 65.
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.75F) '200414 Changed
                                    _colsB.Add(BColKeys.着霜除霜_補正係数, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsB.Add(BColKeys.補正能力_kW, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsB.Add(BColKeys.補正能力_kcal_h, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.5F)
                                _colsB.Add(BColKeys.室内外補正能力比_補正係数, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsB.Add(BColKeys.実能力_kW, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsB.Add(BColKeys.実能力_kcal_h, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsB.Add(BColKeys.実能力_kW_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsB.Add(BColKeys.実能力_kcal_h_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsB.Add(BColKeys.実能力_kW_顕熱表示用_顕熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                    _colsB.Add(BColKeys.実能力_kcal_h_顕熱表示用_顕熱, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsB.Add(BColKeys.電気ヒータ, colInfo)
                            End If
                            ' Headers are drawn after the column table is ready, so the title
                            ' routine can read _colsB.
                            SetActualCapacityOfIndoorAndOutdoorUnitsTitle_B(e)
                        Case LayoutKeys.GHPレイアウト
                            ' Built once and then cached, like the other layouts. The factors sum
                            ' to 49, or to 55 when two extra 3-unit split columns appear.
                            If _colsC Is Nothing Then
                                Dim colCount As Integer = 49
                                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                                    colCount = 55 ' 200414 ADD 顕熱表示用対応
                                End If
                                Dim w As Single = _drawArea.Width / colCount
                                _colsC = New SortedList(Of CColKeys, ColumnInfo)
                                Dim colInfo As ColumnInfo
                                colInfo = New ColumnInfo(_drawArea.Left, w * 5.0F)
                                _colsC.Add(CColKeys.系統名, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.番号_図番, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 6.0F)
                                _colsC.Add(CColKeys.室名_品番, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.0F)
                                _colsC.Add(CColKeys.冷暖房, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsC.Add(CColKeys.定格能力, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsC.Add(CColKeys.定格能力_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsC.Add(CColKeys.定格能力_顕熱表示用_顕熱, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                _colsC.Add(CColKeys.室内外接続容量比, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.空気条件_温湿度, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.空気条件_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.補正能力_kW, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.配管相当長_高低差, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.配管相当長_相当長, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.配管相当長_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.室内機配分比率, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsC.Add(CColKeys.室内機補正能力, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsC.Add(CColKeys.実能力_kW, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsC.Add(CColKeys.実能力_kW_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsC.Add(CColKeys.実能力_kW_顕熱表示用_顕熱, colInfo)
                                End If
                            End If
                            ' The title routine for this layout relies on _colsC being populated
                            ' above.
                            SetActualCapacityOfIndoorAndOutdoorUnitsTitle_C(e)
                        Case LayoutKeys.能力計算DLL
                            If _colsD Is Nothing Then
                                ' The factors sum to 55, or to 64 in sensible-heat display mode.
                                ' In that mode the number column widens to 3 and several capacity
                                ' columns narrow to 3 so that the total still matches.
                                Dim colCount As Integer = 55
                                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                                    colCount = 64 ' 200430 ADD 顕熱表示用対応
                                End If
                                Dim w As Single = _drawArea.Width / colCount
                                _colsD = New SortedList(Of DColKeys, ColumnInfo)
                                Dim colInfo As ColumnInfo
                                colInfo = New ColumnInfo(_drawArea.Left, w * 6.75F)
                                _colsD.Add(DColKeys.系統名, colInfo)
                                ' Only this layout changes the number column width by display
                                ' mode. The extra 0.75 unit is taken back from the narrower
                                ' columns later in the sensible-heat display branch.
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 2.25F)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                End If
                                _colsD.Add(DColKeys.番号_図番, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 5.0F)
                                _colsD.Add(DColKeys.品番_室名, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.0F)
                                _colsD.Add(DColKeys.冷暖房, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsD.Add(DColKeys.定格能力, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsD.Add(DColKeys.定格能力_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsD.Add(DColKeys.定格能力_顕熱表示用_顕熱, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsD.Add(DColKeys.空気条件_温度, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsD.Add(DColKeys.空気条件_湿度, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsD.Add(DColKeys.空気条件_補正係数, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                    _colsD.Add(DColKeys.補正能力, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                    _colsD.Add(DColKeys.補正能力, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsD.Add(DColKeys.配管相当長_高低差, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsD.Add(DColKeys.配管相当長_相当長, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsD.Add(DColKeys.配管相当長_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.5F)
                                _colsD.Add(DColKeys.着霜除霜_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                _colsD.Add(DColKeys.電気ヒータ, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                    _colsD.Add(DColKeys.実能力_kW, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.25F)
                                    _colsD.Add(DColKeys.実能力_kcal_h, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                    _colsD.Add(DColKeys.実能力_kW_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                    _colsD.Add(DColKeys.実能力_kcal_h_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                    _colsD.Add(DColKeys.実能力_kW_顕熱表示用_顕熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                    _colsD.Add(DColKeys.実能力_kcal_h_顕熱表示用_顕熱, colInfo)
                                End If
                            End If
                            ' Draws the DLL-layout headers against the freshly cached _colsD.
                            SetActualCapacityOfIndoorAndOutdoorUnitsTitle_能力計算DLL(e)
                        Case LayoutKeys.GHPレイアウト_ハイブリッド
                            ' The factors sum to 49 normally and 55 in sensible-heat display mode.
                            ' This layout mirrors the GHP layout, but narrows some columns to 2.5
                            ' to make room for the frost/defrost column.
                            If _colsE Is Nothing Then
                                Dim colCount As Integer = 49
                                If _root.ActiveDocument.Properties.SHDisplayMode = True Then
                                    colCount = 55 ' 200414 ADD 顕熱表示用対応
                                End If
                                Dim w As Single = _drawArea.Width / colCount
                                _colsE = New SortedList(Of EColKeys, ColumnInfo)
                                Dim colInfo As ColumnInfo
                                colInfo = New ColumnInfo(_drawArea.Left, w * 5.0F)
                                _colsE.Add(EColKeys.系統名, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsE.Add(EColKeys.番号_図番, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 6.0F)
                                _colsE.Add(EColKeys.室名_品番, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.0F)
                                _colsE.Add(EColKeys.冷暖房, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsE.Add(EColKeys.定格能力, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsE.Add(EColKeys.定格能力_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsE.Add(EColKeys.定格能力_顕熱表示用_顕熱, colInfo)
                                End If
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsE.Add(EColKeys.室内外接続容量比, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsE.Add(EColKeys.空気条件_温湿度, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsE.Add(EColKeys.空気条件_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsE.Add(EColKeys.補正能力_kW, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsE.Add(EColKeys.着霜除霜_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsE.Add(EColKeys.配管相当長_高低差, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsE.Add(EColKeys.配管相当長_相当長, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 2.5F)
                                _colsE.Add(EColKeys.配管相当長_補正係数, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsE.Add(EColKeys.室内機配分比率, colInfo)
                                colInfo = New ColumnInfo(colInfo.Right, w * 3.0F)
                                _colsE.Add(EColKeys.室内機補正能力, colInfo)
                                If _root.ActiveDocument.Properties.SHDisplayMode = False Then
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsE.Add(EColKeys.実能力_kW, colInfo)
                                Else
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsE.Add(EColKeys.実能力_kW_顕熱表示用_潜熱, colInfo)
                                    colInfo = New ColumnInfo(colInfo.Right, w * 3.0F) '200414 Changed
                                    _colsE.Add(EColKeys.実能力_kW_顕熱表示用_顕熱, colInfo)
                                End If
                            End If
                            ' Uses _colsE, which is guaranteed to exist at this point.
                            SetActualCapacityOfIndoorAndOutdoorUnitsTitle_E(e)
                    End Select
                    ' Printed once per page right after the layout's title. Marking the title as
                    ' set stops both from repeating for later systems on the page.
                    SetVersionInfo(e)
                    isTitleSet = True
                End If

                Select Case _currentLayoutKey
                    Case LayoutKeys.旧レイアウト
                        ' A False result means this system's rows did not all fit on the page. The
                        ' loop then stops with _systemIndex still on this system, and the next
                        ' call continues it.
                        If SetActualCapacityOfIndoorAndOutdoorUnitsDetails_A(e, tubingSystem) = False Then
                            e.HasMorePages = True
                            ' Only the old layout keeps a running system count. It restarts at
                            ' zero on the page that overflows and grows by one for each system
                            ' printed in full.
                            _systemCount = 0.0F
                            Exit For
                        Else
                            _systemCount += 1.0F
                        End If
                    Case LayoutKeys.新レイアウト
                        ' On overflow this layout tracks nothing beyond the row indices, which are
                        ' left untouched because Exit For skips the reset below.
                        If SetActualCapacityOfIndoorAndOutdoorUnitsDetails_B(e, tubingSystem) = False Then
                            e.HasMorePages = True
                            Exit For
                        End If
                    Case LayoutKeys.GHPレイアウト
                        ' Same overflow contract as the other layouts: False requests another page
                        ' and keeps this system for it.
                        If SetActualCapacityOfIndoorAndOutdoorUnitsDetails_C(e, tubingSystem) = False Then
                            e.HasMorePages = True
                            Exit For
                        End If
                    Case LayoutKeys.能力計算DLL
                        ' Same overflow contract as the other layouts: False requests another page
                        ' and keeps this system for it.
                        If SetActualCapacityOfIndoorAndOutdoorUnitsDetails_能力計算DLL(e, tubingSystem) = False Then
                            e.HasMorePages = True
                            Exit For
                        End If
                    Case LayoutKeys.GHPレイアウト_ハイブリッド
                        ' Same overflow contract as the other layouts: False requests another page
                        ' and keeps this system for it.
                        If SetActualCapacityOfIndoorAndOutdoorUnitsDetails_E(e, tubingSystem) = False Then
                            e.HasMorePages = True
                            Exit For
                        End If
                End Select
                '初期化後、次のシステムへ移る。
                _OutdoorIndex = 0
                ' The row indices are cleared only after a system has printed completely. Every
                ' overflow path leaves through Exit For before reaching this point, so a partly
                ' printed system resumes at its saved outdoor and indoor positions.
                _IndoorIndex = 0
            Next

            'フッター
            Select Case _currentLayoutKey
                ' Reached after the last system or after an overflow Exit For, so both finished
                ' and full pages get their notes here. The DLL layout, and a page where no system
                ' was printable, get no footer. Unlike the layout-change branch, the notes for B,
                ' C and E here do not depend on application mode.
                Case LayoutKeys.新レイアウト
                    SetNotes_B(e)
                Case LayoutKeys.GHPレイアウト
                    SetNotes_C(e)
                Case LayoutKeys.GHPレイアウト_ハイブリッド
                    SetNotes_E(e)
                Case LayoutKeys.旧レイアウト
                    ' Uses energy, which holds the type of the last system examined on this page.
                    ' In overseas mode energy stays All, but the mode test already excludes that
                    ' case.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso energy = PpgGlobalModule.EnergyTypes.PAC Then
                        SetNotes_A(e)
                    End If
            End Select

            ' The page count is refreshed only after the final page of a preview, when no further
            ' PrintPage calls will follow.
            If e.HasMorePages = False AndAlso _outputMode = OutputModes.Preview Then PerformPageCountRefresh()
        End Sub
    End Class

End Namespace
