' Keeps the print settings of a document: company name, recipient, how the printed date is chosen,
' page margins and paper size. LoadXml and AppendXml carry only the company name, the recipient,
' the date mode and, in Input mode, the date itself. Margins and paper size stay in memory with
' their defaults and are not part of the XML here. The date mode decides whether the stored date
' is read from the file or reset to today on load.
Option Explicit On
Option Strict On

Imports System.Drawing.Printing
Imports System.Xml
Imports Lorvolin.Utilitys.ConvertValue
Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    ''' <summary>
    ''' 印刷設定書類
    ''' </summary>
    Public Class PrintSetting
        ''' <summary>
        ''' Margins are in millimetres, so 10.0 is the 1 cm default applied to all four sides.
        ''' </summary>
        Private Const _defaultMargin As Double = 10.0 '標準余白:1cm
        Private _document As Document
        Private _companyName As String = ""
        Private _sendTo As String = ""
        Private _marginLeft As Double = _defaultMargin
        Private _marginTop As Double = _defaultMargin
        Private _marginRight As Double = _defaultMargin
        Private _marginBottom As Double = _defaultMargin
        ''' <summary>
        ''' System makes LoadXml reset the date to today; Input makes the value in _date be saved
        ''' and read back.
        ''' </summary>
        Private _dateClassKey As DateClassKeys = DateClassKeys.System
        ''' <summary>
        ''' Set when the object is created; LoadXml may replace it.
        ''' </summary>
        Private _date As Date = Date.Today()
        Private _paperSize As PaperKind = PaperKind.A3

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="document">設定するドキュメント</param>
        Public Sub New(document As Document)
            _document = document
        End Sub


        '''<summary>xmlより読込</summary>
        Public Sub LoadXml(parent As XmlElement)
            _companyName = GetValue(parent, "CompanyName")
            _sendTo = GetValue(parent, "SendTo")
            ' The date mode is read first because it decides whether a Date element is used at
            ' all.
            _dateClassKey = CType(ToInt(GetValue(parent, "DateClassKey")), DateClassKeys)
            Try
                If _dateClassKey = DateClassKeys.Input Then
                    Dim tmp As String = GetValue(parent, "Date")
                    ' An empty Date value leaves _date as it was, which is the creation-time today
                    ' unless it was changed.
                    If tmp.Length > 0 Then _date = Date.Parse(tmp)
                Else
                    _date = Date.Today()
                End If
            Catch ex As Exception
                ' A Date value that Date.Parse cannot read sets the date to Date.MinValue instead
                ' of failing the whole load.
                _date = Date.MinValue
            End Try


        End Sub
        '''<summary>xmlへ格納</summary>
        Public Sub AppendXml(parent As XmlElement)
            AppendValue(parent, "CompanyName", _companyName)
            AppendValue(parent, "SendTo", _sendTo)
            AppendValue(parent, "DateClassKey", CType(_dateClassKey, Integer).ToString())
            ' The date is written with _date.ToString() and read with Date.Parse, both of which
            ' follow the current culture, so the text reads back the same under that culture.
            If _dateClassKey = DateClassKeys.Input Then AppendValue(parent, "Date", _date.ToString())

        End Sub


        '''<summary>会社名</summary>
        Public Property CompanyName() As String
            Get
                Return _companyName
            End Get
            Set(value As String)
                _companyName = value
            End Set
        End Property
        '''<summary>提出先</summary>
        Public Property SendTo() As String
            Get
                Return _sendTo
            End Get
            Set(value As String)
                _sendTo = value
            End Set
        End Property
        '''<summary>日付設定</summary>
        Public Property DateClassKey() As DateClassKeys
            Get
                Return _dateClassKey
            End Get
            Set(value As DateClassKeys)
                _dateClassKey = value
            End Set
        End Property
        '''<summary>日付</summary>
        Public Property DateValue() As Date
            Get
                Return _date
            End Get
            Set(value As Date)
                _date = value
            End Set
        End Property
        '''<summary>印刷余白 左</summary>
        Public Property MarginLeft() As Double
            Get
                Return _marginLeft
            End Get
            Set(value As Double)
                _marginLeft = value
            End Set
        End Property
        '''<summary>印刷余白 上</summary>
        Public Property MarginTop() As Double
            Get
                Return _marginTop
            End Get
            Set(value As Double)
                _marginTop = value
            End Set
        End Property
        '''<summary>印刷余白 右</summary>
        Public Property MarginRight() As Double
            Get
                Return _marginRight
            End Get
            Set(value As Double)
                _marginRight = value
            End Set
        End Property
        '''<summary>印刷余白 下</summary>
        Public Property MarginBottom() As Double
            Get
                Return _marginBottom
            End Get
            Set(value As Double)
                _marginBottom = value
            End Set
        End Property
        '''<summary>用紙 サイズ・向き</summary>
        Public Property PaperSize() As PaperKind
            Get
                Return _paperSize
            End Get
            Set(value As PaperKind)
                _paperSize = value
            End Set
        End Property

    End Class
End Namespace
