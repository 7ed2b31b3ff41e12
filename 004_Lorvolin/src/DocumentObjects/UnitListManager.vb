' Builds a parts list and refrigerant charge totals from the tubing systems held in
' _tubingSystems. UpdateUnitList walks each system in key order. It groups tube lengths into rows
' keyed by GetTubeKey or GetTubeKeyRenewal, and counts units, joints, valves and controllers into
' rows keyed by GetKey. GetaddCharge picks the per-tube charge, and GetRenewalTubeAddCharge looks
' renewal charges up in two tables that the constructor builds. Systems flagged IsUXEquipment1600
' are also split into a second, two-half set of lists and totals. UpdateUnitList only adds into
' the lists, so Clear and a refill of TubingSystems must come before each rebuild.
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects
    ''' <summary>
    ''' Keeps the input systems and every derived row list and total as shared instance state. The
    ''' lists and totals only describe the current systems after UpdateUnitList has run over them.
    ''' </summary>
    Public Class UnitListManager

#Region " プロパティ "
        'Function member variables.
        '-------------------
        '-------------------

        'Property member variables.
        '-------------------
        Protected _root As Root = Nothing
        ''' <summary>
        ''' Input systems. UpdateUnitList iterates the values in ascending list-key order. It
        ''' indexes per-system lengths and counts by each system's own Key, not by the list key.
        ''' </summary>
        Protected _tubingSystems As New SortedList(Of Integer, TubingSystem)
        ''' <summary>
        ''' Single row, created on first use, for tubes that join an outdoor unit in a system with
        ''' more than one outdoor unit. Its per-system length also includes the height of an UpDown
        ''' or Riser at the tube's outlet.
        ''' </summary>
        Protected _balancePipe As UnitListItem = Nothing
        ''' <summary>
        ''' Non-renewal tube rows keyed by GetTubeKey(tubeType, masterKey, addCharge). The same tube
        ''' master with two different add charges therefore gives two separate rows.
        ''' </summary>
        Protected _tubeList As New SortedList(Of Integer, UnitListItem)
        ''' <summary>
        ''' Renewal tube rows keyed by the digits of the renewal liquid pipe text. UpdateUnitList
        ''' adds 1 to the key for a PAC 25.4 pipe and 2 for the GHP_A1マルチ_リニューアル group, which keeps
        ''' those rows apart from the plain size row.
        ''' </summary>
        Protected _tubeListR As New SortedList(Of Integer, UnitListItem)
        ''' <summary>
        ''' Outdoor unit, indoor unit and ice storage rows keyed by GetKey(objectType, masterKey).
        ''' The object type in the upper digits stops an indoor and an outdoor master with the same
        ''' key from merging.
        ''' </summary>
        Protected _unitList As New SortedList(Of Integer, UnitListItem)
        ''' <summary>
        ''' Rows for branches, reducers, valves, kits, headers and HR boxes, all keyed by GetKey.
        ''' Regular and triple branches share one object type, so equal master keys land in one row.
        ''' </summary>
        Protected _jointList As New SortedList(Of Integer, UnitListItem)
        ''' <summary>
        ''' Controller rows keyed by GetKey with a fixed sub key per controller kind. Each row has
        ''' an empty model text and no LinkObject.
        ''' </summary>
        Protected _controllerList As New SortedList(Of Integer, UnitListItem)

        ''' <summary>
        ''' Sum of AdditionalChargeAmount over the non-renewal systems that have an outdoor unit
        ''' division. It is reset to zero at the start of each UpdateUnitList.
        ''' </summary>
        Protected _totalAddCharge As Double = 0
        ''' <summary>
        ''' After each system's pass this is set to _totalCharge minus _totalAddCharge, which
        ''' replaces whatever the mode branches added to it during that pass.
        ''' </summary>
        Protected _totalOtherCharge As Double = 0
        ''' <summary>
        ''' Renewal add charge: for each renewal system, the sum over renewal rows of that system's
        ''' length times its per-length charge.
        ''' </summary>
        Protected _totalAddChargeRenewal As Double = 0
        ''' <summary>
        ''' Renewal other charge, built from an indoor-unit formula or the system's additional or
        ''' initial amount, plus an outdoor-side remainder or a negative chargeless amount.
        ''' </summary>
        Protected _totalOtherChargeRenewal As Double = 0
        ''' <summary>
        ''' Running sum of CalcAddChargeResults(0).TotalAddCharge over all systems. TotalCharge
        ''' returns this value.
        ''' </summary>
        Private _totalCharge As Double = 0

        ''' <summary>
        ''' Renewal charge per unit length, keyed by pipe size formatted as 0.00. Lookups only match
        ''' keys in exactly that format. The 25.41 entry is reached only through the PAC shift in
        ''' GetRenewalTubeAddCharge.
        ''' </summary>
        Private _liquidGazArray As Dictionary(Of String, Decimal)
        ''' <summary>
        ''' Table for the GHPAseries charge type. Each key is 0.02 above a size in _liquidGazArray
        ''' (6.35 to 6.37, up to 25.4 to 25.42), which matches the +0.02 shift applied in
        ''' GetRenewalTubeAddCharge.
        ''' </summary>
        Private _liquidGazArray_GHPAseries As Dictionary(Of String, Decimal)

        ''' <summary>
        ''' Suffixes 1 and 2 hold the two halves of a system flagged IsUXEquipment1600. They are
        ''' filled from Eq1600Tubes1/2 and Eq1600Branches1/2, and by splitting the outdoor units by
        ''' their position.
        ''' </summary>
        Private _eq1600tubeList1 As New SortedList(Of Integer, UnitListItem)
        Private _eq1600tubeList2 As New SortedList(Of Integer, UnitListItem)
        Private _eq1600tubeListR1 As New SortedList(Of Integer, UnitListItem)
        Private _eq1600tubeListR2 As New SortedList(Of Integer, UnitListItem)
        Private _eq1600unitList1 As New SortedList(Of Integer, UnitListItem)
        Private _eq1600unitList2 As New SortedList(Of Integer, UnitListItem)
        Private _eq1600jointList1 As New SortedList(Of Integer, UnitListItem)
        Private _eq1600jointList2 As New SortedList(Of Integer, UnitListItem)
        ''' <summary>
        ''' The Eq1600 add-charge and total fields are reset at the start of every flagged system.
        ''' After UpdateUnitList they therefore describe the last flagged system in key order.
        ''' </summary>
        Private _eq1600totalAddCharge1 As Double = 0
        Private _eq1600totalOtherCharge1 As Double = 0
        Private _eq1600totalAddChargeRenewal1 As Double = 0
        Private _eq1600totalOtherChargeRenewal1 As Double = 0
        Private _eq1600totalCharge1 As Double = 0

        Private _eq1600totalAddCharge2 As Double = 0
        Private _eq1600totalOtherCharge2 As Double = 0
        Private _eq1600totalAddChargeRenewal2 As Double = 0
        Private _eq1600totalOtherChargeRenewal2 As Double = 0
        Private _eq1600totalCharge2 As Double = 0

        'Constructor,Destructor.
        '-------------------
        '↓(リニューアル)
        Public Sub New(ByVal root As Root)
            MyBase.New()

            ' _root is passed to every UnitListItem the class creates and supplies the text
            ' resources for row names.
            _root = root
            ' Both tables are built once per instance. Dictionary.Add throws on a duplicate key,
            ' so each size must format to a distinct string.
            _liquidGazArray = New Dictionary(Of String, Decimal)
            _liquidGazArray.Add(CDec(6.35).ToString("0.00"), CDec(0.026))
            _liquidGazArray.Add(CDec(9.52).ToString("0.00"), CDec(0.056))
            _liquidGazArray.Add(CDec(12.7).ToString("0.00"), CDec(0.128))
            _liquidGazArray.Add(CDec(15.88).ToString("0.00"), CDec(0.185))
            _liquidGazArray.Add(CDec(19.05).ToString("0.00"), CDec(0.259))
            _liquidGazArray.Add(CDec(22.22).ToString("0.00"), CDec(0.366))
            _liquidGazArray.Add(CDec(25.4).ToString("0.00"), CDec(0.456))
            ' This entry sits 0.01 above the 25.40 key. A PAC lookup for 25.40 is shifted onto it,
            ' so PAC pipes of that size get their own charge.
            _liquidGazArray.Add(CDbl(25.41).ToString("0.00"), CDec(0.49))
            ' ↓(外国向け対応)
            _liquidGazArray_GHPAseries = New Dictionary(Of String, Decimal)
            ' Keys here are formatted from Double rather than Decimal, but the 0.00 format gives
            ' the same key text, e.g. 12.72 becomes 12.72.
            _liquidGazArray_GHPAseries.Add(CDbl(6.37).ToString("0.00"), CDec(0.023))
            _liquidGazArray_GHPAseries.Add(CDbl(9.54).ToString("0.00"), CDec(0.05))
            _liquidGazArray_GHPAseries.Add(CDbl(12.72).ToString("0.00"), CDec(0.09))
            _liquidGazArray_GHPAseries.Add(CDbl(15.9).ToString("0.00"), CDec(0.135))
            _liquidGazArray_GHPAseries.Add(CDbl(19.07).ToString("0.00"), CDec(0.195))
            _liquidGazArray_GHPAseries.Add(CDbl(22.24).ToString("0.00"), CDec(0.28))
            _liquidGazArray_GHPAseries.Add(CDbl(25.42).ToString("0.00"), CDec(0.355))
            ' ↑(外国向け対応)
            '↑(リニューアル)
        End Sub 'New

        '/// <summary>データを消去する</summary>
        Public Sub Clear()
            ' Empties the input systems and every row list, including both Eq1600 halves. The
            ' totals and _balancePipe are not touched here, and UpdateUnitList resets the main
            ' totals itself. Systems must be added again through TubingSystems before the next
            ' UpdateUnitList.
            _tubingSystems.Clear()

            _tubeList.Clear()
            _tubeListR.Clear()
            _jointList.Clear()
            _unitList.Clear()
            _controllerList.Clear()
            _eq1600tubeList1.Clear()
            _eq1600tubeList2.Clear()
            _eq1600tubeListR1.Clear()
            _eq1600tubeListR2.Clear()
            _eq1600unitList1.Clear()
            _eq1600unitList2.Clear()
            _eq1600jointList1.Clear()
            _eq1600jointList2.Clear()
        End Sub

        ''' <summary>冷媒系統リストの取得</summary>
        ''' <value>冷媒系統リスト</value>
        ''' <remarks></remarks>
        Public ReadOnly Property TubingSystems() As SortedList(Of Integer, TubingSystem)
            Get
                ' Returns the live list object that UpdateUnitList reads. Callers fill the list
                ' through this property.
                Return _tubingSystems
            End Get
        End Property

        ''' <summary>バランス管の取得</summary>
        ''' <value>バランス</value>
        ''' <remarks></remarks>
        Public ReadOnly Property BalancePipe() As UnitListItem
            Get
                ' Stays Nothing until UpdateUnitList meets a tube joined to an outdoor unit in a
                ' system with more than one outdoor unit.
                Return _balancePipe
            End Get
        End Property

        ''' <summary>配管リストの取得</summary>
        ''' <value>配管リスト</value>
        ''' <remarks></remarks>
        Public ReadOnly Property TubeList() As SortedList(Of Integer, UnitListItem)
            Get
                ' Each row carries per-system Length and AddCharge values indexed by the system's
                ' Key.
                Return _tubeList
            End Get
        End Property

        ''' <summary>配管リストの取得</summary>
        ''' <value>配管リスト</value>
        ''' <remarks></remarks>
        Public ReadOnly Property TubeListRenewal() As SortedList(Of Integer, UnitListItem)
            Get
                ' Rows are keyed by GetTubeKeyRenewal plus the PAC or GHP offset, and their name
                ' text is the numeric key itself.
                Return _tubeListR
            End Get
        End Property

        ''' <summary>ユニットリストの取得</summary>
        ''' <value>ユニットリスト</value>
        ''' <remarks></remarks>
        Public ReadOnly Property UnitList() As SortedList(Of Integer, UnitListItem)
            Get
                Return _unitList
            End Get
        End Property

        ''' <summary>継手類リストの取得</summary>
        ''' <value>継手類リスト</value>
        ''' <remarks></remarks>
        Public ReadOnly Property JointList() As SortedList(Of Integer, UnitListItem)
            Get
                Return _jointList
            End Get
        End Property

        ''' <summary>コントローラーリストの取得</summary>
        ''' <value>コントローラーリスト</value>
        ''' <remarks></remarks>
        Public ReadOnly Property ControllerList() As SortedList(Of Integer, UnitListItem)
            Get
                Return _controllerList
            End Get
        End Property

        ''' <summary>
        ''' The Eq1600 properties return the live half-lists filled for systems with
        ''' IsUXEquipment1600. Each list keeps the same key scheme as its undivided counterpart.
        ''' </summary>
        Public ReadOnly Property Eq1600TubeList1() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600tubeList1
            End Get
        End Property

        Public ReadOnly Property Eq1600TubeList2() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600tubeList2
            End Get
        End Property
        Public ReadOnly Property Eq1600TubeListR1() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600tubeListR1
            End Get
        End Property

        Public ReadOnly Property Eq1600TubeListR2() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600tubeListR2
            End Get
        End Property
        Public ReadOnly Property Eq1600UnitList1() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600unitList1
            End Get
        End Property
        Public ReadOnly Property Eq1600UnitList2() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600unitList2
            End Get
        End Property
        Public ReadOnly Property Eq1600JointList1() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600jointList1
            End Get
        End Property
        Public ReadOnly Property Eq1600JointList2() As SortedList(Of Integer, UnitListItem)
            Get
                Return _eq1600jointList2
            End Get
        End Property

        ''' <summary>
        ''' Removes the decimal point and converts the rest to an integer, e.g. 12.70 gives 1270 and
        ''' 9.52 gives 952. The text must be numeric; UpdateUnitList checks IsNumeric before
        ''' calling.
        ''' </summary>
        Public Function GetTubeKeyRenewal(ByVal tb As Tube) As Integer
            Return CInt(tb.RenewalLiquidPipe.Replace(".", ""))
        End Function

        ''' <summary>
        ''' Returns the renewal charge per unit length for a pipe size, or 0 if no table entry
        ''' matches. PAC and other types read _liquidGazArray, and GHPAseries reads the GHP table.
        ''' The size text must already be in 0.00 form, e.g. 12.7 finds nothing while 12.70 finds
        ''' 0.128.
        ''' </summary>
        Public Function GetRenewalTubeAddCharge(ByVal liquidPipeSize As String, Optional ByVal addChargeType As AddChargeTypes = AddChargeTypes.othere) As Double
            Dim genreKey As String = liquidPipeSize
            ' The check compares strings, so only the exact text 25.40 is shifted. It becomes
            ' 25.41, which gives 0.49 instead of the 25.40 value.
            If genreKey = CDec(25.4).ToString("0.00") And addChargeType = AddChargeTypes.PAC Then
                genreKey = (CDec(liquidPipeSize) + 0.01).ToString("0.00")
            ElseIf addChargeType = AddChargeTypes.GHPAseries Then
                genreKey = (CDec(liquidPipeSize) + 0.02).ToString("0.00")
            End If
            ' The table is chosen by type alone. A PAC size other than 25.40 falls through to the
            ' main table unchanged.
            If addChargeType = AddChargeTypes.GHPAseries Then
                If _liquidGazArray_GHPAseries.ContainsKey(genreKey) Then
                    Return CDbl(_liquidGazArray_GHPAseries(genreKey))
                End If
            Else
                If _liquidGazArray.ContainsKey(genreKey) Then
                    Return CDbl(_liquidGazArray(genreKey))
                End If
            End If
            ' Unknown sizes give a zero charge rather than an error, so a mistyped pipe size
            ' silently adds nothing to the renewal totals.
            Return 0.0#
        End Function

        ''' <summary>ユニットリストの更新</summary>
        ''' <remarks></remarks>
        Public Overridable Sub UpdateUnitList()
            ' One pass per system fills the row lists and totals. Tube lengths come first, then
            ' the charge totals, then unit, joint and controller counts, and finally the Eq1600
            ' split. The key variable is reused by every section.
            Dim key As Integer = 0
            ' Records for each system Key whether any size-upped tube was seen. GetaddCharge and
            ' the Eq1600 tube loops set it to True.
            Dim sizeUppedSystems As New Dictionary(Of Integer, Boolean)

            ' These totals start from zero on every call. The row lists are not emptied here,
            ' which is why Clear must come first.
            _totalAddCharge = 0
            _totalAddChargeRenewal = 0
            _totalOtherChargeRenewal = 0

            '' Non Renewal Product
            _totalCharge = 0

            For Each ts As TubingSystem In _tubingSystems.Values
                ' Dictionary.Add throws if two systems in the list share the same Key.
                sizeUppedSystems.Add(ts.Key, False)

                Dim charges As TubingSystem.AddChargeResult = Nothing

                ' Tube lengths and add charges are only tallied for systems with an outdoor unit
                ' division. Without one, only the charge and count sections run.
                If ts.OutdoorUnitDivision IsNot Nothing Then
                    If ts.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                        For Each tb As Tube In ts.Tubes
                            ' Tubes whose renewal liquid pipe text is empty or not numeric are
                            ' skipped entirely in the renewal tally.
                            If tb.RenewalLiquidPipe.Length > 0 Then
                                If IsNumeric(tb.RenewalLiquidPipe) Then
                                    key = GetTubeKeyRenewal(tb)
                                    ' This is a numeric comparison, so 25.4 and 25.40 both match.
                                    ' For example, 25.40 on a PAC system gives key 2540 + 1 =
                                    ' 2541, and 12.70 in the GHP renewal group gives 1270 + 2 =
                                    ' 1272.
                                    If CDec(tb.RenewalLiquidPipe) = CDec(25.4) And ts.OutdoorUnitDivision.Type = EnergyTypes.PAC Then
                                        key = key + 1
                                    ElseIf ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル Then
                                        key = key + 2
                                    End If
                                    Dim text As String = tb.RenewalLiquidPipe
                                    If Not _tubeListR.ContainsKey(key) Then
                                        ' A new row uses the key digits as its name and the pipe
                                        ' text as its model text.
                                        _tubeListR.Add(key, New UnitListItem(key.ToString, text, _root))
                                    End If
                                    ' Lengths of all tubes with the same key add up per system,
                                    ' e.g. tubes of 10 and 5 give 15.
                                    _tubeListR(key).Length(ts.Key) += tb.Length

                                    ' The charge type follows the same PAC / GHP test as the key
                                    ' offset, so each offset row reads its matching table entry.
                                    Dim tt As AddChargeTypes = AddChargeTypes.othere

                                    If ts.OutdoorUnitDivision.Type = EnergyTypes.PAC Then
                                        tt = AddChargeTypes.PAC
                                    ElseIf ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル Then
                                        tt = AddChargeTypes.GHPAseries
                                    End If

                                    ' The per-length charge is assigned, not added. Every tube in
                                    ' the same row and system gives the same value, so repeating
                                    ' it is harmless.
                                    _tubeListR(key).AddCharge(ts.Key) = GetRenewalTubeAddCharge(tb.RenewalLiquidPipe, tt)
                                End If
                            End If
                        Next

                        ' Sums length times charge over every renewal row for this system, e.g. 15
                        ' of 12.70 at 0.128 adds 1.92 to the renewal add charge.
                        For Each kv As UnitListItem In _tubeListR.Values
                            _totalAddChargeRenewal += kv.Length(ts.Key) * kv.AddCharge(ts.Key)
                        Next kv
                    Else
                        For Each tb As Tube In ts.Tubes
                            If tb.Master IsNot Nothing Then
                                ' Only tubes attached to an outdoor unit, in systems with two or
                                ' more outdoor units, count toward the balance pipe.
                                If ts.OutdoorUnits.Count > 1 AndAlso tb.IsConnectOutdoorUnit Then
                                    If _balancePipe Is Nothing Then
                                        _balancePipe = New UnitListItem("", "", _root)
                                    End If
                                    _balancePipe.Length(ts.Key) += tb.Length
                                    ' The vertical run of an UpDown or Riser at the tube's outlet
                                    ' is added as an absolute value, so downward runs still
                                    ' lengthen the pipe.
                                    If tb.OutItems.Count > 0 Then
                                        If TypeOf tb.OutItems(0) Is UpDown Then
                                            _balancePipe.Length(ts.Key) += Math.Abs(DirectCast(tb.OutItems(0), UpDown).UpDownHeight)
                                        ElseIf TypeOf tb.OutItems(0) Is Riser Then
                                            _balancePipe.Length(ts.Key) += Math.Abs(DirectCast(tb.OutItems(0), Riser).GetBetweenRiserHeight)
                                        End If
                                    End If
                                End If

                                ' The charge chosen by GetaddCharge becomes the lowest three
                                ' digits of the row key and is also stored per system, divided by
                                ' 1000, e.g. 185 gives 0.185.
                                Dim addCharge As Integer = GetaddCharge(ts, tb, sizeUppedSystems)
                                key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                If Not _tubeList.ContainsKey(key) Then
                                    _tubeList.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                    _tubeList(key).LinkObject = tb.Master
                                End If
                                _tubeList(key).Length(ts.Key) += tb.Length
                                _tubeList(key).AddCharge(ts.Key) = addCharge / 1000.0#
                            End If
                        Next

                        ' Inside risers add their vertical lengths to the row of the tube they
                        ' join, using the same key rules as plain tubes.
                        For Each rs As Riser In ts.Risers
                            If rs.IsInsideRiser Then
                                ' With a reducer the riser is split: the upstream length goes to
                                ' the inlet tube's row, and the downstream length goes to the row
                                ' of the tube leaving the connected riser.
                                If rs.HasReducer Then
                                    If rs.InItems.Count > 0 AndAlso TypeOf rs.InItems(0) Is Tube Then
                                        Dim tb As Tube = DirectCast(rs.InItems(0), Tube)
                                        If tb.Master IsNot Nothing Then
                                            Dim addCharge As Integer = GetaddCharge(ts, tb, sizeUppedSystems)
                                            key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                            If Not _tubeList.ContainsKey(key) Then
                                                _tubeList.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                                _tubeList(key).LinkObject = tb.Master
                                            End If
                                            _tubeList(key).Length(ts.Key) += rs.UpStreamLength
                                        End If
                                    End If
                                    Dim connectedRiser As Riser = rs.ConnectedRiser
                                    If connectedRiser.OutItems.Count > 0 AndAlso TypeOf connectedRiser.OutItems(0) Is Tube Then
                                        Dim tb As Tube = DirectCast(connectedRiser.OutItems(0), Tube)
                                        If tb.Master IsNot Nothing Then
                                            Dim addCharge As Integer = GetaddCharge(ts, tb, sizeUppedSystems)
                                            key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                            If Not _tubeList.ContainsKey(key) Then
                                                _tubeList.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                                _tubeList(key).LinkObject = tb.Master
                                            End If
                                            _tubeList(key).Length(ts.Key) += rs.DownStreamLength
                                        End If
                                    End If
                                Else
                                    ' Without a reducer only one tube is used, the inlet tube if
                                    ' there is one, otherwise the outlet tube of the connected
                                    ' riser. That tube's row gets the height between the risers.
                                    Dim tb As Tube = Nothing
                                    If rs.InItems.Count > 0 AndAlso TypeOf rs.InItems(0) Is Tube Then
                                        tb = DirectCast(rs.InItems(0), Tube)
                                    Else
                                        Dim connectedRiser As Riser = rs.ConnectedRiser
                                        If connectedRiser.OutItems.Count > 0 AndAlso TypeOf connectedRiser.OutItems(0) Is Tube Then
                                            tb = DirectCast(connectedRiser.OutItems(0), Tube)
                                        End If
                                    End If

                                    If tb IsNot Nothing AndAlso tb.Master IsNot Nothing Then
                                        Dim addCharge As Integer = GetaddCharge(ts, tb, sizeUppedSystems)
                                        key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                        If Not _tubeList.ContainsKey(key) Then
                                            _tubeList.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                            _tubeList(key).LinkObject = tb.Master
                                        End If
                                        _tubeList(key).Length(ts.Key) += rs.GetBetweenRiserHeight
                                    End If
                                End If
                            End If
                        Next

                        ' UpDowns follow the same scheme as inside risers, but the outlet tube is
                        ' read from the UpDown itself.
                        For Each ud As UpDown In ts.UpDowns
                            If ud.HasReducer Then
                                If ud.InItems.Count > 0 AndAlso TypeOf ud.InItems(0) Is Tube Then
                                    Dim tb As Tube = DirectCast(ud.InItems(0), Tube)
                                    If tb.Master IsNot Nothing Then
                                        Dim addCharge As Integer = GetaddCharge(ts, tb, sizeUppedSystems)
                                        key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                        If Not _tubeList.ContainsKey(key) Then
                                            _tubeList.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                            _tubeList(key).LinkObject = tb.Master
                                        End If
                                        _tubeList(key).Length(ts.Key) += ud.UpStreamLength
                                    End If
                                End If
                                If ud.OutItems.Count > 0 AndAlso TypeOf ud.OutItems(0) Is Tube Then
                                    Dim tb As Tube = DirectCast(ud.OutItems(0), Tube)
                                    If tb.Master IsNot Nothing Then
                                        Dim addCharge As Integer = GetaddCharge(ts, tb, sizeUppedSystems)
                                        key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                        If Not _tubeList.ContainsKey(key) Then
                                            _tubeList.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                            _tubeList(key).LinkObject = tb.Master
                                        End If
                                        _tubeList(key).Length(ts.Key) += ud.DownStreamLength
                                    End If
                                End If
                            Else
                                Dim tb As Tube = Nothing
                                If ud.InItems.Count > 0 AndAlso TypeOf ud.InItems(0) Is Tube Then
                                    tb = DirectCast(ud.InItems(0), Tube)
                                ElseIf ud.OutItems.Count > 0 AndAlso TypeOf ud.OutItems(0) Is Tube Then
                                    tb = DirectCast(ud.OutItems(0), Tube)
                                End If

                                If tb IsNot Nothing AndAlso tb.Master IsNot Nothing Then
                                    Dim addCharge As Integer = GetaddCharge(ts, tb, sizeUppedSystems)
                                    key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                    If Not _tubeList.ContainsKey(key) Then
                                        _tubeList.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                        _tubeList(key).LinkObject = tb.Master
                                    End If
                                    ' The height is taken as an absolute value because an UpDown
                                    ' height can be negative for downward runs.
                                    _tubeList(key).Length(ts.Key) += Math.Abs(ud.UpDownHeight)
                                End If
                            End If
                        Next

                        ' Added once per non-renewal system with a division, after its tubes are
                        ' tallied.
                        _totalAddCharge += ts.AdditionalChargeAmount
                    End If
                End If

                ' Holds this system's own share of the renewal other charge, because
                ' _totalOtherChargeRenewal also holds earlier systems.
                Dim buf As Double = 0.0#

                If ts.OperationMode = OperationModeKeys.リニューアル Then
                    'バージョン未反映箇所
                    If ts.OutdoorUnitDivision IsNot Nothing Then
                        Select Case ts.OutdoorUnitDivision.GroupKey
                            Case Is = OutdoorUnitGroupKeys.PAC_E形グリーンマルチ, OutdoorUnitGroupKeys.PAC_E形グリーンマルチ_リニューアル, OutdoorUnitGroupKeys.PAC_UX4_2WAY, OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル, OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル, OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル, OutdoorUnitGroupKeys.PAC_UX5_2WAY, OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, OutdoorUnitGroupKeys.PAC_UXPR5_2WAY, OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル, OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル, OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル, OutdoorUnitGroupKeys.PAC_UX4_設備用, OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル

                                ' The indoor formula is 0.1 times the sum of UnitSize/10 over
                                ' indoor units, plus 0.3. E.g. sizes 28 and 56 give 8.4, so 0.84 +
                                ' 0.3 = 1.14.
                                Dim unit As Decimal = 0
                                For Each iu As IndoorUnit In ts.IndoorUnits
                                    unit += CDec(iu.Master.UnitSize / 10)
                                Next
                                _totalOtherChargeRenewal += 0.1 * CDbl(unit) + 0.3
                                buf += 0.1 * CDbl(unit) + 0.3

                            Case Else
                                ' For other groups, the additional refrigerant amount is used when
                                ' it is positive; otherwise the initial charge amount is used.
                                Dim addr As Double = ts.AdditionalRefrigerantAmount

                                If addr > 0 Then
                                    _totalOtherChargeRenewal += addr
                                    buf += addr
                                Else
                                    _totalOtherChargeRenewal += ts.InitialChargeAmount
                                    buf += ts.InitialChargeAmount
                                End If
                        End Select

                        ' The PAC_UL4_標準ビル用マルチ_リニューアル group adds no outdoor-side amount. Every
                        ' other group adds the value computed below.
                        Select Case ts.OutdoorUnitDivision.GroupKey
                            Case Is = OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル
                            Case Else
                                Dim other As Double = 0.0#
                                ' With chargeless refrigerant and more than one indoor unit, the
                                ' outdoor-side amount is a negative deduction taken from the Twin
                                ' or OverTriple value.
                                If ts.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant AndAlso ts.IndoorUnits.Count > 1 Then
                                    other = 0
                                    Select Case ts.IndoorUnits.Count
                                        Case 1
                                            other = ts.OutdoorUnits.Typical.Master.ChargelessRefrigerantSingle
                                        Case 2
                                            other = ts.OutdoorUnits.Typical.Master.ChargelessRefrigerantTwin
                                        Case Else
                                            other = ts.OutdoorUnits.Typical.Master.ChargelessRefrigerantOverTriple
                                    End Select

                                    ' The master value is divided by 1000 and negated, e.g. 500
                                    ' becomes -0.5.
                                    other = (other / 1000.0#) * -1
                                Else
                                    Dim addr As Double = ts.AdditionalRefrigerantAmountOfOutdoorUnit
                                    If addr > 0 Then
                                        other = addr
                                    Else
                                        other = ts.InitialChargeAmount
                                    End If
                                End If

                                ' This repeats the chargeless test. Whenever it fails, the value
                                ' picked above is replaced by the remainder:
                                ' GetRefrigerantAmount(True, 0) minus buf and minus this system's
                                ' AdditionalChargeAmount.
                                If ts.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant And ts.IndoorUnits.Count > 1 Then
                                Else
                                    other = ts.GetRefrigerantAmount(True, 0) - buf - ts.AdditionalChargeAmount
                                End If

                                _totalOtherChargeRenewal += other
                        End Select
                    End If
                Else
                    ' Non-renewal systems with a division add the indoor formula only for the
                    ' listed groups; all other groups add nothing here.
                    If ts.OutdoorUnitDivision IsNot Nothing Then
                        Select Case ts.OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.PAC_E形グリーンマルチ, OutdoorUnitGroupKeys.PAC_UX4_2WAY, OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル, OutdoorUnitGroupKeys.PAC_UX5_2WAY, OutdoorUnitGroupKeys.PAC_UXPR5_2WAY, OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル, OutdoorUnitGroupKeys.PAC_UX4_設備用
                                Dim unit As Decimal = 0
                                For Each iu As IndoorUnit In ts.IndoorUnits
                                    unit += CDec(iu.Master.UnitSize / 10)
                                Next

                                ' Pattern key 0 uses the same 0.1 × sum(UnitSize/10) + 0.3 formula
                                ' as renewal. Any other pattern key uses the system's own
                                ' GetIndoorUnitRefrigerantAmount.
                                If ts.OutdoorUnitDivision.IndoorUnitCorrectionRefrigerantAmountPatternKey = 0 Then
                                    _totalOtherCharge += 0.1 * CDbl(unit) + 0.3
                                Else
                                    _totalOtherCharge += CDbl(ts.GetIndoorUnitRefrigerantAmount)
                                End If

                        End Select
                    Else
                        ' A system without a division adds its additional amount when it is
                        ' positive, or else its initial charge.
                        Dim addr As Double = ts.AdditionalRefrigerantAmount

                        If addr > 0 Then
                            _totalOtherCharge += addr
                        Else
                            _totalOtherCharge += ts.InitialChargeAmount
                        End If
                    End If
                End If

                charges = ts.CalcAddChargeResults(0)
                _totalCharge += charges.TotalAddCharge


                ' Units
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                ' Outdoor Unit
                For Each uou As OutdoorUnit In ts.OutdoorUnits
                    ' Each outdoor unit with a master adds one to its row's count for this system.
                    ' Units without a master are not listed.
                    If uou.Master IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.室外機, uou.Master.Key)
                        If Not _unitList.ContainsKey(key) Then
                            _unitList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機), uou.Master.ModelName, _root))
                            _unitList(key).LinkObject = uou.Master
                        End If
                        _unitList(key).Increment(ts.Key)
                    End If
                Next

                ' Cleanless PipingKit
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    ' Cleanless piping kits are only listed in the 国内 application mode. IsNaizo on
                    ' the model name chooses between the two object types, so the same master key
                    ' can appear under either one.
                    For Each fe As CleanlessPipingKit In ts.CleanlessPipingKits
                        If fe.Master IsNot Nothing Then
                            If FixedDatas.CleanlessPipingKits.IsNaizo(fe.Master.ModelName) = True Then
                                key = GetKey(ObjectTypeKeys.内蔵式洗浄レス配管キット, fe.Master.Key)
                            Else
                                key = GetKey(ObjectTypeKeys.洗浄レス配管キット, fe.Master.Key)
                            End If
                            If Not _jointList.ContainsKey(key) Then
                                _jointList.Add(key, New UnitListItem(fe.Master.DivisionName, fe.Master.ModelName, _root))
                                _jointList(key).LinkObject = fe.Master
                            End If
                            _jointList(key).Increment(ts.Key)
                        End If
                    Next
                End If

                ' Indoor units take their row name from the master's division text, while outdoor
                ' units use a fixed text resource.
                For Each uiu As IndoorUnit In ts.IndoorUnits
                    If uiu.Master IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.室内機, uiu.Master.Key)
                        If Not _unitList.ContainsKey(key) Then
                            _unitList.Add(key, New UnitListItem(uiu.Master.Division.Text, uiu.Master.ModelName, _root))
                            _unitList(key).LinkObject = uiu.Master
                        End If
                        _unitList(key).Increment(ts.Key)
                    End If
                Next

                ' Ice thermal storage units get their own object type, so they never merge with
                ' indoor or outdoor rows.
                For Each ts0 As IceThermalStorageUnit In ts.IceThermalStorageUnits
                    If ts0.Master IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.氷蓄熱ユニット, ts0.Master.Key)
                        If Not _unitList.ContainsKey(key) Then
                            _unitList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽), ts0.Master.ModelName, _root))
                            _unitList(key).LinkObject = ts0.Master
                        End If
                        _unitList(key).Increment(ts.Key)
                    End If
                Next

                ' Joint
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                For Each ju As Branch In ts.Branches
                    ' Each branch with a master adds one to its row for this system.
                    If ju.Master IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.分岐菅, ju.Master.Key)
                        If Not _jointList.ContainsKey(key) Then
                            _jointList.Add(key, New UnitListItem(ju.Master.DivisionName, ju.Master.ModelName, _root))
                            _jointList(key).LinkObject = ju.Master
                        End If
                        _jointList(key).Increment(ts.Key)
                    End If
                Next

                ' Triple branches use the same 分岐菅 object type as branches, so a triple branch and
                ' a branch sharing a master key are counted in one row.
                For Each tju As TripleBranch In ts.TripleBranches
                    If tju.Master IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.分岐菅, tju.Master.Key)
                        If Not _jointList.ContainsKey(key) Then
                            _jointList.Add(key, New UnitListItem(tju.Master.DivisionName, tju.Master.ModelName, _root))
                            _jointList(key).LinkObject = tju.Master
                        End If
                        _jointList(key).Increment(ts.Key)
                    End If
                Next

                ' Every reducer, whatever its size, goes to one row with fixed sub key 1 and a
                ' locally-procured model text. Inside risers and UpDowns with reducers add to the
                ' same row below.
                For Each jer As Reducer In ts.Reducers
                    key = GetKey(ObjectTypeKeys.レデューサー, 1)
                    If Not _jointList.ContainsKey(key) Then
                        _jointList.Add(key, New UnitListItem(ts.Root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー), ts.Root.TextManager.GetText(TextResourceKeys.現地手配), _root))
                        _jointList(key).LinkObject = Nothing 'ObjectLink
                    End If
                    _jointList(key).Increment(ts.Key)
                Next

                For Each rs As Riser In ts.Risers
                    If rs.IsInsideRiser Then
                        If rs.HasReducer Then
                            key = GetKey(ObjectTypeKeys.レデューサー, 1)
                            If Not _jointList.ContainsKey(key) Then
                                _jointList.Add(key, New UnitListItem(ts.Root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー), ts.Root.TextManager.GetText(TextResourceKeys.現地手配), _root))
                                _jointList(key).LinkObject = Nothing 'ObjectLink
                            End If
                            _jointList(key).Increment(ts.Key)
                        End If
                    End If
                Next

                For Each ud As UpDown In ts.UpDowns
                    If ud.HasReducer Then
                        key = GetKey(ObjectTypeKeys.レデューサー, 1)
                        If Not _jointList.ContainsKey(key) Then
                            _jointList.Add(key, New UnitListItem(ts.Root.TextManager.GetText(TextResourceKeys.オブジェクト_レデューサー), ts.Root.TextManager.GetText(TextResourceKeys.現地手配), _root))
                            _jointList(key).LinkObject = Nothing 'ObjectLink
                        End If
                        _jointList(key).Increment(ts.Key)
                    End If
                Next


                ' A solenoid valve master with Count above 1 is listed as up to two component
                ' valves found by ReferKey1 and ReferKey2. Two branches are derived for it as
                ' well. Otherwise the valve master itself is listed.
                For Each sv As SolenoidValve In ts.SolenoidValves
                    If sv.Master IsNot Nothing Then
                        If sv.Master.Count > 1 Then
                            Dim FixedBranch As Lorvolin.FixedDataObjects.FixedSolenoidValve = Nothing
                            ' A refer key not found in FixedDatas.SolenoidValves simply adds no
                            ' row.
                            If FixedDatas.SolenoidValves.Contains(sv.Master.ReferKey1) Then
                                FixedBranch = FixedDatas.SolenoidValves.Item(sv.Master.ReferKey1)
                                key = GetKey(ObjectTypeKeys.電磁弁, FixedBranch.Key)
                                If Not _jointList.ContainsKey(key) Then
                                    _jointList.Add(key, New UnitListItem(FixedBranch.DivisionName, FixedBranch.ModelName, _root))
                                    _jointList(key).LinkObject = FixedBranch
                                End If
                                _jointList(key).Increment(ts.Key)
                            End If
                            If FixedDatas.SolenoidValves.Contains(sv.Master.ReferKey2) Then
                                FixedBranch = FixedDatas.SolenoidValves.Item(sv.Master.ReferKey2)
                                key = GetKey(ObjectTypeKeys.電磁弁, FixedBranch.Key)
                                If Not _jointList.ContainsKey(key) Then
                                    _jointList.Add(key, New UnitListItem(FixedBranch.DivisionName, FixedBranch.ModelName, _root))
                                    _jointList(key).LinkObject = FixedBranch
                                End If
                                _jointList(key).Increment(ts.Key)
                            End If

                            ' The branch pair comes from the indoor unit at the end of the valve's
                            ' outlet tube. If that chain is broken, both branches stay Nothing
                            ' unless the sizing fallback below fills them.
                            If sv.OutItems.Count > 0 AndAlso TypeOf sv.OutItems(0) Is Tube Then
                                Dim FixedBranchs As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                                Dim FixedBranchg As Lorvolin.FixedDataObjects.FixedBranch = Nothing

                                Dim tb As Tube = DirectCast(sv.OutItems(0), Tube)

                                If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is IndoorUnit Then
                                    Dim indoor As IndoorUnit = DirectCast(tb.OutItems(0), IndoorUnit)
                                    If indoor.Master IsNot Nothing Then
                                        Dim addCharge1 As Integer = 0
                                        Dim addCharge2 As Integer = 0

                                        '2008 はAdd Branch フラグ。TS見て分岐菅を変えるため。

                                        Dim newFlag As Boolean = (ts.UseNewBranchFlag AndAlso ts.OutdoorUnitDivision IsNot Nothing AndAlso ts.OutdoorUnitDivision.NewBranchFlag)


                                        ' Three-way divisions read the GetAddBranchKey21/22 pair,
                                        ' others the 11/12 pair. Keys missing from
                                        ' FixedDatas.Branches leave that branch Nothing.
                                        If ts.OutdoorUnitDivision IsNot Nothing AndAlso ts.OutdoorUnitDivision.Is3way Then
                                            addCharge1 = indoor.Master.GetAddBranchKey21(newFlag)
                                            addCharge2 = indoor.Master.GetAddBranchKey22(newFlag)
                                        Else
                                            addCharge1 = indoor.Master.GetAddBranchKey11(newFlag)
                                            addCharge2 = indoor.Master.GetAddBranchKey12(newFlag)
                                        End If

                                        If FixedDatas.Branches.Contains(addCharge1) Then
                                            FixedBranchs = FixedDatas.Branches.Item(addCharge1)
                                        End If
                                        If FixedDatas.Branches.Contains(addCharge2) Then
                                            FixedBranchg = FixedDatas.Branches.Item(addCharge2)
                                        End If
                                    End If
                                End If


                                ' The fallback sizing only runs when the valve has an inlet tube,
                                ' so a valve without one can end with fewer than two branch rows.
                                If sv.InItems.Count > 0 AndAlso TypeOf sv.InItems(0) Is Tube Then
                                    Dim tb2 As Tube = DirectCast(sv.InItems(0), Tube)
                                    If FixedBranchs Is Nothing Then
                                        'CS or FS
                                        'branch作る
                                        Dim br As New Branch
                                        ' A temporary Branch is built with the inlet tube as its
                                        ' single input and twice as its outputs. SetBranchSize
                                        ' then picks a branch for the capacity of the indoor units
                                        ' below the valve.
                                        Dim capacity As Double = ts.Connection.GetBottomConnectedIndoorUnitsCapacity(sv, False, Nothing)
                                        br.IsConnectOutdoorUnit = False
                                        br.InItems.Add(tb2)
                                        br.OutItems.Add(tb2)
                                        br.OutItems.Add(tb2)
                                        FixedBranchs = ts.SetBranchSize(capacity, br)
                                    End If


                                    ' The second fallback branch is built around the outlet tube
                                    ' instead of the inlet tube, but with the same capacity.
                                    If FixedBranchg Is Nothing Then
                                        Dim br As New Branch
                                        Dim capacity As Double = ts.Connection.GetBottomConnectedIndoorUnitsCapacity(sv, False, Nothing)
                                        br.IsConnectOutdoorUnit = False
                                        br.InItems.Add(tb)
                                        br.OutItems.Add(tb)
                                        br.OutItems.Add(tb)
                                        FixedBranchg = ts.SetBranchSize(capacity, br)
                                    End If


                                End If

                                ' Each branch found or sized adds one to its 分岐菅 row, so it merges
                                ' with ordinary branches that have the same key.
                                If FixedBranchs IsNot Nothing Then
                                    key = GetKey(ObjectTypeKeys.分岐菅, FixedBranchs.Key)
                                    If Not _jointList.ContainsKey(key) Then
                                        _jointList.Add(key, New UnitListItem(FixedBranchs.DivisionName, FixedBranchs.ModelName, _root))
                                        _jointList(key).LinkObject = FixedBranchs
                                    End If
                                    _jointList(key).Increment(ts.Key)
                                End If
                                If FixedBranchg IsNot Nothing Then
                                    key = GetKey(ObjectTypeKeys.分岐菅, FixedBranchg.Key)
                                    If Not _jointList.ContainsKey(key) Then
                                        _jointList.Add(key, New UnitListItem(FixedBranchg.DivisionName, FixedBranchg.ModelName, _root))
                                        _jointList(key).LinkObject = FixedBranchg
                                    End If
                                    _jointList(key).Increment(ts.Key)
                                End If


                            End If
                        Else
                            ' A valve master with Count of 1 or less is listed directly by its own
                            ' key.
                            key = GetKey(ObjectTypeKeys.電磁弁, sv.Master.Key)
                            If Not _jointList.ContainsKey(key) Then
                                _jointList.Add(key, New UnitListItem(sv.Master.DivisionName, sv.Master.ModelName, _root))
                                _jointList(key).LinkObject = sv.Master
                            End If
                            _jointList(key).Increment(ts.Key)
                        End If
                    End If
                Next

                ' Safety shutoff valve kits are only listed in the 国内 mode. They follow the
                ' solenoid valve scheme but have no fallback branch sizing, so a missing branch
                ' key just adds no row.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    For Each sk As SafetyShutoffValveKit In ts.SafetyShutoffValveKits
                        If sk.Master IsNot Nothing Then
                            If sk.Master.Count > 1 Then
                                Dim FixedBranch As Lorvolin.FixedDataObjects.FixedSafetyShutoffValveKit = Nothing
                                If FixedDatas.SafetyShutoffValveKits.Contains(sk.Master.ReferKey1) Then
                                    FixedBranch = FixedDatas.SafetyShutoffValveKits.Item(sk.Master.ReferKey1)
                                    key = GetKey(ObjectTypeKeys.安全しゃ断弁キット, FixedBranch.Key)
                                    If Not _jointList.ContainsKey(key) Then
                                        _jointList.Add(key, New UnitListItem(FixedBranch.DivisionName, FixedBranch.ModelName, _root))
                                        _jointList(key).LinkObject = FixedBranch
                                    End If
                                    _jointList(key).Increment(ts.Key)
                                End If
                                If FixedDatas.SafetyShutoffValveKits.Contains(sk.Master.ReferKey2) Then
                                    FixedBranch = FixedDatas.SafetyShutoffValveKits.Item(sk.Master.ReferKey2)
                                    key = GetKey(ObjectTypeKeys.安全しゃ断弁キット, FixedBranch.Key)
                                    If Not _jointList.ContainsKey(key) Then
                                        _jointList.Add(key, New UnitListItem(FixedBranch.DivisionName, FixedBranch.ModelName, _root))
                                        _jointList(key).LinkObject = FixedBranch
                                    End If
                                    _jointList(key).Increment(ts.Key)
                                End If

                                If sk.OutItems.Count > 0 AndAlso TypeOf sk.OutItems(0) Is Tube Then

                                    Dim FixedBranchs As Lorvolin.FixedDataObjects.FixedBranch = Nothing
                                    Dim FixedBranchg As Lorvolin.FixedDataObjects.FixedBranch = Nothing

                                    Dim tb As Tube = DirectCast(sk.OutItems(0), Tube)

                                    If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is IndoorUnit Then
                                        Dim indoor As IndoorUnit = DirectCast(tb.OutItems(0), IndoorUnit)
                                        If indoor.Master IsNot Nothing Then
                                            Dim addCharge1 As Integer = 0
                                            Dim addCharge2 As Integer = 0


                                            '2008 はAdd Branch フラグ。TS見て分岐菅を変えるため。
                                            Dim newFlag As Boolean = (ts.UseNewBranchFlag AndAlso ts.OutdoorUnitDivision.NewBranchFlag)

                                            If ts.OutdoorUnitDivision.Is3way Then
                                                addCharge1 = indoor.Master.GetAddBranchKey21(newFlag)
                                                addCharge2 = indoor.Master.GetAddBranchKey22(newFlag)
                                            Else
                                                addCharge1 = indoor.Master.GetAddBranchKey11(newFlag)
                                                addCharge2 = indoor.Master.GetAddBranchKey12(newFlag)
                                            End If

                                            If FixedDatas.Branches.Contains(addCharge1) Then
                                                FixedBranchs = FixedDatas.Branches.Item(addCharge1)
                                            End If
                                            If FixedDatas.Branches.Contains(addCharge2) Then
                                                FixedBranchg = FixedDatas.Branches.Item(addCharge2)
                                            End If
                                        End If
                                    End If


                                    If FixedBranchs IsNot Nothing Then
                                        key = GetKey(ObjectTypeKeys.分岐菅, FixedBranchs.Key)
                                        If Not _jointList.ContainsKey(key) Then
                                            _jointList.Add(key, New UnitListItem(FixedBranchs.DivisionName, FixedBranchs.ModelName, _root))
                                            _jointList(key).LinkObject = FixedBranchs
                                        End If
                                        _jointList(key).Increment(ts.Key)
                                    End If
                                    If FixedBranchg IsNot Nothing Then
                                        key = GetKey(ObjectTypeKeys.分岐菅, FixedBranchg.Key)
                                        If Not _jointList.ContainsKey(key) Then
                                            _jointList.Add(key, New UnitListItem(FixedBranchg.DivisionName, FixedBranchg.ModelName, _root))
                                            _jointList(key).LinkObject = FixedBranchg
                                        End If
                                        _jointList(key).Increment(ts.Key)
                                    End If
                                End If


                            Else
                                ' A single kit is listed under its own master key.
                                key = GetKey(ObjectTypeKeys.安全しゃ断弁キット, sk.Master.Key)
                                If Not _jointList.ContainsKey(key) Then
                                    _jointList.Add(key, New UnitListItem(sk.Master.DivisionName, sk.Master.ModelName, _root))
                                    _jointList(key).LinkObject = sk.Master
                                End If
                                _jointList(key).Increment(ts.Key)
                            End If
                        End If
                    Next
                End If

                ' Each tube can contribute a ball valve, a gas valve kit with optional branches,
                ' and an EEE valve, each counted per system.
                For Each jb As Tube In ts.Tubes
                    If jb.BallValveConnected AndAlso jb.BallValveMaster IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.ボールバルブ, jb.BallValveMaster.Key)
                        If Not _jointList.ContainsKey(key) Then
                            _jointList.Add(key, New UnitListItem(jb.BallValveMaster.DivisionName, jb.BallValveMaster.ModelName, _root))
                            _jointList(key).LinkObject = jb.BallValveMaster
                        End If
                        _jointList(key).Increment(ts.Key)
                    End If

                    '###ガス漏れ
                    If jb.RAPValveConnected AndAlso jb.RAPValveMaster IsNot Nothing Then
                        ' A gas valve master with a positive refer key is listed as its referenced
                        ' component valves instead of itself. Only a master with no positive refer
                        ' key is listed directly.
                        If jb.RAPValveMaster.ReferKey1 > 0 Or jb.RAPValveMaster.ReferKey2 > 0 Then
                            If jb.RAPValveMaster.ReferKey1 > 0 Then
                                key = GetKey(ObjectTypeKeys.ガス管弁キット, jb.RAPValveMaster.ReferKey1)
                                If Not _jointList.ContainsKey(key) Then
                                    ' The referenced valve is read straight from
                                    ' FixedDatas.RAPValves when its row is first created; later
                                    ' hits only increment the count.
                                    Dim o As Lorvolin.FixedDataObjects.FixedRAPValve = FixedDatas.RAPValves(jb.RAPValveMaster.ReferKey1)
                                    _jointList.Add(key, New UnitListItem(o.DivisionName, o.ModelName, _root))
                                    _jointList(key).LinkObject = o
                                End If
                                _jointList(key).Increment(ts.Key)
                            End If
                            If jb.RAPValveMaster.ReferKey2 > 0 Then
                                key = GetKey(ObjectTypeKeys.ガス管弁キット, jb.RAPValveMaster.ReferKey2)
                                If Not _jointList.ContainsKey(key) Then
                                    Dim o As Lorvolin.FixedDataObjects.FixedRAPValve = FixedDatas.RAPValves(jb.RAPValveMaster.ReferKey2)
                                    _jointList.Add(key, New UnitListItem(o.DivisionName, o.ModelName, _root))
                                    _jointList(key).LinkObject = o
                                End If
                                _jointList(key).Increment(ts.Key)
                            End If
                        Else
                            key = GetKey(ObjectTypeKeys.ガス管弁キット, jb.RAPValveMaster.Key)
                            If Not _jointList.ContainsKey(key) Then
                                _jointList.Add(key, New UnitListItem(jb.RAPValveMaster.DivisionName, jb.RAPValveMaster.ModelName, _root))
                                _jointList(key).LinkObject = jb.RAPValveMaster
                            End If
                            _jointList(key).Increment(ts.Key)
                        End If

                        ' A gas valve master with Count above 1 on a tube that feeds an indoor
                        ' unit also adds the indoor unit's branch pair. The pair is chosen by the
                        ' same 3-way rule as for solenoid valves.
                        If jb.RAPValveMaster.Count > 1 AndAlso jb.OutItems.Count > 0 AndAlso TypeOf jb.OutItems(0) Is IndoorUnit Then
                            Dim indoor As IndoorUnit = DirectCast(jb.OutItems(0), IndoorUnit)
                            If indoor.Master IsNot Nothing Then
                                Dim addCharge1 As Integer = 0
                                Dim addCharge2 As Integer = 0

                                '2008 はAdd Branch フラグ。TS見て分岐菅を変えるため。
                                Dim newFlag As Boolean = (ts.UseNewBranchFlag AndAlso ts.OutdoorUnitDivision.NewBranchFlag)

                                If ts.OutdoorUnitDivision.Is3way Then
                                    addCharge1 = indoor.Master.GetAddBranchKey21(newFlag)
                                    addCharge2 = indoor.Master.GetAddBranchKey22(newFlag)
                                Else
                                    addCharge1 = indoor.Master.GetAddBranchKey11(newFlag)
                                    addCharge2 = indoor.Master.GetAddBranchKey12(newFlag)
                                End If

                                If FixedDatas.Branches.Contains(addCharge1) Then
                                    key = GetKey(ObjectTypeKeys.分岐菅, addCharge1)
                                    If Not _jointList.ContainsKey(key) Then
                                        _jointList.Add(key, New UnitListItem(FixedDatas.Branches(addCharge1).DivisionName, FixedDatas.Branches(addCharge1).ModelName, _root))
                                        _jointList(key).LinkObject = FixedDatas.Branches(addCharge1)
                                    End If
                                    _jointList(key).Increment(ts.Key)
                                End If
                                If FixedDatas.Branches.Contains(addCharge2) Then
                                    key = GetKey(ObjectTypeKeys.分岐菅, addCharge2)
                                    If Not _jointList.ContainsKey(key) Then
                                        _jointList.Add(key, New UnitListItem(FixedDatas.Branches(addCharge2).DivisionName, FixedDatas.Branches(addCharge2).ModelName, _root))
                                        _jointList(key).LinkObject = FixedDatas.Branches(addCharge2)
                                    End If
                                    _jointList(key).Increment(ts.Key)
                                End If
                            End If
                        End If
                    End If

                    If jb.EEEValveConnected AndAlso jb.EEEValveMaster IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.EEEバルブ, jb.EEEValveMaster.Key)
                        If Not _jointList.ContainsKey(key) Then
                            _jointList.Add(key, New UnitListItem(jb.EEEValveMaster.DivisionName, jb.EEEValveMaster.ModelName, _root))
                            _jointList(key).LinkObject = jb.EEEValveMaster
                        End If
                        _jointList(key).Increment(ts.Key)
                    End If
                Next

                ' Each header counts once, and a second time when it has five or more outlets,
                ' e.g. six outlets count as 2.
                For Each jh As HeaderJoint In ts.HeaderJoints
                    If jh.Master IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.ヘッダー, jh.Master.Key)
                        If Not _jointList.ContainsKey(key) Then
                            _jointList.Add(key, New UnitListItem(jh.Master.DivisionName, jh.Master.ModelName, _root))
                            _jointList(key).LinkObject = jh.Master
                        End If
                        _jointList(key).Increment(ts.Key)
                        If jh.OutItems.Count >= 5 Then _jointList(key).Increment(ts.Key)
                    End If
                Next

                ' Compound solenoid valves are counted by their own master key.
                For Each cv As CompoundSolenoidValve In ts.CompoundSolenoidValves
                    If cv.Master IsNot Nothing Then
                        key = GetKey(ObjectTypeKeys.集合電磁弁, cv.Master.Key)
                        If Not _jointList.ContainsKey(key) Then
                            _jointList.Add(key, New UnitListItem(cv.Master.DivisionName, cv.Master.ModelName, _root))
                            _jointList(key).LinkObject = cv.Master
                        End If
                        _jointList(key).Increment(ts.Key)
                    End If
                Next

                ' HR boxes are only listed when _root reports HR box support.
                If _root.HRBoxSupported Then
                    For Each hr As HRBox In ts.HRBoxes
                        If hr.Master IsNot Nothing Then
                            key = GetKey(ObjectTypeKeys.HRBox, hr.Master.Key)
                            If Not _jointList.ContainsKey(key) Then
                                _jointList.Add(key, New UnitListItem(hr.Master.DivisionName, hr.Master.ModelName, _root))
                                _jointList(key).LinkObject = hr.Master
                            End If
                            _jointList(key).Increment(ts.Key)
                        End If
                    Next
                End If

                ' Controllers are found by scanning every controller in the active document and
                ' keeping those bound to this system. Without an active document no controller
                ' rows are made.
                If _root.ActiveDocument IsNot Nothing Then
                    For Each ci As IntelligentController In _root.ActiveDocument.IntelligentControllers
                        If ci.TubingSystem Is ts Then
                            ' Each controller kind uses a fixed sub key, so all controllers of one
                            ' kind share a single row.
                            key = GetKey(ObjectTypeKeys.インテリジェントコントローラ, 17)
                            If Not _controllerList.ContainsKey(key) Then
                                _controllerList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_インテリジェントコントローラ), "", _root))
                            End If
                            _controllerList(key).Increment(ts.Key)
                        End If
                    Next

                    For Each cm As MultiController In _root.ActiveDocument.MultiControllers
                        If cm.TubingSystem Is ts Then
                            key = GetKey(ObjectTypeKeys.マルチコントローラ, 18)
                            If Not _controllerList.ContainsKey(key) Then
                                _controllerList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_マルチコントローラ), "", _root))
                            End If
                            _controllerList(key).Increment(ts.Key)
                        End If
                    Next

                    For Each sy As SystemController In _root.ActiveDocument.SystemControllers
                        If sy.TubingSystem Is ts Then
                            key = GetKey(ObjectTypeKeys.システムコントローラ, 19)
                            If Not _controllerList.ContainsKey(key) Then
                                _controllerList.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_システムコントローラ), "", _root))
                            End If
                            _controllerList(key).Increment(ts.Key)
                        End If
                    Next
                End If

                ' Other charge is always the cumulative total charge minus the cumulative add
                ' charge after this system, e.g. 12.0 total and 4.5 add gives 7.5.
                _totalOtherCharge = _totalCharge - _totalAddCharge

                ' Systems flagged IsUXEquipment1600 get a second tally split into two halves, in
                ' addition to the full tally above.
                If ts.IsUXEquipment1600 Then
                    _eq1600totalAddCharge1 = 0
                    _eq1600totalCharge1 = 0
                    _eq1600totalAddCharge2 = 0
                    _eq1600totalCharge2 = 0
                    _eq1600totalAddChargeRenewal1 = 0
                    _eq1600totalAddChargeRenewal2 = 0

                    ' Must run before Eq1600Tubes1/2 and Eq1600Branches1/2 are read, since the
                    ' loops below depend on what it produces.
                    ts.RefreshEq1600TubesAndBranches()
                    '################################################################################
                    'Tubes
                    If ts.OperationMode = OperationModeKeys.リニューアル Then
                        ' The renewal halves use the plain key from GetTubeKeyRenewal and the
                        ' othere charge type, with no PAC or GHP offsets.
                        For Each tb As Tube In ts.Eq1600Tubes1
                            If tb.RenewalLiquidPipe.Length > 0 Then
                                If IsNumeric(tb.RenewalLiquidPipe) Then
                                    key = GetTubeKeyRenewal(tb)
                                    Dim text As String = tb.RenewalLiquidPipe
                                    If Not _eq1600tubeListR1.ContainsKey(key) Then
                                        _eq1600tubeListR1.Add(key, New UnitListItem(key.ToString, text, _root))
                                    End If
                                    _eq1600tubeListR1(key).Length(ts.Key) += tb.Length
                                    _eq1600tubeListR1(key).AddCharge(ts.Key) = GetRenewalTubeAddCharge(tb.RenewalLiquidPipe, AddChargeTypes.othere)
                                End If

                            End If
                        Next

                        ' Same length-times-charge sum as the main renewal tally, restricted to
                        ' half 1.
                        For Each kv As UnitListItem In _eq1600tubeListR1.Values
                            _eq1600totalAddChargeRenewal1 += kv.Length(ts.Key) * kv.AddCharge(ts.Key)
                        Next kv

                        For Each tb As Tube In ts.Eq1600Tubes2
                            If tb.RenewalLiquidPipe.Length > 0 Then
                                If IsNumeric(tb.RenewalLiquidPipe) Then
                                    key = GetTubeKeyRenewal(tb)
                                    Dim text As String = tb.RenewalLiquidPipe
                                    If Not _eq1600tubeListR2.ContainsKey(key) Then
                                        _eq1600tubeListR2.Add(key, New UnitListItem(key.ToString, text, _root))
                                    End If
                                    _eq1600tubeListR2(key).Length(ts.Key) += tb.Length
                                    _eq1600tubeListR2(key).AddCharge(ts.Key) = GetRenewalTubeAddCharge(tb.RenewalLiquidPipe, AddChargeTypes.othere)
                                End If

                            End If
                        Next

                        For Each kv As UnitListItem In _eq1600tubeListR2.Values
                            _eq1600totalAddChargeRenewal2 += kv.Length(ts.Key) * kv.AddCharge(ts.Key)
                        Next kv

                    Else
                        ' Non-renewal halves take the charge straight from the tube master's
                        ' AddCharge at the division's index times 1000, without GetaddCharge's
                        ' chargeless or twin/triple rules.
                        For Each tb As Tube In ts.Eq1600Tubes1
                            If tb.Master IsNot Nothing Then
                                If tb.SizeUpped Then
                                    sizeUppedSystems.Item(ts.Key) = True
                                End If

                                Dim addCharge As Integer = 0

                                ' This reads OutdoorUnitDivision directly, so a flagged system is
                                ' expected to have a division on this path.
                                addCharge = tb.Master.AddCharge(ts.OutdoorUnitDivision.AddChargeIndex) * 1000
                                key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                If Not _eq1600tubeList1.ContainsKey(key) Then
                                    _eq1600tubeList1.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                    _eq1600tubeList1(key).LinkObject = tb.Master
                                End If
                                _eq1600tubeList1(key).Length(ts.Key) += tb.Length
                                _eq1600tubeList1(key).AddCharge(ts.Key) = addCharge / 1000.0#

                            End If
                        Next

                        For Each tb As Tube In ts.Eq1600Tubes2
                            If tb.Master IsNot Nothing Then
                                If tb.SizeUpped Then
                                    sizeUppedSystems.Item(ts.Key) = True
                                End If
                                Dim addCharge As Integer = 0

                                addCharge = tb.Master.AddCharge(ts.OutdoorUnitDivision.AddChargeIndex) * 1000
                                key = GetTubeKey(tb.Master.TubeType, tb.Master.Key, addCharge)

                                If Not _eq1600tubeList2.ContainsKey(key) Then
                                    _eq1600tubeList2.Add(key, New UnitListItem(tb.Master.Text, tb.Master.GetTubingSizeMergedText("x", False, False), _root))
                                    _eq1600tubeList2(key).LinkObject = tb.Master
                                End If
                                _eq1600tubeList2(key).Length(ts.Key) += tb.Length
                                _eq1600tubeList2(key).AddCharge(ts.Key) = addCharge / 1000.0#

                            End If
                        Next
                        ' Each half's add charge comes from the system's own per-half amount, not
                        ' from the summed rows.
                        _eq1600totalAddCharge1 += ts.Eq1600AdditionalChargeAmount(1)
                        _eq1600totalAddCharge2 += ts.Eq1600AdditionalChargeAmount(2)
                    End If


                    '################################################################################
                    'UnitList
                    If ts.OperationMode = OperationModeKeys.リニューアル Then
                        ' The other charge is split evenly between the halves, but taken from the
                        ' running totals, which include earlier systems, e.g. 7.5 gives 3.75 each.
                        If ts.OutdoorUnitDivision IsNot Nothing Then
                            _eq1600totalOtherChargeRenewal1 = _totalOtherChargeRenewal / 2
                            _eq1600totalOtherChargeRenewal2 = _totalOtherChargeRenewal / 2
                        End If
                    Else
                        _eq1600totalOtherCharge1 = _totalOtherCharge / 2
                        _eq1600totalOtherCharge2 = _totalOtherCharge / 2
                    End If
                    ' The half totals add each half's add charge and non-renewal other charge.
                    _eq1600totalCharge1 = _eq1600totalAddCharge1 + _eq1600totalOtherCharge1
                    _eq1600totalCharge2 = _eq1600totalAddCharge2 + _eq1600totalOtherCharge2

                    ' Outdoor units are split by position: uc < Count / 2 uses real division. So 3
                    ' units give 1.5, putting positions 0 and 1 in half 1 and position 2 in half
                    ' 2.
                    Dim uc As Integer = 0

                    For Each uou As OutdoorUnit In ts.OutdoorUnits
                        If uou.Master IsNot Nothing Then
                            key = GetKey(ObjectTypeKeys.室外機, uou.Master.Key)
                            If uc < ts.OutdoorUnits.Count / 2 Then
                                If Not _eq1600unitList1.ContainsKey(key) Then
                                    _eq1600unitList1.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機), uou.Master.ModelName, _root))
                                    _eq1600unitList1(key).LinkObject = uou.Master
                                End If
                                _eq1600unitList1(key).Increment(ts.Key)
                            Else
                                If Not _eq1600unitList2.ContainsKey(key) Then
                                    _eq1600unitList2.Add(key, New UnitListItem(_root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機), uou.Master.ModelName, _root))
                                    _eq1600unitList2(key).LinkObject = uou.Master
                                End If
                                _eq1600unitList2(key).Increment(ts.Key)
                            End If
                        End If
                        ' uc advances for units without a master too, so the split follows
                        ' position in the collection, not the listed units.
                        uc += 1
                    Next

                    ' Branches are already divided into halves by RefreshEq1600TubesAndBranches,
                    ' so each half is counted separately.
                    For Each ju As Branch In ts.Eq1600Branches1
                        If ju.Master IsNot Nothing Then
                            key = GetKey(ObjectTypeKeys.分岐菅, ju.Master.Key)
                            If Not _eq1600jointList1.ContainsKey(key) Then
                                _eq1600jointList1.Add(key, New UnitListItem(ju.Master.DivisionName, ju.Master.ModelName, _root))
                                _eq1600jointList1(key).LinkObject = ju.Master
                            End If
                            _eq1600jointList1(key).Increment(ts.Key)
                        End If
                    Next

                    For Each ju As Branch In ts.Eq1600Branches2
                        If ju.Master IsNot Nothing Then
                            key = GetKey(ObjectTypeKeys.分岐菅, ju.Master.Key)
                            If Not _eq1600jointList2.ContainsKey(key) Then
                                _eq1600jointList2.Add(key, New UnitListItem(ju.Master.DivisionName, ju.Master.ModelName, _root))
                                _eq1600jointList2(key).LinkObject = ju.Master
                            End If
                            _eq1600jointList2(key).Increment(ts.Key)
                        End If
                    Next

                    ' Only ball valves are counted per half; other tube-mounted valves appear only
                    ' in the full joint list.
                    For Each jb As Tube In ts.Eq1600Tubes1
                        If jb.BallValveConnected AndAlso jb.BallValveMaster IsNot Nothing Then
                            key = GetKey(ObjectTypeKeys.ボールバルブ, jb.BallValveMaster.Key)
                            If Not _eq1600jointList1.ContainsKey(key) Then
                                _eq1600jointList1.Add(key, New UnitListItem(jb.BallValveMaster.DivisionName, jb.BallValveMaster.ModelName, _root))
                                _eq1600jointList1(key).LinkObject = jb.BallValveMaster
                            End If
                            _eq1600jointList1(key).Increment(ts.Key)
                        End If
                    Next

                    For Each jb As Tube In ts.Eq1600Tubes2
                        If jb.BallValveConnected AndAlso jb.BallValveMaster IsNot Nothing Then
                            key = GetKey(ObjectTypeKeys.ボールバルブ, jb.BallValveMaster.Key)
                            If Not _eq1600jointList2.ContainsKey(key) Then
                                _eq1600jointList2.Add(key, New UnitListItem(jb.BallValveMaster.DivisionName, jb.BallValveMaster.ModelName, _root))
                                _eq1600jointList2(key).LinkObject = jb.BallValveMaster
                            End If
                            _eq1600jointList2(key).Increment(ts.Key)
                        End If
                    Next
                End If
            Next
        End Sub


        ''' <summary>
        ''' Returns the add charge as an integer scaled by 1000, e.g. 0.185 gives 185. The caller
        ''' stores this in the low three digits of the tube key. It also marks the system as
        ''' size-upped when the tube is.
        ''' </summary>
        Private Function GetaddCharge(ByVal ts As TubingSystem, ByVal tb As Tube, ByRef sizeUpped As Dictionary(Of Integer, Boolean)) As Integer
            Dim afanFlag As Boolean = False
            Dim afanDT1st As Boolean = False
            ' Outdoor masters with chargeless refrigerant start with the outdoor unit's own
            ' AdditionalCharge, and the checks below switch individual tubes away from it.
            If ts.OutdoorUnits.Typical.Master.IsValidChargelessRerigerant Then
                afanFlag = True
                ' A system with a single tube always keeps the outdoor charge.
                If ts.Tubes.Count = 1 Then
                    afanFlag = True
                Else
                    'もし2P以上，室内機同時計算でない場合の追加処理。
                    If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is IndoorUnit Then
                        afanFlag = False
                    End If

                    'リニューアルCHD、プレハブ、集合4分岐
                    If ts.OutdoorUnitDivision.IsMulti = False AndAlso ts.IndoorUnits.Count = 4 AndAlso tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is Branch AndAlso tb.InItems.Count > 0 AndAlso TypeOf tb.InItems(0) Is Branch Then
                        afanFlag = False
                        afanDT1st = True
                    End If
                End If
            End If

            'SIZEUPがある場合、追加charge量ゼロでも
            If tb.SizeUpped = True Then
                ' The size-upped mark is set whatever charge is chosen, including zero.
                sizeUpped.Item(ts.Key) = True
            End If

            Dim addCharge As Integer = 0
            ' When the outdoor charge applies, it is returned as stored, without the ×1000 scaling
            ' used for the tube master charge.
            If afanFlag Then
                addCharge = ts.OutdoorUnits.Typical.Master.AdditionalCharge
            Else
                Dim addCharge_tubingSystem As Integer = 0
                'TS修正
                If ts.OutdoorUnitDivision.IsMulti = False AndAlso ts.IndoorUnits.Count > 1 Then
                    Select Case ts.IndoorUnits.Count
                        Case 2
                            addCharge_tubingSystem = ts.OutdoorUnits.Typical.Master.AddChargeTwin
                        Case 3
                            addCharge_tubingSystem = ts.OutdoorUnits.Typical.Master.AddChargeTriple
                        Case 4
                            If afanDT1st Then
                                addCharge_tubingSystem = ts.OutdoorUnits.Typical.Master.AddChargeDT1st
                            Else
                                addCharge_tubingSystem = ts.OutdoorUnits.Typical.Master.AddChargeDT2nd
                            End If
                    End Select
                End If

                ' A zero or negative system charge means none is set, so the tube master's charge
                ' for the division's index is scaled by 1000 instead.
                If addCharge_tubingSystem > 0 Then
                    addCharge = addCharge_tubingSystem
                Else
                    addCharge = tb.Master.AddCharge(ts.OutdoorUnitDivision.AddChargeIndex) * 1000
                End If
            End If
            Return addCharge
        End Function

        ''' <summary>
        ''' Sets the balance pipe length for the system to this tube's length. Unlike the balance
        ''' code in UpdateUnitList, it assigns rather than adds and includes no riser or UpDown
        ''' height.
        ''' </summary>
        Private Sub GetBalanceTubeLength(ByVal ts As TubingSystem, ByVal tb As Tube)
            If ts.OutdoorUnits.Count > 1 AndAlso tb.IsConnectOutdoorUnit Then
                If _balancePipe Is Nothing Then
                    _balancePipe = New UnitListItem("", "", _root)
                End If
                _balancePipe.Length(ts.Key) = tb.Length
            End If
        End Sub

        ''' <summary>総重量を取得する</summary>
        ''' <value>総重量(kg)</value>
        ''' <remarks></remarks>
        Public ReadOnly Property TotalCharge() As Double
            Get
                ' 総重量を返す
                Return _totalCharge
            End Get
        End Property

        ''' <summary>
        ''' Sum of AdditionalChargeAmount over non-renewal systems with a division, from the last
        ''' UpdateUnitList.
        ''' </summary>
        Public ReadOnly Property TotalAddCharge() As Double
            Get
                ' 総追加チャージ量を返す
                Return _totalAddCharge
            End Get
        End Property

        ''' <summary>
        ''' Cumulative total charge minus cumulative add charge, as set after the last system in
        ''' UpdateUnitList.
        ''' </summary>
        Public ReadOnly Property TotalOtherCharge() As Double
            Get
                ' その他の量を返す
                Return _totalOtherCharge
            End Get
        End Property

#Region "リニューアル対応"
        ''' <summary>
        ''' Sum of renewal length times per-length charge over renewal systems.
        ''' </summary>
        Public ReadOnly Property TotalAddChargeRenewal() As Double
            Get
                ' 総追加チャージ量を返す
                Return _totalAddChargeRenewal
            End Get
        End Property

        ''' <summary>
        ''' Indoor formula or additional/initial amount plus the outdoor-side amount, summed over
        ''' renewal systems with a division.
        ''' </summary>
        Public ReadOnly Property TotalOtherChargeRenewal() As Double
            Get
                ' その他の量を返す
                Return _totalOtherChargeRenewal
            End Get
        End Property
#End Region

        ''' <summary>
        ''' The Eq1600 totals below reflect the last flagged system processed, because most of them
        ''' are reset or reassigned for each flagged system.
        ''' </summary>
        Public ReadOnly Property Eq1600TotalCharge1() As Double
            Get
                ' 総重量を返す
                Return _eq1600totalCharge1
            End Get
        End Property

        Public ReadOnly Property Eq1600TotalAddCharge1() As Double
            Get
                ' 総追加チャージ量を返す
                Return _eq1600totalAddCharge1
            End Get
        End Property

        Public ReadOnly Property Eq1600TotalOtherCharge1() As Double
            Get
                ' その他の量を返す
                Return _eq1600totalOtherCharge1
            End Get
        End Property

#Region "リニューアル対応"
        Public ReadOnly Property Eq1600TotalAddChargeRenewal1() As Double
            Get
                ' 総追加チャージ量を返す
                Return _eq1600totalAddChargeRenewal1
            End Get
        End Property

        Public ReadOnly Property Eq1600TotalOtherChargeRenewal1() As Double
            Get
                ' その他の量を返す
                Return _eq1600totalOtherChargeRenewal1
            End Get
        End Property
#End Region

        Public ReadOnly Property Eq1600TotalCharge2() As Double
            Get
                ' 総重量を返す
                Return _eq1600totalCharge2
            End Get
        End Property

        Public ReadOnly Property Eq1600TotalAddCharge2() As Double
            Get
                ' 総追加チャージ量を返す
                Return _eq1600totalAddCharge2
            End Get
        End Property

        Public ReadOnly Property Eq1600TotalOtherCharge2() As Double
            Get
                ' その他の量を返す
                Return _eq1600totalOtherCharge2
            End Get
        End Property

#Region "リニューアル対応"
        Public ReadOnly Property Eq1600TotalAddChargeRenewal2() As Double
            Get
                ' 総追加チャージ量を返す
                Return _eq1600totalAddChargeRenewal2
            End Get
        End Property

        Public ReadOnly Property Eq1600TotalOtherChargeRenewal2() As Double
            Get
                ' その他の量を返す
                Return _eq1600totalOtherChargeRenewal2
            End Get
        End Property
#End Region
#End Region

#Region " Keyまわり"
        ''' <summary>Keyを一意に結合する</summary>
        ''' <param name="objectType">オブジェクトタイプキー</param>
        ''' <param name="key">標準オブジェクトキー</param>
        ''' <returns>結合されたキー値</returns>
        ''' <remarks></remarks>
        Public Function GetKey(ByVal objectType As ObjectTypeKeys, ByVal key As Integer) As Integer
            ' Packs an object type and a master key into one row key, e.g. type 3 and key 25 give
            ' 30025. This only stays unique while the key is between 0 and 9999.
            Return CInt(objectType) * 10000 + key
        End Function

        ''' <summary>総合キーを分解する</summary>
        ''' <param name="mergedKey">総合化されたKey</param>
        ''' <param name="objectType">オブジェクトタイプキー</param>
        ''' <param name="key">標準オブジェクトキー</param>
        ''' <remarks></remarks>
        Public Sub SeparateKey(ByVal mergedKey As Integer, ByRef objectType As ObjectTypeKeys, ByRef key As Integer)
            ' Integer division and Mod reverse GetKey, e.g. 30025 gives type 3 and key 25.
            objectType = CType(mergedKey \ 10000, ObjectTypeKeys)
            key = mergedKey Mod 10000
        End Sub

        ''' <summary>
        ''' Packs tube type, master key and scaled add charge, e.g. 2, 15, 185 give 215185.
        ''' SeparateTubeKey recovers them only while the key is 0–99 and the charge 0–999.
        ''' </summary>
        Public Overridable Function GetTubeKey(ByVal tubeType As Integer, ByVal key As Integer, ByVal addCharge As Integer) As Integer
            Return tubeType * 100000 + key * 1000 + addCharge
        End Function
        ''' <summary>
        ''' 215185 \ 100000 = 2, (215185 Mod 100000) \ 1000 = 15, and 215185 Mod 1000 = 185.
        ''' </summary>
        Public Sub SeparateTubeKey(ByVal mergedKey As Integer, ByRef tubeType As Integer, ByRef key As Integer, ByRef addCharge As Integer)
            tubeType = mergedKey \ 100000
            key = (mergedKey Mod 100000) \ 1000
            addCharge = mergedKey Mod 1000
        End Sub
        ''' <summary>
        ''' Two-part tube key without the add charge, e.g. type 2 and key 15 give 215. It only
        ''' separates cleanly while the key is 0–99.
        ''' </summary>
        Public Function GetTubeKey(ByVal tubeType As Integer, ByVal key As Integer) As Integer
            Return tubeType * 100 + key
        End Function
        ''' <summary>
        ''' 215 \ 100 = 2 and 215 Mod 100 = 15.
        ''' </summary>
        Public Sub SeparateTubeKey(ByVal mergedKey As Integer, ByRef tubeType As Integer, ByRef key As Integer)
            tubeType = mergedKey \ 100
            key = mergedKey Mod 100
        End Sub

#End Region

        ''' <summary>
        ''' Selects the renewal charge table: GHPAseries reads the shifted GHP table, PAC gets the
        ''' 25.40 to 25.41 shift, and othere reads the main table with the size unchanged.
        ''' </summary>
        Public Enum AddChargeTypes
            PAC
            GHPAseries
            othere
        End Enum


    End Class

End Namespace
