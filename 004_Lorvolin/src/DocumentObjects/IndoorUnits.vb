' Keeps the indoor units of one tubing system as a keyed collection, and hands item creation to
' the root ObjectCreator. Control-wiring group keys are scanned across all units to find the
' lowest free key, to count how many units use a key, or to find the highest positive key.
' SortByOrder renumbers the units' Order values to 1..n and then moves the units inside the
' collection to match that sequence.
Namespace DocumentObjects
    '=========================================================
    '冷媒方式ユニットシステムの室内機のコレクションクラス
    '=========================================================
    <Serializable()> _
    Public Class IndoorUnits
        Inherits SpgDocumentCountKeyCollectionBase(Of IndoorUnits, IndoorUnit)

        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)

            ' Tags this collection with the indoor-unit object type key, held in a field inherited
            ' from the base class.
            _objectType = PpgGlobalModule.ObjectTypeKeys.室内機
        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' Overrides the base class's item factory; creation goes through ObjectCreator, with
            ' this collection as the owner.
            Return _document.Root.ObjectCreator.CreateIndoorUnit(Me, key)
        End Function

        '空いている操作配線グループキーを取得する
        Public Function GetFreeControlWiringGroupKey() As Integer
            ' Tries keys from 1 upward and returns the first key that no unit uses. For example,
            ' units holding 1, 2 and 4 give 3, and an empty collection gives 1.
            Dim used As Boolean
            Dim groupKey As Integer = 1

            Do
                used = False
                For Each iu As IndoorUnit In Me
                    If iu.ControlWiringGroupKey = groupKey Then
                        used = True
                        Exit For
                    End If
                Next
                If used Then
                    groupKey += 1
                End If
            Loop While used

            Return groupKey
        End Function

        '指定された操作配線グループキーを使用している室内機の数を取得する
        Public Function GetControlWiringGroupKeyUsedCount(ByVal groupKey As Integer) As Integer
            ' Returns zero for an empty collection or for a key no unit holds.
            Dim count As Integer = 0

            For Each iu As IndoorUnit In Me
                If iu.ControlWiringGroupKey = groupKey Then
                    count += 1
                End If
            Next

            Return count
        End Function

        '使用されている操作配線グループキーの最大値を取得する
        Public Function GetMaxControlWiringGroupKey() As Integer
            ' Keys of 0 or below never count, so the result is 0 when the collection is empty or
            ' no unit has a positive key.
            Dim maxKey As Integer = 0

            For Each iu As IndoorUnit In Me
                If iu.ControlWiringGroupKey > 0 AndAlso iu.ControlWiringGroupKey > maxKey Then
                    maxKey = iu.ControlWiringGroupKey
                End If
            Next

            Return maxKey
        End Function

        '順番で並び替える
        Public Sub SortByOrder(Optional ByVal changeIU As IndoorUnit = Nothing)
            Dim iu As IndoorUnit = Nothing
            Dim orgOrders As New SortedList(Of Integer, Integer)

            For Each iu In Me
                orgOrders.Add(iu.Key, iu.Order)
            Next

            Dim sorted As New SortedList(Of Integer, IndoorUnit)
            Dim order As Integer
            Dim minUnit As IndoorUnit
            Dim maxOrder As Integer

            '変更された室内機以降の順番をずらす
            If changeIU IsNot Nothing Then
                ' When changeIU has taken an order that another unit already holds, every other
                ' unit at that order or later moves up one, so changeIU comes first among them.
                ' For example, A=1, B=2 and changeIU C set to 2 gives B=3.
                For Each iu In Me
                    If iu IsNot changeIU AndAlso iu.Order >= changeIU.Order Then
                        iu.Order += 1
                    End If
                Next
            End If

            '順番を振り直す
            order = 0
            minUnit = Nothing
            ' Each round picks the unplaced unit with the smallest Order (on ties, the one earlier
            ' in the collection) and gives it the next number, which closes gaps and duplicates.
            ' In the example above, A, C and B become 1, 2 and 3. The loop ends once every unit is
            ' in sorted.
            Do
                order += 1
                minUnit = Nothing
                For Each iu In Me
                    If Not sorted.ContainsValue(iu) Then
                        If minUnit Is Nothing OrElse iu.Order < minUnit.Order Then
                            minUnit = iu
                        End If
                    End If
                Next
                If minUnit Is Nothing Then
                    Exit Do
                End If
                minUnit.Order = order
                sorted.Add(order, minUnit)
            Loop
            ' order ends one past the last number given out, so maxOrder equals the unit count.
            maxOrder = order - 1

            For Each iu In Me
                If iu.Order <> orgOrders(iu.Key) Then
                    Exit For
                End If
            Next

            'コレクション内の位置を順番に合わせる
            Dim prevUnit As IndoorUnit = Nothing
            ' Orders are now exactly 1..maxOrder, so each i matches one unit. iu is declared
            ' outside the loop, so it still holds that unit after Exit For. The first unit goes in
            ' front of position 0 and each later one goes right after the previous, which leaves
            ' the collection in Order sequence.
            For i As Integer = 1 To maxOrder
                For Each iu In Me
                    If iu.Order = i Then
                        Exit For
                    End If
                Next
                If prevUnit Is Nothing Then
                    MovePositionBefore(iu, ItemAt(0))
                Else
                    MovePositionAfter(iu, prevUnit)
                End If
                prevUnit = iu
            Next
        End Sub

    End Class
End Namespace
