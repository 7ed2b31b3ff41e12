' Represents one schedule timer tied to a tubing system by key. LoadXml resolves that key against
' the document's tubing systems and keeps the Shape XML element unchanged in ParentShape instead
' of building a shape. AppendXml writes the tubing system key and the shape. Import copies the
' base data and can rebuild an image shape on the bound tubing system's page. IsVertical checks
' which shape segment a point lies on.
Option Strict On
Option Explicit On

Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys.ConvertValue
Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    ''' <summary>
    ''' スケジュール設定オブジェクトクラス
    ''' </summary>
    <Serializable()>
    Public Class ScheduleTimer
        Inherits SpgDocumentCountKeyObjectItemBase(Of ScheduleTimers, ScheduleTimer)
        Private _linkUnits As ArrayList = Nothing
        Private _zoneNumber As Integer = 0
        <NonSerialized()> _
        Private _tubingSystem As TubingSystem = Nothing
        ''' <summary>
        ''' Holds the raw Shape element from the file, kept only when the tubing system key
        ''' resolved.
        ''' </summary>
        Private _parentShape As XmlElement = Nothing
        Private _shape As SdoImageShape = Nothing


        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ownerCollection As ScheduleTimers, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り）
        ''' </summary>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As ScheduleTimer)
            Import(item, True)
        End Sub
        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り/無し）
        ''' </summary>
        ''' <param name="shapeImport">インポート図形</param>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As ScheduleTimer, shapeImport As Boolean)
            MyBase.Import(item)
            If shapeImport = True Then
                If _shape Is Nothing Then
                    ' The shape is added to _tubingSystem's page, so TubingSystem must be set
                    ' before an import with shapes; it is created only when none exists, and later
                    ' imports overwrite it.
                    _shape = DirectCast(_tubingSystem.SdoPage.Shapes.Add(SdoShapeTypes.イメージ, -1, -1), SdoImageShape)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub


        Public Property TubingSystem() As TubingSystem
            Get
                Return _tubingSystem
            End Get
            Set(value As TubingSystem)
                _tubingSystem = value
            End Set
        End Property

        Public ReadOnly Property ParentShape() As XmlElement
            Get
                Return _parentShape
            End Get
        End Property

        ''' <summary>
        ''' 図形
        ''' </summary>
        Public Property Shape() As SdoImageShape
            Get
                Return _shape
            End Get
            Set(value As SdoImageShape)
                _shape = value
            End Set
        End Property

        ''' <summary>
        ''' 指定点上に点があるっか？
        ''' </summary>
        Public Function IsVertical(pt As SdoPoint) As Boolean
            Dim res As Boolean = False
            If _shape IsNot Nothing Then
                ' The first vertex pair whose segment contains pt decides the result: True when
                ' its two ends share the same X. No shape, fewer than two vertices or no hit all
                ' give False.
                For i As Integer = 0 To Shape.Vertexes.Count - 2
                    If SdoTools.PointOnLine(pt, Shape.Vertexes.Item(i), Shape.Vertexes.Item(i + 1)) = True Then
                        res = Shape.Vertexes.Item(i).X = Shape.Vertexes.Item(i + 1).X
                        Exit For
                    End If
                Next
            End If
            Return res
        End Function

        ''' <summary>
        ''' xmlから読込
        ''' </summary>
        Public Overrides Sub LoadXml(parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            Dim tsKey As Integer = ToInt((GetValue(parent, "TubingSystemKey")))
            ' A key with no matching tubing system leaves both _tubingSystem and _parentShape
            ' unchanged, which also means the document's tubing systems must be loaded before its
            ' timers.
            If _ownerCollection.Document.TubingSystems.Contains(tsKey) = True Then
                _tubingSystem = _ownerCollection.Document.TubingSystems(tsKey)
                If parent.Item("Shape") IsNot Nothing Then
                    ' Only the element is stored; _shape is not created here.
                    _parentShape = parent.Item("Shape")
                End If
            End If
        End Sub
        ''' <summary>
        ''' xmlへ格納
        ''' </summary>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' Written only when _tubingSystem is set. This key is what LoadXml looks up in
            ' Document.TubingSystems.
            If _tubingSystem IsNot Nothing Then
                AppendValue(parent, "TubingSystemKey", _tubingSystem.Key.ToString())
            End If
            If _shape IsNot Nothing Then
                Dim elm As XmlElement = AppendElement(parent, "Shape")
                _shape.AppendXml(elm)
            End If
        End Sub


    End Class
End Namespace
