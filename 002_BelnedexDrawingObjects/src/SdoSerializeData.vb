' Holds a string-keyed set of values, mainly byte arrays, and turns it into a flat byte stream and
' back. ToBytes writes each entry as the key, an Integer length and then the raw bytes, using -1
' as the length for any value that is not a Byte array. The byte-array constructor reads that same
' layout back entry by entry through Add. The key and integer encodings come from SerializeTools
' on both sides, so the two directions must stay in step. Compare and CompareObject test two
' instances for equal content, recursing into arrays element by element. Dispose drops the
' dictionary, after which the instance cannot be used.
Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' シリアル化するデータを保持するためのクラス
''' </summary>
<Serializable()> _
Public NotInheritable Class SdoSerializeData
    Implements IDisposable

    ''' <summary>
    ''' Runtime serialization of this class writes this field with its values; ToBytes and the
    ''' byte constructor carry only the Byte() values.
    ''' </summary>
    Private _datas As Dictionary(Of String, Object)

    ''' <summary><see cref="IDisposable.Dispose"/>が呼ばれたときにtrue</summary>
    Private _isDisposed As Boolean

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New

        '初期化
        _datas = New Dictionary(Of String, Object)()
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal bytes() As Byte)
        ' Chains to the parameterless constructor first so that _datas exists before Add is called
        ' below.
        Me.New()

        Dim index As Integer = 0
        ' A Nothing input yields an empty instance rather than an exception.
        If bytes IsNot Nothing Then
            ' index is only advanced explicitly in the data branch, so the loop relies on the
            ' SerializeTools readers moving it past the key and length they read.
            While index < bytes.Length
                Dim key As String = SerializeTools.ToString(bytes, index)
                Dim dataLength As Integer = SerializeTools.ToInteger(bytes, index)

                'Nothingフラグとして-1が割り当てられている場合
                If dataLength < 0 Then
                    ' Any negative length, not only -1, is read as the Nothing flag and stores
                    ' Nothing under the key; ToBytes writes it back as -1.
                    Me.Add(key, CType(Nothing, Byte()))
                Else
                    ' With dataLength 0 this declares data(-1), a zero-length array, so an empty
                    ' array is kept distinct from Nothing.
                    Dim data(dataLength - 1) As Byte
                    ' ConstrainedCopy throws if fewer than dataLength bytes remain after index, so
                    ' a truncated stream fails instead of yielding a partial entry.
                    Array.ConstrainedCopy(bytes, index, data, 0, dataLength)
                    index += dataLength

                    ' If the stream holds the same key twice, AddObject overwrites and the later
                    ' entry wins.
                    Me.Add(key, data)
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' <see cref="IDisposable"/>の実装
    ''' </summary>
    ''' <param name="disposing">マネージされたオブジェクトも解放する</param>
    ''' <remarks></remarks>
    Protected Sub Dispose(ByVal disposing As Boolean)
        '既にdisposeされているか・・・
        If Not _isDisposed Then
            If disposing Then
            End If

            '共通して行われる非マネージ リソースの解放処理をここに記述します。
            _datas = Nothing

            '解放ずみであるという情報をセットする
            _isDisposed = True
        End If
    End Sub

    ''' <summary>
    ''' <see cref="IDisposable"/>で必要になるもの
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        'マネージ/非マネージ リソースの解放
        Me.Dispose(True)

        'ファイナライザは不要です。
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' データの総数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            ' After Dispose, _datas is Nothing, so this and the other members that use it throw
            ' NullReferenceException.
            Return _datas.Count
        End Get
    End Property

    ''' <summary>
    ''' 指定されたキーを含んでいるか
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal key As String) As Boolean
        ' A Nothing key makes the Dictionary throw ArgumentNullException.
        Return _datas.ContainsKey(key)
    End Function

    ''' <summary>
    ''' 指定されたキーのデータを取得する
    ''' </summary>
    ''' <param name="key"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal key As String) As Object
        Get
            ' A missing key returns Nothing, the same as a key stored with Nothing, so Contains is
            ' needed to tell them apart.
            Dim value As Object = Nothing

            If _datas.ContainsKey(key) Then
                value = _datas(key)
            End If

            Return value
        End Get
        Set(ByVal value As Object)
            ' Setting works like AddObject: an existing key is replaced and a new key is added, so
            ' it never throws on duplicates.
            If _datas.ContainsKey(key) Then
                _datas(key) = value
            Else
                _datas.Add(key, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' データを追加する
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <param name="value">値</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal key As String,
                   ByVal value As Byte)
        ' The single byte is wrapped in a one-element array so ToBytes writes it as data; it reads
        ' back as a Byte() of length 1, not as a Byte.
        Me.AddObject(key, New Byte() {value})
    End Sub

    ''' <summary>
    ''' データを追加する
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <param name="value">値</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal key As String, _
                   ByVal value() As Byte)
        ' The array is stored as the same reference, so later changes to it by the caller show up
        ' in this entry.
        Me.AddObject(key, value)
    End Sub

    ''' <summary>
    ''' データを追加する
    ''' (シリアル化に対応しているものだけが追加できる)
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <param name="value">値</param>
    ''' <remarks></remarks>
    Public Sub AddObject(ByVal key As String, _
                         ByVal value As Object)
        ' Replacing instead of calling Add keeps duplicate keys from throwing.
        If _datas.ContainsKey(key) Then
            _datas(key) = value
        Else
            _datas.Add(key, value)
        End If
    End Sub

    ''' <summary>
    ''' バイト形式に変換する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToBytes() As Byte()
        Dim retValue As New List(Of Byte)()

        For Each data As Generic.KeyValuePair(Of String, Object) In _datas
            retValue.AddRange(SerializeTools.ToBytes(data.Key))

            ' Only Byte() values are written as data; Nothing and any other object type take the
            ' -1 branch and come back from the byte constructor as Nothing.
            Dim b() As Byte = TryCast(data.Value, Byte())
            If b Is Nothing Then
                'Nothingフラグとして-1を割り当てる
                retValue.AddRange(SerializeTools.ToBytes(-1))
            Else
                '要素数
                retValue.AddRange(SerializeTools.ToBytes(b.Length))
                retValue.AddRange(b)
            End If
        Next

        Return retValue.ToArray()
    End Function

    ''' <summary>
    ''' 内容を比較する
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Compare(ByVal a As SdoSerializeData,
                                    ByVal b As SdoSerializeData) As Boolean
        Dim retValue As Boolean = False

        ' Both Nothing counts as equal; exactly one Nothing counts as different.
        If (a IsNot Nothing AndAlso b IsNot Nothing) Then
            If a.Count = b.Count Then
                retValue = True

                ' Because the counts match and keys are unique, finding every key of a in b with
                ' an equal value proves the key sets are the same.
                For Each field As Generic.KeyValuePair(Of String, Object) In a._datas
                    If Not b.Contains(field.Key) OrElse
                        Not SdoSerializeData.CompareObject(field.Value, b.Item(field.Key)) Then
                        retValue = False
                        Exit For
                    End If
                Next
            End If
        ElseIf (a Is Nothing AndAlso b Is Nothing) Then
            retValue = True
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' オブジェクトの比較
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompareObject(ByVal a As Object,
                                          ByVal b As Object) As Boolean
        Dim retValue As Boolean = True

        ' Shared Equals is True for two Nothing values and handles one Nothing side without
        ' throwing; e.g. two separate Byte() {1, 2} arrays fail here because arrays compare by
        ' reference, and then go on to the check below.
        If Not Equals(a, b) Then
            retValue = False

            Dim at As Array = TryCast(a, Array)
            Dim bt As Array = TryCast(b, Array)

            ' Both must be arrays of the same runtime type, so Byte() {1} and Integer() {1}
            ' compare as different.
            If at IsNot Nothing AndAlso bt IsNot Nothing AndAlso
                a.GetType() Is b.GetType() Then
                '同一の型の配列の場合
                If at.Length = bt.Length Then
                    '要素数が同一ならば
                    retValue = True

                    For index As Integer = 0 To at.Length - 1
                        ' The recursion also covers arrays nested inside arrays; the first
                        ' differing element stops the loop.
                        If Not SdoSerializeData.CompareObject(at.GetValue(index), bt.GetValue(index)) Then
                            retValue = False
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return retValue
    End Function
End Class
