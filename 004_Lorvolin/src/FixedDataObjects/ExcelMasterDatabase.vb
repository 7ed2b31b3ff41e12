' Loads a folder of CSV files into in-memory tables. The constructor takes a file path, scans that
' file's folder for .csv files, and turns each file into a Table keyed by its file name without
' extension. ReadTableFromCSV walks each file with a small state machine: an optional leading
' block of index rows, then a header row of field names, then a row of type words that become
' TableDefs, then data rows that become Records. Each Record stores a typed value and a null flag
' per field, and the item classes in this namespace read those values by column name. Any
' exception stops the load and is shown in a message box.
Imports C1.C1Excel
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports Belnedex.Utilities

Namespace FixedDataObjects
    Public Class ExcelMasterDatabase
        Private _excelBook As C1XLBook = Nothing

        ''' <summary>
        ''' Filled by LoadCSVFile with one entry per CSV file. Keys are file names without extension
        ''' and are matched case-sensitively, because the dictionary uses the default string
        ''' comparer.
        ''' </summary>
        Public Tables As New Dictionary(Of String, Table)

        ''' <summary>
        ''' Describes a named index and its ordered fields. The constructor creates IndexFields as
        ''' an empty list.
        ''' </summary>
        Public Class Index
            Public Name As String = ""
            Public IsPrimary As Boolean = False
            Public IndexFields As List(Of IndexField) = Nothing
            Public Sub New(nameValue As String, Optional isPrimaryValue As Boolean = False)
                Name = nameValue
                IsPrimary = isPrimaryValue
                IndexFields = New List(Of IndexField)
            End Sub
        End Class
        Public Class IndexField
            Public IsPrimary As Boolean = False
            Public IsAscending As Boolean = True
            Public FieldName As String
            Public Sub New(name As String, Optional isAscendingValue As Boolean = True)
                FieldName = name
                IsAscending = isAscendingValue
            End Sub
        End Class
        ''' <summary>
        ''' Represents one loaded CSV file. The constructor creates empty Indexes, TableDefs and
        ''' RecordSet, so none of them is Nothing on a new table. TableDefs is keyed by header text.
        ''' </summary>
        Public Class Table
            Public TableName As String = ""
            Public Indexes As List(Of Index) = Nothing
            Public TableDefs As Dictionary(Of String, TableDef) = Nothing
            Public RecordSet As List(Of Record) = Nothing
            Public Sub New(tableName As String)
                Me.TableName = tableName
                Indexes = New List(Of Index)
                TableDefs = New Dictionary(Of String, TableDef)
                RecordSet = New List(Of Record)
            End Sub
        End Class
        ''' <summary>
        ''' Represents one data row. Fields holds the converted value for each field and NullState
        ''' records whether the cell was empty, so an empty numeric cell reads as 0 here while
        ''' IsNull reports True.
        ''' </summary>
        Public Class Record
            Public Property Fields As New Dictionary(Of String, Object)
            Public Property NullState As New Dictionary(Of String, Boolean)
            Public Sub New()

            End Sub
            ''' <summary>
            ''' Returns Nothing for a field name that is not in the table instead of throwing. CInt
            ''' or CDbl then turn that into 0, while a ToString call on it throws.
            ''' </summary>
            Default Public ReadOnly Property Item(fieldName As String) As Object
                Get
                Dim value As Object = Nothing
                If Fields.ContainsKey(fieldName) = True Then
                    value = Fields(fieldName)
                End If
                Return value
                End Get
            End Property
            ''' <summary>
            ''' Returns False for an unknown field name, the same as for a filled field, so IsNull
            ''' cannot tell a missing column from one that held a value.
            ''' </summary>
            Public Function IsNull(fieldName As String) As Boolean
                Dim value As Boolean = False
                If NullState.ContainsKey(fieldName) = True Then
                    value = NullState(fieldName)
                End If
                Return value
            End Function
        End Class
        ''' <summary>
        ''' Column definition built from a header cell and the type word in the same column of the
        ''' next row.
        ''' </summary>
        Public Class TableDef
            Public FieldName As String = ""
            Public DataClass As DataClassKeys = DataClassKeys.None
            Public TextMaxLength As Integer = 0
            Public Sub New()

            End Sub
        End Class
        Public Class TableDefCollection

        End Class
        ''' <summary>
        ''' None marks a column whose type word matched no known name. The record reader stores no
        ''' value for a filled cell in such a column.
        ''' </summary>
        Public Enum DataClassKeys
            None = -1
            [Integer]
            [Long]
            [Boolean]
            [Single]
            [Double]
            [Text]
            [Memo]
        End Enum
        ''' <summary>
        ''' Reader states: None before any row is read, Index after a first row of "indexes", Table
        ''' once the header row is ready, and Record for the data rows after the type row.
        ''' </summary>
        Private Enum CSVBlockKeys
            None = -1
            Index
            Table
            Record
        End Enum

        ''' <summary>
        ''' The argument is a path to a file, and only its folder is used, so any file inside the
        ''' folder of CSV tables will do.
        ''' </summary>
        Public Sub New(excelFilePath As String)
            LoadCSVFile(excelFilePath)
        End Sub
        Private Sub LoadCSVFile(csvFileFolder As String)
            Try
                csvFileFolder = IO.Path.GetDirectoryName(csvFileFolder)
                ' Searches only the top folder, and the list is built in full before any file is
                ' read.
                Dim list As List(Of String) = (From filePath In IO.Directory.EnumerateFiles(csvFileFolder, "*.csv", IO.SearchOption.TopDirectoryOnly)).ToList
                For Each csvFilePath1 In list
                    Dim fileName As String = IO.Path.GetFileNameWithoutExtension(csvFilePath1)
                    Dim csvFilePath As String = IO.Path.Combine(csvFileFolder, fileName & ".csv")
                    Dim table As Table = ReadTableFromCSV(csvFilePath)
                    ' A duplicate key makes Add throw, which ends the load through the Catch
                    ' below. Tables added before a failure stay in Tables.
                    Tables.Add(fileName, table)
                Next

            Catch ex As Exception
                ' The error is not rethrown, so the constructor returns normally with whatever
                ' tables loaded before the failure.
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                If _excelBook IsNot Nothing Then
                    _excelBook.Dispose()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Parses one CSV file into a Table named after the file. A file in which no header row is
        ''' found returns a Table with no definitions or records. Parse and conversion errors reach
        ''' the caller after the parser is closed.
        ''' </summary>
        Private Function ReadTableFromCSV(csvFilePath As String) As Table
            Dim tableName As String = IO.Path.GetFileNameWithoutExtension(csvFilePath)
            Dim table As New Table(tableName)

            ' Code page 65001 is UTF-8. Quoted cells may contain commas, and whitespace around
            ' each cell is trimmed before the ';' comment checks below.
            Dim parser As New TextFieldParser(csvFilePath, Encoding.GetEncoding(65001)) With {
                .TextFieldType = FieldType.Delimited,
                .Delimiters = New String() {","},
                .HasFieldsEnclosedInQuotes = True,
                .TrimWhiteSpace = True
            }
            Dim blockKey As CSVBlockKeys = CSVBlockKeys.None
            Dim fields As String() = Nothing
            ' Set when the header row is already held in fields, so the next state uses that row
            ' instead of reading another.
            Dim isStartRowOfTable As Boolean = False
            ' Maps each field name to its header column number, so data cells are read by column
            ' even when header cells are skipped. For example, a header "Key,,Name" maps Key to 0
            ' and Name to 2.
            Dim columnIndexes As New Dictionary(Of String, Integer)
            Try
            Do While parser.EndOfData = False
                Select Case blockKey
                    Case CSVBlockKeys.None
                        fields = parser.ReadFields
                        ' A first cell of "indexes" in any letter case starts the index block.
                        ' Otherwise this first row is discarded, and the header is the next row
                        ' whose first cell is non-empty and does not begin with ';'.
                        If fields(0).ToLower = "indexes" Then
                            blockKey = CSVBlockKeys.Index
                        Else
                            Do Until parser.EndOfData = True
                                fields = parser.ReadFields
                                If fields.Count > 0 Then
                                    If fields(0).Length > 0 Then
                                        If fields(0).Substring(0, 1) <> ";" Then
                                            blockKey = CSVBlockKeys.Table
                                            isStartRowOfTable = True
                                            Exit Do
                                        End If
                                    End If
                                End If
                            Loop
                        End If
                    Case CSVBlockKeys.Index

                        Do Until parser.EndOfData = True
                            fields = parser.ReadFields
                            ' Index rows are skipped up to and including the first row whose first
                            ' cell is empty or starts with ';'. Their contents are not kept.
                            If fields.Count = 0 OrElse fields(0) = "" OrElse (fields(0).Length > 0 AndAlso fields(0).Substring(0, 1) = ";") Then
                                Exit Do
                            End If
                        Loop
                        ' Takes the next row with a non-empty first cell not starting with ';' as
                        ' the header. If the file ends first, the state stays Index, the outer
                        ' loop stops and the Table is returned empty.
                        Do
                            If isStartRowOfTable = False Then
                                fields = parser.ReadFields
                            Else
                                isStartRowOfTable = False
                            End If

                            If fields(0).Length > 0 Then
                                If fields(0).Substring(0, 1) <> ";" Then
                                    blockKey = CSVBlockKeys.Table
                                    isStartRowOfTable = True
                                    Exit Do
                                End If
                            End If
                        Loop Until parser.EndOfData = True

                    Case CSVBlockKeys.Table

                        If isStartRowOfTable = False Then
                            fields = parser.ReadFields
                        Else
                            isStartRowOfTable = False
                        End If
                        ' The row directly under the header is always taken as the type row. It
                        ' must have at least as many cells as the header has fields, or indexing
                        ' it throws.
                        Dim dataClasses As String() = parser.ReadFields
                        For i As Integer = 0 To fields.Count - 1
                            If fields(i).Length > 0 Then
                                ' A header cell starting with ';' ends the field list, so columns
                                ' to its right are ignored. Empty header cells are skipped but
                                ' keep their column numbers.
                                If fields(i).Substring(0, 1) = ";" Then
                                    Exit For
                                Else
                                    Dim tableDef As New TableDef With {
                                    .FieldName = fields(i)
                                }
                                    ' A repeated field name makes Add throw, which aborts this
                                    ' file.
                                    table.TableDefs.Add(tableDef.FieldName, tableDef)
                                    columnIndexes.Add(tableDef.FieldName, i)

                                    ' Type words are compared in lower case. The exact names pick
                                    ' the numeric, Boolean or Memo classes. Any other word
                                    ' containing "text", such as "Text(50)", becomes Text, and any
                                    ' remaining word leaves the class at None.
                                    Select Case (dataClasses(i)).ToLower
                                        Case "integer"
                                            tableDef.DataClass = DataClassKeys.Integer
                                        Case "long"
                                            tableDef.DataClass = DataClassKeys.Long
                                        Case "single"
                                            tableDef.DataClass = DataClassKeys.Single
                                        Case "double"
                                            tableDef.DataClass = DataClassKeys.Double
                                        Case "boolean"
                                            tableDef.DataClass = DataClassKeys.Boolean
                                        Case "memo"
                                            tableDef.DataClass = DataClassKeys.Memo
                                        Case Else
                                            If dataClasses(i).ToLower.ToLower.IndexOf("text") >= 0 Then
                                                tableDef.DataClass = DataClassKeys.Text
                                            End If
                                    End Select

                                End If
                            End If
                        Next

                        ' The type row has been consumed, so every later row is treated as data.
                        blockKey = CSVBlockKeys.Record
                    Case CSVBlockKeys.Record
                        Do Until parser.EndOfData = True
                            fields = parser.ReadFields
                            If fields.Length > 0 Then
                                If fields(0).Length > 0 Then
                                    ' Rows whose first cell is empty or starts with ';' are
                                    ' skipped, so a row loads only when its first column is
                                    ' filled.
                                    If fields(0).Substring(0, 1) <> ";" Then
                                        Dim record As New Record
                                        Dim ArrayIndex As Integer = 0
                                        ' Each defined field reads the cell in its own header
                                        ' column. A row with fewer cells than fields
                                        ' throws and aborts the load.
                                        For Each tableDef As TableDef In table.TableDefs.Values
                                            ArrayIndex = columnIndexes(tableDef.FieldName)
                                            ' An empty cell stores a type default and marks the
                                            ' field null. That default is a boxed Integer 0 for
                                            ' every numeric class, including Long, Single and
                                            ' Double; False for Boolean; and an empty string
                                            ' otherwise.
                                            If fields(ArrayIndex).Length = 0 Then
                                                Select Case tableDef.DataClass
                                                    Case DataClassKeys.Integer, DataClassKeys.Long, DataClassKeys.Single, DataClassKeys.Double
                                                        record.Fields.Add(tableDef.FieldName, CType(0, Object))
                                                    Case DataClassKeys.Boolean
                                                        record.Fields.Add(tableDef.FieldName, CType(False, Object))
                                                    Case Else
                                                        record.Fields.Add(tableDef.FieldName, CType("", Object))
                                                End Select
                                                record.NullState.Add(tableDef.FieldName, True)
                                            Else
                                                Select Case tableDef.DataClass
                                                    Case DataClassKeys.Integer
                                                        ' Integer cells use CInt, which rounds fractional
                                                        ' text such as "2.5" to the even value 2 and throws
                                                        ' on non-numeric text. The other numeric classes and
                                                        ' Boolean go through the ConvertValue helpers.
                                                        record.Fields.Add(tableDef.FieldName, CInt(fields(ArrayIndex)))
                                                    Case DataClassKeys.Long
                                                        record.Fields.Add(tableDef.FieldName, ConvertValue.ToInt(fields(ArrayIndex)))
                                                    Case DataClassKeys.Single
                                                        record.Fields.Add(tableDef.FieldName, ConvertValue.ToSingle(fields(ArrayIndex)))
                                                    Case DataClassKeys.Double
                                                        record.Fields.Add(tableDef.FieldName, ConvertValue.ToDouble(fields(ArrayIndex)))
                                                    Case DataClassKeys.Boolean
                                                        record.Fields.Add(tableDef.FieldName, ConvertValue.ToBool(fields(ArrayIndex)))
                                                    ' Text and Memo keep the trimmed cell text. A filled
                                                    ' cell in a None column matches no case, so no value
                                                    ' is stored while NullState still records False.
                                                    Case DataClassKeys.Text, DataClassKeys.Memo
                                                        record.Fields.Add(tableDef.FieldName, fields(ArrayIndex))
                                                End Select
                                                record.NullState.Add(tableDef.FieldName, False)
                                            End If
                                            ArrayIndex += 1
                                        Next
                                        table.RecordSet.Add(record)
                                    End If
                                End If
                            End If
                        Loop

                End Select
            Loop
            Finally
            ' Closing the parser in Finally releases the file even when a row fails to convert.
            parser.Close()
            End Try

            Return table

        End Function

    End Class
End Namespace
