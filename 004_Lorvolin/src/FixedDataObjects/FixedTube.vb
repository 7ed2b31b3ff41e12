' Reads pipe-size rows into keyed FixedTube items and offers lookups and display text over them.
' The order of steps matters. The FixedTubes constructor first stores Root. It then adds one item
' per record, and each FixedTube constructor sizes its AddCharge and SizeUpKey arrays from
' Root.RootRunArgs before ReadField fills them from the same record. Find picks the first 2-way or
' 3-way tube whose sizes match. GetTubingSizeMergedText joins a tube's sizes into one string that
' depends on ApplicationMode. FixedTubeSizeTableItem is a separate, unkeyed holder for one
' capacity row with 2-way and 3-way sizes.
Namespace FixedDataObjects
    <Serializable()> _
    Public Class FixedTube
        Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedTubes, Integer, FixedTube)
        ''' <summary>
        ''' 2分岐or3分岐
        ''' </summary>
        Public TubeType As PpgGlobalModule.TubeTypes = Nothing
        ''' <summary>
        ''' ガス管
        ''' </summary>
        Public GasPipeSize As Decimal = 0
        ''' <summary>
        ''' 液管
        ''' </summary>
        Public LiquidPipeSize As Decimal = 0
        ''' <summary>
        ''' 吐出管
        ''' </summary>
        Public DischargePipeSize As Decimal = 0
        ''' <summary>
        ''' 追加充填量
        ''' </summary>
        Public AddCharge(4) As Double
        ''' <summary>
        ''' インチアップテーブル用KEY
        ''' </summary>
        Public SizeUpKey(6) As Integer

        Private _sizeUpCoef As Decimal = 0
        Private _sizeUpCoef2 As Decimal = 0
        ''' <summary>
        ''' The getter picks between two stored coefficients. With specialCoefType False it returns
        ''' _sizeUpCoef whatever isCompulsionSizeUp is. With specialCoefType True it returns 1 when
        ''' isCompulsionSizeUp is True, and otherwise returns _sizeUpCoef2.
        ''' </summary>
        Default Public Property SizeUpCoef(ByVal specialCoefType As Boolean, ByVal isCompulsionSizeUp As Boolean) As Decimal
            Get
                Dim result As Decimal = 0
                If specialCoefType Then
                    If isCompulsionSizeUp Then
                        result = 1
                    Else
                        result = _sizeUpCoef2
                    End If
                Else
                    result = _sizeUpCoef
                End If
                Return result
            End Get
            Set(ByVal value As Decimal)
                ' The setter writes _sizeUpCoef whatever arguments are passed, so _sizeUpCoef2
                ' gets its value only from ReadField.
                _sizeUpCoef = value
            End Set
        End Property
        ''' <summary>
        ''' 並び順
        ''' </summary>
        Public Order As Integer

        Public DischargePipeAddValue As Decimal = 0

        Public Sub New(ByVal ownerCollection As FixedTubes, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            ' These ReDims replace the declared array sizes. With MaxAddChargeCount 5, AddCharge
            ' gets indices 0 to 4. With MaxSizeUpIndex 6, SizeUpKey gets indices 0 to 6. Both read
            ' the owner's Root, so Root must be set before any item is created.
            ReDim Me.AddCharge(ownerCollection.Root.RootRunArgs.MaxAddChargeCount - 1)
            ReDim Me.SizeUpKey(ownerCollection.Root.RootRunArgs.MaxSizeUpIndex)
        End Sub

        ''' <summary>
        ''' Excel化に伴ったDB代替情報読み込み用
        ''' </summary>
        Public Sub ReadField(ByVal dr As ExcelMasterDatabase.Record)
            Me.Order = CInt(dr.Item("Order"))
            Me._Text = CStr(dr.Item("Mark"))
            Me.TubeType = CType(dr.Item("TubeType"), PpgGlobalModule.TubeTypes)
            Me.GasPipeSize = CDec(dr.Item("GasPipeSize"))
            Me.LiquidPipeSize = CDec(dr.Item("LiquidPipeSize"))
            Me.DischargePipeSize = CDec(dr.Item("DischargePipeSize"))
            Me._sizeUpCoef = CDec(dr.Item("SizeUpCoef"))
            Me._sizeUpCoef2 = CDec(dr.Item("SizeUpCoef2"))

            ' Column numbers start at 1 while the array starts at 0: AddCharge1 lands in
            ' AddCharge(0) and AddCharge5 in AddCharge(4).
            For i As Integer = 1 To Me.OwnerCollection.Root.RootRunArgs.MaxAddChargeCount
                Me.AddCharge(i - 1) = CDbl(dr.Item("AddCharge" & i.ToString))
            Next
            For i As Integer = 1 To Me.OwnerCollection.Root.RootRunArgs.MaxSizeUpIndex
                ' SizeUpID1 goes to SizeUpKey(1), so index 0 is never filled here and keeps 0.
                Me.SizeUpKey(i) = CInt(dr.Item("SizeUpID" & i.ToString))
            Next

            ' DischargePipeAddValue is read only in 海外版 mode. In any other mode it stays 0 and the
            ' column need not exist.
            If FixedDatas.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Me.DischargePipeAddValue = CDec(dr.Item("DischargePipeAddValue"))
            End If

        End Sub
        ''' <summary>
        ''' JPN用・OS用配管サイズ文字列取得用関数
        ''' </summary>
        ''' <param name="delimiter">区切り文字指定</param>
        ''' <param name="isDischarge">JPNの時は無視</param>
        ''' <param name="isLiquid">JPNの時は無視</param>
        Public Function GetTubingSizeMergedText(Optional ByVal delimiter As String = "x", Optional ByVal isDischarge As Boolean = False, Optional ByVal isLiquid As Boolean = False) As String

            ' Builds gas, then (for 3-way tubes only) discharge, then liquid, each with two
            ' decimals and joined by delimiter. In 海外版 mode, a 3-way tube with gas 15.88,
            ' discharge 12.7 and liquid 9.52, called with isDischarge True, gives
            ' "15.88x[12.70]x9.52". A 2-way tube gives "15.88x9.52". In 国内 mode the brackets never
            ' appear.
            Dim rtnText As String = ""
            rtnText &= GasPipeSize.ToString("0.00")
            If Me.TubeType = PpgGlobalModule.TubeTypes._3Way Then
                Select Case FixedDatas.Root.ApplicationMode
                    Case Lorvolin.Root.ApplicationModeKeys.国内
                        rtnText &= delimiter & DischargePipeSize.ToString("0.00")
                    Case Lorvolin.Root.ApplicationModeKeys.海外版
                        If isDischarge Then
                            rtnText &= delimiter & "[" & DischargePipeSize.ToString("0.00") & "]"
                        Else
                            rtnText &= delimiter & DischargePipeSize.ToString("0.00")
                        End If
                End Select
            End If

            ' If ApplicationMode is neither 国内 nor 海外版, no case matches and only the gas size is
            ' returned.
            Select Case FixedDatas.Root.ApplicationMode
                Case Lorvolin.Root.ApplicationModeKeys.国内
                    rtnText &= delimiter & LiquidPipeSize.ToString("0.00")
                Case Lorvolin.Root.ApplicationModeKeys.海外版
                    If isLiquid Then
                        rtnText &= delimiter & "[" & LiquidPipeSize.ToString("0.00") & "]"
                    Else
                        rtnText &= delimiter & LiquidPipeSize.ToString("0.00")
                    End If
            End Select
            Return rtnText
        End Function
    End Class

    Public Class FixedTubes
        Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedTubes, Integer, FixedTube)
        Private Const _tableName As String = "Tubing Size"
        Private _Root As Root = Nothing
        Public Property Root() As Root
            Get
                Return _Root
            End Get
            Set(ByVal value As Root)
                _Root = value
            End Set
        End Property
        Public Sub New(ByVal table As ExcelMasterDatabase.Table, ByVal rootInstance As Root)
            ' Root is assigned before the loop because each FixedTube constructor reads
            ' Root.RootRunArgs to size its arrays.
            Me.Root = rootInstance
            For Each dr In table.RecordSet
                Me.Add(dr.Fields("Key")).ReadField(dr)
            Next
        End Sub
        Public Function Find(ByVal gasPipeSize As Double, ByVal liquidPipeSize As Double, Optional ByVal dischargePipeSize As Double = 0) As FixedTube
            Dim rtnTube As FixedTube = Nothing
            ' A discharge size of 0 (the default) selects the 2-way search, and any other value
            ' selects the 3-way search. Either branch returns the first match in enumeration
            ' order, or Nothing when no tube matches.
            Select Case If(dischargePipeSize = 0, 1, 2)
                Case 1
                    For Each tb As FixedTube In Me
                        ' Stored Decimal sizes are converted to Double and compared for exact
                        ' equality with the arguments.
                        If tb.TubeType = PpgGlobalModule.TubeTypes._2Way AndAlso CDbl(tb.GasPipeSize) = gasPipeSize And CDbl(tb.LiquidPipeSize) = liquidPipeSize Then
                            rtnTube = tb
                            Exit For
                        End If
                    Next
                Case Else
                    For Each tb As FixedTube In Me
                        ' All three sizes must match, along with the 3-way type.
                        If tb.TubeType = PpgGlobalModule.TubeTypes._3Way AndAlso CDbl(tb.GasPipeSize) = gasPipeSize And CDbl(tb.LiquidPipeSize) = liquidPipeSize And CDbl(tb.DischargePipeSize) = dischargePipeSize Then
                            rtnTube = tb
                            Exit For
                        End If
                    Next
            End Select
            Return rtnTube
        End Function

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New FixedTube(Me, key)
        End Function
    End Class
    Public Class FixedTubeSizeTableItem
        Public TableKey As Integer = 0
        Public Order As Integer = 0
        Public Capacity As Double = 0

        Public GasPipeSize As Double = 0
        Public LiquidPipeSize As Double = 0

        Public GasPipeSize3Way As Double = 0
        Public DischargePipeSize3Way As Double = 0
        Public LiquidPipeSize3Way As Double = 0


        ''' <summary>
        ''' TableKey, Order and Capacity are converted unconditionally, so these columns must hold
        ''' convertible values.
        ''' </summary>
        Public Sub New(ByVal dr As ExcelMasterDatabase.Record)
            Me.TableKey = CInt(dr.Item("TableKey"))
            Me.Order = CInt(dr.Item("Order"))
            Me.Capacity = CDbl(dr.Item("Capacity"))

            ' Each pipe-size column is read only when it is not DBNull. A row with only 2-way
            ' sizes filled leaves all three 3-way fields at 0.
            If Not TypeOf dr.Item("GasPipeSize") Is System.DBNull Then Me.GasPipeSize = CDbl(dr.Item("GasPipeSize"))
            If Not TypeOf dr.Item("LiquidPipeSize") Is System.DBNull Then Me.LiquidPipeSize = CDbl(dr.Item("LiquidPipeSize"))
            If Not TypeOf dr.Item("GasPipeSize3Way") Is System.DBNull Then Me.GasPipeSize3Way = CDbl(dr.Item("GasPipeSize3Way"))
            If Not TypeOf dr.Item("LiquidPipeSize3Way") Is System.DBNull Then Me.LiquidPipeSize3Way = CDbl(dr.Item("LiquidPipeSize3Way"))
            If Not TypeOf dr.Item("DischargePipeSize3Way") Is System.DBNull Then Me.DischargePipeSize3Way = CDbl(dr.Item("DischargePipeSize3Way"))
        End Sub

    End Class
End Namespace
