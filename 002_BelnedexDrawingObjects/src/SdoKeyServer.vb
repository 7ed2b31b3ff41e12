' Tracks which integer keys are in use as a sorted list of inclusive, non-overlapping ranges.
' Registering a key merges it into adjacent ranges, and removing one splits its range, so ranges
' never touch. Create picks a free key at or above the start key and registers it. Regist marks a
' given key as used and ignores keys below the start key, and Remove frees one key.
Imports System.Collections.Generic

<Serializable()> _
Friend NotInheritable Class SdoKeyServer

    'キー保持範囲
    <Serializable()> _
    Private Class KeyRange
        ''' <summary>
        ''' Inclusive bounds. A single key has StartValue equal to EndValue.
        ''' </summary>
        Public StartValue As Integer = 0
        Public EndValue As Integer = 0

        '******************************************************************************
        '機能　：コンストラクタ
        '引数　：key=キー値
        '備考　：-
        '******************************************************************************
        Public Sub New(ByVal key As Integer)
            'キー値を保持
            Me.StartValue = key
            Me.EndValue = key
        End Sub

        '******************************************************************************
        '機能　：コンストラクタ
        '引数　：source=元オブジェクト
        '備考　：-
        '******************************************************************************
        Public Sub New(ByVal source As KeyRange)
            'キー値を保持
            Me.StartValue = source.StartValue
            Me.EndValue = source.EndValue
        End Sub

        '******************************************************************************
        '機能　：指定されたキーが範囲内に存在するか返す
        '引数　：key=チェックするキー
        '戻り値：True=存在する
        '備考　：-
        '******************************************************************************
        Public Function Contains(ByVal key As Integer) As Boolean
            Dim rt As Boolean = False

            If key >= Me.StartValue AndAlso key <= Me.EndValue Then
                rt = True
            End If

            Return rt
        End Function

        '******************************************************************************
        '機能　：キー範囲があるかを返す
        '戻り値：True=範囲あり
        '備考　：-
        '******************************************************************************
        Public Function IsRange() As Boolean
            Dim rt As Boolean = False

            ' True when the range covers more than one key.
            If Me.StartValue <> Me.EndValue Then
                rt = True
            End If

            Return rt
        End Function
    End Class

#Region "フィールド"

    'ユニークキー
    Private _startKey As Integer = 0
    'キー保持リスト
    Private _keyRangeList As New List(Of KeyRange)

#End Region

#Region "コンストラクタ"

    '******************************************************************************
    '機能　：コンストラクタ
    '引数　：-
    '備考　：開始キー値=0として生成される
    '******************************************************************************
    Public Sub New()
    End Sub

    '******************************************************************************
    '機能　：コンストラクタ
    '引数　：startKey=開始キー値
    '備考　：-
    '******************************************************************************
    Public Sub New(ByVal startKey As Integer)
        'プロパティセット
        _startKey = startKey
    End Sub

#End Region

#Region "メソッド定義"

    '******************************************************************************
    '機能　：クリア
    '引数　：-
    '戻り値：-
    '備考　：-
    '******************************************************************************
    Public Sub Clear()
        'リスト削除
        _keyRangeList.Clear()
    End Sub

    '******************************************************************************
    '機能　：インポート
    '引数　：source=元オブジェクト
    '戻り値：-
    '備考　：-
    '******************************************************************************
    Public Sub Import(ByVal source As SdoKeyServer)
        'リスト削除
        _keyRangeList.Clear()

        ' Copies each range into a new KeyRange, so later changes to either server do not affect
        ' the other. _startKey is not copied.
        If Not source Is Nothing Then
            For i As Integer = 0 To source._keyRangeList.Count - 1
                _keyRangeList.Add(New KeyRange(source._keyRangeList(i)))
            Next i
        End If
    End Sub

    '******************************************************************************
    '機能　：指定されたキーを登録する
    '引数　：key=キー
    '戻り値：-
    '備考　：-
    '******************************************************************************
    Public Sub Regist(ByVal key As Integer)
        ' Keys below _startKey are ignored.
        If _startKey > key OrElse key > Int32.MaxValue Then Return

        If _keyRangeList.Count = 0 Then
            'キー保持無しなら新規登録
            _keyRangeList.Add(New KeyRange(key))
        Else
            Dim range As KeyRange = Nothing
            Dim insertIndex As Integer = -1

            ' The scan stops at the first range that holds the key or starts above it. If neither
            ' is found, range is left at the last element and insertIndex stays -1.
            For i As Integer = 0 To _keyRangeList.Count - 1
                range = _keyRangeList(i)
                If range.Contains(key) Then
                    '既に使用中なら抜ける
                    range = Nothing
                    ' Clearing range makes the rest of the method skip a key that is already
                    ' registered.
                    Exit For

                ElseIf key < range.StartValue Then
                    '開始値より小さいならInsertできるため位置をマーク
                    insertIndex = i
                    Exit For
                End If
            Next i

            If Not range Is Nothing Then
                'キー保持有りの場合
                If insertIndex >= 0 Then
                    'insertマーク有りの場合
                    If key = range.StartValue - 1 Then
                        '開始値-1が現在の開始値と連番ならRangeマージ
                        If insertIndex = 0 Then
                            ' The key is just below the first range, so that range grows downward;
                            ' for example, [5-7] with key 4 gives [4-7].
                            range.StartValue = key
                            Exit Sub
                        End If

                        Dim predRange As KeyRange = Me._keyRangeList(insertIndex - 1)
                        ' Example: with [1-3] and [5-7] and key 4, the previous range ends at 3,
                        ' so it absorbs [5-7] to become [1-7] and the later range is removed.
                        If key = predRange.EndValue + 1 Then
                            predRange.EndValue = range.EndValue
                            _keyRangeList.RemoveAt(insertIndex)
                        Else
                            ' Only the following range touches the key; for example, [1-2] and
                            ' [5-7] with key 4 give [1-2] and [4-7].
                            range.StartValue = key
                        End If
                    Else
                        ' A key in a gap before the first range gets its own range; for example,
                        ' [5-7] with key 2 gives [2-2] and [5-7].
                        If insertIndex = 0 Then
                            _keyRangeList.Insert(0, New KeyRange(key))
                            Exit Sub
                        End If
                        Dim predRange As KeyRange = _keyRangeList(insertIndex - 1)
                        ' Example: with [1-3] and [7-9], key 4 extends the previous range to
                        ' [1-4].
                        If key = predRange.EndValue + 1 Then
                            predRange.EndValue = key
                        Else
                            ' Example: with [1-3] and [7-9], key 5 inserts [5-5] between them,
                            ' keeping the list sorted.
                            _keyRangeList.Insert(insertIndex, New KeyRange(key))
                        End If
                    End If
                Else
                    '終端の場合
                    If key = range.EndValue + 1 Then
                        ' The key lies past every range. It extends the last range when adjacent,
                        ' for example [1-3] with key 4 gives [1-4].
                        range.EndValue = key
                    Else
                        ' A key with a gap after the last range starts a new one; for example,
                        ' [1-3] with key 6 gives [1-3] and [6-6].
                        _keyRangeList.Add(New KeyRange(key))
                    End If
                End If
            End If
        End If
    End Sub

    '******************************************************************************
    '機能　：キー登録を取り消す
    '引数　：key=取消すキー
    '戻り値：-
    '備考　：-
    '******************************************************************************
    Public Sub Remove(ByVal key As Integer)
        '対象のKeyRangeを検索
        Dim rangeIndex As Integer = -1

        ' Keys not held by any range are ignored.
        For i As Integer = 0 To _keyRangeList.Count - 1
            If _keyRangeList(i).Contains(key) Then
                rangeIndex = i
                Exit For
            End If
        Next i

        If rangeIndex >= 0 Then
            Dim targetRange As KeyRange = _keyRangeList(rangeIndex)

            If targetRange.IsRange() Then
                'レンジ有りの場合
                If key = targetRange.StartValue Then
                    '開始値なら開始値を+1
                    targetRange.StartValue = key + 1

                ElseIf key = targetRange.EndValue Then
                    '終端値なら終端値を-1
                    targetRange.EndValue = key - 1

                Else
                    'レンジの中での取り消しなので新しいキーレンジを作成してListに追加する
                    Dim newRange As New KeyRange(targetRange.EndValue)
                    ' Removing a middle key splits the range. For [1-7] and key 4, the new range
                    ' [5-7] goes right after and the original shrinks to [1-3].
                    newRange.StartValue = key + 1
                    _keyRangeList.Insert(rangeIndex + 1, newRange)

                    '元のレンジの終端を現在のキー-1にする
                    targetRange.EndValue = key - 1
                End If
            Else
                'レンジ無しの場合はレンジ分を削除
                _keyRangeList.RemoveAt(rangeIndex)
            End If
        End If

    End Sub

    '******************************************************************************
    '機能　：キーを生成して返す
    '引数　：-
    '戻り値：キー
    '備考　：-
    '******************************************************************************
    Public Function Create() As Integer
        ' Uses _startKey when it lies before the first range. Otherwise it takes the key right
        ' after the first range, which is free because Regist never leaves ranges touching.
        ' Example: start key 0 with [0-2] and [5-6] gives 3, and registering it turns the list
        ' into [0-3] and [5-6].
        Dim key As Integer = _startKey

        If _keyRangeList.Count = 0 Then
            '予約なしの場合は開始キーを使用
        Else
            If _startKey < _keyRangeList(0).StartValue Then
                '開始キーが最初のレンジより小さければ開始キー
            Else
                key = _keyRangeList(0).EndValue + 1
            End If
        End If

        ' The chosen key is registered here, so the next call moves on to another key.
        Me.Regist(key)

        Return key
    End Function

#End Region

End Class
