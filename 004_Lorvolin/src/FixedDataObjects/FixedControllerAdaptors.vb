' Loads controller adaptor master data from an Excel-backed table into a collection keyed by
' integer. The collection constructor walks the table's records in ascending Order and adds one
' item for each record's Key field. It then fills that item from the same record with ReadField.
' CreateItem gives the base class a way to build each FixedControllerAdaptor bound to this
' collection and key.
Namespace FixedDataObjects
    <Serializable()>
	Public Class FixedControllerAdaptor
		Inherits BaseCollections.DataFixedKeyObjectItemBase(Of FixedControllerAdaptors, Integer, FixedControllerAdaptor)

#Region "Instance Variables"
		Public Order As Integer = 0
		Public ModelNumber As String = ""
		Public CategoryKey As Integer = 0
		Public CategoryName As String = ""
		Public ImageName As String = ""
		Public HideFlag As Boolean = False
		Public AutoWiringFlag As Boolean = False
		Public ControlTerminal1 As String = ""
		Public ControlTerminal2 As String = ""
		Public ControlTerminal3 As String = ""
		Public ControlTerminal4 As String = ""
		Public ControlTerminal5 As String = ""
		Public ControlTerminal6 As String = ""
        Public PowerInfoImageName As String = ""
        Public IsRacConnection As Boolean = False
        Public RacImageName As String = ""
        Public RacPowerInfoImageName As String = ""
        Public IsRacOption As Boolean = False
#End Region


		'*** Constructors ***********************************************************************

		Public Sub New(ByVal ownerCollection As FixedControllerAdaptors, ByVal key As Integer)
			MyBase.New(ownerCollection, key)
		End Sub

		'*** Methods ****************************************************************************

		Public Sub ReadField(dr As ExcelMasterDatabase.Record)

			' Copies one record's columns into the item; the model number is also stored in the
			' inherited _text field.
			_text = CType(dr.Item("ModelNumber"), String)
			Order = CType(dr.Item("Order"), Integer)
			ModelNumber = dr.Item("ModelNumber").ToString
			CategoryKey = CType(dr.Item("CategoryKey"), Integer)
			CategoryName = dr.Item("CategoryName").ToString
			' Image names are lowercased here, as are PowerInfoImageName and RacImageName below.
			ImageName = dr.Item("ImageName").ToString.ToLower
			' Flags convert from text to Boolean: "True" or "False" in any case, or numeric text
			' such as "0", converts, while empty or other text throws InvalidCastException.
			HideFlag = CType(dr.Item("HideFlag").ToString, Boolean)
			AutoWiringFlag = CType(dr.Item("AutoWiringFlag").ToString, Boolean)
			ControlTerminal1 = dr.Item("ControlTerminal1").ToString
			ControlTerminal2 = dr.Item("ControlTerminal2").ToString
			ControlTerminal3 = dr.Item("ControlTerminal3").ToString
			ControlTerminal4 = dr.Item("ControlTerminal4").ToString
			ControlTerminal5 = dr.Item("ControlTerminal5").ToString
            ControlTerminal6 = dr.Item("ControlTerminal6").ToString
            PowerInfoImageName = dr.Item("PowerInfoImageName").ToString.ToLower
            IsRacConnection = CType(dr.Item("IsRacConnection").ToString, Boolean)
            RacImageName = dr.Item("RacImageName").ToString.ToLower
            IsRacOption = CType(dr.Item("IsRacOption").ToString, Boolean)

		End Sub

	End Class

	Public Class FixedControllerAdaptors
		Inherits BaseCollections.DataFixedKeyCollectionBase(Of FixedControllerAdaptors, Integer, FixedControllerAdaptor)

#Region "Instance Variables"
		Private Const _tableName As String = "Adaptors"
#End Region

		'*** Constructors ***********************************************************************

		Public Sub New(ByVal table As ExcelMasterDatabase.Table)

			' Sorting by the Order column fixes the insertion order, so rows with Order 3, 1, 2
			' are added as 1, 2, 3; the item key comes from the separate Key field.
			For Each rec As ExcelMasterDatabase.Record In (From r In table.RecordSet Order By r.Item("Order")).Select(Function(x) x)
				Me.Add(CType(rec.Fields("Key"), Integer)).ReadField(rec)
			Next
		End Sub

		'*** Methods ****************************************************************************

		Protected Overrides Function CreateItem(ByVal key As Integer) As Object
			' Factory override that builds an item tied to this collection and the given key.
			Return New FixedControllerAdaptor(Me, key)
		End Function

	End Class
End Namespace
