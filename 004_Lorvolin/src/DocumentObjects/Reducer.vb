' Represents one reducer: its branch direction, an image shape, and values kept around size
' changes. Import copies the base data and can rebuild the shape as an image on this system's
' page. LoadXml restores the direction first, then places the shape on the tubing system's page or
' on the floor's page depending on the drawing mode, and picks its image there. AppendXml writes
' the direction and the shape. The undo lengths and size-up flags are held in memory only and are
' not part of the XML here.
Option Explicit On
Option Strict On

Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    ''' <summary>
    ''' レデューサークラス
    ''' </summary>
    <Serializable()>
    Public Class Reducer
        Inherits SpgDocumentCountKeyObjectItemBase(Of Reducers, Reducer)
        Private _shape As SdoShape = Nothing
        Private _direction As BranchDirectionKeys = BranchDirectionKeys.None
        Private _UndoBufLength_IN As Double = 0  '縮小前の延長(IN側)
        Private _UndoBufLength_OUT As Double = 0  '縮小前の延長(OUT側)
        Private _IsMain50SizeUpped As Boolean = False
        Private _IsDeltaLSizeUpped As Boolean = False

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New(ownerCollection As Reducers, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り）
        ''' </summary>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As Reducer)
            Import(item, True)
        End Sub
        ''' <summary>
        ''' 指定業務型のインポート（図形インポート有り/無し）
        ''' </summary>
        ''' <param name="shapeImport">インポート図形</param>
        ''' <remarks>図郭設定で必要</remarks>
        Public Overloads Sub Import(item As Reducer, shapeImport As Boolean)
            ' Only the base data and the shape are copied here; Direction, the undo lengths and
            ' the size-up flags keep their current values.
            MyBase.Import(item)
            If shapeImport = True Then
                If _shape Is Nothing Then
                    ' The source shape is cast to SdoImageShape to get its image, so a source
                    ' shape of another type throws InvalidCastException; the shape is created only
                    ' when none exists, and later imports overwrite it.
                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, DirectCast(item.Shape, SdoImageShape).Image, item.Shape.LayerKey)
                End If
                _shape.Import(item.Shape)
                _shape.Refresh()
                _shape.Tag = Me
            End If
        End Sub

        ''' <summary>
        ''' 方向
        ''' </summary>
        Public Property Direction() As BranchDirectionKeys
            Get
                Return _direction
            End Get
            Set(value As BranchDirectionKeys)
                _direction = value
            End Set
        End Property
        Public Property UndoBufLength_IN() As Double
            Get
                Return _UndoBufLength_IN
            End Get
            Set(ByVal value As Double)
                _UndoBufLength_IN = value
            End Set
        End Property

        Public Property UndoBufLength_OUT() As Double
            Get
                Return _UndoBufLength_OUT
            End Get
            Set(ByVal value As Double)
                _UndoBufLength_OUT = value
            End Set
        End Property

        Public Property IsMain50SizeUpped() As Boolean
            Get
                Return _IsMain50SizeUpped
            End Get
            Set(ByVal value As Boolean)
                _IsMain50SizeUpped = value
            End Set
        End Property
        Public Property IsDeltaLSizeUpped() As Boolean
            Get
                Return _IsDeltaLSizeUpped
            End Get
            Set(ByVal value As Boolean)
                _IsDeltaLSizeUpped = value
            End Set
        End Property


        ''' <summary>
        ''' 方向によるキーを取得
        ''' </summary>
        Public Function GetImageKey() As String
            Select Case _direction
                Case BranchDirectionKeys.Left
                    Return ("triple_left")
                Case BranchDirectionKeys.Top
                    Return ("triple_top")
                Case BranchDirectionKeys.Right
                    Return ("triple_right")
                Case BranchDirectionKeys.Bottom
                    Return ("triple_bottom")
                Case Else
                    Return ("")
            End Select
        End Function
        ''' <summary>
        ''' 図形
        ''' </summary>
        Public Property Shape() As SdoShape
            Get
                Return _shape
            End Get
            Set(value As SdoShape)
                _shape = value
            End Set
        End Property

        ''' <summary>
        ''' xmlから読込
        ''' </summary>
        Public Overrides Sub LoadXml(parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            Dim tmp As String = GetValue(parent, "Direction")
            ' An empty Direction value leaves _direction unchanged, which is None for a new
            ' reducer.
            If tmp.Length > 0 Then _direction = CType(CInt(tmp), BranchDirectionKeys)
            If parent.Item("Shape") IsNot Nothing Then

                ' In 系統図 mode the shape goes on the tubing system's page, with an image that
                ' follows Direction. Otherwise it goes on the floor's page with the top image,
                ' whatever the Direction.
                If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    _shape = DirectCast(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)

                    Dim key As String = ""
                    ' Left, None and any unlisted value all fall to Case Else and use
                    ' "reducer_left", while Bottom, for example, gives "reducer_bottom".
                    Select Case _direction
                        Case BranchDirectionKeys.Top
                            key = "reducer_top"
                        Case BranchDirectionKeys.Right
                            key = "reducer_right"
                        Case BranchDirectionKeys.Bottom
                            key = "reducer_bottom"
                        Case Else
                            key = "reducer_left"
                    End Select
                    DirectCast(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage(key)
                Else
                    ' With no floor set, no shape is created and _shape keeps whatever it held
                    ' before.
                    If _floor IsNot Nothing Then
                        _shape = DirectCast(_floor.Page.Shapes.Add(parent.Item("Shape"), Nothing), SdoImageShape)
                        DirectCast(_shape, SdoImageShape).Image = _ownerCollection.Root.ImageManager.GetImage("reducer_top")
                    End If

                End If

            End If
            ' The tag links the shape back to this reducer, whichever page it was placed on.
            If _shape IsNot Nothing Then _shape.Tag = Me


        End Sub

        ''' <summary>
        ''' xmlへ格納
        ''' </summary>
        Public Overrides Sub AppendXml(parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' Direction is always written as its integer value, so LoadXml can restore it before
            ' it chooses the shape image.
            AppendValue(parent, "Direction", CType(_direction, Integer).ToString())
            If _shape IsNot Nothing Then
                Dim elm As XmlElement = AppendElement(parent, "Shape")
                _shape.AppendXml(elm)
            End If
        End Sub
    End Class
End Namespace
