' Holds the centralized controller tree as keyed nodes in a document collection, each with a
' parent reference, an ordered child list and an optional related object. Only keys go to XML:
' each node writes its parent key, its child keys and a related-object key chosen by node type. On
' load, the related object is rebuilt from the document's tubing systems or the fixed data tables.
' Parent links are resolved as each node loads, while child links are resolved by the collection's
' LoadXml after all items are read. The collection also answers tree queries and holds a list of
' error strings.
Option Explicit On
Option Strict On

Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys

Namespace DocumentObjects

	<Serializable()> _
	 Public Class CentralizedControllerNode
		 Inherits DocumentCountKeyObjectItemBase(Of CentralizedControllerNodes, CentralizedControllerNode)

		''' <summary>
		''' Not serialized, and set only by the constructor that takes a Root.
		''' </summary>
		<NonSerialized()> Protected _root As Root = Nothing
		Protected _nodeText As String = ""
		Protected _number As Integer = 0
		Protected _type As CentralControllerNodeTypes = CentralControllerNodeTypes.None

		''' <summary>
		''' Written only by LoadXml; ParentKey reads the key from the live _parent instead of from
		''' this field.
		''' </summary>
		Protected _parentKey As Integer = 0
		Protected _parent As CentralizedControllerNode = Nothing
		''' <summary>
		''' Persisted child keys; the non-serialized _childs list holds the resolved nodes and is
		''' filled from these keys by the collection after loading.
		''' </summary>
		Protected _childKeys As List(Of Integer) = New List(Of Integer)
		<NonSerialized()> Protected _childs As List(Of CentralizedControllerNode) = New List(Of CentralizedControllerNode)
		''' <summary>
		''' Its type follows _type: a TubingSystem for 系統, a FixedPAIMSSoftware for PA_OP, and a
		''' FixedCentralControllerBase for the other types that AppendXml writes.
		''' </summary>
		<NonSerialized()> Protected _relatedObject As Object = Nothing

		Public Sub New()
			MyBase.New(Nothing, 0)
		End Sub

		Public Sub New(ByVal root As Root, ByVal key As Integer)
			MyBase.New(Nothing, key)
			_root = root
		End Sub

		''' <summary>
		''' Used by CreateItem, so loaded nodes belong to the collection that LoadXml uses to
		''' resolve keys.
		''' </summary>
		Public Sub New(ByVal ownerCollection As CentralizedControllerNodes, ByVal key As Integer)
			MyBase.New(ownerCollection, key)
		End Sub

		Public Property NodeText() As String
			Get
				Return _nodeText
			End Get
			Set(ByVal Value As String)
				_nodeText = Value
			End Set
		End Property

		Public Property Type() As CentralControllerNodeTypes
			Get
				Return _type
			End Get
			Set(ByVal Value As CentralControllerNodeTypes)
				_type = Value
			End Set
		End Property

		Public Property Number() As Integer
			Get
				Return _number
			End Get
			Set(ByVal Value As Integer)
				_number = Value
			End Set
		End Property

		Public Property Parent() As CentralizedControllerNode
			Get
				Return _parent
			End Get
			Set(ByVal Value As CentralizedControllerNode)
				_parent = Value
			End Set
		End Property

		Public ReadOnly Property ParentKey() As Integer
			Get
				' Returns 0 for a root node; AppendXml writes no ParentKey in that case.
				If _parent Is Nothing Then
					Return 0
				Else
					Return _parent.Key
				End If
			End Get
		End Property

		Public ReadOnly Property Childs() As List(Of CentralizedControllerNode)
			Get
				Return _childs
			End Get
		End Property

		Public ReadOnly Property ChildKeys() As List(Of Integer)
			Get
				Return _childKeys
			End Get
		End Property

		Public ReadOnly Property PreviousNode() As CentralizedControllerNode
			Get
				Dim result As CentralizedControllerNode = Nothing

				' Linear search of the parent's Childs by reference; returns Nothing for a root,
				' for the first child, or when this node is not in its parent's list.
				If Parent IsNot Nothing Then
					With Parent.Childs
						For i As Integer = 0 To .Count - 1
							If .Item(i) Is Me AndAlso i > 0 Then
								result = .Item(i - 1)
								Exit For
							End If
						Next
					End With
				End If

				Return result
			End Get
		End Property

		Public ReadOnly Property NextNode() As CentralizedControllerNode
			Get
				Dim result As CentralizedControllerNode = Nothing

				' Mirror of PreviousNode: returns Nothing for a root or the last child, otherwise
				' the sibling after this one.
				If Parent IsNot Nothing Then
					With Parent.Childs
						For i As Integer = 0 To .Count - 1
							If .Item(i) Is Me AndAlso i < .Count - 1 Then
								result = .Item(i + 1)
								Exit For
							End If
						Next
					End With
				End If

				Return result
			End Get
		End Property

		Public Property RelatedObject() As Object
			Get
				Return _relatedObject
			End Get
			Set(ByVal Value As Object)
				_relatedObject = Value
			End Set
		End Property

		Public Overrides Function ToString() As String
			Return Me.NodeText
		End Function

		'データセットメソッド

		Public Overloads Overrides Sub Import(ByVal item As CentralizedControllerNode)
			MyBase.Import(item)
		End Sub

		Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
			MyBase.LoadXml(parent)

			_nodeText = XmlTools.GetValue(parent, "NodeText")
			_type = CType(ConvertValue.ToInt(XmlTools.GetValue(parent, "Type")), CentralControllerNodeTypes)
			_number = ConvertValue.ToInt(XmlTools.GetValue(parent, "Number"))

			'指定関連オブジェクト追加TFS対応
			Dim relatedObjectKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(parent, "RelatedObjectKey"))
			' A key of 0 or less, or one not found in its source, leaves the related object
			' Nothing; 室内機, Link, PA_Line and ControllerAdaptor nodes never get one from XML.
			If relatedObjectKey > 0 Then
				Select Case _type
					Case CentralControllerNodeTypes.室内機

					Case CentralControllerNodeTypes.Link

					Case CentralControllerNodeTypes.PA_Line

					Case CentralControllerNodeTypes.ControllerAdaptor

					Case CentralControllerNodeTypes.系統
						If _ownerCollection.Document.TubingSystems.Contains(relatedObjectKey) = True Then
							_relatedObject = _ownerCollection.Document.TubingSystems.Item(relatedObjectKey)
						End If
					Case CentralControllerNodeTypes.PA_OP
						If FixedDatas.PAIMSSoftwares.Contains(relatedObjectKey) = True Then
							_relatedObject = FixedDatas.PAIMSSoftwares.Item(relatedObjectKey)
						End If
					Case Else
						If FixedDatas.CentralControllers.Contains(relatedObjectKey) = True Then
							_relatedObject = FixedDatas.CentralControllers.GetValue(relatedObjectKey)
						End If
				End Select
			End If

			_parentKey = ConvertValue.ToInt(XmlTools.GetValue(parent, "ParentKey"))
			' Resolved immediately, so the parent is found only if it is already in the owner
			' collection when this node loads.
			If _ownerCollection.Contains(_parentKey) = True Then
				_parent = _ownerCollection.Item(_parentKey)
			End If

			' Cleared first so that reloading does not append duplicate keys;
			' CentralizedControllerNodes.LoadXml later turns these keys into nodes.
			_childKeys.Clear()

			Dim tmp As System.Xml.XmlElement = XmlTools.GetChildElement(parent, "Childs")
			If tmp IsNot Nothing Then
				For Each item As System.Xml.XmlElement In tmp.ChildNodes
					Dim childKey As Integer = ConvertValue.ToInt(XmlTools.GetValue(item, "Key"))
					_childKeys.Add(childKey)
				Next
			End If
		End Sub

		Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
			MyBase.AppendXml(parent)

			XmlTools.AppendValue(parent, "NodeText", _nodeText)
			XmlTools.AppendValue(parent, "Type", CInt(_type).ToString)
			XmlTools.AppendValue(parent, "Number", _number.ToString)
			If _relatedObject IsNot Nothing Then
				' Must mirror LoadXml: each cast has to match the object type LoadXml stores for
				' that node type, and the four empty cases write no key.
				Select Case _type
					Case CentralControllerNodeTypes.室内機

					Case CentralControllerNodeTypes.Link

					Case CentralControllerNodeTypes.PA_Line

					Case CentralControllerNodeTypes.ControllerAdaptor

					Case CentralControllerNodeTypes.系統
						XmlTools.AppendValue(parent, "RelatedObjectKey", (CType(_relatedObject, TubingSystem)).Key.ToString)
					Case CentralControllerNodeTypes.PA_OP
						XmlTools.AppendValue(parent, "RelatedObjectKey", (CType(_relatedObject, FixedPAIMSSoftware)).Key.ToString)
					Case Else
						XmlTools.AppendValue(parent, "RelatedObjectKey", (CType(_relatedObject, FixedCentralControllerBase)).Key.ToString)
				End Select
			End If

			If _parent IsNot Nothing Then
				XmlTools.AppendValue(parent, "ParentKey", Me.ParentKey.ToString)
			End If

			' Children are written in list order as Childs/Item/Key, and that order is restored
			' when the collection resolves the keys.
			If Childs.Count > 0 Then
				Dim childrenTag As System.Xml.XmlElement = XmlTools.AppendElement(parent, "Childs")

				For Each item As CentralizedControllerNode In _childs
					XmlTools.AppendValue(XmlTools.AppendElement(childrenTag, "Item"), "Key", item.Key.ToString)
				Next
			End If
		End Sub

	End Class

	<Serializable()> _
	Public Class CentralizedControllerNodes
		Inherits DocumentCountKeyCollectionBase(Of CentralizedControllerNodes, CentralizedControllerNode)

		Protected _centralizedControlErrors As List(Of String) = Nothing

		''' <summary>
		''' コンストラクタ。
		''' </summary>
		''' <param name="document">コレクション所有者を表すドキュメントオブジェクト。</param>
		Public Sub New(ByVal document As Document)
			MyBase.New(document, 0)
			_centralizedControlErrors = New List(Of String)
		End Sub

		Public ReadOnly Property CentralizedControlErrors() As List(Of String)
			Get
				Return _centralizedControlErrors
			End Get
		End Property

		'Xmlメソッド

		Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
			MyBase.LoadXml(parent)
			Dim ccNode As CentralizedControllerNode
			' Runs after the base load has created every node, so child keys can refer to nodes
			' that appear later; keys with no matching node are skipped.
			For Each ccNode In Me
				If ccNode.ChildKeys.Count > 0 Then
					For Each key As Integer In ccNode.ChildKeys
						If Me.Contains(key) = True Then
							ccNode.Childs.Add(Me.Item(key))
						End If
					Next
				End If
			Next
		End Sub

		Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
			MyBase.AppendXml(parent)
		End Sub

		''' <summary>
		''' Called by the base collection to build each item with this collection as its owner.
		''' </summary>
		Protected Overrides Function CreateItem(ByVal key As Integer) As Object
			Return New CentralizedControllerNode(Me, key)
		End Function

		Public Function GetTopMostControllerAssignedToTubingSystem(ByVal ts As TubingSystem) As CentralizedControllerNode
			Dim result As CentralizedControllerNode = Nothing
			' Finds the first 系統 node whose related object is this exact TubingSystem instance.
			For Each ccNode As CentralizedControllerNode In Me
				If ccNode.Type = CentralControllerNodeTypes.系統 AndAlso ccNode.RelatedObject IsNot Nothing Then
					If ccNode.RelatedObject Is ts Then
						result = ccNode
						Exit For
					End If
				End If
			Next
			If result Is Nothing Then
				Return result
			Else
				Dim temp As CentralizedControllerNode = Nothing
				' Climbs to the root. temp holds the last parent reached, so a matching node with
				' no parent yields Nothing, the same as when no node matches.
				While result.Parent IsNot Nothing
					temp = result.Parent
					result = temp
				End While
				Return temp
			End If
		End Function

		Public Function IsCategorySelected(ByVal targetType As CentralControllerNodeTypes) As Boolean
			Dim result As Boolean = False
			' Returns True as soon as any node has the given type, wherever it sits in the tree.
			For Each ccNode As CentralizedControllerNode In Me
				If ccNode.Type = targetType Then
					result = True
					Exit For
				End If
			Next
			Return result
		End Function

		Public Sub RefreshCentralizedControlErrorList()
			' The list is cleared before the dialog's RefreshResult runs, so it then holds only
			' what that call adds.
			_centralizedControlErrors.Clear()
			Dim ccDialog As New Lorvolin.DialogObjects.CentralizedControlEquipmentDialog(_document.Root, _document)
			ccDialog.RefreshResult()
		End Sub
	End Class

End Namespace
