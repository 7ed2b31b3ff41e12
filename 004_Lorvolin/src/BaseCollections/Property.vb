' Holds keyed items that carry a value and read or write it as XML, in two forms. The keyed item
' stores its value as text and offers integer, Boolean and decimal views of that text, plus a
' helper that sets or clears bit flags in the integer view. Every typed setter goes through Value,
' so each one applies the same no-op check, unsaved marking and ValueChanged event. The second
' class holds a typed value with a note and its own saved flag, which only the Note and Saved
' setters change. Both classes copy from another instance with Import and store their data in
' child XML values named "Value" and, for the note, "Note".
Imports Lorvolin.BaseCollections
Imports Lorvolin.Utilitys
Imports System.Xml

Namespace BaseCollections
    <Serializable()> _
    Public Class [Property](Of TCollection As FixedKeyCollectionBase(Of TCollection, TKey, [Property](Of TCollection, TKey)), TKey As Structure)
        Inherits FixedKeyObjectItemBase(Of TCollection, TKey, [Property](Of TCollection, TKey))
#Region " 宣言 "
        Protected _value As String = ""

#End Region
#Region " コンストラクタ "
        Public Sub New(ByVal ownerCollection As TCollection, ByVal key As TKey)
            MyBase.New(ownerCollection, key)
        End Sub
#End Region
#Region " オーバーライド "
        Public Overrides Sub Import(ByVal item As [Property](Of TCollection, TKey))
            MyBase.Import(item)
            ' Assigns the field directly, so copying never raises ValueChanged from this class.
            _value = item.Value
        End Sub

        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            _value = XmlTools.GetValue(parent, "Value")
        End Sub

        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' An empty value writes no "Value" child at all, so the element only appears when
            ' there is text to store.
            If _value.Length Then
                XmlTools.AppendValue(parent, "Value", _value)
            End If
        End Sub
#End Region
#Region " イベント "
        Public Event ValueChanged As EventHandler

        Protected Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub
#End Region

#Region " プロパティ "
        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                ' An equal value exits before Saved or the event are touched. In Visual Basic,
                ' Nothing and "" compare equal here, so setting Nothing over an empty value
                ' changes nothing.
                If _value = value Then
                    Exit Property
                End If
                _value = value
                Saved = False
                OnValueChanged(New EventArgs)
            End Set
        End Property

        Public Property ValueInt() As Integer
            Get
                ' Text that is blank or does not parse reads as 0, for example "abc" gives 0 and
                ' "12" gives 12.
                Return ConvertValue.ToInt(_value)
            End Get
            Set(ByVal value As Integer)
                Me.Value = value.ToString
            End Set
        End Property

        ''' <summary>
        ''' Example: stored "5" (binary 0101) with flags 2 and status True gives 7, stored as "7".
        ''' Stored "5" with flags 4 and status False gives 1. Text that is not a number is read as 0
        ''' before the bits are applied. The write goes through ValueInt, so an unchanged result
        ''' raises no event.
        ''' </summary>
        Public Sub SetFlagsValue(ByVal flags As Integer, ByVal status As Boolean)
            Dim i As Integer = ValueInt
            If status Then
                i = i Or flags
            Else
                i = i And Not flags
            End If
            ValueInt = i
        End Sub


        Public Property ValueBool() As Boolean
            Get
                Return ConvertValue.ToBool(_value)
            End Get
            Set(ByVal value As Boolean)
                ' Boolean.ToString gives "True" or "False", which ConvertValue.ToBool reads back
                ' as the same value.
                Me.Value = value.ToString
            End Set
        End Property

        Public Property ValueDecimal() As Decimal
            Get
                Return ConvertValue.ToDecimal(_value)
            End Get
            Set(ByVal value As Decimal)
                ' Decimal.ToString and the Decimal.TryParse inside ConvertValue.ToDecimal both use
                ' the current culture, so the text reads back as the same number only under the
                ' same culture.
                Me.Value = value.ToString
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' A typed value with a free-text note. Its saved flag is kept here and not in a base class.
    ''' </summary>
    <Serializable()>
    Public Class ValueAndNoteObjectItem(Of TValue)
        Protected _value As TValue = Nothing
        Protected _note As String = ""
        ''' <summary>
        ''' Starts True. Import and LoadXml leave it as it is, so only a note change or an explicit
        ''' Saved write changes it.
        ''' </summary>
        Protected _saved As Boolean = True

#Region " コンストラクタ "

        Public Sub New(ByVal value As TValue)
            Me.New(value, "")
        End Sub

        Public Sub New(ByVal value As TValue, ByVal note As String)
            _value = value
            _note = note
        End Sub

#End Region

#Region " プロパティ "

        Public Overridable ReadOnly Property Value() As TValue
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' メモ取得/設定(取得値はコピーではないので注意)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property Note() As String
            Get
                Return _note
            End Get
            Set(ByVal Value As String)
                ' Compares text, not references. An equal string from another instance does not
                ' count as a change and leaves _saved as it is.
                If String.Equals(_note, Value) Then
                    Exit Property
                End If
                _note = Value
                _saved = False
            End Set
        End Property

        ''' <summary>
        ''' 保存済み取得/設定
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property Saved() As Boolean
            Get
                Return _saved
            End Get
            Set(ByVal value As Boolean)
                _saved = value
            End Set
        End Property

#End Region

#Region " 読み書き "

        ''' <summary>
        ''' コピー
        ''' </summary>
        ''' <param name="item"></param>
        ''' <remarks></remarks>
        Public Overridable Sub [Import](ByVal item As ValueAndNoteObjectItem(Of TValue))
            _value = item.Value
            _note = item.Note
        End Sub

        ''' <summary>
        ''' 読み込み
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overridable Sub LoadXml(ByVal parent As XmlElement)
            ' The value type decides how the text is read. String is taken as is, Boolean goes
            ' through ToBool, and every other type is read as an Integer (0 when blank or
            ' unparsable). So TValue must be a type that a boxed Integer can be cast to.
            If GetType(TValue) Is GetType(String) Then
                _value = DirectCast(CObj(XmlTools.GetValue(parent, "Value")), TValue)
            ElseIf GetType(TValue) Is GetType(Boolean) Then
                _value = DirectCast(CObj(ConvertValue.ToBool(XmlTools.GetValue(parent, "Value"))), TValue)
            Else
                _value = DirectCast(CObj(ConvertValue.ToInt(XmlTools.GetValue(parent, "Value"))), TValue)
            End If
            _note = XmlTools.GetValue(parent, "Note")
        End Sub

        ''' <summary>
        ''' 書き込み
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overridable Sub AppendXml(ByVal parent As XmlElement)
            ' Writes the form that LoadXml reads back: text for String and Boolean, integer text
            ' for every other type.
            If GetType(TValue) Is GetType(String) OrElse GetType(TValue) Is GetType(Boolean) Then
                XmlTools.AppendValue(parent, "Value", _value.ToString())
            Else
                XmlTools.AppendValue(parent, "Value", CInt(CObj(_value)).ToString())
            End If
            ' The note is written even when empty, unlike Property.AppendXml, which skips an empty
            ' value.
            XmlTools.AppendValue(parent, "Note", _note)

        End Sub

#End Region

    End Class
End Namespace
