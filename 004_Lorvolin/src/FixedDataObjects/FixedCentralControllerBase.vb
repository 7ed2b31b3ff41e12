' Shared base for central controller master entries. A derived type is built with its owning
' collection, its key and its category, and ReadField then fills the common columns from a loaded
' CSV record. Key and category are fixed at construction and exposed read-only, while the other
' fields are public and set by ReadField.
Namespace FixedDataObjects
    Public MustInherit Class FixedCentralControllerBase
        Protected _ownerCollection As FixedCentralControllers = Nothing
        Protected _key As Integer = 0
        Protected _categoryKey As CentralControllerTypes = CentralControllerTypes.None
        Public [Order] As Integer = 0
        Public ProductName As String = ""
        Public ModelNumber As String = ""
        Public CategoryName As String = ""
        Public ImageFileName As String = ""
        Public HideFlag As Boolean = False
        Public MaxNumberOfSameModel As Integer = 0
        Public ExpansionText As String = ""
        Public AnnotationText As String = ""
        ''' <summary>
        ''' Not set by ReadField. Only ImageFileName comes from the record.
        ''' </summary>
        Public Image As Image = Nothing
        Public Sub New(owner As FixedCentralControllers, key As Integer, categoryKey As CentralControllerTypes)
            _ownerCollection = owner
            _categoryKey = categoryKey
            _key = key
        End Sub
        Public ReadOnly Property Key As Integer
            Get
                Return _key
            End Get
        End Property
        Public ReadOnly Property CategoryKey As CentralControllerTypes
            Get
                Return _categoryKey
            End Get
        End Property
        ''' <summary>
        ''' Overridable, so a derived controller can read further columns. CategoryName comes from
        ''' the FixedDatas category lookup using the key given at construction, not from the record.
        ''' ImageFileName is stored in lower case, so names compared with it must be lower case too.
        ''' A missing text column throws on ToString.
        ''' </summary>
        Public Overridable Sub ReadField(dr As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Record)
            CategoryName = FixedDatas.CentralControllerCategories(_categoryKey)
            [Order] = CInt(dr.Item("Order"))
            ProductName = dr.Item("ProductName").ToString
            ModelNumber = dr.Item("ModelNumber").ToString
            HideFlag = CBool(dr.Item("HideFlag"))
            ImageFileName = dr.Item("ImageName").ToString.ToLower
            MaxNumberOfSameModel = CInt(dr.Item("MaxNumberOfSameModel"))
            ExpansionText = dr.Item("ExpansionText").ToString
            AnnotationText = dr.Item("AnnotationText").ToString
        End Sub
    End Class

End Namespace
