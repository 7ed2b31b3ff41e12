' Loads the fixed master data once at startup and exposes it through module-level fields and
' properties for the rest of the program. Load first stores the Root instance and opens the Excel
' master workbook. It then builds one typed collection per sheet, reading some sheets only in
' domestic or only in overseas mode, and fills lookup dictionaries for tube sizes, power wiring,
' default values and limit values. Next InitObjectRelations links units to their divisions, and
' LoadDatas reads custom and stencil shapes from SystemData.xml in the startup folder. Every
' reader needs Root and ExcelDataBase to be assigned first, so the order of steps in Load must be
' kept.
Imports System.Linq
Imports System.Windows.Forms
Imports Lorvolin.PpgGlobalModule
Imports Belnedex.BaseCollections

Namespace FixedDataObjects

    <Serializable()> _
    Public Module FixedDatas
        ''' <summary>
        ''' Assigned first by Load. The mode switch in Load, ReadTubeSizeTables and HRBoxSupported
        ''' all read ApplicationMode from it, and the Tubes and Branches constructors receive it.
        ''' </summary>
        Public Property Root() As Root = Nothing
        Public Const ProviderName As String = "Microsoft.Jet.OLEDB.4.0"

        ''' <summary>
        ''' Builds every fixed collection from the workbook at dataPath. rootInstance must not be
        ''' Nothing, because its ApplicationMode and PowerWiringSupported are read while loading.
        ''' Load catches no exceptions itself; only LoadDatas handles its own errors. Each
        ''' collection and dictionary is created new, so a second call replaces earlier data rather
        ''' than merging into it.
        ''' </summary>
        Public Sub Load(ByVal rootInstance As Root, ByVal dataPath As String)
            ' Set before anything else because every later step reads the application mode from
            ' Root.
            FixedDatas.Root = rootInstance
            MasterDataPath = dataPath

            ' The same database object is kept in ExcelDataBase and handed to Root.MasterData, so
            ' both refer to one loaded workbook.
            ExcelDataBase = New ExcelMasterDatabase(MasterDataPath)
            rootInstance.MasterData = ExcelDataBase

            ' Only the first record of the Version sheet is read, and its MasterVersion field
            ' becomes DataVersion as text.
            DataVersion = ExcelDataBase.Tables("Version").RecordSet(0).Fields("MasterVersion").ToString

            ' Divisions are built before units, but no unit is linked to its division here; that
            ' linking happens later in InitObjectRelations.
            OutdoorUnitDivisions = New FixedOutdoorUnitDivisions(ExcelDataBase.Tables("OutdoorUnitDivision"))
            OutdoorUnits = New FixedOutdoorUnits(ExcelDataBase.Tables("OutdoorUnit"))
            IndoorUnitDivisons = New FixedIndoorUnitDivisions(ExcelDataBase.Tables("IndoorUnitDivision"))
            IndoorUnits = New FixedIndoorUnits(ExcelDataBase.Tables("IndoorUnit"))

            ' Tubes and Branches also take the Root instance, which is why Root had to be assigned
            ' at the top. After the assignment on the first line, rootInstance and FixedDatas.Root
            ' are the same object.
            Tubes = New FixedTubes(ExcelDataBase.Tables("Tubing Size"), rootInstance)
            Branches = New FixedBranches(ExcelDataBase.Tables("Branch"), FixedDatas.Root)
            HeaderJoints = New FixedHeaderJoints(ExcelDataBase.Tables("Header Joint"))
            SolenoidValves = New FixedSolenoidValves(ExcelDataBase.Tables("SV Kit"))

            BallValves = New FixedBallValves(ExcelDataBase.Tables("Ball Valve"))
            RAPValves = New FixedRAPValves(ExcelDataBase.Tables("RAP Valve Kit"))
            ReadCentralControllerCategories(ExcelDataBase.Tables("CentralControllerCategories"))
            _centralControllers = New FixedCentralControllers(ExcelDataBase.Tables("CentralControllers"))
            _paimsSoftwares = New FixedPAIMSSoftwares(ExcelDataBase.Tables("PaimsSoftwares"))
            _remoteControollers = New FixedRemoteControllers(ExcelDataBase.Tables("RemoteControllers"))
            _controllerAdaptors = New FixedControllerAdaptors(ExcelDataBase.Tables("Adaptors"))

            ' Only the branch that matches ApplicationMode is read. So HRBoxes and GeneralKits
            ' stay Nothing in domestic mode, and the ice storage, compound valve, tubing range,
            ' cleanless kit and shutoff kit collections stay Nothing in overseas mode. A mode
            ' matching neither case also leaves GasTypes unset.
            Select Case FixedDatas.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    TubingSizePossibleRange = New FixedTubingSizePossibleRange(ExcelDataBase.Tables("TubeUsableRange"))
                    IceThermalStorageUnits = New FixedIceThermalStorageUnits(ExcelDataBase.Tables("IceThermalStorageUnit"))
                    CompoundSolenoidValves = New FixedCompoundSolenoidValves(ExcelDataBase.Tables("Compound Solenoid Valve"))
                    ReadGasTypes()
                    CleanlessPipingKits = New FixedCleanlessPipingKits(ExcelDataBase.Tables("Cleanless Piping Kit"))
                    SafetyShutoffValveKits = New FixedSafetyShutoffValveKits(ExcelDataBase.Tables("Safety Shutoff Valve Kit"))

                Case Root.ApplicationModeKeys.海外版
                    HRBoxes = New FixedHRBoxs(ExcelDataBase.Tables("HR Box"))
                    ReadGasTypes()
                    GeneralKits = New FixedGeneralKits(ExcelDataBase.Tables("General Kit"))
            End Select

            ' 旧リモコン取得
            ReadRemoteControllers()

            ' Runs after the mode-specific sheets, and also branches on ApplicationMode and
            ' PowerWiringSupported itself.
            ReadTubeSizeTables()

            ReadDefaultValues()
            ReadLimitValues()

            ' Must follow the construction of OutdoorUnits, IndoorUnits and both division
            ' collections, since it walks the units and looks up their divisions.
            InitObjectRelations()

            ' The shape collections are created empty here. They must exist before LoadDatas runs,
            ' because LoadDatas loads into them and does not create them.
            _shapeLinkObjectTypes = New ShapeLinkObjectTypeCollection
            _shapeLinkObjectDetailTypes = New ShapeLinkObjectDetailTypeCollection

            _customShapeFolders = New CustomShapeFolderCollection
            _customShapes = New CustomShapeCollection

            _stencilShapeFolders = New StencilShapeFolderCollection
            _stencilShapes = New StencilShapeCollection

            ' The Boolean result is discarded. A failure has already been reported to the user by
            ' a message box inside LoadDatas, and Load still returns normally.
            LoadDatas()

        End Sub

        ''' <summary>
        ''' Reads user shape data from SystemData.xml and returns True only when both opening the
        ''' file and walking its nodes finish without an exception. Errors are not rethrown; they
        ''' are shown to the user with the file path and the exception text. Items load into the
        ''' existing collections, so an exception partway through keeps whatever was added before
        ''' it.
        ''' </summary>
        Public Function LoadDatas() As Boolean
            Dim ret As Boolean = False
            Dim err As System.Exception = Nothing
            Dim xdocFilePath As String = Application.StartupPath & "\" & SystemDataFileName
            If xdocFilePath.Length = 0 Then Return False

            Dim xDoc As New System.Xml.XmlDocument
            ' Sub-files referenced from the XML are resolved against FolderPath joined with
            ' SystemDataSubFilesFolderName. The same args object is passed to every collection.
            Dim instanceArgs As New XmlIOArgs(IO.Path.Combine(FolderPath, SystemDataSubFilesFolderName))

            Try
                xDoc.Load(xdocFilePath)

            Catch ex As System.Exception
                err = ex
            End Try
            ' Walking the nodes is skipped when the file could not be opened, so err holds the
            ' first failure and that is the one reported below.
            If err Is Nothing Then

                Try
                    Dim baseNode As System.Xml.XmlElement = xDoc.DocumentElement
                    ' Only element children are visited, so a comment or other non-element node
                    ' under the root or under Datas is skipped.
                    For Each dataNode As System.Xml.XmlElement In baseNode.ChildNodes.OfType(Of System.Xml.XmlElement)()
                        ' Only top-level elements named Datas are walked. If several Datas
                        ' elements are present, each is processed in turn and their items
                        ' accumulate in the same collections.
                        If dataNode.Name = FixedDatas.XmlNodeName.Datas Then

                            For Each node As System.Xml.XmlElement In dataNode.ChildNodes.OfType(Of System.Xml.XmlElement)()
                                ' Elements are dispatched by name and handled in document order.
                                ' Any element whose name matches none of the four cases is
                                ' skipped.
                                Select Case node.Name

                                    Case FixedDatas.XmlNodeName.CustomShapeFolder
                                        _customShapeFolders.LoadXml(node, instanceArgs)

                                    Case FixedDatas.XmlNodeName.CustomShape
                                        _customShapes.LoadXml(node, instanceArgs)

                                    Case FixedDatas.XmlNodeName.StencilShapeFolder
                                        _stencilShapeFolders.LoadXml(node, instanceArgs)

                                    Case FixedDatas.XmlNodeName.StencilShape
                                        _stencilShapes.LoadXml(node, instanceArgs)

                                End Select
                            Next


                        End If

                    Next

                Catch ex As System.Exception
                    err = ex

                End Try

            End If

            If err Is Nothing Then
                ret = True

            Else
                ' The message names the file path even when the failure came from walking the
                ' nodes rather than from opening the file.
                MessageBox.Show("'" & xdocFilePath & "' を開けませんでした。" & Environment.NewLine & Environment.NewLine & _
                                err.Message, _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            Return ret
        End Function
        ''' <summary>
        ''' True only in overseas mode; domestic mode and any other mode value give False. This
        ''' matches Load, which reads the HR Box sheet only in overseas mode.
        ''' </summary>
        Public ReadOnly Property HRBoxSupported() As Boolean
            Get
                Dim hrbSpt As Boolean = False
                Select Case Root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        hrbSpt = False

                    Case Root.ApplicationModeKeys.海外版
                        hrbSpt = True
                End Select
                Return hrbSpt
            End Get
        End Property

        ''' <summary>
        ''' Set by Load to the workbook path it was given; empty until then.
        ''' </summary>
        Public Property MasterDataPath() As String = ""

        ''' <summary>
        ''' This property and the next three only return public fields assigned in Load, so each
        ''' returns Nothing until Load has run.
        ''' </summary>
        Public ReadOnly Property CentralControllers() As FixedCentralControllers
            Get
                Return _centralControllers
            End Get
        End Property

        Public ReadOnly Property PAIMSSoftwares() As FixedPAIMSSoftwares
            Get
                Return _paimsSoftwares
            End Get
        End Property

        Public ReadOnly Property RemoteControllers() As FixedRemoteControllers
            Get
                Return _remoteControollers
            End Get
        End Property

        Public ReadOnly Property ControllerAdaptors() As FixedControllerAdaptors
            Get
                Return _controllerAdaptors
            End Get
        End Property


        ''' <summary>
        ''' Fills one SortedDictionary per tube size sheet, each keyed by TableKey * 100 + Order.
        ''' The Solenoid Main and Solenoid to Branch tables are read only in domestic mode and stay
        ''' Nothing otherwise. The not-use table is always created but is filled only in overseas
        ''' mode.
        ''' </summary>
        Private Sub ReadTubeSizeTables()

            TubeSizeTable_BranchToBranch = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Branch to Branch"), TubeSizeTable_BranchToBranch)
            TubeSizeTable_OutdoorToBranch = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Outdoor to Branch"), TubeSizeTable_OutdoorToBranch)
            TubeSizeTable_OutdoorToHeader = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Outdoor to Header"), TubeSizeTable_OutdoorToHeader)
            TubeSizeTable_BranchToHeader = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Branch to Header"), TubeSizeTable_BranchToHeader)
            TubeSizeTable_BranchToIndoor = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Branch to Indoor"), TubeSizeTable_BranchToIndoor)
            TubeSizeTable_BranchToSolenoid = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Branch to Solenoid"), TubeSizeTable_BranchToSolenoid)

            If Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                TubeSizeTable_BranchToSolenoid_Main = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
                ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Branch to Solenoid Main"), TubeSizeTable_BranchToSolenoid_Main)

                TubeSizeTable_SolenoidToBranch = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
                ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Solenoid to Branch"), TubeSizeTable_SolenoidToBranch)
            End If

            TubeSizeTable_SolenoidToIndoor = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Solenoid to Indoor"), TubeSizeTable_SolenoidToIndoor)
            TubeSizeTable_MainTube = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Main Tube"), TubeSizeTable_MainTube)
            TubeSizeTable_BranchToCompound = New SortedDictionary(Of Integer, FixedTubeSizeTableItem)
            ReadTubeSizeTableSub(ExcelDataBase.Tables("Size Branch to Compound"), TubeSizeTable_BranchToCompound)

            '-- 使用不可の配管サイズが定義されたテーブルを読み込む
            TubeSizeTable_NotUseTubeSize = New SortedDictionary(Of Integer, FixedNoUseTubeSize)
            ' In domestic mode TubeSizeTable_NotUseTubeSize stays an empty dictionary rather than
            ' Nothing, so it can be enumerated without a null check.
            If Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' Whatever order this query yields, the SortedDictionary below keeps its entries
                ' ordered by its own composite key. Insertion order therefore has no effect on
                ' later lookups or enumeration.
                Dim rst =
                    From rec As ExcelMasterDatabase.Record In ExcelDataBase.Tables("Size Not Use Tube Size").RecordSet
                    Order By rec.Item("TableKey") ' Order By で TableKeyでソート
                    Order By rec.Item("Order") Descending ' そのあと、Order の降順にソート （こうすると、TableKey が同じであれば、Orderの値が大きいレコードが優先されて処理される （TableKeyが同じで、Orderの値が異なるエントリが複数存在するときに使用。それほど使わないかもしれない。）
                    Select rec
                For Each rec As ExcelMasterDatabase.Record In rst
                    Dim item As New FixedNoUseTubeSize(rec)
                    ' TableKey and Order are packed into one integer: TableKey 3 with Order 2
                    ' gives 302. Order must stay below 100, or it spills into the next TableKey
                    ' (TableKey 2 with Order 102 also gives 302). On such a duplicate, Add throws
                    ' ArgumentException.
                    TubeSizeTable_NotUseTubeSize.Add(item.TableKey * 100 + item.Order, item)
                Next
            End If

            ' Read only when Root reports power wiring support; otherwise all seven power supply
            ' tables stay Nothing.
            If Root.PowerWiringSupported Then
                PowerSupplyTable = New SortedDictionary(Of String, FixedPowerSupplyTableItem)
                ReadPowerSupplyTable(ExcelDataBase.Tables("Wire Capacity"), PowerSupplyTable)

                PowerSupplyWireCrossSection = New SortedDictionary(Of Integer, Double)
                ReadPowerSupplyWireCrossSection(ExcelDataBase.Tables("Wire Size"), PowerSupplyWireCrossSection)

                PowerSupplyELBCompressorCapacity = New SortedDictionary(Of Integer, Double)
                ReadPowerSupplyWireELBCompressorCapacity(ExcelDataBase.Tables("ELB Compressor Capacity"), PowerSupplyELBCompressorCapacity)

                PowerSupplyELBCapacity = New SortedDictionary(Of Integer, FixedPowerSupplyELBCapacity)
                ReadPowerSupplyWireELBCapacity(ExcelDataBase.Tables("ELB Capacity"), PowerSupplyELBCapacity)

                PowerSupplyELBLeakCurrent = New SortedDictionary(Of Integer, FixedPowerSupplyELBLeakCurrent)
                ReadPowerSupplyWireELBLeakCurrent(ExcelDataBase.Tables("ELB Leak Current"), PowerSupplyELBLeakCurrent)

                PowerSupplyBreakerCapacity = New SortedDictionary(Of Integer, FixedPowerSupplyBreakerCapacity)
                ReadPowerSupplyWireBreakerCapacity(ExcelDataBase.Tables("Breaker Capacity"), PowerSupplyBreakerCapacity)

                PowerSupplyBreakerCompressorCapacity = New SortedDictionary(Of Integer, Double)
                ReadPowerSupplyWireBreakerCompressorCapacity(ExcelDataBase.Tables("Breaker Compressor Capacity"), PowerSupplyBreakerCompressorCapacity)

            End If

        End Sub

        ''' <summary>
        ''' Shared by every tube size sheet. Each record becomes a FixedTubeSizeTableItem stored
        ''' under TableKey * 100 + Order, so all Order values for one TableKey sit together in
        ''' ascending key order. A repeated composite key makes Add throw, which stops the whole
        ''' Load.
        ''' </summary>
        Private Sub ReadTubeSizeTableSub(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of Integer, FixedTubeSizeTableItem))

            Dim rst =
                From rec As ExcelMasterDatabase.Record In table.RecordSet
                Order By rec.Item("TableKey") ' Order By で TableKeyでソート
                Order By rec.Item("Order") Descending ' そのあと、Order の降順にソート （こうすると、TableKey が同じであれば、Orderの値が大きいレコードが優先されて処理される （TableKeyが同じで、Orderの値が異なるエントリが複数存在するときに使用。それほど使わないかもしれない。）
                Select rec

            For Each rec As ExcelMasterDatabase.Record In rst
                Dim item As New FixedTubeSizeTableItem(rec)
                dic.Add(item.TableKey * 100 + item.Order, item)
            Next

        End Sub

        ''' <summary>
        ''' Items are stored under their string Key, so the SortedDictionary orders them as text,
        ''' not as numbers: "10" sorts before "9". A repeated Key makes Add throw.
        ''' </summary>
        Private Sub ReadPowerSupplyTable(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of String, FixedPowerSupplyTableItem))

            For Each rec As ExcelMasterDatabase.Record In table.RecordSet
                Dim item As New FixedPowerSupplyTableItem(rec)
                dic.Add(item.Key, item)
            Next

        End Sub

        ''' <summary>
        ''' Maps the integer Key column to the CrossSection column. CInt and CDbl convert the cell
        ''' values, so an empty or non-numeric cell throws during Load.
        ''' </summary>
        Private Sub ReadPowerSupplyWireCrossSection(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of Integer, Double))

            Dim rst =
            From rec As ExcelMasterDatabase.Record In table.RecordSet
            Order By rec.Item("Key")
            Select rec

            For Each rec As ExcelMasterDatabase.Record In rst
                ' CInt rounds half to even, so a Key cell of 2.5 would be stored as 2 and could
                ' then collide with a real key 2 on Add.
                dic.Add(CInt(rec.Item("Key")), CDbl(rec.Item("CrossSection")))
            Next

        End Sub

        ''' <summary>
        ''' Same procedure as the cross-section reader, but the value comes from the Value column.
        ''' </summary>
        Private Sub ReadPowerSupplyWireELBCompressorCapacity(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of Integer, Double))

            Dim rst =
            From rec As ExcelMasterDatabase.Record In table.RecordSet
            Order By rec.Item("Key")
            Select rec

            For Each rec As ExcelMasterDatabase.Record In rst
                dic.Add(CInt(rec.Item("Key")), CDbl(rec.Item("Value")))
            Next
        End Sub

        ''' <summary>
        ''' Each record becomes a FixedPowerSupplyELBCapacity stored under the item's own Key
        ''' property. The sort on the raw Key column therefore only affects insertion order, not the
        ''' final order.
        ''' </summary>
        Private Sub ReadPowerSupplyWireELBCapacity(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of Integer, FixedPowerSupplyELBCapacity))
            Dim rst =
            From rec As ExcelMasterDatabase.Record In table.RecordSet
            Order By rec.Item("Key")
            Select rec

            For Each rec As ExcelMasterDatabase.Record In rst
                Dim item As New FixedPowerSupplyELBCapacity(rec)
                dic.Add(item.Key, item)
            Next
        End Sub

        ''' <summary>
        ''' Records are read in sheet order without a sort. The SortedDictionary still orders them
        ''' by item Key, and a repeated Key throws.
        ''' </summary>
        Private Sub ReadPowerSupplyWireELBLeakCurrent(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of Integer, FixedPowerSupplyELBLeakCurrent))
            For Each rec As ExcelMasterDatabase.Record In table.RecordSet
                Dim item As New FixedPowerSupplyELBLeakCurrent(rec)
                dic.Add(item.Key, item)
            Next

        End Sub

        ''' <summary>
        ''' Same procedure as the ELB compressor reader, applied to the Breaker Compressor Capacity
        ''' sheet.
        ''' </summary>
        Private Sub ReadPowerSupplyWireBreakerCompressorCapacity(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of Integer, Double))

            Dim rst =
            From rec As ExcelMasterDatabase.Record In table.RecordSet
            Order By rec.Item("Key")
            Select rec

            For Each rec As ExcelMasterDatabase.Record In rst
                dic.Add(CInt(rec.Item("Key")), CDbl(rec.Item("Value")))
            Next
        End Sub

        ''' <summary>
        ''' Unsorted like the leak current reader; entries are ordered by each item's Key, and a
        ''' repeated Key throws.
        ''' </summary>
        Private Sub ReadPowerSupplyWireBreakerCapacity(ByVal table As ExcelMasterDatabase.Table, ByVal dic As SortedDictionary(Of Integer, FixedPowerSupplyBreakerCapacity))
            For Each rec As ExcelMasterDatabase.Record In table.RecordSet
                Dim item As New FixedPowerSupplyBreakerCapacity(rec)
                dic.Add(item.Key, item)
            Next
        End Sub

        ''' <summary>
        ''' Values are kept as strings, rewritten for the current thread culture, so that parsing
        ''' them later with that culture reads the intended number.
        ''' </summary>
        Private Sub ReadDefaultValues()
            DefaultValues = New Dictionary(Of DefaultValueKeys, String)

            Dim rst =
                From rec As ExcelMasterDatabase.Record In ExcelDataBase.Tables("Default Value").RecordSet
                Order By rec.Item("Key")
                Select rec

            Dim nfi As System.Globalization.NumberFormatInfo = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat

            For Each rec As ExcelMasterDatabase.Record In rst
                Dim vale As String = rec.Item("Value").ToString
                ' In a culture whose decimal separator is a comma, a stored "0.5" becomes "0,5";
                ' in a culture that uses "." the text is unchanged. Only the period is replaced,
                ' and every other character stays as it is.
                If nfi.NumberDecimalSeparator <> "." Then
                    vale = vale.Replace(".", nfi.NumberDecimalSeparator)
                End If
                ' The integer Key is cast straight to DefaultValueKeys. A number with no matching
                ' enum member is still stored under that raw value, and a repeated key makes
                ' Dictionary.Add throw.
                DefaultValues.Add(CType(CInt(rec.Item("Key")), DefaultValueKeys), vale)
            Next
        End Sub

        ''' <summary>
        ''' Same procedure as ReadDefaultValues, applied to the Limit Value sheet and keyed by
        ''' LimitValueKeys.
        ''' </summary>
        Private Sub ReadLimitValues()
            LimitValues = New Dictionary(Of LimitValueKeys, String)

            Dim rst =
                From rec As ExcelMasterDatabase.Record In ExcelDataBase.Tables("Limit Value").RecordSet
                Order By rec.Item("Key")
                Select rec

            Dim nfi As System.Globalization.NumberFormatInfo = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat

            For Each rec As ExcelMasterDatabase.Record In rst
                Dim vale As String = rec.Item("Value").ToString
                If nfi.NumberDecimalSeparator <> "." Then
                    vale = vale.Replace(".", nfi.NumberDecimalSeparator)
                End If
                LimitValues.Add(CType(CInt(rec.Item("Key")), LimitValueKeys), vale)
            Next
        End Sub

        ' Gas Typeを取得する
        Private Sub ReadGasTypes()

            ' Unlike the dictionaries in this module, NameValueCollection accepts a repeated Key.
            ' The second value is added to the first, GetValues returns both, and the indexer
            ' returns them joined by a comma.
            GasTypes = New System.Collections.Specialized.NameValueCollection

            ' Sorted by the Order column because the collection keeps keys in insertion order, so
            ' gas types come out in sheet-defined order.
            Dim rst =
            From rec As ExcelMasterDatabase.Record In ExcelDataBase.Tables("Gas Type").RecordSet
            Order By rec.Item("Order")
            Select rec

            For Each rec As ExcelMasterDatabase.Record In rst
                GasTypes.Add(rec.Item("Key").ToString, rec.Item("Value").ToString)
            Next
        End Sub

        ' 旧リモコンを取得する
        Private Sub ReadRemoteControllers()

            ' Same duplicate-key and ordering behavior as ReadGasTypes, with the Name column used
            ' as the value.
            OldRemoteControllers = New System.Collections.Specialized.NameValueCollection

            Dim rst =
            From rec As ExcelMasterDatabase.Record In ExcelDataBase.Tables("Remote Controller").RecordSet
            Order By rec.Item("Order")
            Select rec

            For Each rec As ExcelMasterDatabase.Record In rst
                OldRemoteControllers.Add(rec.Item("Key").ToString, rec.Item("Name").ToString)
            Next
        End Sub

        ''' <summary>
        ''' Links each unit to its division object by DivisionKey and, for outdoor units, derives
        ''' each division's FrequencyKey from the units in it. A unit whose DivisionKey is not in
        ''' its division collection keeps its Division unset.
        ''' </summary>
        Private Sub InitObjectRelations()

            For Each OutdoorUnit As FixedOutdoorUnit In OutdoorUnits
                If OutdoorUnitDivisions.Contains(OutdoorUnit.DivisionKey) Then
                    OutdoorUnit.Division = OutdoorUnitDivisions(OutdoorUnit.DivisionKey)
                    ' Comparing an enum with Nothing compares it with zero, so a unit whose
                    ' FrequencyKey is the zero value has no effect on its division.
                    If OutdoorUnit.FrequencyKey <> Nothing Then
                        ' The first unit with a frequency sets the division's key, and a later
                        ' unit with a different key turns it into Composite, which is never
                        ' changed back. For example, units keyed A, A, B give A, then A, then
                        ' Composite, and a following A leaves it Composite.
                        If OutdoorUnit.Division.FrequencyKey = Nothing Then
                            OutdoorUnit.Division.FrequencyKey = OutdoorUnit.FrequencyKey
                        Else
                            If OutdoorUnit.Division.FrequencyKey <> FrequencyKeys.Composite AndAlso _
                                OutdoorUnit.FrequencyKey <> OutdoorUnit.Division.FrequencyKey Then
                                OutdoorUnit.Division.FrequencyKey = FrequencyKeys.Composite
                            End If
                        End If
                    End If
                End If

            Next

            For Each IndoorUnit As FixedIndoorUnit In IndoorUnits
                If IndoorUnitDivisons.Contains(IndoorUnit.DivisionKey) Then
                    IndoorUnit.Division = IndoorUnitDivisons(IndoorUnit.DivisionKey)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Fills the category names in Order-column order. Each Key cell is cast to
        ''' CentralControllerTypes without a range check, and a repeated key makes Add throw.
        ''' </summary>
        Private Sub ReadCentralControllerCategories(ByVal table As ExcelMasterDatabase.Table)

            CentralControllerCategories = New Dictionary(Of CentralControllerTypes, String)

            For Each rec As ExcelMasterDatabase.Record In From a In table.RecordSet Order By a.Fields("Order")
                CentralControllerCategories.Add(CType(CInt(rec.Fields("Key")), CentralControllerTypes), rec.Fields("CategoryName").ToString)
            Next

        End Sub

        ''' <summary>
        ''' Filled by ReadCentralControllerCategories during Load; Nothing before that.
        ''' </summary>
        Public CentralControllerCategories As Dictionary(Of CentralControllerTypes, String) = Nothing

        Public ExcelDataBase As ExcelMasterDatabase = Nothing

        ''' <summary>
        ''' Built in Load from one sheet each. The mode-specific ones stay Nothing in the mode that
        ''' does not read them; see the Select Case in Load.
        ''' </summary>
        Public OutdoorUnitDivisions As FixedOutdoorUnitDivisions
        Public OutdoorUnits As FixedOutdoorUnits
        Public IndoorUnitDivisons As FixedIndoorUnitDivisions
        Public IndoorUnits As FixedIndoorUnits
        Public IceThermalStorageUnits As FixedIceThermalStorageUnits
        Public Branches As FixedBranches
        Public HeaderJoints As FixedHeaderJoints
        Public Tubes As FixedTubes
        Public SolenoidValves As FixedSolenoidValves
        Public SafetyShutoffValveKits As FixedSafetyShutoffValveKits
        Public CompoundSolenoidValves As FixedCompoundSolenoidValves
        Public HRBoxes As FixedHRBoxs
        Public BallValves As FixedBallValves
        Public RAPValves As FixedRAPValves
        Public EEEValves As FixedEEEValves
        Public GeneralKits As FixedGeneralKits
        Public TubingSizePossibleRange As FixedTubingSizePossibleRange
        Public CleanlessPipingKits As FixedCleanlessPipingKits

        ''' <summary>
        ''' Filled by ReadGasTypes in both modes. A key repeated in the sheet holds several
        ''' comma-joined values.
        ''' </summary>
        Public GasTypes As System.Collections.Specialized.NameValueCollection = Nothing

        ' 旧リモンコンを定義
        Public OldRemoteControllers As System.Collections.Specialized.NameValueCollection = Nothing

        ''' <summary>
        ''' Every tube size table is keyed by TableKey * 100 + Order; see ReadTubeSizeTableSub.
        ''' </summary>
        Public TubeSizeTable_OutdoorToBranch As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_OutdoorToHeader As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_BranchToBranch As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_BranchToHeader As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_BranchToIndoor As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_BranchToSolenoid As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_BranchToSolenoid_Main As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_SolenoidToBranch As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_SolenoidToIndoor As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_BranchToCompound As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_MainTube As SortedDictionary(Of Integer, FixedTubeSizeTableItem) = Nothing
        Public TubeSizeTable_NotUseTubeSize As SortedDictionary(Of Integer, FixedNoUseTubeSize) = Nothing

        ''' <summary>
        ''' All seven stay Nothing unless Root.PowerWiringSupported was True during Load.
        ''' </summary>
        Public PowerSupplyTable As SortedDictionary(Of String, FixedPowerSupplyTableItem) = Nothing
        Public PowerSupplyWireCrossSection As SortedDictionary(Of Integer, Double) = Nothing
        Public PowerSupplyBreakerCompressorCapacity As SortedDictionary(Of Integer, Double) = Nothing
        Public PowerSupplyBreakerCapacity As SortedDictionary(Of Integer, FixedPowerSupplyBreakerCapacity) = Nothing
        Public PowerSupplyELBCompressorCapacity As SortedDictionary(Of Integer, Double) = Nothing
        Public PowerSupplyELBCapacity As SortedDictionary(Of Integer, FixedPowerSupplyELBCapacity) = Nothing
        Public PowerSupplyELBLeakCurrent As SortedDictionary(Of Integer, FixedPowerSupplyELBLeakCurrent) = Nothing

        ''' <summary>
        ''' Backing fields for the read-only controller properties. Being Public, they can also be
        ''' written directly by other code, not only read through those properties.
        ''' </summary>
        Public _centralControllers As FixedCentralControllers = Nothing
        Public _paimsSoftwares As FixedPAIMSSoftwares = Nothing
        Public _remoteControollers As FixedRemoteControllers = Nothing
        Public _controllerAdaptors As FixedControllerAdaptors = Nothing

        ''' <summary>
        ''' Stored as strings whose decimal point has already been changed to the current culture's
        ''' separator.
        ''' </summary>
        Public DefaultValues As Dictionary(Of DefaultValueKeys, String) = Nothing
        Public LimitValues As Dictionary(Of LimitValueKeys, String) = Nothing

        ''' <summary>
        ''' Text of the MasterVersion field from the first Version record; empty until Load runs.
        ''' </summary>
        Public DataVersion As String = ""

        Private _shapeLinkObjectTypes As ShapeLinkObjectTypeCollection = Nothing
        Public ReadOnly Property ShapeLinkObjectTypes() As ShapeLinkObjectTypeCollection
            Get
                Return _shapeLinkObjectTypes
            End Get
        End Property

        Private _shapeLinkObjectDetailTypes As ShapeLinkObjectDetailTypeCollection = Nothing
        Public ReadOnly Property ShapeLinkObjectDetailTypes() As ShapeLinkObjectDetailTypeCollection
            Get
                Return _shapeLinkObjectDetailTypes
            End Get
        End Property

        ''' <summary>
        ''' Created empty in Load and filled from StencilShapeFolder elements by LoadDatas.
        ''' </summary>
        Private _stencilShapeFolders As StencilShapeFolderCollection = Nothing
        Public ReadOnly Property StencilShapeFolders() As StencilShapeFolderCollection
            Get
                Return _stencilShapeFolders
            End Get
        End Property

        ''' <summary>
        ''' Created empty in Load and filled from StencilShape elements by LoadDatas.
        ''' </summary>
        Private _stencilShapes As StencilShapeCollection = Nothing
        Public ReadOnly Property StencilShapes() As StencilShapeCollection
            Get
                Return _stencilShapes
            End Get
        End Property

        Private _masterLayers As Belnedex.DrawingObjects.SdoLayerCollection = Nothing
        Public ReadOnly Property MasterLayers() As Belnedex.DrawingObjects.SdoLayerCollection
            Get
                Return _masterLayers
            End Get
        End Property

        Private _dataFolderPath As String = ""
        Public ReadOnly FolderName As String = "Datas"
        Public ReadOnly Property FolderPath() As String
            Get
                Return _dataFolderPath
            End Get
        End Property

        ' カスタムフォルダリスト
        Private _customShapeFolders As CustomShapeFolderCollection = Nothing
        ''' <summary>
        ''' Created empty in Load and filled from CustomShapeFolder elements by LoadDatas.
        ''' </summary>
        Public ReadOnly Property CustomShapeFolders() As CustomShapeFolderCollection
            Get
                Return _customShapeFolders
            End Get
        End Property

        ' カスタム機器リスト
        Private _customShapes As CustomShapeCollection = Nothing
        ''' <summary>
        ''' Created empty in Load and filled from CustomShape elements by LoadDatas.
        ''' </summary>
        Public ReadOnly Property CustomShapes() As CustomShapeCollection
            Get
                Return _customShapes
            End Get
        End Property

        ''' <summary>
        ''' Resolved against Application.StartupPath in LoadDatas, not against FolderPath.
        ''' </summary>
        Public ReadOnly SystemDataFileName As String = "SystemData.xml"
        ''' <summary>
        ''' Joined to FolderPath to build the XmlIOArgs that LoadDatas passes to every shape
        ''' collection.
        ''' </summary>
        Public ReadOnly SystemDataSubFilesFolderName As String = "SystemData.files"

        ''' <summary>
        ''' Element names compared with XmlElement.Name in LoadDatas. Only Datas and the four shape
        ''' names are tested there, so elements bearing the other names listed here are skipped by
        ''' that method.
        ''' </summary>
        Public Class XmlNodeName

            Public Shared ReadOnly Datas As String = "Datas"

            Public Shared ReadOnly CustomShapeFolder As String = "CustomShapeFolder"
            Public Shared ReadOnly CustomShape As String = "CustomShape"
            Public Shared ReadOnly MasterLayer As String = "MasterLayer"
            Public Shared ReadOnly MasterPrintTextHeight As String = "MasterPrintTextHeight"
            Public Shared ReadOnly MasterPrintLineWidth As String = "MasterPrintLineWidth"
            Public Shared ReadOnly QuickLayerSetting As String = "QuickLayerSetting"
            Public Shared ReadOnly StencilShapeFolder As String = "StencilShapeFolder"
            Public Shared ReadOnly StencilShape As String = "StencilShape"

        End Class


    End Module

End Namespace
