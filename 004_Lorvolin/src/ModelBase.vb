''' <summary>
''' モデルの基底クラス
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public MustInherit Class ModelBase
#Region "フィールド"
    ''' <summary>
    ''' Excluded from serialization, so a deserialized model has no undo manager, and the Nothing
    ''' checks below then skip all undo recording.
    ''' </summary>
    <NonSerialized>
    Protected _undoManager As UndoManager = Nothing

    ''' <summary>
    ''' Values are keyed by ModelProperty.Name, not by the ModelProperty instance, so two properties
    ''' with the same Name share one slot.
    ''' </summary>
    <NonSerialized>
    Protected _propertyValueDic As Dictionary(Of String, Object) = Nothing
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' um may be Nothing. The model still stores values, but it never records undo memories.
    ''' </summary>
    Public Sub New(ByVal um As UndoManager)
        _undoManager = um
        _propertyValueDic = New Dictionary(Of String, Object)
    End Sub
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' アンドゥマネージャ
    ''' </summary>
    Public ReadOnly Property UndoManager() As UndoManager
        Get
            Return _undoManager
        End Get
    End Property

#End Region

#Region "メソッド"
    ''' <summary>
    ''' アンドゥ記録開始
    ''' </summary>
    Public Sub BeginUndoRecord()
        ' BeginUndoRecord and EndUndoRecord are meant to bracket a group of SetValue calls.
        ' Without a manager, both calls do nothing.
        If _undoManager IsNot Nothing Then _undoManager.BeginRecord()
    End Sub

    ''' <summary>
    ''' アンドゥ記録終了
    ''' </summary>
    Public Sub EndUndoRecord()
        If _undoManager IsNot Nothing Then _undoManager.EndRecord()
    End Sub

    ''' <summary>
    ''' プロパティ値の取得
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="mp"></param>
    ''' <returns></returns>
    Public Function GetValue(Of T)(ByVal mp As ModelProperty) As T

        ' The default of T is returned when the name was never set or the stored value cannot be
        ' converted. For example, an unset Integer property reads as 0, the same as a stored 0.
        GetValue = Nothing
        If _propertyValueDic.ContainsKey(mp.Name) Then
            Try
                ' A failed CType conversion is swallowed, so the result stays at the default set
                ' above.
                GetValue = CType(_propertyValueDic(mp.Name), T)
            Catch ex As Exception
                'キャストできなかった
            End Try

        End If
    End Function

    ''' <summary>
    ''' プロパティ値の設定
    ''' </summary>
    ''' <param name="mp"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub SetValue(ByVal mp As ModelProperty, ByVal value As Object)
        Dim oldvalue As Object

        ' On the first set of a name, the value is added and a change is raised with an old value
        ' of Nothing. If the new value is also Nothing, the undo step is later skipped by
        ' AddPropertyUndoMemory.
        If _propertyValueDic.ContainsKey(mp.Name) Then
            'プロパティの値が存在する場合
            oldvalue = _propertyValueDic(mp.Name)

            ' Object.Equals accepts Nothing and compares by value. Setting a boxed 5 over a stored
            ' 5 therefore raises no change and records no undo.
            If Not Object.Equals(oldvalue, value) Then
                'もとの値と異なり場合
                _propertyValueDic(mp.Name) = value
                'プロパティの値が変化した場合
                OnPropertyChanged(New ModelPropertyChangedEventArgs(mp, oldvalue, value))
            End If
        Else
            'プロパティの値が存在しない場合
            '(とくに取得、設定したことがない場合)
            Me._propertyValueDic.Add(mp.Name, value)
            'プロパティの値が変化した場合
            OnPropertyChanged(New ModelPropertyChangedEventArgs(mp, Nothing, value))
        End If

    End Sub

    ''' <summary>
    ''' プロパティの値が変化する場合通知
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>アンドゥ制御を行う</remarks>
    Protected Overridable Sub OnPropertyChanged(ByVal e As ModelPropertyChangedEventArgs)
        ' Only writable properties get undo memories. SetValue itself is handed over as the
        ' delegate, so undoing replays the old value through the same path and raises the change
        ' again.
        If e.Property.ReadOnly = False Then AddPropertyUndoMemory(AddressOf SetValue, e)
    End Sub

    ''' <summary>
    ''' プロパティの値が設定されてあた場合にアンドゥの記録を追加する
    ''' </summary>
    ''' <param name="setValueAction">プロパティ値の設定デリゲート</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Friend Sub AddPropertyUndoMemory(ByVal setValueAction As Action(Of ModelProperty, Object), ByVal e As ModelPropertyChangedEventArgs)
        ' This skips no-op changes, such as a first set of Nothing.
        If Not Object.Equals(e.OldValue, e.NewValue) Then
            ' A memory is added only while the manager reports IsRecording, meaning inside a
            ' BeginRecord/EndRecord bracket.
            If _undoManager IsNot Nothing AndAlso _undoManager.IsRecording Then
                Dim undoMemory As SetDependencyPropertyUndoMemory
                ' The memory keeps the setter delegate together with the property, old value and
                ' new value, which is enough to reapply either side.
                undoMemory = New SetDependencyPropertyUndoMemory(setValueAction, e)
                _undoManager.AddMemory(undoMemory)
            End If
        End If

    End Sub
#End Region

#Region "ファイル入出力"
    ''' <summary>
    ''' XMLエレメントから読み込み
    ''' </summary>
    ''' <param name="parent">親XMLエレメント</param>
    ''' <param name="args">引数</param>
    ''' <remarks></remarks>
    Public Overridable Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As ModelXmlIOArgs)
    End Sub
    ''' <summary>
    ''' XMLエレメントに書き込み
    ''' </summary>
    ''' <param name="writer">ライター</param>
    ''' <param name="args">引数</param>
    ''' <remarks></remarks>
    Public Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal args As ModelXmlIOArgs)
    End Sub
#End Region

End Class

''' <summary>
''' Carries one property change, fixed at construction. SetValue builds it and the undo memory
''' consumes it.
''' </summary>
<Serializable()>
Public Class ModelPropertyChangedEventArgs
    Private _property As ModelProperty = Nothing, _
    _oldValue As Object = Nothing, _
    _newValue As Object = Nothing

    Public Sub New(ByVal [property] As ModelProperty, ByVal oldValue As Object, ByVal newValue As Object)
        _property = [property]
        _oldValue = oldValue
        _newValue = newValue
    End Sub
    Public ReadOnly Property [Property]() As ModelProperty
        Get
            Return _property
        End Get
    End Property
    Public ReadOnly Property OldValue() As Object
        Get
            Return _oldValue
        End Get
    End Property
    Public ReadOnly Property NewValue() As Object
        Get
            Return _newValue
        End Get
    End Property
End Class
