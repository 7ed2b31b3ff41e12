' Models HR boxes placed on a tubing system's drawing page. Each box links to a fixed master entry
' and holds its image shape and an orientation, all of which round-trip through XML. The Direction
' setter accepts half-up orientations only for an eight-unit master with the set flag, while
' Import and LoadXml write the orientation field directly. LoadXml rebuilds the shape on the
' collection's tubing-system page and swaps its image according to unit count, set flag and
' orientation. The indexer reports which function point of the box a tube's end lies on.
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects

    ''' <summary>
    ''' HRBoxクラス
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class HRBox
        Inherits SpgDocumentCountKeyObjectItemBase(Of HRBoxes, HRBox)

#Region "Fields"

        ''' <summary>
        ''' Fixed catalogue entry, resolved by LoadXml from FixedDatas.HRBoxes by key. Its unit
        ''' count and set flag drive both the image choice and the Direction check.
        ''' </summary>
        Private _master As FixedHRBox = Nothing
        Private _shape As Belnedex.DrawingObjects.SdoShape = Nothing
        ''' <summary>
        ''' アレンジで配管される外1本
        ''' </summary>
        ''' <remarks></remarks>
        Private _out3WayTube As Tube = Nothing
        ''' <summary>
        ''' Starts as AllDown, the same value LoadXml uses when Direction is not numeric.
        ''' </summary>
        Private _direction As PpgGlobalModule.HRBoxDirectionKeys = PpgGlobalModule.HRBoxDirectionKeys.AllDown
#End Region

#Region "Constructors"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="ownerCollection">コレクション</param>
        ''' <param name="key">キー</param>
        ''' <remarks></remarks>
        Public Sub New(ownerCollection As HRBoxes, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

#End Region

#Region "Variables"

        ''' <summary>
        ''' 親(Master)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Master() As FixedHRBox
            Get
                Return Me._master
            End Get
            Set(value As FixedHRBox)
                Me._master = value
            End Set
        End Property

        ''' <summary>
        ''' シェイプ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Shape() As Belnedex.DrawingObjects.SdoShape
            Get
                Return Me._shape
            End Get
            Set(value As Belnedex.DrawingObjects.SdoShape)
                Me._shape = value
            End Set
        End Property

        ''' <summary>
        ''' HRBoxの向き
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Direction() As PpgGlobalModule.HRBoxDirectionKeys
            Get
                Return Me._direction
            End Get
            Set(value As PpgGlobalModule.HRBoxDirectionKeys)
                'セットフラグがある時は８HPのみ設定可能
                If (value = PpgGlobalModule.HRBoxDirectionKeys.HalfUp OrElse _
                   value = PpgGlobalModule.HRBoxDirectionKeys.HalfUpLeft) Then
                    ' Half-up values are kept only for a master with SetFlag and IndoorUnits = 8,
                    ' and they need Master to be set. For example, HalfUp on a six-unit master is
                    ' ignored and the old direction stays. All other directions are always
                    ' accepted.
                    If Me.Master.SetFlag AndAlso Me.Master.IndoorUnits = 8 Then
                        Me._direction = value
                    End If
                Else
                    Me._direction = value
                End If
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' データコピー
        ''' </summary>
        ''' <param name="item"></param>
        ''' <remarks></remarks>
        Public Overloads Sub Import(ByVal item As HRBox)
            ' The one-argument form always copies the shape as well.
            Import(item, True)
        End Sub

        ''' <summary>
        ''' データコピー
        ''' </summary>
        ''' <param name="item"></param>
        ''' <param name="shapeImport">シェイプをコピーするか</param>
        ''' <remarks></remarks>
        Public Overloads Sub Import(ByVal item As HRBox, shapeImport As Boolean)
            ' Master and direction are taken straight from the source. The direction goes to the
            ' field, so the half-up check in the Direction setter is not applied.
            MyBase.Import(item)
            Me._master = item.Master
            Me._direction = item.Direction
            If shapeImport Then
                ' When this box has no shape yet, an image shape is added to the owner
                ' collection's tubing-system page at the source's pin, with the source's image and
                ' layer. The source shape must be an SdoImageShape for this cast.
                If Me._shape Is Nothing Then
                    Me._shape = Me._ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, CType(item.Shape, Belnedex.DrawingObjects.SdoImageShape).Image, item.Shape.LayerKey)
                End If
                Me._shape.Import(item.Shape)
                Me._shape.Refresh()
                ' Tag points back to this box so the shape can be traced to its HRBox.
                Me._shape.Tag = Me
            End If

        End Sub

        ''' <summary>
        ''' アレンジで配管される外1本
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Out3WayTube() As Tube
            Get
                Return _out3WayTube
            End Get
            Set(ByVal value As Tube)
                _out3WayTube = value
            End Set
        End Property

        ''' <summary>
        ''' チューブがどのポイントにつながっているかを取得
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property GetConnectPointKey(ByVal tb As Tube) As PpgGlobalModule.HRBoxFunctionPointKeys
            Get
                ' Returns none unless one of the tube's end vertices equals a function point's
                ' location.
                Dim retKey As PpgGlobalModule.HRBoxFunctionPointKeys = PpgGlobalModule.HRBoxFunctionPointKeys.none
                ' Only the first and last vertex of the tube shape are compared; middle vertices
                ' are ignored.
                Dim tbS As Belnedex.DrawingObjects.SdoPoint = tb.Shape.Vertexes.Item(0)
                Dim tbE As Belnedex.DrawingObjects.SdoPoint = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1)
                Dim fps As Belnedex.DrawingObjects.SdoFunctionPoints = Me.Shape.FunctionPoints
                ' Scanning starts at function point 2, so points 0 and 1 are never reported. The
                ' first match wins and its index is cast to the key; for example, a tube ending on
                ' point 5 yields key value 5.
                For i As Integer = 2 To fps.Count - 1
                    If tbS.Equals(fps(i).Location) OrElse tbE.Equals(fps(i).Location) Then
                        retKey = CType(i, PpgGlobalModule.HRBoxFunctionPointKeys)
                        Exit For
                    End If
                Next
                fps = Nothing
                Return retKey
            End Get
        End Property

#End Region

#Region "Xml"

        ''' <summary>
        ''' Xmlからデータを読込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            ' An empty or non-positive MasterKey leaves the master as it was, which is Nothing for
            ' a new box.
            Dim sKey As String = Utilitys.XmlTools.GetValue(parent, "MasterKey")
            If sKey.Length > 0 Then
                Dim key As Integer = CInt(sKey)
                If key > 0 Then
                    Me._master = FixedDatas.HRBoxes(key)
                End If
            End If
            ' Direction is read as a number and cast to the enum; any non-numeric or empty value
            ' resets it to AllDown.
            If IsNumeric(Utilitys.XmlTools.GetValue(parent, "Direction")) Then
                Me._direction = CType(Utilitys.XmlTools.GetValue(parent, "Direction"), PpgGlobalModule.HRBoxDirectionKeys)
            Else
                Me._direction = PpgGlobalModule.HRBoxDirectionKeys.AllDown
            End If
            ' The shape is recreated from the Shape child on the owner collection's tubing-system
            ' page.
            Me._shape = CType(Me._ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing), Belnedex.DrawingObjects.SdoImageShape)
            ' Image selection: a missing master counts as 0 and keeps the loaded image, as do unit
            ' counts other than 4, 6 and 8.
            Select Case If(Me._master Is Nothing, 0, Me._master.IndoorUnits)
                Case 4
                    ' For four and six units, only AllDown and AllUp swap the image; any other
                    ' direction keeps the loaded one.
                    If Me._direction = PpgGlobalModule.HRBoxDirectionKeys.AllDown Then
                        CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_4port")
                    ElseIf Me._direction = PpgGlobalModule.HRBoxDirectionKeys.AllUp Then
                        CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_4portup")
                    End If
                Case 6
                    If Me._direction = PpgGlobalModule.HRBoxDirectionKeys.AllDown Then
                        CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_6port")
                    ElseIf Me._direction = PpgGlobalModule.HRBoxDirectionKeys.AllUp Then
                        CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_6portup")
                    End If
                Case 8
                    'セットフラグありの場合はセット用
                    If Me.Master.SetFlag Then
                        Select Case Me._direction
                            Case PpgGlobalModule.HRBoxDirectionKeys.AllDown
                                CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_4x2port")
                            Case PpgGlobalModule.HRBoxDirectionKeys.AllUp
                                CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_4x2portup")
                            Case PpgGlobalModule.HRBoxDirectionKeys.HalfUp
                                CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_4x2porthalfup")
                            Case PpgGlobalModule.HRBoxDirectionKeys.HalfUpLeft
                                CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_4x2porthalfupleft")
                        End Select
                    Else
                        If Me._direction = PpgGlobalModule.HRBoxDirectionKeys.AllDown Then
                            CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_8port")

                        ElseIf Me._direction = PpgGlobalModule.HRBoxDirectionKeys.AllUp Then
                            CType(Me._shape, Belnedex.DrawingObjects.SdoImageShape).Image = Me._ownerCollection.Root.ImageManager.GetImage("hrbox_8portup")

                        End If
                    End If

            End Select
            ' Tag is set whatever the image outcome, linking the shape back to this box.
            Me._shape.Tag = Me
        End Sub

        ''' <summary>
        ''' Xmlにデータを書込む
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <remarks></remarks>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            ' MasterKey is left out when there is no master, which LoadXml reads back as no
            ' master.
            If Me._master IsNot Nothing Then
                Utilitys.XmlTools.AppendValue(parent, "MasterKey", Me._master.Key.ToString())
            End If
            ' Direction is stored as its integer, so the IsNumeric check on load accepts it.
            Utilitys.XmlTools.AppendValue(parent, "Direction", CInt(Me._direction).ToString())
            ' The Shape element is written only when a shape exists.
            If Me._shape IsNot Nothing Then
                Dim xel As System.Xml.XmlElement = Utilitys.XmlTools.AppendElement(parent, "Shape")
                Me._shape.AppendXml(xel)
            End If
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' HRBoxコレクション
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class HRBoxes
        Inherits SpgDocumentCountKeyCollectionBase(Of HRBoxes, HRBox)

#Region "Constructors"

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="document">ドキュメント</param>
        ''' <param name="ts">配管システム</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)
            ' Marks the collection's object type as HRBox for the base class.
            Me._objectType = PpgGlobalModule.ObjectTypeKeys.HRBox
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' アイテムを作成
        ''' </summary>
        ''' <param name="key">キー</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateItem(key As Integer) As Object
            ' New boxes start bare; master, shape and direction come later through Import or
            ' LoadXml.
            Return New HRBox(Me, key)
        End Function

#End Region

    End Class

End Namespace
