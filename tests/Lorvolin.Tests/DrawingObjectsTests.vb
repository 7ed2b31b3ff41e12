Imports Belnedex.DrawingObjects

Namespace DrawingObjectsTests

    ''' <summary>
    ''' Each test builds its page on a fresh SdoRoot, so layers, shapes and selection state never
    ''' leak from one test to the next.
    ''' </summary>
    Public Class PageShapesAndLayersTests

        <Fact>
        Public Sub ShapesAreAddedToTheirLayerSelectedAndDeleted()
            Dim page As New SdoPage(New SdoRoot())
            Dim pipes As SdoLayer = page.Layers.Add("Pipes")
            Dim line As SdoLineShape = page.Shapes.AddLine(0, 0, 100, 0, pipes.Key)
            Dim text As SdoTextShape = page.Shapes.AddText(10, 10, "A-1")
            Assert.Same(pipes, line.Layer)
            ' Only the line is listed under the Pipes layer, because the text was added without a
            ' layer key.
            Assert.Equal({line.Key}, page.Shapes.GetLayerShapeKeys(pipes.Key).ToArray())
            line.Select()
            Assert.Same(line, page.Selection.Item(0))
            ' Delete removes only the selected shapes, which is why the unselected text stays
            ' under its key and the selection is emptied.
            page.Delete()
            Assert.False(page.Shapes.Contains(line.Key))
            Assert.Same(text, page.Shapes(text.Key))
            Assert.Equal(0, page.Selection.Count)
        End Sub

        <Fact>
        Public Sub SelectAllSkipsShapesOnHiddenOrLockedLayers()
            ' Three shapes are drawn, one each on the default layer, a hidden layer and a disabled
            ' layer, and only the first may be selected.
            Dim page As New SdoPage(New SdoRoot())
            Dim hidden As SdoLayer = page.Layers.Add("Hidden")
            Dim locked As SdoLayer = page.Layers.Add("Locked")
            hidden.Visible = False
            locked.Enabled = False
            Dim shown As SdoShape = page.Shapes.AddLine(0, 0, 1, 1)
            page.Shapes.AddLine(0, 0, 2, 2, hidden.Key)
            page.Shapes.AddLine(0, 0, 3, 3, locked.Key)
            page.SelectAll()
            Assert.Equal({shown}, page.Selection.ToShapeList().ToArray())
        End Sub

        <Fact>
        Public Sub RemovingALayerDropsItFromTheLayerSelection()
            Dim page As New SdoPage(New SdoRoot())
            Dim layer As SdoLayer = page.Layers.Add("Walls")
            page.Layers.SelectedItems.Add(layer)
            ' Remove returns True for a layer it held, and it also takes the layer out of
            ' SelectedItems.
            Assert.True(page.Layers.Remove(layer))
            Assert.False(page.Layers.Contains(layer))
            Assert.Empty(page.Layers.SelectedItems)
        End Sub

        <Fact>
        Public Sub ItemOfTextTellsBackgroundLayersFromOrdinaryOnes()
            Dim page As New SdoPage(New SdoRoot())
            Dim plain As SdoLayer = page.Layers.Add("Plan")
            ' Both layers carry the same text, so only the Background flag can tell them apart.
            Dim back As SdoLayer = page.Layers.Add("Plan")
            back.Background = True
            Assert.Same(back, page.Layers.ItemOfText("Plan", True))
            Assert.Same(plain, page.Layers.ItemOfText("Plan", False))
            ' Without the flag argument, the lookup returns the ordinary layer, not the background
            ' one.
            Assert.Same(plain, page.Layers.ItemOfText("Plan"))
            ' An unknown text gives Nothing rather than an error.
            Assert.Null(page.Layers.ItemOfText("Roof", False))
        End Sub

        <Fact>
        Public Sub CursorsAndShapeTypeIconsLoadFromTheResources()
            Assert.NotNull(SdoConstants.HandOpenCursor)
            ' The shape-type table must give an image for the SdoShapeTypes.線分 entry, which shows
            ' its icon resource resolves.
            Assert.NotNull(SdoShape.ShapeTypeItems(SdoShapeTypes.線分).Image)
        End Sub

    End Class

    ''' <summary>
    ''' Delete, Undo and Redo are tested through the page's undo history, including the MaxUndoCount
    ''' limit and the serialization of a stored step.
    ''' </summary>
    Public Class UndoBufferTests

        <Fact>
        Public Sub UndoRestoresADeletedShapeUnderItsKeyAndRedoDeletesItAgain()
            Dim page As New SdoPage(New SdoRoot())
            Dim layer As SdoLayer = page.Layers.Add("Pipes")
            ' Only the integer key is kept, because the restored shape is found again by that key
            ' after Undo.
            Dim key As Integer = page.Shapes.AddLine(5, 5, 50, 5, layer.Key).Key
            Assert.False(page.CanUndo())
            page.Shapes(key).Select()
            page.Delete()
            Assert.True(page.CanUndo())
            Assert.False(page.CanRedo())

            page.Undo()
            Dim restored As SdoShape = page.Shapes(key)
            Assert.Equal(layer.Key, restored.LayerKey)
            ' Vertex 1 is the line's end point (50, 5), so the restored line still has its
            ' geometry.
            Assert.Equal(50.0, restored.Vertexes.Item(1).X)
            Assert.False(page.CanUndo())
            Assert.True(page.CanRedo())

            page.Redo()
            Assert.False(page.Shapes.Contains(key))
            Assert.True(page.CanUndo())
        End Sub

        <Fact>
        Public Sub AnUndoStepKeepsItsShapeDataThroughRuntimeSerialization()
            Dim line As SdoShape = New SdoPage(New SdoRoot()).Shapes.AddLine(5, 5, 50, 5)
            ' The step holds the shape's serialized data, and the runtime binary round trip must
            ' give data that SdoSerializeData.Compare finds equal.
            Dim item As New SdoUndoBufferItem With {.ShapeSerializeDatas = line.Serialize(False)}
            Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Using ms As New MemoryStream()
                formatter.Serialize(ms, item)
                ' The stream is rewound so that Deserialize reads from its first byte.
                ms.Position = 0
                Dim copy As SdoUndoBufferItem = CType(formatter.Deserialize(ms), SdoUndoBufferItem)
                Assert.True(SdoSerializeData.Compare(item.ShapeSerializeDatas, copy.ShapeSerializeDatas))
            End Using
        End Sub

        <Fact>
        Public Sub UndoOfADeletedImageKeepsItsFlip()
            Dim page As New SdoPage(New SdoRoot())
            Dim image As SdoImageShape = page.Shapes.AddImage(New SdoPoint(0, 0), New SdoSize(20, 10), New Bitmap(4, 2))
            ' The image is mirrored around its own pin's X, so only the horizontal flag should be
            ' set after Undo.
            image.ReverseHorizon(image.Pin.X)
            image.Select()
            page.Delete()

            page.Undo()
            Dim restored As SdoImageShape = Assert.IsType(Of SdoImageShape)(page.Shapes(image.Key))
            Assert.True(restored.IsReverseHorizon)
            Assert.False(restored.IsReverseVertical)
        End Sub

        <Fact>
        Public Sub UndoOfAPasteRemovesTheLayerThePasteMade()
            Dim source As New SdoPage(New SdoRoot())
            Dim line As SdoShape = source.Shapes.AddLine(0, 0, 10, 0, source.Layers.Add("Walls").Key)
            Dim page As New SdoPage(New SdoRoot())
            ' The line comes from another page whose "Walls" layer the target lacks, so the paste
            ' itself creates that layer on the target.
            Assert.True(page.CopyShapes(New SdoShapeList(line), New SdoPoint(5, 5), 1, False))
            Assert.NotNull(page.Layers.ItemOfText("Walls"))

            ' A single Undo takes back both the pasted shape and the layer the paste created.
            page.Undo()
            Assert.Equal(0, page.Shapes.Count)
            Assert.Null(page.Layers.ItemOfText("Walls"))
        End Sub

        <Fact>
        Public Sub TheHistoryKeepsTheNewestStepsAndANewStepDropsTheRedo()
            Dim page As New SdoPage(New SdoRoot())
            Dim first As Integer = page.Shapes.AddLine(0, 0, 1, 1).Key
            Dim second As Integer = page.Shapes.AddLine(0, 0, 2, 2).Key
            ' With room for one step, the second delete pushes out the first, so Undo can bring
            ' back only the second shape.
            page.UndoBuffers.MaxUndoCount = 1
            page.Shapes(first).Select()
            page.Delete()
            page.Shapes(second).Select()
            page.Delete()

            page.Undo()
            Assert.True(page.Shapes.Contains(second))
            Assert.False(page.Shapes.Contains(first))
            Assert.False(page.CanUndo())

            ' A new delete after Undo records a new step, and that step discards the pending redo.
            page.Selection.Clear()
            page.Shapes(second).Select()
            page.Delete()
            Assert.False(page.CanRedo())
        End Sub

    End Class

    Public Class PageXmlTests

        <Fact>
        Public Sub WriteAndLoadKeepLayersTheirFlagsAndShapes()
            Dim page As New SdoPage(New SdoRoot())
            page.PaperKey = SdoPaperKeys.A3
            Dim pipes As SdoLayer = page.Layers.Add("Pipes")
            pipes.Visible = False
            page.Shapes.AddLine(0, 0, 120, 40, pipes.Key)
            page.Shapes.AddText(10, 20, "OU-1").TextMarginLeft = 1.5

            ' The same random temporary folder path is passed to both the write and the read
            ' arguments.
            Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Dim sb As New Text.StringBuilder()
            ' WriteXml writes inside an element that is already open, so a "Page" wrapper gives
            ' the document the single root that LoadXml is later handed.
            Using writer = XmlWriter.Create(sb)
                writer.WriteStartElement("Page")
                page.WriteXml(writer, New SdoWriteXmlIOArgs(folder))
                writer.WriteEndElement()
            End Using
            Dim doc As New XmlDocument()
            doc.LoadXml(sb.ToString())

            Dim loaded As New SdoPage(New SdoRoot())
            loaded.LoadXml(doc.DocumentElement, New SdoReadXmlIOArgs(folder))
            Assert.Equal(SdoPaperKeys.A3, loaded.PaperKey)
            ' Exactly two layers come back, in order, with their keys and their Visible flag kept.
            Assert.Equal({"#General", "Pipes"}, loaded.Layers.Select(Function(l) l.Text).ToArray())
            Dim loadedPipes As SdoLayer = loaded.Layers.ItemOfText("Pipes")
            Assert.Equal(pipes.Key, loadedPipes.Key)
            Assert.False(loadedPipes.Visible)
            Dim shapes As SdoShape() = loaded.Shapes.ToArray()
            Assert.Equal(2, shapes.Length)
            ' Shapes load in the order they were added: the line first, then the text with its
            ' left margin.
            Dim line As SdoLineShape = Assert.IsType(Of SdoLineShape)(shapes(0))
            Assert.Equal(pipes.Key, line.LayerKey)
            Assert.Equal(40.0, line.Vertexes.Item(1).Y)
            Assert.Equal("OU-1", Assert.IsType(Of SdoTextShape)(shapes(1)).Text)
            Assert.Equal(1.5, CType(shapes(1), SdoTextShape).TextMarginLeft)
        End Sub

    End Class

    ''' <summary>
    ''' GetLineIntersectPoint and the private angle snap are checked against hand-worked numbers.
    ''' </summary>
    Public Class GeometryTests

        <Fact>
        Public Sub LineIntersectPointIsInterpolatedAlongTheSecondSegment()
            Dim found As SdoPoint = Nothing
            ' At y = 0 the second segment is halfway from (4, -1) to (0, 1), so x = 4 + 0.5 × (0 −
            ' 4) = 2.
            Assert.True(SdoTools.GetLineIntersectPoint(New SdoPoint(0, 0), New SdoPoint(10, 0), New SdoPoint(4, -1), New SdoPoint(0, 1), found))
            Assert.Equal(2.0, found.X, 6)
        End Sub

        <Fact>
        Public Sub AnArcEndJustShortOfA45DegreeStepSnapsOntoIt()
            Dim page As New SdoPage(New SdoRoot())
            Dim device As New SdoDevice(New Size(800, 600), False) With {.ViewWorldWidth = 800, .ViewWorldHeight = 600}
            ' SearchAngleSnapLine reads the page's private _backDevice, so a device whose world
            ' size matches its 800 × 600 pixels is set through reflection.
            GetType(SdoPage).GetField("_backDevice", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(page, device)
            ' 0.776 rad is about 44.5°, just under 45°. The fourth slot is the ByRef result, which
            ' Invoke writes back into args(3).
            Dim args As Object() = {New SdoPoint(0, 0), New SdoPoint(100, 0), New SdoPoint(100 * Math.Cos(0.776), 100 * Math.Sin(0.776)), Nothing}
            Assert.True(CBool(GetType(SdoPage).GetMethod("SearchAngleSnapLine", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(page, args)))
            ' A snapped point on the 45° line has equal X and Y.
            Assert.Equal(CType(args(3), SdoPoint).X, CType(args(3), SdoPoint).Y, 6)
        End Sub

    End Class

    ''' <summary>
    ''' Pages are exported to DXF and DXF files are read back into pages, all against the minimal
    ''' template.
    ''' </summary>
    Public Class DxfExportTests

        ' The smallest template the export needs: a header, the LTYPE, LAYER (with layer 0) and
        ' STYLE tables, and an empty ENTITIES section.
        Private Const Template As String = "0|SECTION|2|HEADER|9|$ACADVER|1|AC1009|0|ENDSEC|" &
            "0|SECTION|2|TABLES|0|TABLE|2|LTYPE|70|0|0|ENDTAB|0|TABLE|2|LAYER|70|1|0|LAYER|2|0|70|0|62|7|6|CONTINUOUS|0|ENDTAB|" &
            "0|TABLE|2|STYLE|70|0|0|ENDTAB|0|ENDSEC|0|SECTION|2|ENTITIES|0|ENDSEC|0|EOF"

        ''' <summary>
        ''' Writes the template with one DXF value per line, appends the page into a copy of it, and
        ''' returns the saved file as one string.
        ''' </summary>
        Private Shared Function Export(page As SdoPage) As String
            Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Directory.CreateDirectory(folder)
            Dim templatePath As String = Path.Combine(folder, "template.dxf")
            File.WriteAllText(templatePath, Template.Replace("|", vbCrLf) & vbCrLf)
            Dim outPath As String = Path.Combine(folder, "page.dxf")
            Dim stream As New DirectDXFStream()
            stream.LoadFile(templatePath)
            Call New DirectDXFforPage().Append(page, stream, outPath)
            stream.SaveFile(outPath)
            stream.Dispose()
            ' Lines are trimmed and joined with "|", and the result is wrapped in "|" at both
            ' ends, so an assertion can match whole group codes and values without hitting part of
            ' a longer value.
            Return "|" & String.Join("|", File.ReadAllLines(outPath).Select(Function(l) l.Trim())) & "|"
        End Function

        <Fact>
        Public Sub AppendWritesTheLinesAndTextsOfAPageToTheFile()
            Dim page As New SdoPage(New SdoRoot())
            Dim pipes As SdoLayer = page.Layers.Add("Pipes")
            page.Shapes.AddLine(0, 0, 100, 50, pipes.Key)
            page.Shapes.AddText(10, 20, "OU-1", pipes.Key)
            Dim dxf As String = Export(page)
            Dim entities As String = dxf.Substring(dxf.IndexOf("|ENTITIES|"))
            Assert.Contains("|LINE|8|PIPES|", entities)
            ' Under the standard DXF group codes 10/20/30 and 11/21, this is the start (0, 0, 0.0)
            ' and the end (100, 50), written exactly in this format.
            Assert.Contains("|10|0|20|0|30|0.0|11|100|21|50|", entities)
            Assert.Contains("|TEXT|8|PIPES|", entities)
            Assert.Contains("|1|OU-1|", entities)
        End Sub

        <Fact>
        Public Sub OnlyLayersWithShapesAreWrittenUnderSafeUniqueNames()
            Dim page As New SdoPage(New SdoRoot())
            ' The "Empty" layer has no shapes, so the export must leave it out.
            page.Layers.Add("Empty")
            page.Shapes.AddLine(0, 0, 1, 1, page.Layers.Add("Wall 1").Key)
            page.Shapes.AddLine(0, 0, 2, 2, page.Layers.Add("0").Key)
            Dim dxf As String = Export(page)
            ' The layer count becomes 3: the template's layer 0 plus the two layers that hold
            ' shapes.
            Assert.Contains("|TABLE|2|LAYER|70|3|0|LAYER|2|0|", dxf)
            ' The space in "Wall 1" becomes an underscore, and the name is upper-cased.
            Assert.Contains("|LAYER|2|WALL_1|", dxf)
            ' A page layer named "0" would clash with the template's layer 0, so it is written as
            ' "02".
            Assert.Contains("|LAYER|2|02|", dxf)
            Assert.DoesNotContain("EMPTY", dxf)
            ' The page's default layer holds no shapes here, so it is not written either.
            Assert.DoesNotContain("GENERAL", dxf)
        End Sub

        ''' <summary>
        ''' A DXF read into a page as the background import reads it: an empty MTEXT is passed over,
        ''' and a horizontal one keeps its lines and lies flat.
        ''' </summary>
        <Fact>
        Public Sub AnImportedMultiLineTextKeepsItsLinesAndDirection()
            Dim filePath As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".dxf")
            ' The first MTEXT has an empty text value. The second has a (1, 0) direction in codes
            ' 11/21 and a \P paragraph break between A and B.
            File.WriteAllText(filePath, Template.Replace("|2|ENTITIES|", "|2|ENTITIES|0|MTEXT|8|0|10|5|20|5|40|2|1||" &
                "0|MTEXT|8|0|10|5|20|5|40|2|71|1|72|1|11|1|21|0|1|A\PB|").Replace("|", vbCrLf) & vbCrLf)
            Dim stream As New DirectDXFStream()
            Assert.True(stream.LoadFile(filePath))
            Dim page As New SdoPage(New SdoRoot())
            ' Only one shape must result, showing the empty MTEXT produced nothing.
            Call New DirectDXFforPage().Load(page, Nothing, "", -1, stream)
            Dim text As SdoTextShape = Assert.IsType(Of SdoTextShape)(page.Shapes.ToArray().Single())
            Assert.Equal("A" & vbCrLf & "B", text.Text)
            Assert.Equal(0.0, text.Angle)
        End Sub

        <Fact>
        Public Sub AnImportedBlockIsInsertedByItsBasePoint()
            Dim filePath As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".dxf")
            File.WriteAllText(filePath, Template.Replace("|0|SECTION|2|ENTITIES|", "|0|SECTION|2|BLOCKS|0|BLOCK|8|0|2|B|70|0|10|10|20|10|" &
                "0|LINE|8|0|10|10|20|10|11|20|21|10|0|ENDBLK|0|ENDSEC|0|SECTION|2|ENTITIES|0|INSERT|8|0|2|B|10|30|20|0|").Replace("|", vbCrLf) & vbCrLf)
            Dim stream As New DirectDXFStream()
            Assert.True(stream.LoadFile(filePath))
            Dim page As New SdoPage(New SdoRoot())
            Call New DirectDXFforPage().Load(page, Nothing, "", -1, stream)
            Dim line As SdoShape = page.Shapes.ToArray().Single()
            ' Each point is shifted by the insert point minus the base point, (30, 0) − (10, 10) =
            ' (20, −10), so the line runs from (30, 0) to (40, 0).
            Assert.Equal({30.0, 0.0, 40.0, 0.0}, {line.Vertexes.Item(0).X, line.Vertexes.Item(0).Y, line.Vertexes.Item(1).X, line.Vertexes.Item(1).Y})
        End Sub

    End Class

End Namespace
