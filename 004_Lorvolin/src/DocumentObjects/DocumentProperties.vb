Imports System
Imports System.Xml
Imports BaseColl = Lorvolin.BaseCollections

Namespace DocumentObjects

    ''' <summary>
    ''' Per-document settings: title texts, cycle, gas type, region, display modes, reference point
    ''' and capture text zoom. The title-text setters and DefaultBlockCount clear Saved only on a
    ''' real change. LoadXml and AppendXml move a subset of the fields to and from child elements of
    ''' a parent XmlElement.
    ''' </summary>
    <Serializable()>
    Public Class DocumentProperties
        Implements IDisposable

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------
        Public Sub New(ByVal document As Document)
            ' Initialize runs before document is assigned, so an override of Initialize cannot use
            ' document here.
            MyBase.New()

            ' プロパティ初期化
            Me.Initialize()

            ' 物件
            Me.document = document
        End Sub

        '----------------------------------------------------------------------------------
        '
        '----------------------------------------------------------------------------------

        ' 物件
        <NonSerialized>
        Protected document As Document = Nothing

        '----------------------------------------------------------------------------------
        ' 破棄
        '----------------------------------------------------------------------------------
        Public Overridable Sub Dispose()
            ' Only drops the document reference; after this, LoadXml and AppendXml fail, because
            ' both read document.Root.
            Me.document = Nothing
        End Sub

        '----------------------------------------------------------------------------------
        ' プロパティ初期化
        '----------------------------------------------------------------------------------
        Public Overridable Sub Initialize()
            ' Resets the five title texts and the reference point; cycle, gas type, block count,
            ' region, display modes, the saved flag and the zoom ratio keep their current values.
            Me._subjectName = ""
            Me._designerName = ""
            Me._subjectNote = ""
            Me._disclaimer = ""
            Me._clauses = ""
            ' A new point at (0, 0) replaces the stored one instead of changing it, so a caller
            ' still holding the earlier ReferencePoint object keeps it as it was.
            Me._referencePoint = New Belnedex.DrawingObjects.SdoPoint(0, 0)
        End Sub

        '----------------------------------------------------------------------------------
        ' プロパティ
        '----------------------------------------------------------------------------------
        ' 保存状態
        Protected _saved As Boolean = True
        ''' <summary>
        ''' Starts True; SubjectName, DesignerName, SubjectNote, Disclaimer, Clauses and
        ''' DefaultBlockCount set it to False on a real change, and Import copies it from the
        ''' source.
        ''' </summary>
        Public Overridable Property Saved As Boolean
            Get
                Return Me._saved
            End Get
            Set(ByVal value As Boolean)
                ' Plain assignment: no event is raised and no other field changes.
                Me._saved = value
            End Set
        End Property

        ' 表題＿施工＿工事名
        Protected _subjectName As String = ""

        ' 表題＿施工＿設計者
        Protected _designerName As String = ""

        ' サイクル
        Protected _cycle As CycleKeys = CycleKeys.Hz50

        ' 備考
        Protected _subjectNote As String = ""

        ' ガス種類
        Protected _gasTypeName As String = ""

        ' ブロック数（初期値）
        Protected _blockCount As Integer = 10

        ' Disclaimer
        Protected _disclaimer As String = ""

        ' 条項一覧表１(コピー時の最終行)
        Protected _clauses As String = ""

        ' 地域特定
        Protected _regionKey As RegionKeys = RegionKeys.None

        ' 配管長表示方法
        Protected _pipeLengthDisplayMode As TextDisplayModes = TextDisplayModes.Code

        ' 配管表示方法
        Protected _pipeDisplayMode As TextDisplayModes = TextDisplayModes.Code

        ' 均油管表示方法
        Protected _balancePipeDisplayMode As TextDisplayModes = TextDisplayModes.Code

        ' 機器付属品表示方法
        Protected _accessoriesDisplayMode As TextDisplayModes = TextDisplayModes.Code

        ' 端子連結表示方法
        Protected _terminalConnection As TextDisplayModes = TextDisplayModes.Code

        ' 電源情報
        Protected _powerInformation As TextDisplayModes = TextDisplayModes.Code


        Public Event BuildUseTypeChanged As EventHandler
        ''' <summary>
        ''' These auto-properties are not touched by Import, LoadXml or AppendXml.
        ''' </summary>
        Public Property ManagerMode As Boolean = False
        Public Property SHDisplayMode As Boolean = False


        ' 基準点座標
        Dim _referencePoint As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint

        ' 設定ファイル「capture.xml」のプロパティ用　局所的なキャプチャ時の文字倍率
        Protected _captureModeTextZoomRatio As Single = 1.0F

        '----------------------------------------------------------------------------------
        ' インポート
        '----------------------------------------------------------------------------------
        Public Overridable Sub Import(ByVal item As DocumentProperties)
            ' Copies only the saved flag, the five title texts and the zoom ratio; cycle, gas
            ' type, block count, region, display modes and reference point stay as they were. It
            ' writes fields directly, so Saved ends up equal to the source's value.
            Me._saved = item.Saved
            Me._subjectName = item.SubjectName
            Me._designerName = item.DesignerName
            Me._subjectNote = item.SubjectNote
            Me._disclaimer = item.Disclaimer
            Me._clauses = item.Clauses
            Me._captureModeTextZoomRatio = item.CaptureModeTextZoomRatio
        End Sub

        '----------------------------------------------------------------------------------
        ' XML読込
        '----------------------------------------------------------------------------------
        Public Overridable Sub LoadXml(ByVal parent As XmlElement)
            ' Text fields are assigned straight from the child elements and bypass the setters, so
            ' loading never clears Saved.
            Me._subjectName = Utilitys.XmlTools.GetValue(parent, "SubjectName")
            Me._designerName = Utilitys.XmlTools.GetValue(parent, "DesignerName")
            Me._subjectNote = Utilitys.XmlTools.GetValue(parent, "SubjectNote")
            ' Parsed with no emptiness check: the Cycle element must hold an integer, otherwise
            ' Integer.Parse throws and the fields after it are not loaded. The integer is cast to
            ' CycleKeys without a range check.
            Me._cycle = CType(Integer.Parse(Utilitys.XmlTools.GetValue(parent, "Cycle")), CycleKeys)
            Me._gasTypeName = Utilitys.XmlTools.GetValue(parent, "GasTypeName")
            Me._disclaimer = Utilitys.XmlTools.GetValue(parent, "Disclaimer")

            ' 条項一覧表１(コピー時の最終行)
            Me._clauses = Utilitys.XmlTools.GetValue(parent, "Clauses")

            ' RegionKey is read only in the 海外版 application mode, mirroring AppendXml, which
            ' writes it only in that mode; in other modes _regionKey keeps its prior value.
            If Me.document.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' 地域特定
                If Utilitys.XmlTools.GetValue(parent, "RegionKey") <> "" Then
                    ' Empty text leaves the previous key in place; non-empty text must parse as an
                    ' integer.
                    Me._regionKey = CType(Integer.Parse(Utilitys.XmlTools.GetValue(parent, "RegionKey")), RegionKeys)
                End If
            End If

            ' 配管表示方法
            If Utilitys.XmlTools.GetValue(parent, "PipeDisplayMode") <> "" Then
                ' Each of the three display modes is parsed only when its element has text, so
                ' data without them keeps the current values, which are Code on a new object.
                Me._pipeDisplayMode = CType(Integer.Parse(Utilitys.XmlTools.GetValue(parent, "PipeDisplayMode")), TextDisplayModes)
            End If

            ' 均油管表示方法
            If Utilitys.XmlTools.GetValue(parent, "BalancePipeDisplayMode") <> "" Then
                Me._balancePipeDisplayMode = CType(Integer.Parse(Utilitys.XmlTools.GetValue(parent, "BalancePipeDisplayMode")), TextDisplayModes)
            End If

            ' 機器付属品表示方法
            If Utilitys.XmlTools.GetValue(parent, "AccessoriesDisplayMode") <> "" Then
                Me._accessoriesDisplayMode = CType(Integer.Parse(Utilitys.XmlTools.GetValue(parent, "AccessoriesDisplayMode")), TextDisplayModes)
            End If

            ' 基準点座標
            Me._referencePoint.X = Utilitys.ConvertValue.ToDouble(Utilitys.XmlTools.GetValue(parent, "ReferencePointX"))
            Me._referencePoint.Y = Utilitys.ConvertValue.ToDouble(Utilitys.XmlTools.GetValue(parent, "ReferencePointY"))


            ' TryParse writes 0 into the field when the text is missing or not a number, and the
            ' check below turns 0 into 1. For example, "" gives 1, "1.5" gives 1.5, and "0" also
            ' becomes 1. Parsing uses the current culture.
            Single.TryParse(Utilitys.XmlTools.GetValue(parent, "CaptureModeTextZoomRatio"), Me._captureModeTextZoomRatio)
            ' Keeps the ratio nonzero; 1 matches the field's initial value.
            If Me._captureModeTextZoomRatio = 0 Then
                Me._captureModeTextZoomRatio = 1
            End If
        End Sub

        '----------------------------------------------------------------------------------
        ' XML出力
        '----------------------------------------------------------------------------------
        Public Overridable Sub AppendXml(ByVal parent As XmlElement)
            ' Writes the same element names that LoadXml reads; block count, pipe length display
            ' mode, terminal connection and power information are not written, so LoadXml cannot
            ' restore them either.
            Utilitys.XmlTools.AppendValue(parent, "SubjectName", Me._subjectName)
            Utilitys.XmlTools.AppendValue(parent, "DesignerName", Me._designerName)
            Utilitys.XmlTools.AppendValue(parent, "SubjectNote", Me._subjectNote)
            ' The enum is stored as its integer value, the form that LoadXml parses back.
            Utilitys.XmlTools.AppendValue(parent, "Cycle", CType(Me._cycle, Integer).ToString)
            Utilitys.XmlTools.AppendValue(parent, "GasTypeName", Me._gasTypeName)
            Utilitys.XmlTools.AppendValue(parent, "Disclaimer", Me._disclaimer)

            ' 条項一覧表１(コピー時の最終行)
            Utilitys.XmlTools.AppendValue(parent, "Clauses", Me._clauses)

            ' Same mode test as LoadXml, so a file written in another mode has no RegionKey
            ' element, and loading it keeps the current region.
            If Me.document.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' 地域特定
                Utilitys.XmlTools.AppendValue(parent, "RegionKey", CType(Me._regionKey, Integer).ToString)
            End If

            ' 配管表示方法
            Utilitys.XmlTools.AppendValue(parent, "PipeDisplayMode", CType(Me._pipeDisplayMode, Integer).ToString)

            ' 均油管表示方法
            Utilitys.XmlTools.AppendValue(parent, "BalancePipeDisplayMode", CType(Me._balancePipeDisplayMode, Integer).ToString)

            ' 機器付属品表示方法
            Utilitys.XmlTools.AppendValue(parent, "AccessoriesDisplayMode", CType(Me._accessoriesDisplayMode, Integer).ToString)

            '基準点座標()
            Utilitys.XmlTools.AppendValue(parent, "ReferencePointX", Me._referencePoint.X.ToString)
            Utilitys.XmlTools.AppendValue(parent, "ReferencePointY", Me._referencePoint.Y.ToString)

            ' Written with Single.ToString in the current culture; LoadXml reads it back with
            ' Single.TryParse in that culture, and a 0 read back becomes 1.
            Utilitys.XmlTools.AppendValue(parent, "CaptureModeTextZoomRatio", Me._captureModeTextZoomRatio.ToString)
        End Sub

        '----------------------------------------------------------------------------------
        ' 表題＿施行＿工事名プロパティ
        '----------------------------------------------------------------------------------
        Public Property SubjectName() As String
            Get
                Return Me._subjectName
            End Get
            Set(ByVal value As String)
                ' Comparing before assigning leaves Saved untouched when the same text is set
                ' again; the VB <> operator treats "" and Nothing as equal, so switching between
                ' them is not a change.
                If Me._subjectName <> value Then
                    Me._subjectName = value
                    Me._saved = False
                End If
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 表題＿施行＿設計者プロパティ
        '----------------------------------------------------------------------------------
        Public Property DesignerName() As String
            Get
                Return Me._designerName
            End Get
            Set(ByVal value As String)
                If Me._designerName <> value Then
                    Me._designerName = value
                    Me._saved = False
                End If
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 表題＿施行＿備考プロパティ
        '----------------------------------------------------------------------------------
        Public Property SubjectNote() As String
            Get
                Return Me._subjectNote
            End Get
            Set(ByVal value As String)
                If Me._subjectNote <> value Then
                    Me._subjectNote = value
                    Me._saved = False
                End If
            End Set
        End Property
        ''' <summary>
        ''' 初期ブロック数 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DefaultBlockCount As Integer
            Get
                Return Me._blockCount
            End Get
            Set(value As Integer)
                ' Same change-only rule as the title texts; the default of 10 lives only in
                ' memory, because neither XML method stores it.
                If Me._blockCount <> value Then
                    Me._blockCount = value
                    Me._saved = False
                End If
            End Set
        End Property
        Public Property Cycle As CycleKeys
            Get
                Return Me._cycle
            End Get
            Set(value As CycleKeys)
                ' Unlike the title texts, changing the cycle does not clear Saved, although
                ' AppendXml does persist it.
                Me._cycle = value
            End Set
        End Property

        Public Property GasTypeName As String
            Get
                Return Me._gasTypeName
            End Get
            Set(value As String)
                ' No change check and no Saved update; the region, display mode, zoom ratio and
                ' reference point setters behave the same way.
                Me._gasTypeName = value
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' Disclaimerプロパティ
        '----------------------------------------------------------------------------------
        Public Property Disclaimer() As String
            Get
                Return Me._disclaimer
            End Get
            Set(ByVal value As String)
                If Me._disclaimer <> value Then
                    Me._disclaimer = value
                    Me._saved = False
                End If
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 条項一覧表１(コピー時の最終行)プロパティ
        '----------------------------------------------------------------------------------
        Public Property Clauses() As String
            Get
                Return Me._clauses
            End Get
            Set(ByVal value As String)
                If Me._clauses <> value Then
                    Me._clauses = value
                    Me._saved = False
                End If
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 地域特定プロパティ
        '----------------------------------------------------------------------------------
        Public Property RegionKey() As RegionKeys
            Get
                Return Me._regionKey
            End Get
            Set(ByVal value As RegionKeys)
                ' Can be set in any mode, but it reaches the XML only when the application mode is
                ' 海外版.
                Me._regionKey = value
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 配管長表示方法プロパティ
        '----------------------------------------------------------------------------------
        Public Property PipeLengthDisplayMode() As TextDisplayModes
            Get
                Return Me._pipeLengthDisplayMode
            End Get
            Set(ByVal value As TextDisplayModes)
                ' Held in memory only: LoadXml, AppendXml and Import all skip the pipe length
                ' display mode.
                Me._pipeLengthDisplayMode = value
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 配管表示方法プロパティ
        '----------------------------------------------------------------------------------
        Public Property PipeDisplayMode() As TextDisplayModes
            Get
                Return Me._pipeDisplayMode
            End Get
            Set(ByVal value As TextDisplayModes)
                Me._pipeDisplayMode = value
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 均油管表示方法プロパティ
        '----------------------------------------------------------------------------------
        Public Property BalancePipeDisplayMode() As TextDisplayModes
            Get
                Return Me._balancePipeDisplayMode
            End Get
            Set(ByVal value As TextDisplayModes)
                Me._balancePipeDisplayMode = value
            End Set
        End Property

        '----------------------------------------------------------------------------------
        ' 機器付属品表示方法プロパティ
        '----------------------------------------------------------------------------------
        Public Property AccessoriesDisplayMode() As TextDisplayModes
            Get
                Return Me._accessoriesDisplayMode
            End Get
            Set(ByVal value As TextDisplayModes)
                Me._accessoriesDisplayMode = value
            End Set
        End Property

        ''' <summary>
        ''' Like PowerInformation below, this value is held in memory only; neither the XML methods
        ''' nor Import touch it.
        ''' </summary>
        Public Property TerminalConnection As TextDisplayModes
            Get
                Return Me._terminalConnection
            End Get
            Set(ByVal value As TextDisplayModes)
                Me._terminalConnection = value
            End Set
        End Property

        Public Property PowerInformation As TextDisplayModes
            Get
                Return Me._powerInformation
            End Get
            Set(ByVal value As TextDisplayModes)
                Me._powerInformation = value
            End Set
        End Property


        '----------------------------------------------------------------------------------
        ' 設定ファイル「capture.xml」のプロパティ
        ' 説明：局所的なキャプチャ時の文字倍率
        '----------------------------------------------------------------------------------
        Public Property CaptureModeTextZoomRatio() As Single
            Get
                Return _captureModeTextZoomRatio
            End Get
            Set(ByVal value As Single)
                ' No range check here; a 0 set through this property is written out as 0 and
                ' becomes 1 only when LoadXml reads it back.
                Me._captureModeTextZoomRatio = value
            End Set
        End Property

#Region "基準点座標"
        Public Property ReferencePoint As Belnedex.DrawingObjects.SdoPoint

            Get
                Return Me._referencePoint
            End Get
            Set(ByVal value As Belnedex.DrawingObjects.SdoPoint)
                ' Replaces the stored point; LoadXml later writes X and Y into whatever point is
                ' stored at that time.
                Me._referencePoint = value
            End Set
        End Property


#End Region

        Public Sub Dispose1() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
