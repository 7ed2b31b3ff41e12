Option Explicit On
Option Strict On

Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports Belnedex.DrawingObjects

Namespace DocumentObjects

	''' <summary>
	''' Represents a controller adaptor in the document, linking it to fixed master data and
	''' optionally to an image shape on the tubing system's page, along with the collection that
	''' creates these items by key. LoadXml reads the master keys, looks them up in FixedDatas, and
	''' then, only in 系統図 mode, rebuilds the shape with an image picked from the master. AppendXml
	''' writes back the same keys and the shape element that LoadXml expects. Import shares another
	''' item's master references and, when asked, reuses or creates a shape on the owner's page.
	''' </summary>
	<Serializable()> _
	Public Class ControllerAdaptor
		Inherits SpgDocumentCountKeyObjectItemBase(Of ControllerAdaptors, ControllerAdaptor)

		''' <summary>
		''' LoadXml reads "MasterKey" before the shape element, because this master's ImageName
		''' decides which image the rebuilt shape shows.
		''' </summary>
		Private _master As FixedControllerAdaptor = Nothing

		Private _shape As SdoShape = Nothing
		''' <summary>
		''' This is saved and loaded under its own key, "AdaptorOptionMasterKey", separately from
		''' Master, even though both hold FixedControllerAdaptor values.
		''' </summary>
		Private _adaptorOptionMaster As FixedControllerAdaptor = Nothing

		Public Property Shape() As SdoShape
			Get
				Return _shape
			End Get
			Set(ByVal Value As SdoShape)
				_shape = Value
			End Set
		End Property

		Public Property Master() As FixedControllerAdaptor
			Get
				Return _master
			End Get
			Set(ByVal Value As FixedControllerAdaptor)
				_master = Value
			End Set
		End Property

		Public Property AdaptorOptionMaster() As FixedControllerAdaptor
			Get
				Return _adaptorOptionMaster
			End Get
			Set(ByVal Value As FixedControllerAdaptor)
				_adaptorOptionMaster = Value
			End Set
		End Property

		Public Sub New(ByVal ownerCollection As ControllerAdaptors, ByVal key As Integer)
			MyBase.New(ownerCollection, key)

		End Sub

		''' <summary>
		''' By default the shape is copied as well.
		''' </summary>
		Public Overloads Sub Import(ByVal item As ControllerAdaptor)
			Import(item, True)
			Exit Sub
		End Sub

		''' <summary>
		''' A new image shape is added to this collection's page only if none exists yet. Tag is
		''' then pointed at this item, not at the source.
		''' </summary>
		Public Overloads Sub Import(ByVal item As ControllerAdaptor, ByVal shapeImport As Boolean)
			MyBase.Import(item)

			' These are reference assignments, so both items afterwards point at the same fixed
			' master objects.
			_master = item.Master
			_adaptorOptionMaster = item.AdaptorOptionMaster

			If shapeImport = True Then
				If _shape Is Nothing Then
					' This needs item.Shape to be non-null and an SdoImageShape; otherwise the
					' CType cast throws.
					_shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddImage(item.Shape.Pin, CType(item.Shape, SdoImageShape).Image, item.Shape.LayerKey)
				End If
				' An existing shape is kept and overwritten from the source shape instead of being
				' replaced.
				_shape.Import(item.Shape)
				_shape.Refresh()
				_shape.Tag = Me
			End If
		End Sub

		Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
			MyBase.LoadXml(parent)

			Dim tmp As String

			tmp = XmlTools.GetValue(parent, "AdaptorOptionMasterKey")
			' An empty value means the key is absent. A non-numeric value makes CInt throw.
			If tmp.Length > 0 Then
				Dim aoMasterKey As Integer = CInt(tmp)
				' A key of zero or below counts as no master and leaves the field unchanged.
				If aoMasterKey > 0 Then
					_adaptorOptionMaster = FixedDatas.ControllerAdaptors(aoMasterKey)
				End If
			End If

			tmp = XmlTools.GetValue(parent, "MasterKey")
			If tmp.Length > 0 Then
				Dim masterKey As Integer = CInt(tmp)
				If masterKey > 0 Then
					_master = FixedDatas.ControllerAdaptors(masterKey)
				End If
			End If

			' In modes other than 系統図, a saved shape element is ignored and _shape keeps its
			' current value.
			If parent.Item("Shape") IsNot Nothing Then
				'形状
				If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
					' The saved element becomes a new shape on the page, and the cast assumes it
					' reads back as an SdoImageShape.
					_shape = CType(_ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent("Shape"), DirectCast(Nothing, SdoReadXmlIOArgs)), SdoImageShape)
					Dim img As System.Drawing.Image
					If _master IsNot Nothing Then
						img = _ownerCollection.Root.ImageManager.GetImage(_master.ImageName)
					Else
						' With no master, the "exclamation" image is shown.
						img = _ownerCollection.Root.ImageManager.GetImage("exclamation")
					End If

					CType(_shape, SdoImageShape).Image = img

					' The longer side is scaled to 40 and the aspect ratio is kept. An 80 x 40
					' image becomes 40 x 20.
					If img.Width > img.Height Then
						_shape.Width = 40
						_shape.Height = 40 * (CDbl(img.Height) / CDbl(img.Width))
					Else
						' Square or taller images take this branch, so a 30 x 60 image becomes 20
						' x 40.
						_shape.Height = 40
						_shape.Width = 40 * (CDbl(img.Width) / CDbl(img.Height))
					End If

					_shape.Tag = Me

					_shape.Refresh()
				End If
			End If
		End Sub

		Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
			MyBase.AppendXml(parent)

			' Only references that are set get written, so on load their keys come back empty and
			' are skipped.
			If _adaptorOptionMaster IsNot Nothing Then
				XmlTools.AppendValue(parent, "AdaptorOptionMasterKey", Me.AdaptorOptionMaster.Key.ToString)
			End If

			If _master IsNot Nothing Then
				XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString)
			End If

			' The shape goes into a child element named "Shape", the same element LoadXml checks
			' for.
			If _shape IsNot Nothing Then
				Dim shapeTag As System.Xml.XmlElement = XmlTools.AppendElement(parent, "Shape")
				_shape.AppendXml(shapeTag)
			End If
		End Sub

	End Class

	Public Class ControllerAdaptors
		Inherits SpgDocumentCountKeyCollectionBase(Of ControllerAdaptors, ControllerAdaptor)

		''' <summary>
		''' コンストラクタ。
		''' </summary>
		''' <param name="document">コレクション所有者を表すドキュメントオブジェクト。</param>
		Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
			MyBase.New(document, ts)
			_objectType = ObjectTypeKeys.コントローラアダプタ
		End Sub

		Protected Overrides Function CreateItem(ByVal key As Integer) As Object
			' Each item made here belongs to this collection and carries the given key.
			Return New ControllerAdaptor(Me, key)
		End Function

	End Class

End Namespace
