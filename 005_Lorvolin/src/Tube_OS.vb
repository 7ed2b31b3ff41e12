' Chooses a size-up index for a tube and resolves the sized-up master tube from it.
' ChangeSizeUpIndex builds candidate indexes from the outdoor unit group and flags, then keeps the
' first one the base master maps to a positive size-up key. Master and SizeUpped both read the
' _sizeUpIndex it writes, so it must run before they reflect a new setting.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

<Serializable()> _
Public Class Tube_OS
    Inherits DocumentObjects.Tube

    Public Sub New(ByVal ownerCollection As Tubes, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
    End Sub

    ''' <summary>
    ''' サイズアップインデックスの設定-OS用
    ''' </summary>
    ''' <param name="maxUpFlg">MaxSizeUpFlg</param>
    ''' <param name="onlyLiquidPipe">OnlyLiquidPipe</param>
    ''' <remarks></remarks>
    Public Overrides Sub ChangeSizeUpIndex(Optional ByVal maxUpFlg As Boolean = True, Optional ByVal onlyLiquidPipe As Boolean = False)

        '強制サイズアップの場合サイズアップの設定を無視する
        If IsCompulsionSizeUp Then SizeUpIndex = 0

        ' Without a base master nothing is recomputed; only the compulsion reset above takes
        ' effect.
        If Me._baseMaster IsNot Nothing Then
            ManualSizeUpIndex = 0

            ' Keys stay ascending with 0 always present, so the search below tries the smallest
            ' candidate first.
            Dim sizeUpIndexList As New SortedList(Of Integer, Integer)
            sizeUpIndexList.Add(0, 0)

            ' GroupKey is read without null checks, so the owner, its tubing system and its
            ' outdoor unit division must all be set.
            Select Case _ownerCollection.TubingSystem.OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.O30, _
                    OutdoorUnitGroupKeys.O54, _
                    OutdoorUnitGroupKeys.HRrev, _
                    OutdoorUnitGroupKeys.HRfix, _
                    OutdoorUnitGroupKeys.HR
                    ' With maxUpFlg only the larger step is offered; otherwise the smaller step is
                    ' tried first.
                    If maxUpFlg Then
                        sizeUpIndexList.Add(2, 2)
                    Else
                        sizeUpIndexList.Add(1, 1)
                        sizeUpIndexList.Add(2, 2)
                    End If

                ' A compulsory size-up in the OS group offers only index 9, whatever maxUpFlg
                ' says.
                Case OutdoorUnitGroupKeys.OS
                    '20210122
                    If IsCompulsionSizeUp Then
                        sizeUpIndexList.Add(9, 9)
                    Else
                        If maxUpFlg Then
                            sizeUpIndexList.Add(9, 9)
                        Else
                            sizeUpIndexList.Add(8, 8)
                            sizeUpIndexList.Add(9, 9)
                        End If
                    End If
                Case OutdoorUnitGroupKeys.OJ, OutdoorUnitGroupKeys.O84, OutdoorUnitGroupKeys.ON, OutdoorUnitGroupKeys.OG
                    ' Liquid-only sizing for these groups offers index 6 and ignores maxUpFlg.
                    If onlyLiquidPipe Then
                        sizeUpIndexList.Add(6, 6)
                    Else
                        If maxUpFlg Then
                            sizeUpIndexList.Add(2, 2)
                        Else
                            sizeUpIndexList.Add(1, 1)
                            sizeUpIndexList.Add(2, 2)
                        End If
                    End If

                Case OutdoorUnitGroupKeys.HRbox, _
                    OutdoorUnitGroupKeys.OC, _
                    OutdoorUnitGroupKeys.OO
                    If maxUpFlg Then
                        sizeUpIndexList.Add(4, 4)
                    Else
                        sizeUpIndexList.Add(3, 3)
                        sizeUpIndexList.Add(4, 4)
                    End If
                Case Else
                    ' Unlisted groups get index 5 for heating divisions and only index 1
                    ' otherwise.
                    If _ownerCollection.TubingSystem.OutdoorUnitDivision.Type = EnergyTypes.Heating Then
                        sizeUpIndexList.Add(5, 5)
                    Else
                        sizeUpIndexList.Add(1, 1)
                    End If
            End Select

            If maxUpFlg Then _sizeUpIndex = 0

            Dim indexOk As Integer = -1
            ' Keys 0 and 1 are passed over, so only a key of 2 or more can be chosen, and only
            ' when the base master's SizeUpKey for it is positive. Example: OS group, maxUpFlg
            ' False and no compulsion gives 0, 8 and 9. A zero key for 8 and a positive key for 9
            ' picks 9, and zero for both falls back to 0.
            For Each key As Integer In sizeUpIndexList.Keys
                Select Case key
                    Case 0
                    Case 1
                    Case Else
                        If _baseMaster.SizeUpKey(key) > 0 Then
                            indexOk = key
                            Exit For
                        End If
                End Select
            Next
            If indexOk < 0 Then indexOk = 0


            _sizeUpIndex = indexOk

            SizeUpIndex = _sizeUpIndex

            ' Reaching 9 clears the compulsion flag, so the next call for an OS tube takes the
            ' maxUpFlg branches.
            If _sizeUpIndex = 9 Then
                IsCompulsionSizeUp = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' サイズアップしたマスタ
    ''' </summary>
    ''' <value></value>
    ''' <returns>サイズアップしたマスタ</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Master() As FixedTube
        Get

            ' Index 0 returns the base master directly, even when it is Nothing.
            If _sizeUpIndex = 0 Then
                Return Me._baseMaster
            End If

            ' A set bkHRBoxMaster supplies the size-up key instead of the base master. A key
            ' missing from FixedDatas.Tubes falls back to the base master, and with no base master
            ' the result is Nothing.
            If Me._baseMaster IsNot Nothing Then
                'OS用
                '20210331
                If bkHRBoxMaster IsNot Nothing Then
                    'サイズアップ無しのマスタをセット
                    If FixedDatas.Tubes.Contains(bkHRBoxMaster.SizeUpKey(_sizeUpIndex)) Then
                        Return FixedDatas.Tubes.Item(bkHRBoxMaster.SizeUpKey(_sizeUpIndex))
                    Else
                        '20171018ok
                        Return _baseMaster
                    End If

                Else
                    'サイズアップ無しのマスタをセット
                    If FixedDatas.Tubes.Contains(Me._baseMaster.SizeUpKey(_sizeUpIndex)) Then
                        Return FixedDatas.Tubes.Item(Me._baseMaster.SizeUpKey(_sizeUpIndex))
                    Else
                        '20170907
                        Return _baseMaster
                    End If
                End If

            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' サイズアップされているか
    ''' </summary>
    ''' <value></value>
    ''' <returns>サイズアップされている場合Trueを返す</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SizeUpped() As Boolean
        Get
            Dim result As Boolean = False
            ' No size-up is reported for index 0, a Nothing master or a missing outdoor unit
            ' division.
            If _sizeUpIndex > 0 AndAlso Me.Master IsNot Nothing AndAlso Me._ownerCollection.TubingSystem.OutdoorUnitDivision IsNot Nothing Then
                Select Case _ownerCollection.TubingSystem.OutdoorUnitDivision.GroupKey
                    ' Here it counts only if the gas or liquid pipe exceeds the base master's, so
                    ' a master that fell back to the base gives False.
                    Case OutdoorUnitGroupKeys.O30, OutdoorUnitGroupKeys.HRrev
                        If Me.Master.GasPipeSize <= Me._baseMaster.GasPipeSize AndAlso _
                            Me.Master.LiquidPipeSize <= Me._baseMaster.LiquidPipeSize Then
                        Else
                            result = True
                        End If
                    Case OutdoorUnitGroupKeys.OC, OutdoorUnitGroupKeys.HRbox, OutdoorUnitGroupKeys.OO, OutdoorUnitGroupKeys.HR
                        ' 3-way tubes in these groups also count a larger discharge pipe.
                        If Me.Type = TubeTypes._3Way Then
                            If Me.Master.GasPipeSize <= Me._baseMaster.GasPipeSize AndAlso _
                                Me.Master.DischargePipeSize <= Me._baseMaster.DischargePipeSize AndAlso _
                                Me.Master.LiquidPipeSize <= Me._baseMaster.LiquidPipeSize Then
                            Else
                                result = True
                            End If
                        Else
                            If Me.Master.GasPipeSize <= Me._baseMaster.GasPipeSize AndAlso _
                                Me.Master.LiquidPipeSize <= Me._baseMaster.LiquidPipeSize Then
                            Else
                                result = True
                            End If
                        End If
                    ' Other groups report True for any nonzero index, even when Master fell back
                    ' to the base master because the key was missing.
                    Case Else
                        result = True
                End Select
            End If
            Return result
        End Get
    End Property
End Class
