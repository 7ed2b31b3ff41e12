''' <summary>
''' Builds equipment-list sheets in an existing workbook from the active document's schematic tubing
''' systems. Each summary routine adds rows to a SortedList whose Decimal key comes from
''' GetMergeKey, so the key order is the printed row order and items with equal keys merge into one
''' row with a summed quantity. GetBySystemData gives every system its own key prefix, while
''' GetTotalData puts all systems under prefix 1 so that matching items add up across systems.
''' CreateEquipmentList loads the workbook, finds the marker cells, writes the rows and saves back
''' to the same path, so consecutive writes build on one another.
''' </summary>
Public Class ExcelOutput

    ''' <summary>
    ''' Source of the active document, the text resources for every label and sheet name, and the
    ''' application mode that switches several branches; set once by the constructor.
    ''' </summary>
    Private _root As Lorvolin.Root = Nothing


    ''' <summary>
    ''' Filled once by the constructor with only the tubing systems drawn in 系統図 mode. All three
    ''' data builders iterate this list, so document changes made after construction are not seen by
    ''' an existing instance.
    ''' </summary>
    Private _schematicTubingSystems As New List(Of Lorvolin.DocumentObjects.TubingSystem)


    ''' <summary>
    ''' Software rows to print under a central-controller row. The outer key is that controller
    ''' row's merge key, converted to Double, and the inner list is keyed by the software's own key.
    ''' Only GetCentralControllerSummary fills it, and that runs only inside GetTotalData, so a
    ''' System sheet written before any total data is gathered gets no software rows.
    ''' </summary>
    Private _softwareList As New Dictionary(Of Double, SortedList(Of Double, MargeItem))

    Public Sub New(ByVal root As Lorvolin.Root)
        _root = root

        ' The schematic-system snapshot is taken here, before any output call, so every later
        ' sheet of this instance works from the same set of systems.
        GetSchematicSystem()
    End Sub

    Public Sub OutputExcel(ByVal filePath As String)
        ' The calls run in a fixed order: System sheet, then Summary, then OuCombinations. Each
        ' CreateEquipmentList call loads the file and saves it again, so each later call starts
        ' from what the earlier one saved, and the file at filePath must already hold all of the
        ' named template sheets.
        Dim bySystemData = GetBySystemData()
        CreateEquipmentList(filePath, sheetTypes.System, bySystemData)

        Dim totalData = GetTotalData()
        CreateEquipmentList(filePath, sheetTypes.Summary, totalData)

        ' The outdoor-unit combination sheet is produced only in 海外版 mode, so a template used in
        ' other modes does not need that sheet.
        If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 Then
            Dim combinationData = GetOuCombinationData()
            CreateEquipmentList(filePath, sheetTypes.OuCombinations, combinationData)
        End If
    End Sub
    ''' <summary>
    ''' Writes only the per-system sheet; the file must already exist because CreateEquipmentList
    ''' loads it before writing.
    ''' </summary>
    Public Sub OutputBySystem(ByVal filePath As String)
        Dim bySystemData = GetBySystemData()
        CreateEquipmentList(filePath, sheetTypes.System, bySystemData)
    End Sub
    ''' <summary>
    ''' Writes only the summary sheet. Because GetTotalData also adds entries to _softwareList,
    ''' central-controller software rows appear on this sheet.
    ''' </summary>
    Public Sub OutputTotal(ByVal filePath As String)
        Dim totalData = GetTotalData()
        CreateEquipmentList(filePath, sheetTypes.Summary, totalData)
    End Sub

    ''' <summary>
    ''' Keeps a tubing system only when its DrawingMode is 系統図; systems in any other mode are never
    ''' summarised by this class.
    ''' </summary>
    Private Sub GetSchematicSystem()
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _root.ActiveDocument.TubingSystems
            If ts.DrawingMode = Lorvolin.DocumentObjects.DrawingModeKeys.系統図 Then
                _schematicTubingSystems.Add(ts)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills a template sheet from merged equipment rows. It finds the row whose first cell reads
    ''' "#1", maps the column markers "#1" to "#4" onto the system, model, type and qty columns, and
    ''' then writes rows downward from that row. Before each row is written, that row's cell styles
    ''' are copied to the row below, so the template formatting keeps moving down with the data. Any
    ''' software rows stored under a row's key are written directly below it.
    ''' </summary>
    Private Sub CreateEquipmentList(ByVal filePath As String, ByVal sheetType As sheetTypes, ByVal outputData As SortedList(Of Decimal, MargeItem))

        Dim xlBook = New C1.C1Excel.C1XLBook
        ' The workbook is read from and later saved to the same path, so template content outside
        ' the written rows is kept.
        xlBook.Load(filePath)

        Dim sheetName As String = ""
        ' Only System and Summary are handled here; their sheet names come from text resource
        ' entries 23 and 24. Any other sheet type leaves the name empty.
        Select Case sheetType
            Case sheetTypes.System
                sheetName = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力 _
                                                      , 23)
            Case sheetTypes.Summary
                sheetName = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力 _
                                                      , 24)
        End Select

        Dim sheet As C1.C1Excel.XLSheet = xlBook.Sheets(sheetName)
        Dim rowIndex As Integer = 0
        ' The first cell reading "#1" marks the template row. The data starts on that row, so the
        ' first data row overwrites the markers in the four mapped columns.
        Do Until sheet(rowIndex, 0).Text = "#1"
            rowIndex += 1
        Loop

        Dim columnIndex As Integer = 0
        Dim columnDic As New Dictionary(Of columnTypes, Integer)
        ' Scans the template row from left to right and records which column holds each marker.
        ' For example, a cell reading "#4" maps qty to that column index, whatever its position on
        ' the sheet.
        Do
            For Each column As columnTypes In [Enum].GetValues(GetType(columnTypes))
                If sheet(rowIndex, columnIndex).Text = "#" & CInt(column).ToString Then
                    columnDic.Add(column, columnIndex)
                    Exit For
                End If
            Next
            ' The scan stops as soon as four columns are mapped, which covers system, model, type
            ' and qty.
            If columnDic.Count = 4 Then Exit Do
            columnIndex += 1
        Loop

        ' Starting below any real system number means the first data row always writes its system
        ' name.
        Dim currentSystem As Decimal = -1
        ' Two quantity styles share a thin black bottom border and an 8-point Tahoma font. They
        ' differ only in number format, so fractional amounts show two decimals and whole counts
        ' show none.
        Dim styleQty = New C1.C1Excel.XLStyle(xlBook)
        Dim styleCount = New C1.C1Excel.XLStyle(xlBook)
        styleQty.Format = "0.00_ "
        styleQty.BorderBottom = C1.C1Excel.XLLineStyleEnum.Thin
        styleQty.BorderColorBottom = Color.Black
        styleQty.Font = New Font("Tahoma", 8)

        styleCount.Format = "0_ "
        styleCount.BorderBottom = C1.C1Excel.XLLineStyleEnum.Thin
        styleCount.BorderColorBottom = Color.Black
        styleCount.Font = New Font("Tahoma", 8)


        For Each pair As KeyValuePair(Of Decimal, MargeItem) In outputData
            ' Copies the current row's style to the row below before writing, so the next data row
            ' inherits the template formatting.
            For columnIdx As Integer = 0 To sheet.Columns.Count - 1
                sheet(rowIndex + 1, columnIdx).Style = sheet(rowIndex, columnIdx).Style
            Next
            ' Dividing the key by _systemDigit and flooring it recovers the system prefix that
            ' GetMergeKey put in front of the 17 fixed digits. For example, a key of 2 followed by
            ' 17 digits gives 2, so the system name is written only on the first row of each
            ' system and is left blank on the following rows.
            If currentSystem < Math.Floor(pair.Key / _systemDigit) Then
                sheet(rowIndex, columnDic(columnTypes.system)).Value = pair.Value.System
                currentSystem = Math.Floor(pair.Key / _systemDigit)
            End If
            sheet(rowIndex, columnDic(columnTypes.model)).Value = pair.Value.Model
            sheet(rowIndex, columnDic(columnTypes.type)).Value = pair.Value.Type
            ' Rows with CalcFlg False, such as central-controller entries that carry Qty -1, get
            ' an empty quantity cell instead of a number.
            If pair.Value.CalcFlg = True Then
                Dim qty As Double = pair.Value.Qty
                ' The fraction test picks the cell format. A tube length of 12.5 has a non-zero
                ' remainder and takes the two-decimal style, while a count of 3 takes the
                ' whole-number style.
                If qty - Math.Floor(qty) <> 0 Then
                    sheet(rowIndex, columnDic(columnTypes.qty)).Style = styleQty
                Else
                    sheet(rowIndex, columnDic(columnTypes.qty)).Style = styleCount
                End If
                sheet(rowIndex, columnDic(columnTypes.qty)).Value = qty
            Else
                sheet(rowIndex, columnDic(columnTypes.qty)).Value = ""
            End If
            rowIndex += 1
            ' Software rows are written straight after their controller row, in software-key
            ' order, and each one moves rowIndex on so that the next main item follows them.
            If _softwareList.ContainsKey(pair.Key) Then
                Dim softwareList As SortedList(Of Double, MargeItem) = _softwareList(pair.Key)
                For Each value As MargeItem In softwareList.Values
                    For columnIdx As Integer = 0 To sheet.Columns.Count - 1
                        sheet(rowIndex + 1, columnIdx).Style = sheet(rowIndex, columnIdx).Style
                    Next
                    ' Software rows write their own System value, which
                    ' GetCentralControllerSummary sets to an empty string, so these rows show no
                    ' system name.
                    sheet(rowIndex, columnDic(columnTypes.system)).Value = value.System
                    sheet(rowIndex, columnDic(columnTypes.model)).Value = value.Model
                    sheet(rowIndex, columnDic(columnTypes.type)).Value = value.Type
                    ' In this branch a software row with CalcFlg False gets no quantity value
                    ' written at all, so the cell keeps whatever the copied row held.
                    If value.CalcFlg = True Then
                        Dim qty As Double = value.Qty
                        If qty - Math.Floor(qty) <> 0 Then
                            sheet(rowIndex, columnDic(columnTypes.qty)).Style = styleQty
                        Else
                            sheet(rowIndex, columnDic(columnTypes.qty)).Style = styleCount
                        End If
                        sheet(rowIndex, columnDic(columnTypes.qty)).Value = qty
                    End If
                    rowIndex += 1
                Next
            End If
        Next

        ' Turns off print auto-scaling on the sheets of every sheet type. Types without a case
        ' here reuse the sheet name left from the previous pass, so only the System and Summary
        ' sheets are touched and no empty name is looked up.
        For Each printSheetType As sheetTypes In [Enum].GetValues(GetType(sheetTypes))
            Select Case printSheetType
                Case sheetTypes.System
                    sheetName = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力 _
                                                          , 23)
                Case sheetTypes.Summary
                    sheetName = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力 _
                                                          , 24)
            End Select
            xlBook.Sheets(sheetName).PrintSettings.AutoScale = False
        Next



        ' Saving overwrites the loaded file, and the next CreateEquipmentList call in OutputExcel
        ' reads this saved result.
        xlBook.Save(filePath)

    End Sub
    ''' <summary>
    ''' Fills the outdoor-unit combination sheet. It uses the same "#1" template-row search and
    ''' style-copying scheme as the equipment overload, but maps the hp, qty and model columns and
    ''' writes each combination's model names into a single cell.
    ''' </summary>
    Private Sub CreateEquipmentList(ByVal filePath As String, ByVal sheetType As sheetTypes, ByVal outputData As SortedList(Of Decimal, OuCombinationItem))
        Dim xlBook = New C1.C1Excel.C1XLBook
        xlBook.Load(filePath)

        Dim sheetName As String = ""
        Select Case sheetType
            Case sheetTypes.OuCombinations
                ' The combination sheet name comes from text resource entry 25; any other sheet
                ' type leaves the name empty.
                sheetName = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力 _
                                                      , 25)
        End Select

        Dim sheet As C1.C1Excel.XLSheet = xlBook.Sheets(sheetName)
        Dim rowIndex As Integer = 0
        Do Until sheet(rowIndex, 0).Text = "#1"
            rowIndex += 1
        Loop

        Dim columnIndex As Integer = 0
        Dim columnDic As New Dictionary(Of ouCombinationColumnTypes, Integer)
        Do
            For Each column As ouCombinationColumnTypes In [Enum].GetValues(GetType(ouCombinationColumnTypes))
                If sheet(rowIndex, columnIndex).Text = "#" & CInt(column).ToString Then
                    columnDic.Add(column, columnIndex)
                    Exit For
                End If
            Next
            ' Three mapped columns are enough here: hp, qty and model. The count member of
            ' ouCombinationColumnTypes is not needed to end the scan.
            If columnDic.Count = 3 Then Exit Do
            columnIndex += 1
        Loop


        ' Rows come out in merge-key order, so combinations group by total horsepower and
        ' outdoor-unit division.
        For Each pair As KeyValuePair(Of Decimal, OuCombinationItem) In outputData
            For columnIdx As Integer = 0 To sheet.Columns.Count - 1
                sheet(rowIndex + 1, columnIdx).Style = sheet(rowIndex, columnIdx).Style
            Next

            sheet(rowIndex, columnDic(ouCombinationColumnTypes.hp)).Value = pair.Value.HP
            sheet(rowIndex, columnDic(ouCombinationColumnTypes.qty)).Value = pair.Value.Qty

            ' Joins the model names with line feeds into one cell. Two models give "A" & vbLf &
            ' "B", with no separator before the first name.
            Dim modelStr As String = ""
            Dim first As Boolean = True
            For Each model As String In pair.Value.Models
                If first = False Then
                    modelStr &= vbLf
                End If
                modelStr &= model
                first = False
            Next

            sheet(rowIndex, columnDic(ouCombinationColumnTypes.model)).Value = modelStr

            rowIndex += 1
        Next

        ' Only the OuCombinations case sets a name. The System and Summary passes reuse the name
        ' set just above, so they switch off auto-scaling on the combination sheet again rather
        ' than on the other sheets.
        For Each printSheetType As sheetTypes In [Enum].GetValues(GetType(sheetTypes))
            Select Case printSheetType
                Case sheetTypes.OuCombinations
                    sheetName = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力 _
                                                          , 25)
            End Select
            xlBook.Sheets(sheetName).PrintSettings.AutoScale = False
        Next

        xlBook.Save(filePath)
    End Sub

    ''' <summary>
    ''' Builds the per-system sheet data. Each schematic system's number, starting at 1, becomes the
    ''' key prefix, so rows from different systems never merge and sort by system number and then by
    ''' object type.
    ''' </summary>
    Private Function GetBySystemData() As SortedList(Of Decimal, MargeItem)

        Dim unitList As SortedList(Of Decimal, MargeItem) = New SortedList(Of Decimal, MargeItem)
        ' The system number counts from 1 in list order and is passed as the mergeKeyOffset
        ' argument of every summary routine. Because every key has the same number of digits after
        ' the prefix, system 10 still sorts after system 9.
        Dim systemNo As Integer = 1
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            Dim systemName As String = ts.SystemName
            ' The call order here does not decide the row order, since the SortedList orders rows
            ' by key. Only the object-type code inside each key fixes where a category appears.
            GetOutdoorUnitSummary(unitList, systemName, ts, systemNo)
            GetIndoorUnitSummary(unitList, systemName, ts, systemNo)
            GetAHUkitSummary(unitList, systemName, ts, systemNo)
            GetRelayBoardSummary(unitList, systemName, ts, systemNo)
            GetRemoteControllerSummary(unitList, systemName, ts, systemNo)
            GetBalancePipeBranchSummary(unitList, systemName, ts, systemNo)
            GetBranchSummary(unitList, systemName, ts, systemNo)
            GetHeaderJointSummary(unitList, systemName, ts, systemNo)
            GetTripleBranchSummary(unitList, systemName, ts, systemNo)
            GetSolenoidValveSummary(unitList, systemName, ts, systemNo)
            GetCompoundSolenoidValveSummary(unitList, systemName, ts, systemNo)
            GetSafetyShutoffValveKitSummary(unitList, systemName, ts, systemNo)
            GetHRBoxSummary(unitList, systemName, ts, systemNo)
            GetBalancePipeSummary(unitList, systemName, ts, systemNo)
            GetReducerSummary(unitList, systemName, ts, systemNo)
            GetTubeSummary(unitList, systemName, ts, systemNo)
            ' Only the per-system data passes True, so only this sheet gets the limit-density row.
            GetRefrigerantSummary(unitList, systemName, ts, True, systemNo)
            systemNo += 1
        Next

        Return unitList
    End Function

    ''' <summary>
    ''' Builds the whole-project summary. Every routine uses the default prefix 1, so equal items
    ''' from all systems share keys and their quantities are summed.
    ''' </summary>
    Private Function GetTotalData() As SortedList(Of Decimal, MargeItem)
        Dim unitList As SortedList(Of Decimal, MargeItem) = New SortedList(Of Decimal, MargeItem)
        ' The project subject name stands in the system column. Since every key shares prefix 1,
        ' it is printed once, on the first row.
        Dim systemName As String = _root.ActiveDocument.Properties.SubjectName
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetOutdoorUnitSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetIndoorUnitSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetAHUkitSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetRelayBoardSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetRemoteControllerSummary(unitList, systemName, ts)
        Next
        ' Central controllers belong to the document rather than to a tubing system, so they are
        ' summarised once here and not per system; this call also fills _softwareList.
        GetCentralControllerSummary(unitList, systemName)
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetBalancePipeBranchSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetBranchSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetHeaderJointSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetTripleBranchSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetSolenoidValveSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetCompoundSolenoidValveSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetSafetyShutoffValveKitSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetHRBoxSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetReducerSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetBalancePipeSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetTubeSummary(unitList, systemName, ts)
        Next
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetRefrigerantSummary(unitList, systemName, ts, False)
        Next


        Return unitList
    End Function

    ''' <summary>
    ''' Collects one entry per outdoor-unit combination across all schematic systems. Systems with
    ''' the same total horsepower and outdoor-unit division merge into one entry, and the number of
    ''' such systems is counted.
    ''' </summary>
    Private Function GetOuCombinationData() As SortedList(Of Decimal, OuCombinationItem)
        Dim unitList As SortedList(Of Decimal, OuCombinationItem) = New SortedList(Of Decimal, OuCombinationItem)
        Dim systemNo As Integer = 1
        For Each ts As Lorvolin.DocumentObjects.TubingSystem In _schematicTubingSystems
            GetOutdoorUnitCombinationHP(unitList, ts)
            systemNo += 1
        Next
        Return unitList
    End Function

    ''' <summary>
    ''' Adds one count per outdoor unit. The key orders rows by division order, division key, model
    ''' order and model key, so units of the same model in one system (or in all systems, for the
    ''' summary) form a single row.
    ''' </summary>
    Private Sub GetOutdoorUnitSummary(ByRef unitList As SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
                                  , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
                                  , Optional ByVal mergeKeyOffset As Decimal = 1D)

        For Each ou As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.室外機 _
                                         , ou.Master.Order _
                                         , ou.MasterDivision.Order _
                                         , ou.MasterDivision.Key _
                                         , ou.Master.Key)

            ' Only the first occurrence of a key sets the label fields; later units with that key
            ' only add to Qty. The same pattern runs through every summary routine below.
            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = ou.Master.ModelName
                unitList(key).Type = ou.Master.Division.Text
            End If
            unitList(key).Qty += 1
        Next

    End Sub

    ''' <summary>
    ''' Sums the horsepower and collects the model names of one system's outdoor units, then counts
    ''' that system under a key built from the total horsepower and the system's outdoor-unit
    ''' division ID.
    ''' </summary>
    Private Sub GetOutdoorUnitCombinationHP(ByRef unitList As SortedList(Of Decimal, OuCombinationItem) _
                                            , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
                                            , Optional ByVal mergeKeyOffset As Decimal = 1D)
        ' A system without outdoor units adds no combination entry, so it does not appear on the
        ' combination sheet.
        If ts.OutdoorUnits.Count = 0 Then Exit Sub
        Dim hp As Double = 0

        Dim modelList As List(Of String) = New List(Of String)

        For Each ou As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
            hp += ou.Master.HorsePower
            modelList.Add(ou.Master.ModelName)
        Next

        Dim key As Decimal = 0D
        ' Total horsepower is in the order field and the division ID in the division-key field.
        ' For example, two systems whose units total 18 hp in the same division share one key, and
        ' Qty becomes 2.
        key = GetMergeKey(mergeKeyOffset, objectTypeKeys.室外機合計馬力 _
                                     , hp _
                                     , 0 _
                                     , ts.OutdoorUnitDivisionID _
                                     , 1)

        ' The model list is stored only for the first system with a given key; later systems only
        ' add to Qty, even when their models are different.
        If Not unitList.ContainsKey(key) Then
            unitList.Add(key, New OuCombinationItem)
            unitList(key).HP = hp
            For Each model As String In modelList
                unitList(key).Models.Add(model)
            Next
        End If
        unitList(key).Qty += 1

    End Sub

    ''' <summary>
    ''' Counts indoor units by model, skipping units whose division is flagged as an AHU kit, since
    ''' GetAHUkitSummary counts those under its own object type.
    ''' </summary>
    Private Sub GetIndoorUnitSummary(ByRef unitList As SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
                                  , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
                                  , Optional ByVal mergeKeyOffset As Decimal = 1D)

        For Each iu As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
            If iu.MasterDivision.AHUkitFlg = False Then
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.室内機 _
                                         , iu.Master.Order _
                                         , iu.MasterDivision.Order _
                                         , iu.MasterDivision.Key _
                                         , iu.Master.Key)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = iu.Master.ModelName
                    unitList(key).Type = iu.Master.Division.Text
                End If
                unitList(key).Qty += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Counts AHU-kit indoor units by model. If a system has any, it also adds one to a single
    ''' "AHU" row, so the AHU row counts systems that contain kits, not kits.
    ''' </summary>
    Private Sub GetAHUkitSummary(ByRef unitList As SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
                                  , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
                                  , Optional ByVal mergeKeyOffset As Decimal = 1D)
        Dim isAHUExists As Boolean = False
        For Each iu As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
            'AHUkitの場合
            If iu.MasterDivision.AHUkitFlg = True Then
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.AHUkit _
                                                 , iu.Master.Order _
                                                 , iu.MasterDivision.Order _
                                                 , iu.MasterDivision.Key _
                                                 , iu.Master.Key)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = iu.Master.ModelName
                    unitList(key).Type = iu.Master.Division.Text
                End If
                unitList(key).Qty += 1
                isAHUExists = True
            End If
        Next
        ' A system with three kits adds 3 to the kit row but only 1 to the AHU row. In the
        ' summary, that row therefore ends up with the number of systems that contain kits.
        If isAHUExists Then
            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.AHU _
                                             , 0 _
                                             , 0 _
                                             , 0 _
                                             , 1)
            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = "AHU"
                unitList(key).Type = ""
            End If
            unitList(key).Qty += 1
        End If
    End Sub

    ''' <summary>
    ''' Counts relay boards on outdoor and indoor units. Each side uses a fixed key with zero order
    ''' fields, so every relay board of one side merges into one row per system.
    ''' </summary>
    Private Sub GetRelayBoardSummary(ByRef unitList As SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
                              , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
                              , Optional ByVal mergeKeyOffset As Decimal = 1D)

        For Each ou As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
            If ou.RelayBoard = True Then
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.室外用リレー中継基盤, 0, 0, 0, 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 15)
                    unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 14)

                End If
                unitList(key).Qty += 1
            End If
        Next

        For Each iu As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
            If iu.RelayBoard = True Then
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.室内用リレー中継基盤, 0, 0, 0, 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 17)
                    ' The indoor relay-board type text depends on the application mode; in any
                    ' mode other than the two handled, the row's Type is left unset.
                    Select Case _root.ApplicationMode
                        Case Lorvolin.Root.ApplicationModeKeys.国内
                            unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 16)
                        Case Lorvolin.Root.ApplicationModeKeys.海外版
                            unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 14)
                        Case Else
                    End Select

                End If
                unitList(key).Qty += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Counts panels, main and sub remote controllers, their options and controller adaptors for
    ''' each indoor unit, plus one adaptor entry for GHP_M1_GE systems that have a system node among
    ''' the document controllers. Every entry merges by catalogue order and key under its object
    ''' type.
    ''' </summary>
    Private Sub GetRemoteControllerSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)

        For Each iu As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
            ' Panels merge by their Order and Key under the panel object type, so panels of the
            ' same model on different indoor units form one row.
            If iu.Panel IsNot Nothing Then

                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.パネル _
                                     , iu.Panel.Order _
                                     , 0 _
                                     , iu.Panel.Key _
                                     , 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = iu.Panel.ModelNumber
                    unitList(key).Type = iu.Panel.CategoryName
                End If
                unitList(key).Qty += 1

            End If

            ' The main remote controller counts under the リモコン type. Its option keys are resolved
            ' through the fixed remote-controller table below.
            If iu.MainRemoteController IsNot Nothing Then

                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.リモコン _
                                     , iu.MainRemoteController.Order _
                                     , 0 _
                                     , iu.MainRemoteController.Key _
                                     , 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = iu.MainRemoteController.ModelNumber
                    unitList(key).Type = iu.MainRemoteController.CategoryName
                End If
                unitList(key).Qty += 1

                For Each pair As Integer In iu.MainRemoteController.OptionKeys

                    Dim fixKey As Integer = 0
                    Dim fixOrder As Integer = 0
                    ' Linear scan to find the option's catalogue order and key. If no row matches,
                    ' both stay 0 and the entry merges under a key with zero order and unit
                    ' fields.
                    For Each row As Lorvolin.FixedDataObjects.FixedRemoteController In Lorvolin.FixedDataObjects.FixedDatas.RemoteControllers
                        If row.Key = pair Then
                            fixOrder = row.Order
                            fixKey = row.Key
                            Exit For
                        End If
                    Next

                    key = GetMergeKey(mergeKeyOffset, objectTypeKeys.リモコン _
                         , fixOrder _
                         , 0 _
                         , fixKey _
                         , 1)

                    If Not unitList.ContainsKey(key) Then
                        unitList.Add(key, New MargeItem)
                        unitList(key).System = SystemName
                        ' Model and Type are filled only when the fixed table contains the option
                        ' key; otherwise the new row keeps whatever MargeItem starts with.
                        If Lorvolin.FixedDataObjects.FixedDatas.RemoteControllers.Contains(pair) Then
                            Dim fix As Lorvolin.FixedDataObjects.FixedRemoteController _
                                = Lorvolin.FixedDataObjects.FixedDatas.RemoteControllers(pair)

                            unitList(key).Model = fix.ModelNumber
                            unitList(key).Type = fix.CategoryName
                        End If
                    End If
                    unitList(key).Qty += 0

                Next
            End If
            ' The main remote-controller option is counted either as the set of zone-controller
            ' keys it lists, when ZoneControllerSetFlag is on, or as itself.
            If iu.MainRmOption IsNot Nothing Then
                Dim key As Decimal
                If iu.MainRmOption.ZoneControllerSetFlag Then
                    ' Every key in the zone-controller set adds one to its own row, using the same
                    ' order lookup and fallback as the main-controller options.
                    For Each pair As Integer In iu.MainRmOption.ZoneControllerSetKeys

                        Dim fixKey As Integer = 0
                        Dim fixOrder As Integer = 0
                        For Each row As Lorvolin.FixedDataObjects.FixedRemoteController In Lorvolin.FixedDataObjects.FixedDatas.RemoteControllers
                            If row.Key = pair Then
                                fixOrder = row.Order
                                fixKey = row.Key
                                Exit For
                            End If
                        Next

                        key = GetMergeKey(mergeKeyOffset, objectTypeKeys.リモコン _
                             , fixOrder _
                             , 0 _
                             , fixKey _
                             , 1)

                        If Not unitList.ContainsKey(key) Then
                            unitList.Add(key, New MargeItem)
                            unitList(key).System = SystemName
                            If Lorvolin.FixedDataObjects.FixedDatas.RemoteControllers.Contains(pair) Then
                                Dim fix As Lorvolin.FixedDataObjects.FixedRemoteController _
                                    = Lorvolin.FixedDataObjects.FixedDatas.RemoteControllers(pair)

                                unitList(key).Model = fix.ModelNumber
                                unitList(key).Type = fix.CategoryName
                            End If
                        End If
                        unitList(key).Qty += 1

                    Next
                Else
                    key = GetMergeKey(mergeKeyOffset, objectTypeKeys.リモコン _
                                             , iu.MainRmOption.Order _
                                             , 0 _
                                             , iu.MainRmOption.Key _
                                             , 1)

                    If Not unitList.ContainsKey(key) Then
                        unitList.Add(key, New MargeItem)
                        unitList(key).System = SystemName
                        unitList(key).Model = iu.MainRmOption.ModelNumber
                        unitList(key).Type = iu.MainRmOption.CategoryName
                    End If
                    unitList(key).Qty += 1
                End If
            End If

            ' Sub remote controllers and sub options merge into the same リモコン rows as main
            ' controllers with the same order and key.
            If iu.SubRemoteController IsNot Nothing Then
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.リモコン _
                                         , iu.SubRemoteController.Order _
                                         , 0 _
                                         , iu.SubRemoteController.Key _
                                         , 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = iu.SubRemoteController.ModelNumber
                    unitList(key).Type = iu.SubRemoteController.CategoryName
                End If
                unitList(key).Qty += 1
            End If
            If iu.SubRmOption IsNot Nothing Then
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.リモコン _
                                         , iu.SubRmOption.Order _
                                         , 0 _
                                         , iu.SubRmOption.Key _
                                         , 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = iu.SubRmOption.ModelNumber
                    unitList(key).Type = iu.SubRmOption.CategoryName
                End If
                unitList(key).Qty += 1

            End If
        Next

        ' Counts each controller adaptor by its master and, when present, its adaptor option as a
        ' second row under the same object type.
        For Each ca As Lorvolin.DocumentObjects.ControllerAdaptor In ts.ControllerAdaptors
            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.コントローラーアダプター _
                                 , ca.Master.Order _
                                 , 0 _
                                 , ca.Master.Key _
                                 , 1)

            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = ca.Master.ModelNumber
                unitList(key).Type = ca.Master.CategoryName
            End If
            unitList(key).Qty += 1
            If ca.AdaptorOptionMaster IsNot Nothing Then
                ' The option row key combines the option's Order with the adaptor master's Key.
                key = GetMergeKey(mergeKeyOffset, objectTypeKeys.コントローラーアダプター _
                                     , ca.AdaptorOptionMaster.Order _
                                     , 0 _
                                     , ca.Master.Key _
                                     , 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = ca.AdaptorOptionMaster.ModelNumber
                    unitList(key).Type = ca.AdaptorOptionMaster.CategoryName
                End If
                unitList(key).Qty += 1


            End If
        Next
        ' For GHP_M1_GE systems, one fixed controller adaptor, chosen by the model-number literal
        ' below, is added when the system appears as a system-type node among the document's
        ' controllers.
        If ts.OutdoorUnitDivision IsNot Nothing _
            AndAlso ts.OutdoorUnitDivision.Key = Lorvolin.PpgGlobalModule.OutdoorUnitDivisionKeys.GHP_M1_GE Then
            ' The related object of a system-type node is cast to a tubing system and matched by
            ' Key, so only the node that points at this tubing system triggers the extra adaptor.
            For Each ccn As Lorvolin.DocumentObjects.CentralizedControllerNode In _root.ActiveDocument.Controllers
                If ccn.Type = Lorvolin.DocumentObjects.CentralControllerNodeTypes.系統 AndAlso _
                    CType(ccn.RelatedObject, Lorvolin.DocumentObjects.TubingSystem).Key = ts.Key Then
                    For Each fcr As Lorvolin.FixedDataObjects.FixedControllerAdaptor In Lorvolin.FixedDataObjects.FixedDatas.ControllerAdaptors
                        If fcr.ModelNumber = "CZ-CAPRA1" Then
                            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.コントローラーアダプター _
                                 , fcr.Order _
                                 , 0 _
                                 , fcr.Key _
                                 , 1)

                            If Not unitList.ContainsKey(key) Then
                                unitList.Add(key, New MargeItem)
                                unitList(key).System = SystemName
                                unitList(key).Model = fcr.ModelNumber
                                unitList(key).Type = fcr.CategoryName
                            End If
                            unitList(key).Qty += 1
                        End If
                    Next
                    ' Stops after the first matching node, so each such system adds the adaptor at
                    ' most once for each matching table entry.
                    Exit For
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Summarises the document's central-controller nodes. Plain controllers are counted by model,
    ''' PA nodes become label-only rows, and PA_OP nodes add software entries to _softwareList under
    ''' their parent PA row's key.
    ''' </summary>
    Private Sub GetCentralControllerSummary(ByRef unitList As _
                SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
                , Optional ByVal mergeKeyOffset As Decimal = 1D)

        Dim unitKey As Decimal = 0D
        For Each ccn As Lorvolin.DocumentObjects.CentralizedControllerNode In _root.ActiveDocument.Controllers
            ' Nodes of types 系統, 室内機, Link and PA_Line are not equipment rows and are skipped.
            If ccn.Type = Lorvolin.DocumentObjects.CentralControllerNodeTypes.系統 Then Continue For
            If ccn.Type = Lorvolin.DocumentObjects.CentralControllerNodeTypes.室内機 Then Continue For
            If ccn.Type = Lorvolin.DocumentObjects.CentralControllerNodeTypes.Link Then Continue For
            If ccn.Type = Lorvolin.DocumentObjects.CentralControllerNodeTypes.PA_Line Then Continue For
            If ccn.Type = Lorvolin.DocumentObjects.CentralControllerNodeTypes.PA_OP Then
                ' The key is built from the parent node's controller, with the same arguments the
                ' PA branch uses, so the software list is filed under the exact key of the PA row
                ' that CreateEquipmentList prints just before it.
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.集中制御機器 _
                                                , CType(ccn.Parent.RelatedObject, Lorvolin.FixedDataObjects.FixedCentralControllerBase).Order _
                                                , 0 _
                                                , CType(ccn.Parent.RelatedObject, Lorvolin.FixedDataObjects.FixedCentralControllerBase).Key _
                                                , 1)
                If _softwareList.ContainsKey(key) = False Then
                    _softwareList.Add(key, New SortedList(Of Double, MargeItem))
                End If

                Dim pa As Lorvolin.FixedDataObjects.FixedPAIMSSoftware = CType(ccn.RelatedObject, Lorvolin.FixedDataObjects.FixedPAIMSSoftware)
                unitKey = pa.Key

                If Not _softwareList(key).ContainsKey(unitKey) Then
                    _softwareList(key).Add(unitKey, New MargeItem)
                    _softwareList(key)(unitKey).System = ""
                    _softwareList(key)(unitKey).Model = pa.ModelNumber
                    ' The leading space indents the software name under its controller row on the
                    ' sheet.
                    _softwareList(key)(unitKey).Type = " " & pa.Name
                End If
                _softwareList(key)(unitKey).Qty += 1

            ElseIf ccn.Type = Lorvolin.DocumentObjects.CentralControllerNodeTypes.PA Then
                ' PA controllers are shown by name only: Model stays empty and Type uses
                ' ProductName, or CategoryName when the product name is empty.
                Dim fccb As Lorvolin.FixedDataObjects.FixedCentralControllerBase = CType(ccn.RelatedObject, Lorvolin.FixedDataObjects.FixedCentralControllerBase)
                unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.集中制御機器 _
                                                , fccb.Order _
                                                , 0 _
                                                , fccb.Key _
                                                , 1)

                If Not unitList.ContainsKey(unitKey) Then
                    unitList.Add(unitKey, New MargeItem)
                    unitList(unitKey).System = SystemName
                    unitList(unitKey).Model = ""
                    If fccb.ProductName <> "" Then
                        unitList(unitKey).Type = fccb.ProductName
                    Else
                        unitList(unitKey).Type = fccb.CategoryName
                    End If
                    ' CalcFlg False makes CreateEquipmentList print an empty quantity cell for
                    ' this row.
                    unitList(unitKey).CalcFlg = False
                End If
                ' Qty is assigned, not added, so repeated PA nodes with the same key leave it at
                ' -1 instead of accumulating.
                unitList(unitKey).Qty = -1

            Else
                ' Any other node type counts as ordinary central-control equipment: its related
                ' controller gives the key and the labels, and each node adds one.
                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.集中制御機器 _
                                                , CType(ccn.RelatedObject, Lorvolin.FixedDataObjects.FixedCentralControllerBase).Order _
                                                , 0 _
                                                , CType(ccn.RelatedObject, Lorvolin.FixedDataObjects.FixedCentralControllerBase).Key _
                                                , 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = CType(ccn.RelatedObject, Lorvolin.FixedDataObjects.FixedCentralControllerBase).ModelNumber
                    unitList(key).Type = CType(ccn.RelatedObject, Lorvolin.FixedDataObjects.FixedCentralControllerBase).CategoryName
                End If
                unitList(key).Qty += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds balance branch pipes only when a system has more than two outdoor units.
    ''' </summary>
    Private Sub GetBalancePipeBranchSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)

        If ts.OutdoorUnits.Count > 2 Then

            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.バランス分岐管 _
                         , 0 _
                         , 0 _
                         , 0 _
                         , 1)

            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 6)
                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 18)
            End If
            ' The count is the number of outdoor units minus two. For example, 4 outdoor units add
            ' 2, and 3 add 1.
            unitList(key).Qty += ts.OutdoorUnits.Count - 2
        End If

    End Sub

    ''' <summary>
    ''' Counts branch pipes by master order and key; the type label is text resource entry 0, which
    ''' is shared with the extra branches that valves and RAP valves add.
    ''' </summary>
    Private Sub GetBranchSummary(ByRef unitList As _
            SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
            , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
            , Optional ByVal mergeKeyOffset As Decimal = 1D)

        For Each br As Lorvolin.DocumentObjects.Branch In ts.Branches

            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.分岐管 _
                                     , br.Master.Order _
                                     , 0 _
                                     , br.Master.Key _
                                     , 1)

            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = br.Master.ModelName
                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 0)
            End If
            unitList(key).Qty += 1
        Next

    End Sub

    ''' <summary>
    ''' Counts header joints by master order and key, with text resource entry 1 as the type label.
    ''' </summary>
    Private Sub GetHeaderJointSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)
        For Each hj As Lorvolin.DocumentObjects.HeaderJoint In ts.HeaderJoints

            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.ヘッダー _
                                     , hj.Master.Order _
                                     , 0 _
                                     , hj.Master.Key _
                                     , 1)

            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = hj.Master.ModelName
                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 1)
            End If
            unitList(key).Qty += 1
        Next

    End Sub

    ''' <summary>
    ''' Counts triple branches by master order and key, with text resource entry 2 as the type
    ''' label.
    ''' </summary>
    Private Sub GetTripleBranchSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)
        For Each tb As Lorvolin.DocumentObjects.TripleBranch In ts.TripleBranches

            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.トリプル _
                                     , tb.Master.Order _
                                     , 0 _
                                     , tb.Master.Key _
                                     , 1)

            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = tb.Master.ModelName
                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 2)
            End If
            unitList(key).Qty += 1
        Next

    End Sub

    ''' <summary>
    ''' Counts solenoid valves and the general kits linked to them. A master with Count above 1 is a
    ''' combination that refers to up to two fixed valves, and it also brings extra branch pipes
    ''' toward the indoor unit it feeds.
    ''' </summary>
    Private Sub GetSolenoidValveSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)
        For Each sv As Lorvolin.DocumentObjects.SolenoidValve In ts.SolenoidValves
            If sv.Master IsNot Nothing Then
                ' A combination master is expanded through ReferKey1 and ReferKey2; each key found
                ' in the fixed table adds one valve row and, if that valve has a general kit, one
                ' kit row.
                If sv.Master.Count > 1 Then
                    Dim fsv As Lorvolin.FixedDataObjects.FixedSolenoidValve = Nothing
                    Dim key As Decimal
                    If Lorvolin.FixedDataObjects.FixedDatas.SolenoidValves.Contains(sv.Master.ReferKey1) Then
                        fsv = Lorvolin.FixedDataObjects.FixedDatas.SolenoidValves(sv.Master.ReferKey1)

                        key = GetMergeKey(mergeKeyOffset, objectTypeKeys.電磁弁 _
                                                 , fsv.Order _
                                                 , 0 _
                                                 , fsv.Key _
                                                 , 1)

                        If Not unitList.ContainsKey(key) Then
                            unitList.Add(key, New MargeItem)
                            unitList(key).System = SystemName
                            unitList(key).Model = fsv.ModelName
                            unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 3)
                        End If
                        unitList(key).Qty += 1
                        ' A GeneralKitKey of 0 or less means no kit, and the kit is counted only
                        ' when the fixed kit table holds the key.
                        If fsv.GeneralKitKey > 0 _
                                    AndAlso Lorvolin.FixedDataObjects.FixedDatas.GeneralKits.Contains(fsv.GeneralKitKey) Then
                            Dim fgk As Lorvolin.FixedDataObjects.FixedGeneralKit _
                                = Lorvolin.FixedDataObjects.FixedDatas.GeneralKits(fsv.GeneralKitKey)
                            key = GetMergeKey(mergeKeyOffset, objectTypeKeys.汎用品番 _
                                         , fgk.Order _
                                         , 0 _
                                         , fgk.Key _
                                         , 1)

                            If Not unitList.ContainsKey(key) Then
                                unitList.Add(key, New MargeItem)
                                unitList(key).System = SystemName
                                unitList(key).Model = fgk.ModelName
                                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 26)
                            End If
                            unitList(key).Qty += 1
                        End If
                    End If


                    If Lorvolin.FixedDataObjects.FixedDatas.SolenoidValves.Contains(sv.Master.ReferKey2) Then

                        fsv = Lorvolin.FixedDataObjects.FixedDatas.SolenoidValves(sv.Master.ReferKey2)

                        key = GetMergeKey(mergeKeyOffset, objectTypeKeys.電磁弁 _
                                                 , fsv.Order _
                                                 , 0 _
                                                 , fsv.Key _
                                                 , 1)


                        If Not unitList.ContainsKey(key) Then
                            unitList.Add(key, New MargeItem)
                            unitList(key).System = SystemName
                            unitList(key).Model = fsv.ModelName
                            unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 3)
                        End If
                        unitList(key).Qty += 1
                        If fsv.GeneralKitKey > 0 _
                            AndAlso Lorvolin.FixedDataObjects.FixedDatas.GeneralKits.Contains(fsv.GeneralKitKey) Then
                            Dim fgk As Lorvolin.FixedDataObjects.FixedGeneralKit _
                                = Lorvolin.FixedDataObjects.FixedDatas.GeneralKits(fsv.GeneralKitKey)
                            key = GetMergeKey(mergeKeyOffset, objectTypeKeys.汎用品番 _
                                         , fgk.Order _
                                         , 0 _
                                         , fgk.Key _
                                         , 1)

                            If Not unitList.ContainsKey(key) Then
                                unitList.Add(key, New MargeItem)
                                unitList(key).System = SystemName
                                unitList(key).Model = fgk.ModelName
                                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 26)
                            End If
                            unitList(key).Qty += 1
                        End If
                    End If
                    ' The extra branches are chosen from the indoor unit reached through the
                    ' valve's first outgoing tube. Both branch keys come from that unit's master,
                    ' using the 2x getters for 3-way divisions and the 1x getters otherwise.
                    If sv.OutItems.Count > 0 AndAlso TypeOf sv.OutItems(0) Is Lorvolin.DocumentObjects.Tube Then
                        Dim indoorBr As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                        Dim tubeBr As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                        Dim tube As Lorvolin.DocumentObjects.Tube = CType(sv.OutItems(0), Lorvolin.DocumentObjects.Tube)
                        If tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is Lorvolin.DocumentObjects.IndoorUnit Then
                            Dim iu As Lorvolin.DocumentObjects.IndoorUnit = CType(tube.OutItems(0), Lorvolin.DocumentObjects.IndoorUnit)
                            If iu.Master IsNot Nothing Then
                                Dim addBranchKey1 As Integer = 0
                                Dim addBranchKey2 As Integer = 0
                                ' New-style branch keys are used only when both the system and its
                                ' outdoor-unit division allow them.
                                Dim useNew As Boolean = (ts.UseNewBranchFlag AndAlso ts.OutdoorUnitDivision.NewBranchFlag)
                                If ts.OutdoorUnitDivision.Is3way Then
                                    addBranchKey1 = iu.Master.GetAddBranchKey21(useNew)
                                    addBranchKey2 = iu.Master.GetAddBranchKey22(useNew)
                                Else
                                    addBranchKey1 = iu.Master.GetAddBranchKey11(useNew)
                                    addBranchKey2 = iu.Master.GetAddBranchKey12(useNew)
                                End If

                                If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(addBranchKey1) Then
                                    indoorBr = Lorvolin.FixedDataObjects.FixedDatas.Branches(addBranchKey1)
                                End If
                                If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(addBranchKey2) Then
                                    tubeBr = Lorvolin.FixedDataObjects.FixedDatas.Branches(addBranchKey2)
                                End If
                            End If
                        End If
                        ' A branch that was not found in the fixed table is sized from the indoor
                        ' capacity below the valve, but only when the valve's first incoming item
                        ' is a tube; otherwise that branch is not counted.
                        If sv.InItems.Count > 0 AndAlso TypeOf sv.InItems(0) Is Lorvolin.DocumentObjects.Tube Then
                            Dim distinationTube As Lorvolin.DocumentObjects.Tube = CType(sv.InItems(0), Lorvolin.DocumentObjects.Tube)
                            If indoorBr Is Nothing Then
                                ' The temporary branch only serves as input to SetBranchSize: it
                                ' has one tube in and the same tube twice out, and it is not
                                ' marked as connected to an outdoor unit.
                                Dim br As New Lorvolin.DocumentObjects.Branch
                                Dim Capacity As Double = ts.Connection.GetBottomConnectedIndoorUnitsCapacity _
                                        (sv, False, Nothing)
                                br.IsConnectOutdoorUnit = False
                                br.InItems.Add(distinationTube)
                                br.OutItems.Add(distinationTube)
                                br.OutItems.Add(distinationTube)
                                indoorBr = ts.SetBranchSize(Capacity, br)
                            End If
                            If tubeBr Is Nothing Then
                                Dim br As New Lorvolin.DocumentObjects.Branch
                                Dim Capacity As Double = ts.Connection.GetBottomConnectedIndoorUnitsCapacity _
                                        (sv, False, Nothing)
                                br.IsConnectOutdoorUnit = False
                                br.InItems.Add(tube)
                                br.OutItems.Add(tube)
                                br.OutItems.Add(tube)
                                tubeBr = ts.SetBranchSize(Capacity, br)
                            End If
                        End If

                        If indoorBr IsNot Nothing Then
                            key = GetMergeKey(mergeKeyOffset, objectTypeKeys.分岐管 _
                                             , indoorBr.Order _
                                             , 0 _
                                             , indoorBr.Key _
                                             , 1)


                            If Not unitList.ContainsKey(key) Then
                                unitList.Add(key, New MargeItem)
                                unitList(key).System = SystemName
                                unitList(key).Model = indoorBr.ModelName
                                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 0)
                            End If
                            unitList(key).Qty += 1
                        End If
                        If tubeBr IsNot Nothing Then
                            key = GetMergeKey(mergeKeyOffset, objectTypeKeys.分岐管 _
                                             , tubeBr.Order _
                                             , 0 _
                                             , tubeBr.Key _
                                             , 1)


                            If Not unitList.ContainsKey(key) Then
                                unitList.Add(key, New MargeItem)
                                unitList(key).System = SystemName
                                unitList(key).Model = tubeBr.ModelName
                                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 0)
                            End If
                            unitList(key).Qty += 1
                        End If
                    End If
                Else

                    ' A single-valve master is counted directly, together with its general kit
                    ' under the same kit rules as the combination case.
                    Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.電磁弁 _
                                             , sv.Master.Order _
                                             , 0 _
                                             , sv.Master.Key _
                                             , 1)

                    If Not unitList.ContainsKey(key) Then
                        unitList.Add(key, New MargeItem)
                        unitList(key).System = SystemName
                        unitList(key).Model = sv.Master.ModelName
                        unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 3)
                    End If
                    unitList(key).Qty += 1
                    If sv.Master.GeneralKitKey > 0 _
                        AndAlso Lorvolin.FixedDataObjects.FixedDatas.GeneralKits.Contains(sv.Master.GeneralKitKey) Then
                        Dim fgk As Lorvolin.FixedDataObjects.FixedGeneralKit _
                            = Lorvolin.FixedDataObjects.FixedDatas.GeneralKits(sv.Master.GeneralKitKey)
                        key = GetMergeKey(mergeKeyOffset, objectTypeKeys.汎用品番 _
                                     , fgk.Order _
                                     , 0 _
                                     , fgk.Key _
                                     , 1)

                        If Not unitList.ContainsKey(key) Then
                            unitList.Add(key, New MargeItem)
                            unitList(key).System = SystemName
                            unitList(key).Model = fgk.ModelName
                            unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 26)
                        End If
                        unitList(key).Qty += 1
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Counts safety shut-off valve kits in 国内 mode only, expanding combination masters through
    ''' their two refer keys like the solenoid valves do.
    ''' </summary>
    Private Sub GetSafetyShutoffValveKitSummary(ByRef unitList As _
            SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
            , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
            , Optional ByVal mergeKeyOffset As Decimal = 1D)
        If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
            For Each sv As Lorvolin.DocumentObjects.SafetyShutoffValveKit In ts.SafetyShutoffValveKits
                If sv.Master IsNot Nothing Then
                    If sv.Master.Count > 1 Then
                        Dim fsv As Lorvolin.FixedDataObjects.FixedSafetyShutoffValveKit = Nothing
                        If Lorvolin.FixedDataObjects.FixedDatas.SafetyShutoffValveKits.Contains(sv.Master.ReferKey1) Then

                            fsv = Lorvolin.FixedDataObjects.FixedDatas.SafetyShutoffValveKits(sv.Master.ReferKey1)
                            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.安全しゃ断弁キット _
                                                     , fsv.Order _
                                                     , 0 _
                                                     , fsv.Key _
                                                     , 1)

                            If Not unitList.ContainsKey(key) Then
                                unitList.Add(key, New MargeItem)
                                unitList(key).System = SystemName
                                unitList(key).Model = fsv.ModelName
                                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 27)
                            End If
                            unitList(key).Qty += 1
                        End If
                        If Lorvolin.FixedDataObjects.FixedDatas.SafetyShutoffValveKits.Contains(sv.Master.ReferKey2) Then

                            fsv = Lorvolin.FixedDataObjects.FixedDatas.SafetyShutoffValveKits(sv.Master.ReferKey2)
                            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.安全しゃ断弁キット _
                                                     , fsv.Order _
                                                     , 0 _
                                                     , fsv.Key _
                                                     , 1)

                            If Not unitList.ContainsKey(key) Then
                                unitList.Add(key, New MargeItem)
                                unitList(key).System = SystemName
                                unitList(key).Model = fsv.ModelName
                                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 27)
                            End If
                            unitList(key).Qty += 1
                        End If

                        ' Extra branches are resolved from the fixed table only; unlike the
                        ' solenoid-valve path, a key that is not found is not sized, so no branch
                        ' is added for it.
                        If sv.OutItems.Count > 0 AndAlso TypeOf sv.OutItems(0) Is Lorvolin.DocumentObjects.Tube Then
                            Dim indoorBr As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                            Dim tubeBr As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                            Dim tube As Lorvolin.DocumentObjects.Tube = CType(sv.OutItems(0), Lorvolin.DocumentObjects.Tube)
                            If tube.OutItems.Count > 0 AndAlso TypeOf tube.OutItems(0) Is Lorvolin.DocumentObjects.IndoorUnit Then
                                Dim iu As Lorvolin.DocumentObjects.IndoorUnit = CType(tube.OutItems(0), Lorvolin.DocumentObjects.IndoorUnit)
                                If iu.Master IsNot Nothing Then
                                    Dim addBranchKey1 As Integer = 0
                                    Dim addBranchKey2 As Integer = 0

                                    Dim useNew As Boolean = (ts.UseNewBranchFlag AndAlso ts.OutdoorUnitDivision.NewBranchFlag)
                                    If ts.OutdoorUnitDivision.Is3way Then
                                        addBranchKey1 = iu.Master.GetAddBranchKey21(useNew)
                                        addBranchKey2 = iu.Master.GetAddBranchKey22(useNew)
                                    Else
                                        addBranchKey1 = iu.Master.GetAddBranchKey11(useNew)
                                        addBranchKey2 = iu.Master.GetAddBranchKey12(useNew)
                                    End If

                                    If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(addBranchKey1) Then
                                        indoorBr = Lorvolin.FixedDataObjects.FixedDatas.Branches(addBranchKey1)
                                    End If
                                    If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(addBranchKey2) Then
                                        tubeBr = Lorvolin.FixedDataObjects.FixedDatas.Branches(addBranchKey2)
                                    End If

                                End If
                            End If
                            If indoorBr IsNot Nothing Then
                                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.分岐管 _
                                                 , indoorBr.Order _
                                                 , 0 _
                                                 , indoorBr.Key _
                                                 , 1)


                                If Not unitList.ContainsKey(key) Then
                                    unitList.Add(key, New MargeItem)
                                    unitList(key).System = SystemName
                                    unitList(key).Model = indoorBr.ModelName
                                    unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 0)
                                End If
                                unitList(key).Qty += 1
                            End If
                            If tubeBr IsNot Nothing Then
                                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.分岐管 _
                                                 , tubeBr.Order _
                                                 , 0 _
                                                 , tubeBr.Key _
                                                 , 1)


                                If Not unitList.ContainsKey(key) Then
                                    unitList.Add(key, New MargeItem)
                                    unitList(key).System = SystemName
                                    unitList(key).Model = tubeBr.ModelName
                                    unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 0)
                                End If
                                unitList(key).Qty += 1
                            End If
                        End If
                    Else
                        ' A single-kit master counts once under its own order and key.
                        Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.安全しゃ断弁キット _
                                                 , sv.Master.Order _
                                                 , 0 _
                                                 , sv.Master.Key _
                                                 , 1)

                        If Not unitList.ContainsKey(key) Then
                            unitList.Add(key, New MargeItem)
                            unitList(key).System = SystemName
                            unitList(key).Model = sv.Master.ModelName
                            unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 27)
                        End If
                        unitList(key).Qty += 1
                    End If
                End If

            Next
        End If

    End Sub


    ''' <summary>
    ''' Counts compound solenoid valves by master order and key, with text resource entry 4 as the
    ''' type label.
    ''' </summary>
    Private Sub GetCompoundSolenoidValveSummary(ByRef unitList As _
            SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
            , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
            , Optional ByVal mergeKeyOffset As Decimal = 1D)
        For Each csv As Lorvolin.DocumentObjects.CompoundSolenoidValve In ts.CompoundSolenoidValves

            Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.集合電磁弁 _
                                     , csv.Master.Order _
                                     , 0 _
                                     , csv.Master.Key _
                                     , 1)

            If Not unitList.ContainsKey(key) Then
                unitList.Add(key, New MargeItem)
                unitList(key).System = SystemName
                unitList(key).Model = csv.Master.ModelName
                unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 4)
            End If
            unitList(key).Qty += 1
        Next

    End Sub

    Private Sub GetHRBoxSummary(ByRef unitList As _
            SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
            , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
            , Optional ByVal mergeKeyOffset As Decimal = 1D)
        ' HRBoxes is checked for Nothing before iterating, so a system without that collection
        ' adds no rows.
        If ts.HRBoxes IsNot Nothing Then
            For Each hrb As Lorvolin.DocumentObjects.HRBox In ts.HRBoxes

                Dim key As Decimal = GetMergeKey(mergeKeyOffset, objectTypeKeys.HRBox _
                                         , hrb.Master.Order _
                                         , 0 _
                                         , hrb.Master.Key _
                                         , 1)

                If Not unitList.ContainsKey(key) Then
                    unitList.Add(key, New MargeItem)
                    unitList(key).System = SystemName
                    unitList(key).Model = hrb.Master.ModelName
                    unitList(key).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 5)
                End If
                unitList(key).Qty += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts reducers from three sources into one row per system, and in 海外版 mode adds special
    ''' reducers named by the reducer code of outdoor and indoor unit masters.
    ''' </summary>
    Private Sub GetReducerSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)

        Dim unitKey As Decimal = 0D

        For Each r As Lorvolin.DocumentObjects.Reducer In ts.Reducers
            ' Every reducer uses the same key with zero order fields, so plain reducers, risers
            ' with reducers and up-downs with reducers all add to a single row.
            unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.レデューサー, 0, 0, 0, 1)
            If Not unitList.ContainsKey(unitKey) Then
                unitList.Add(unitKey, New MargeItem)
                unitList(unitKey).System = SystemName
                unitList(unitKey).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 6)
                unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 7)
            End If
            unitList(unitKey).Qty += 1
        Next
        For Each ri As Lorvolin.DocumentObjects.Riser In ts.Risers
            ' Only risers that are both inside risers and have a reducer are counted.
            If ri.IsInsideRiser AndAlso ri.HasReducer Then
                unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.レデューサー, 0, 0, 0, 1)
                If Not unitList.ContainsKey(unitKey) Then
                    unitList.Add(unitKey, New MargeItem)
                    unitList(unitKey).System = SystemName
                    unitList(unitKey).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 6)
                    unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 7)
                End If
                unitList(unitKey).Qty += 1
            End If
        Next
        For Each ud As Lorvolin.DocumentObjects.UpDown In ts.UpDowns
            If ud.HasReducer Then
                unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.レデューサー, 0, 0, 0, 1)
                If Not unitList.ContainsKey(unitKey) Then
                    unitList.Add(unitKey, New MargeItem)
                    unitList(unitKey).System = SystemName
                    unitList(unitKey).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 6)
                    unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 7)
                End If
                unitList(unitKey).Qty += 1
            End If
        Next

        If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.海外版 Then
            For Each ou As Lorvolin.DocumentObjects.OutdoorUnit In ts.OutdoorUnits
                ' A reducer code of 0 or less means no special reducer for that unit.
                Dim key As Integer = ou.Master.OutdoorUnitReducerCode
                If key > 0 Then

                    ' The code goes into the order field, so each code value gets its own row.
                    ' Outdoor and indoor units with the same code share that row.
                    unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.特殊レデューサー, key, 0, 0, 1)
                    If Not unitList.ContainsKey(unitKey) Then
                        unitList.Add(unitKey, New MargeItem)
                        unitList(unitKey).System = SystemName
                        ' Code 1 and code 2 choose different model texts; any other positive code
                        ' adds a row with Model left unset.
                        Select Case key
                            Case 1
                                unitList(unitKey).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 6)
                            Case 2
                                unitList(unitKey).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 21)
                            Case Else
                        End Select

                        ' The type label joins text resource entries 7 and 22.
                        unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 7) & _
                            _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 22)
                    End If
                    unitList(unitKey).Qty += 1
                End If
            Next

            For Each iu As Lorvolin.DocumentObjects.IndoorUnit In ts.IndoorUnits
                Dim key As Integer = iu.Master.IndoorUnitReducerCode
                If key > 0 Then

                    unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.特殊レデューサー, key, 0, 0, 1)

                    If Not unitList.ContainsKey(unitKey) Then
                        unitList.Add(unitKey, New MargeItem)
                        unitList(unitKey).System = SystemName
                        Select Case key
                            Case 1
                                unitList(unitKey).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 6)
                            Case 2
                                unitList(unitKey).Model = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 21)
                            Case Else
                        End Select

                        unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 7) & _
                            _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 22)
                    End If
                    unitList(unitKey).Qty += 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds a balance pipe row whose quantity is the total length of the tubes connected to an
    ''' outdoor unit, sized by the outdoor-unit division's BalancePipeSize.
    ''' </summary>
    Private Sub GetBalancePipeSummary(ByRef unitList As _
            SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
            , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
            , Optional ByVal mergeKeyOffset As Decimal = 1D)

        Dim unitKey As Decimal = 0D

        ' Skipped when the system has no outdoor-unit division or set outdoor unit, when
        ' IsUXEquipment1600 is True, or in リニューアル operation mode.
        If ts.OutdoorUnitDivision IsNot Nothing AndAlso ts.SetOutdoorUnit IsNot Nothing AndAlso _
            ts.IsUXEquipment1600 = False AndAlso ts.OperationMode <> Lorvolin.PpgGlobalModule.OperationModeKeys.リニューアル Then
            Dim TubeLength As Double = 0
            Dim isBPP As Boolean = False
            ' isBPP records whether any tube connects to an outdoor unit; without one, no balance
            ' pipe row is added even when a size is defined.
            For Each tb As Lorvolin.DocumentObjects.Tube In ts.Tubes
                If tb.IsConnectOutdoorUnit = True Then
                    isBPP = True
                    TubeLength += tb.Length
                End If
            Next

            If isBPP AndAlso ts.OutdoorUnitDivision.BalancePipeSize <> "" Then
                Dim bpSize As Decimal = 0D
                ' A size that does not parse as Decimal adds nothing. A parsed size goes into the
                ' order field of the key, and the original string becomes the Model.
                If Decimal.TryParse(ts.OutdoorUnitDivision.BalancePipeSize, bpSize) Then
                    unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.バランス管 _
                                          , bpSize _
                                          , 0 _
                                          , 0 _
                                          , 1)
                    If Not unitList.ContainsKey(unitKey) Then
                        unitList.Add(unitKey, New MargeItem)
                        unitList(unitKey).System = SystemName
                        unitList(unitKey).Model = ts.OutdoorUnitDivision.BalancePipeSize
                        unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 13)
                    End If
                    ' Qty accumulates length, not a count. For example, connected tubes of 3.5 and
                    ' 2.0 add 5.5, which the sheet shows with two decimals.
                    unitList(unitKey).Qty += TubeLength
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds pipe length per pipe size, plus RAP valves, the branches they need, and ball valves
    ''' found on tubes. Rows for pipes are keyed only by size, so gas, liquid and discharge pipes of
    ''' the same size share one row.
    ''' </summary>
    Private Sub GetTubeSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)

        Dim unitKey As Decimal = 0D

        For Each tb As Lorvolin.DocumentObjects.Tube In ts.Tubes
            Dim gasSize As Decimal = 0D
            Dim liqSize As Decimal = 0D
            Dim dlsSize As Decimal = 0D
            ' In リニューアル mode the sizes come from the tube's renewal strings; Decimal.Parse throws
            ' on any non-empty string that is not a number.
            If ts.OperationMode = Lorvolin.PpgGlobalModule.OperationModeKeys.リニューアル Then
                If tb.RenewalGazPipe <> "" Then
                    gasSize = Decimal.Parse(tb.RenewalGazPipe)
                End If
                If tb.RenewalLiquidPipe <> "" Then
                    liqSize = Decimal.Parse(tb.RenewalLiquidPipe)
                End If
                If tb.RenewalDischargePipe <> "" Then
                    dlsSize = Decimal.Parse(tb.RenewalDischargePipe)
                End If
            Else
                ' Without a master, all three sizes stay 0 and the size checks below skip the
                ' tube.
                If tb.Master IsNot Nothing Then
                    gasSize = tb.Master.GasPipeSize
                    liqSize = tb.Master.LiquidPipeSize
                    dlsSize = tb.Master.DischargePipeSize
                End If
            End If

            ' 2-way tubes add gas and liquid lengths, 3-way tubes also add discharge length; any
            ' other tube type adds no pipe length.
            Select Case tb.Type
                Case Lorvolin.PpgGlobalModule.TubeTypes._2Way
                    If gasSize <> 0 Then
                        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.配管 _
                                         , gasSize _
                                         , 0 _
                                         , 0 _
                                         , 1)


                        If Not unitList.ContainsKey(unitKey) Then
                            unitList.Add(unitKey, New MargeItem)
                            unitList(unitKey).System = SystemName
                            unitList(unitKey).Model = gasSize.ToString
                            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 8)
                        End If
                        ' Each size row adds the tube's full length. For example, a 5-unit tube
                        ' with different gas and liquid sizes adds 5 to each of the two rows.
                        unitList(unitKey).Qty += tb.Length
                    End If
                    If liqSize <> 0 Then
                        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.配管 _
                                             , liqSize _
                                             , 0 _
                                             , 0 _
                                             , 1)


                        If Not unitList.ContainsKey(unitKey) Then
                            unitList.Add(unitKey, New MargeItem)
                            unitList(unitKey).System = SystemName
                            unitList(unitKey).Model = liqSize.ToString
                            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 8)
                        End If
                        unitList(unitKey).Qty += tb.Length
                    End If
                Case Lorvolin.PpgGlobalModule.TubeTypes._3Way

                    If gasSize <> 0 Then
                        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.配管 _
                             , gasSize _
                             , 0 _
                             , 0 _
                             , 1)


                        If Not unitList.ContainsKey(unitKey) Then
                            unitList.Add(unitKey, New MargeItem)
                            unitList(unitKey).System = SystemName
                            unitList(unitKey).Model = gasSize.ToString
                            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 8)
                        End If
                        unitList(unitKey).Qty += tb.Length
                    End If

                    If liqSize <> 0 Then
                        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.配管 _
                             , liqSize _
                             , 0 _
                             , 0 _
                             , 1)


                        If Not unitList.ContainsKey(unitKey) Then
                            unitList.Add(unitKey, New MargeItem)
                            unitList(unitKey).System = SystemName
                            unitList(unitKey).Model = liqSize.ToString
                            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 8)
                        End If
                        unitList(unitKey).Qty += tb.Length
                    End If

                    If dlsSize <> 0 Then
                        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.配管 _
                             , dlsSize _
                             , 0 _
                             , 0 _
                             , 1)


                        If Not unitList.ContainsKey(unitKey) Then
                            unitList.Add(unitKey, New MargeItem)
                            unitList(unitKey).System = SystemName
                            unitList(unitKey).Model = dlsSize.ToString
                            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 8)
                        End If
                        unitList(unitKey).Qty += tb.Length
                    End If
            End Select

            If tb.RAPValveConnected AndAlso Not tb.RAPValveMaster Is Nothing Then
                ' A RAP valve master with a positive refer key is a combination: each positive
                ' refer key adds one fixed valve row. Otherwise the master itself is counted Count
                ' times.
                If tb.RAPValveMaster.ReferKey1 > 0 Or tb.RAPValveMaster.ReferKey2 > 0 Then
                    If tb.RAPValveMaster.ReferKey1 > 0 Then
                        Dim fr As Lorvolin.FixedDataObjects.FixedRAPValve = Lorvolin.FixedDataObjects.FixedDatas.RAPValves(tb.RAPValveMaster.ReferKey1)
                        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.RAPvalve, fr.Order, 0, fr.Key, 1)
                        If Not unitList.ContainsKey(unitKey) Then
                            unitList.Add(unitKey, New MargeItem)
                            unitList(unitKey).System = SystemName
                            unitList(unitKey).Model = fr.ModelName
                            unitList(unitKey).Type = fr.DivisionName
                        End If
                        unitList(unitKey).Qty += 1
                    End If
                    If tb.RAPValveMaster.ReferKey2 > 0 Then
                        Dim fr As Lorvolin.FixedDataObjects.FixedRAPValve = Lorvolin.FixedDataObjects.FixedDatas.RAPValves(tb.RAPValveMaster.ReferKey2)

                        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.RAPvalve, fr.Order, 0, fr.Key, 1)

                        If Not unitList.ContainsKey(unitKey) Then
                            unitList.Add(unitKey, New MargeItem)
                            unitList(unitKey).System = SystemName
                            unitList(unitKey).Model = fr.ModelName
                            unitList(unitKey).Type = fr.DivisionName
                        End If
                        unitList(unitKey).Qty += 1
                    End If
                Else

                    unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.RAPvalve, tb.RAPValveMaster.Order, 0, tb.RAPValveMaster.Key, 1)

                    If Not unitList.ContainsKey(unitKey) Then
                        unitList.Add(unitKey, New MargeItem)
                        unitList(unitKey).System = SystemName
                        unitList(unitKey).Model = tb.RAPValveMaster.ModelName
                        unitList(unitKey).Type = tb.RAPValveMaster.DivisionName
                    End If
                    unitList(unitKey).Qty += tb.RAPValveMaster.Count
                End If
                ' A combination RAP valve feeding an indoor unit directly also brings the indoor
                ' unit's two extra branch pipes, found the same way as for solenoid valves but
                ' without size fallback.
                If tb.RAPValveMaster.Count > 1 AndAlso tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is Lorvolin.DocumentObjects.IndoorUnit Then
                    Dim iu As Lorvolin.DocumentObjects.IndoorUnit = CType(tb.OutItems(0), Lorvolin.DocumentObjects.IndoorUnit)
                    If iu.Master IsNot Nothing Then
                        Dim indoorBr As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                        Dim tubeBr As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                        Dim addBranchKey1 As Integer = 0
                        Dim addBranchKey2 As Integer = 0
                        Dim useNew As Boolean = (ts.UseNewBranchFlag AndAlso ts.OutdoorUnitDivision.NewBranchFlag)
                        If ts.OutdoorUnitDivision.Is3way Then
                            addBranchKey1 = iu.Master.GetAddBranchKey21(useNew)
                            addBranchKey2 = iu.Master.GetAddBranchKey22(useNew)
                        Else
                            addBranchKey1 = iu.Master.GetAddBranchKey11(useNew)
                            addBranchKey2 = iu.Master.GetAddBranchKey12(useNew)
                        End If

                        If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(addBranchKey1) Then
                            indoorBr = Lorvolin.FixedDataObjects.FixedDatas.Branches(addBranchKey1)
                            unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.分岐管 _
                                                 , indoorBr.Order _
                                                 , 0 _
                                                 , indoorBr.Key _
                                                 , 1)


                            If Not unitList.ContainsKey(unitKey) Then
                                unitList.Add(unitKey, New MargeItem)
                                unitList(unitKey).System = SystemName
                                unitList(unitKey).Model = indoorBr.ModelName
                                unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 0)
                            End If
                            unitList(unitKey).Qty += 1
                        End If
                        If Lorvolin.FixedDataObjects.FixedDatas.Branches.Contains(addBranchKey2) Then
                            tubeBr = Lorvolin.FixedDataObjects.FixedDatas.Branches(addBranchKey2)
                            unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.分岐管 _
                                             , tubeBr.Order _
                                             , 0 _
                                             , tubeBr.Key _
                                             , 1)


                            If Not unitList.ContainsKey(unitKey) Then
                                unitList.Add(unitKey, New MargeItem)
                                unitList(unitKey).System = SystemName
                                unitList(unitKey).Model = tubeBr.ModelName
                                unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 0)
                            End If
                            unitList(unitKey).Qty += 1
                        End If
                    End If
                End If
            End If

            ' Each tube with a connected ball valve adds one to the row for that valve master.
            If tb.BallValveConnected Then
                unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.Ballvalve, tb.BallValveMaster.Order, 0, tb.BallValveMaster.Key, 1)
                If Not unitList.ContainsKey(unitKey) Then
                    unitList.Add(unitKey, New MargeItem)
                    unitList(unitKey).System = SystemName
                    unitList(unitKey).Model = tb.BallValveMaster.ModelName
                    unitList(unitKey).Type = tb.BallValveMaster.DivisionName
                End If
                unitList(unitKey).Qty += 1
            End If

        Next

    End Sub


    ''' <summary>
    ''' Adds refrigerant amounts from the system's additional-charge result as three rows, plus a
    ''' limit-density row when limitDensityFlg is True. These rows have fixed keys, so in the
    ''' summary they sum across systems.
    ''' </summary>
    Private Sub GetRefrigerantSummary(ByRef unitList As _
        SortedList(Of Decimal, MargeItem), ByVal SystemName As String _
        , ByVal ts As Lorvolin.DocumentObjects.TubingSystem _
        , ByVal limitDensityFlg As Boolean _
        , Optional ByVal mergeKeyOffset As Decimal = 1D)

        ' One charge calculation feeds all three amount rows, so they are consistent with each
        ' other.
        Dim addChargeResult As Lorvolin.DocumentObjects.TubingSystem.AddChargeResult = ts.CalcAddChargeResults(0)
        Dim unitKey As Decimal = 0D

        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.出荷時重点分, 0, 0, 0, 1)
        If Not unitList.ContainsKey(unitKey) Then
            unitList.Add(unitKey, New MargeItem)
            unitList(unitKey).System = SystemName
            unitList(unitKey).Model = ""
            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 9)
        End If
        ' This row adds the outdoor, indoor and storage unit charges together; the tube charge and
        ' the total go to the next two rows.
        unitList(unitKey).Qty += Decimal.Add(Decimal.Add(addChargeResult.OutdoorUnitsAddCharge, addChargeResult.IndoorUnitsAddCharge), addChargeResult.StorageUnitsAddCharge)

        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.追加チャージ, 0, 0, 0, 1)
        If Not unitList.ContainsKey(unitKey) Then
            unitList.Add(unitKey, New MargeItem)
            unitList(unitKey).System = SystemName
            unitList(unitKey).Model = ""
            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 10)
        End If
        unitList(unitKey).Qty += addChargeResult.TubeAddCharge

        unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.合計冷媒量, 0, 0, 0, 1)
        If Not unitList.ContainsKey(unitKey) Then
            unitList.Add(unitKey, New MargeItem)
            unitList(unitKey).System = SystemName
            unitList(unitKey).Model = ""
            unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 11)
        End If
        unitList(unitKey).Qty += addChargeResult.TotalAddCharge

        ' Density is the refrigerant amount divided by RoomCapacity, rounded to three decimals.
        ' For example, 30 over 150 gives 0.2; a capacity of 0 gives 0 instead of a division by
        ' zero.
        If limitDensityFlg = True Then
            unitKey = GetMergeKey(mergeKeyOffset, objectTypeKeys.限界濃度, 0, 0, 0, 1)
            If Not unitList.ContainsKey(unitKey) Then
                unitList.Add(unitKey, New MargeItem)
                unitList(unitKey).System = SystemName
                unitList(unitKey).Model = ""
                unitList(unitKey).Type = _root.TextManager.GetText(Lorvolin.TextResourceKeys.印刷_機器表エクセル出力, 12)
            End If
            Dim totalAdd As Double = ts.GetRefrigerantAmount(False, 0)
            Dim roomCapa As Double = ts.RoomCapacity
            Dim dens As Double = 0D
            If roomCapa <> 0 Then
                dens = Math.Round(totalAdd / roomCapa, 3)
            End If
            unitList(unitKey).Qty += dens
        End If
    End Sub

    ''' <summary>
    ''' 機器表並び順取得
    ''' </summary>
    ''' <remarks>SystemKey + ObjectType(2桁) + DivisionOrder(3桁) + DivisionKey(5桁) + Order(2桁) + UnitKey(5桁)</remarks>
    Private Function GetMergeKey(ByVal systemKey As Decimal, ByVal objectType As objectTypeKeys _
        , ByVal order As Decimal _
        , Optional ByVal divisionOrder As Decimal = 0 _
        , Optional ByVal divisionkey As Decimal = 0 _
        , Optional ByVal unitKey As Decimal = 1) As Decimal
        ' Concatenates the fields as digit text and converts the result to Decimal: systemKey,
        ' then 2 digits of object type, 3 of division order, 5 of division key, 2 of order and 5
        ' of unit key. For example, (1, 室内機=2, order 7, divisionOrder 3, divisionKey 45, unitKey
        ' 12) gives 102003000450700012. The 17 digits after the prefix are why _systemDigit is
        ' 10^17 and CreateEquipmentList can recover the system number, as long as every field fits
        ' its width.
        Return systemKey.ToString() & CInt(objectType).ToString("00") & _
            divisionOrder.ToString("000") & divisionkey.ToString("00000") & order.ToString("00") & unitKey.ToString("00000")
    End Function

    ''' <summary>
    ''' 桁数定数
    ''' </summary>
    Private Const _systemDigit As Decimal = 100000000000000000D

    ''' <summary>
    ''' Values match the "#n" column markers in the template row; system, model, type and qty are
    ''' the four that CreateEquipmentList maps.
    ''' </summary>
    Private Enum columnTypes
        system = 1
        model = 2
        type = 3
        qty = 4
        [count] = 5
    End Enum

    ''' <summary>
    ''' Each value becomes the two-digit type field of the merge key, so these numbers set the order
    ''' of categories within each system on the sheet; renumbering them reorders the rows.
    ''' </summary>
    Private Enum objectTypeKeys
        室外機 = 1
        室内機 = 2
        AHU = 3
        AHUkit = 4
        室外用リレー中継基盤 = 5
        室内用リレー中継基盤 = 6
        パネル = 7
        リモコン = 8
        コントローラーアダプター = 9
        集中制御機器 = 10
        バランス分岐管 = 11
        分岐管 = 12
        ヘッダー = 13
        トリプル = 14
        電磁弁 = 15
        集合電磁弁 = 16
        HRBox = 17
        レデューサー = 18
        特殊レデューサー = 19
        RAPvalve = 20
        Ballvalve = 21
        汎用品番 = 22
        安全しゃ断弁キット = 23
        バランス管 = 24
        配管 = 25
        出荷時重点分 = 26
        追加チャージ = 27
        合計冷媒量 = 28
        限界濃度 = 29
        室外機合計馬力 = 30
    End Enum

    ''' <summary>
    ''' Values match the "#n" markers on the combination sheet; hp, qty and model are the three
    ''' mapped.
    ''' </summary>
    Private Enum ouCombinationColumnTypes
        hp = 1
        qty = 2
        model = 3
        count = 4
    End Enum

    ''' <summary>
    ''' Selects which template sheet a CreateEquipmentList call fills; each type's sheet name comes
    ''' from a text resource entry.
    ''' </summary>
    Public Enum sheetTypes
        System = 0
        Summary
        OuCombinations
    End Enum

End Class
