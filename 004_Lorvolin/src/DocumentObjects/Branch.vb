' Represents a branch pipe fitting in a tubing drawing. It holds a master data record, an image
' shape, two connection flags and a flag for using the tee image. Import copies another branch,
' with or without its shape. LoadXml and AppendXml round-trip the tee-image flag and the shape. In
' 系統図 mode the shape is loaded onto the tubing system page; in other modes it goes onto the floor
' page.
Imports Belnedex.CadParts.TaskOL98
Imports Belnedex.DataTypes
Imports Belnedex.Drawing
Imports Belnedex.DrawingObjects
Imports Belnedex.Shapes.Constants
Imports Belnedex.Utilities
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.NameManageObjects
Imports Lorvolin.TextObjects

Imports Lorvolin.Utilitys.XmlTools
Imports Lorvolin.Utilitys.ConvertValue

Namespace DocumentObjects

    ''' <summary>
    ''' Branchクラス
    ''' </summary>
    <Serializable()>
    Public Class Branch
        Inherits SpgDocumentCountKeyObjectItemBase(Of Branches, Branch)

#Region "フィールド"

        ''' <summary>
        ''' |固定データ|分岐管
        ''' </summary>
        Private _master As FixedBranch = Nothing

        ''' <summary>
        ''' |図面|配管|分岐管
        ''' </summary>
        Private _shape As SdoImageShape = Nothing

        ''' <summary>配管系との接続状態に 室外機と接続している 情報があるか(True:ある)</summary>
        Private _isConnectOutdoorUnit As Boolean = False

        ''' <summary>配管系との接続状態に 蓄熱槽ユニットと接続している 情報があるか(True:ある)</summary>
        Private _isConnectIceThermalStorageUnit As Boolean = False

        ''' <summary>リニューアルで作成する分岐管の外観(継手に依存する)</summary>
        ''' <remarks>
        ''' UR以降の「つなぎ部材」を配置するか、図形の部材を使用するかを選択します。
        ''' </remarks>
        Private _useTeesImageInRenewal As Boolean = False

#End Region

        ''' <summary>
        ''' |図面|配管|分岐管
        ''' </summary>
        Public Sub New()

            ' Builds an item with no owner collection and key 0. Import with shapes and LoadXml
            ' both reach the page through the owner collection.
            MyBase.New(Nothing, 0)

        End Sub

        ''' <summary>
        ''' |図面|配管|分岐管
        ''' </summary>
        ''' <param name="ownerCollection"></param>
        ''' <param name="key"></param>
        Public Sub New(ownerCollection As Branches, key As Integer)

            MyBase.New(ownerCollection, key)

        End Sub

        ''' <summary>
        ''' インポート
        ''' </summary>
        ''' <param name="item"></param>
        Public Overloads Sub Import(item As Branch)

            ' Same as Import(item, True), so both the master and the shape are copied.
            Import(item, True)

        End Sub

        ''' <summary>
        ''' インポート
        ''' </summary>
        ''' <param name="item">分岐管</param>
        ''' <param name="shapeImport">図形をインポートするか(True:する)</param>
        Public Overloads Sub Import(item As Branch, shapeImport As Boolean)

            MyBase.Import(item)

            ' Only the master is copied here. The two connection flags and UseTeesImage keep their
            ' current values.
            Me._master = item.Master

            ' With shapeImport False, any existing shape is kept unchanged. With True, item.Shape
            ' must be non-Nothing, and an existing shape is reused or a new one is added to the
            ' tubing system page at the source pin, image and layer.
            If shapeImport Then

                If Me._shape Is Nothing Then
                    Me._shape =
                        Me._ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(
                            item.Shape.Pin, item.Shape.Image, item.Shape.LayerKey
                        )
                End If

                Me._shape.Import(item.Shape)
                Me._shape.Refresh()

                Me._shape.Tag = Me

            End If

        End Sub

        ''' <summary>
        ''' 接続状態に関係情報を持つ室外機と接続している場合、Trueとする
        ''' </summary>
        Public Property IsConnectOutdoorUnit() As Boolean

            Get

                Return Me._isConnectOutdoorUnit

            End Get

            Set(value As Boolean)

                ' Neither this flag nor IsConnectIceThermalStorageUnit is read or written by this
                ' class's Import, LoadXml or AppendXml.
                Me._isConnectOutdoorUnit = value

            End Set

        End Property

        ''' <summary>
        ''' 接続状態に関係情報を持つ蓄熱槽ユニットと接続している場合、Trueとする
        ''' </summary>
        Public Property IsConnectIceThermalStorageUnit() As Boolean

            Get

                Return Me._isConnectIceThermalStorageUnit

            End Get

            Set(value As Boolean)

                Me._isConnectIceThermalStorageUnit = value

            End Set

        End Property

        ''' <summary>
        ''' |固定データ|分岐管
        ''' </summary>
        Public Property Master() As FixedBranch

            Get

                Return Me._master

            End Get

            Set(value As FixedBranch)

                Me._master = value

            End Set

        End Property

        ''' <summary>
        ''' |図面|配管|分岐管|分岐管図形
        ''' </summary>
        Public Property Shape() As SdoImageShape

            Get

                Return Me._shape

            End Get

            Set(value As SdoImageShape)

                Me._shape = value

            End Set

        End Property

        ''' <summary>
        ''' つなぎ部材の外観(UR以降)を使用しているか
        ''' </summary>
        ''' <returns>継手の依存しない特殊規格の分岐管か(True:外観依存しない)</returns>
        Public Property UseTeesImage() As Boolean

            Get

                ' Backed by _useTeesImageInRenewal and stored in XML under the name UseTeesImage.
                Return Me._useTeesImageInRenewal

            End Get

            Set(value As Boolean)

                Me._useTeesImageInRenewal = value

            End Set

        End Property

        ''' <summary>
        ''' XmlElementからのインポート
        ''' </summary>
        ''' <param name="parent">親のXmlElement</param>
        Public Overloads Overrides Sub LoadXml(parent As System.Xml.XmlElement)

            ' The UseTeesImage value is parsed with ToBool before the shape is read, so it is
            ' restored even when no shape element exists.
            MyBase.LoadXml(parent)

            ' 継手の依存しない特殊規格の分岐管か
            Me._useTeesImageInRenewal = ToBool(GetValue(parent, "UseTeesImage"))


            ' 図面の取出し
            If parent("Shape") IsNot Nothing Then

                ' リニューアル対象はそのまま読み込み
                If Me._ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then

                    ' In 系統図 mode the shape goes onto the tubing system page without a refresh. In
                    ' other modes it goes onto the floor page and is refreshed, and when no floor
                    ' is loaded LoadXml returns and leaves the shape as it was.
                    Me._shape = CType(Me._ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), Nothing), SdoImageShape)
                    Me._shape.Tag = Me

                Else

                    ' 図面モードかつシートがnull(読み込めていない状態)の場合スキップ
                    If _floor Is Nothing Then Exit Sub

                    ' 図形を読み込む
                    Me._shape = CType(Me._floor.Page.Shapes.Add(parent("Shape"), Nothing), SdoImageShape)
                    Me._shape.Tag = Me
                    ' リフレッシュ
                    Me._shape.Refresh()

                End If

            End If

        End Sub

        ''' <summary>
        ''' コレクション内の要素をXmlElementへXml形式で流し込み
        ''' </summary>
        ''' <param name="parent">親のXmlElement</param>
        Public Overloads Overrides Sub AppendXml(parent As System.Xml.XmlElement)

            MyBase.AppendXml(parent)

            ' 継手の依存しない特殊規格の分岐管か
            AppendValue(parent, "UseTeesImage", _useTeesImageInRenewal.ToString)

            ' 図面
            If Me._shape IsNot Nothing Then

                ' The Shape element is written only when a shape exists. On load, parent("Shape")
                ' is then Nothing and shape loading is skipped.
                Dim elmWk As System.Xml.XmlElement = AppendElement(parent, "Shape")
                Me._shape.AppendXml(elmWk)

            End If


        End Sub

    End Class

End Namespace
