Imports Lorvolin
Imports Lorvolin.FixedDataObjects

Namespace CoreTests

    ''' <summary>
    ''' Master-data CSV files read through ExcelMasterDatabase, as FixedDatas.Load reads the
    ''' MasterData folder: the folder of the path given is scanned, one table per file.
    ''' </summary>
    Public Class MasterCsvReadingTests

        ''' <summary>
        ''' The table is written as &lt;tableName&gt;.csv into a new random folder. The database is
        ''' opened on a master.mdb path in that folder, which is never created. The folder is
        ''' deleted before the table is returned, so the returned data must already have been read
        ''' when the constructor ran.
        ''' </summary>
        Private Shared Function Load(ByVal tableName As String, ByVal ParamArray lines As String()) As ExcelMasterDatabase.Table
            Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Directory.CreateDirectory(folder)
            ' UTF8Encoding(True) writes a byte order mark at the head of the file.
            File.WriteAllLines(Path.Combine(folder, tableName & ".csv"), lines, New System.Text.UTF8Encoding(True))
            Dim db As New ExcelMasterDatabase(Path.Combine(folder, "master.mdb"))
            Directory.Delete(folder, True)
            Return db.Tables(tableName)
        End Function

        <Fact>
        Public Sub TitleCommentsTypesAndBlankCellsAreReadAsTheProgramExpects()
            ' The lines are a title, a ";" comment, a row of empty cells, the field names, the
            ' types, and then the data rows.
            Dim table As ExcelMasterDatabase.Table = Load("Units",
                "Units",
                ";a note above the fields", ",,,",
                "Key,Name,Capacity,Hidden,Note,;remarks,Ignored",
                "Integer,Text50,Double,boolean,Memo,Text,Text",
                "1,""OU-1, outdoor"",22.4,True,first,x,y",
                ";2,commented out,1,False,b,x,y",
                ",3,blank first cell,False,b,x,y",
                "2,IU-1,,,,,")

            ' The field list stops at the name ";remarks", so both it and "Ignored" are dropped,
            ' even though the type row lists them.
            Assert.Equal({"Key", "Name", "Capacity", "Hidden", "Note"}, table.TableDefs.Keys.ToArray())
            ' "Text50" is read as Text, and the lower-case "boolean" is read as Boolean.
            Assert.Equal(ExcelMasterDatabase.DataClassKeys.Text, table.TableDefs("Name").DataClass)
            Assert.Equal(ExcelMasterDatabase.DataClassKeys.Boolean, table.TableDefs("Hidden").DataClass)
            ' Of the four data rows, the one starting with ";" and the one with a blank first cell
            ' are skipped, leaving 2.
            Assert.Equal(2, table.RecordSet.Count)

            Dim first As ExcelMasterDatabase.Record = table.RecordSet(0)
            Assert.Equal(1, first("Key"))
            ' The quoted comma stays inside the value instead of splitting the cell.
            Assert.Equal("OU-1, outdoor", first("Name"))
            Assert.Equal(22.4, first("Capacity"))
            Assert.Equal(True, first("Hidden"))
            Assert.Equal("first", first("Note"))
            Assert.False(first.IsNull("Capacity"))

            Dim blanks As ExcelMasterDatabase.Record = table.RecordSet(1)
            Assert.Equal("IU-1", blanks("Name"))
            ' A blank cell reads as its type's default (0, False, ""), but IsNull still reports
            ' it, which tells it apart from a real 0.
            Assert.Equal(0, blanks("Capacity"))
            Assert.True(blanks.IsNull("Capacity"))
            Assert.Equal(False, blanks("Hidden"))
            Assert.True(blanks.IsNull("Hidden"))
            Assert.Equal("", blanks("Note"))
            Assert.True(blanks.IsNull("Note"))
        End Sub

        <Fact>
        Public Sub AnIndexesBlockIsReadPastUpToTheFieldNames()
            ' The "indexes" title opens a block of index lines. These are read past until the ";"
            ' line, and the field names follow it.
            Dim table As ExcelMasterDatabase.Table = Load("Tubes",
                "indexes",
                "PrimaryKey,Key",
                "NameIndex,Name",
                ";end of indexes",
                "Key,Name",
                "Integer,Text",
                "7,Seven")

            Assert.Equal({"Key", "Name"}, table.TableDefs.Keys.ToArray())
            Assert.Equal(1, table.RecordSet.Count)
            Assert.Equal(7, table.RecordSet(0)("Key"))
            Assert.Equal("Seven", table.RecordSet(0)("Name"))
        End Sub

    End Class

    ''' <summary>
    ''' The undo and redo buttons of the background-import drawing, which BackgroundImportDialogEx tags
    ''' with an UndoCommand and a RedoCommand on its page.
    ''' </summary>
    Public Class UndoCommandTests

        <Fact>
        Public Sub TheButtonsUndoAndRedoAnEditOnlyOutsideAnOperationModeAndMarkThePageUnsaved()
            Dim root As New CoreBaseClassesTests.CoreTestRoot()
            ' The page has its own SdoRoot and is not part of the root's documents.
            Dim page As New Belnedex.DrawingObjects.SdoPage(New Belnedex.DrawingObjects.SdoRoot())
            Dim undo As New UndoCommand(root, page, Nothing)
            Dim redo As New RedoCommand(root, page, Nothing)
            Dim key As Integer = page.Shapes.AddLine(0, 0, 10, 0).Key
            ' A line added straight through Shapes leaves nothing to undo; the select-and-delete
            ' below is the recorded edit.
            Assert.False(undo.Enabled)
            page.Shapes(key).Select()
            page.Delete()
            ' Saved is set here so the undo below can be seen clearing it.
            page.Saved = True

            ' In Draw mode undo is disabled even though an edit is recorded.
            page.OperationMode = Belnedex.DrawingObjects.SdoOperationModes.Draw
            Assert.False(undo.Enabled)
            page.OperationMode = Belnedex.DrawingObjects.SdoOperationModes.None
            Assert.True(undo.Enabled)
            undo.Click()
            Assert.True(page.Shapes.Contains(key))
            Assert.False(page.Saved)
            ' The one edit has been undone, so nothing is left to undo.
            Assert.False(undo.Enabled)

            ' Saved is set again so that redo's effect on it is also seen.
            page.Saved = True
            Assert.True(redo.Enabled)
            redo.Click()
            Assert.False(page.Shapes.Contains(key))
            Assert.False(page.Saved)
            Assert.False(redo.Enabled)
        End Sub

    End Class

End Namespace
