Imports System.Globalization
Imports System.Threading
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule

Namespace PpgGlobalModuleTests

    ''' <summary>
    ''' Checks the shared helpers of PpgGlobalModule against fixed inputs: number formats under a
    ''' German culture, the kind of object a shape tag stands for, the 200-unit grid blocks of the
    ''' canvas, the side a tube leaves a pin by, the joining of polylines, point-on-segment tests,
    ''' power supply table keys, length check limits and the tube-end counter. Two private helpers
    ''' build a polyline from x,y pairs and print its vertexes as one string, so the merge cases
    ''' compare as text. Each test builds its own objects. Only the culture test changes shared
    ''' state, the thread culture, and it puts it back.
    ''' </summary>
    Public Class PpgGlobalModuleTests

        <Fact>
        Public Sub ConvertFormat_PrintsNumbersInTheCurrentCulture()
            ' The culture belongs to the test thread, so it is kept here and restored in Finally;
            ' otherwise later tests on this thread would print comma decimals.
            Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
            Try
                Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
                ' ConvertFormat is called both as a plain function and as an extension on the
                ' format string; under de-DE, 2.5 prints as "2,5" and 1234.5 with grouping as
                ' "1.234,50".
                Assert.Equal("2,5", (2.5).ToString(ConvertFormat("0.0")))
                Assert.Equal("1.234,50", (1234.5).ToString("#,##0.00".ConvertFormat()))
                ' A value already formatted keeps the culture's separator.
                Assert.Equal("27,0", ConvertFormat(27.0.ToString("0.0")))
            Finally
                Thread.CurrentThread.CurrentCulture = saved
            End Try
        End Sub

        <Fact>
        Public Sub GetObjectType_NamesTheKindOfEveryTag()
            Dim root As New CoreBaseClassesTests.CoreTestRoot()
            Dim ts As TubingSystem = root.AddSystem("A", 10)
            Assert.Equal(ObjectTypeKeys.室外機, GetObjectType(ts.OutdoorUnits.Typical))
            Assert.Equal(ObjectTypeKeys.室内機, GetObjectType(ts.IndoorUnits.ItemAt(0)))
            Assert.Equal(ObjectTypeKeys.配管, GetObjectType(ts.Tubes.ItemAt(0)))
            Assert.Equal(ObjectTypeKeys.分岐菅, GetObjectType(ts.Branches.Add()))
            ' Shapes not yet placed carry a ShapeTagItem; a riser symbol being placed carries the bare key, and is no riser yet.
            Assert.Equal(ObjectTypeKeys.ヘッダー, GetObjectType(New ShapeTagItem(ObjectTypeKeys.ヘッダー, Nothing)))
            Assert.Equal(ObjectTypeKeys.None, GetObjectType(ObjectTypeKeys.ライザー))
            ' Any other tag, a string or Nothing gives None rather than failing.
            Assert.Equal(ObjectTypeKeys.None, GetObjectType("text"))
            Assert.Equal(ObjectTypeKeys.None, GetObjectType(Nothing))
        End Sub

        <Fact>
        Public Sub GetBlockRect_GivesTheGridBlockHoldingThePoint()
            ' Blocks are 200 wide and high and start at multiples of 200, with Top above Bottom:
            ' 450 falls in 400 to 600 and 130 in 0 to 200.
            Dim rect As SdoRectangle = GetBlockRect(New SdoPoint(450, 130))
            Assert.Equal({400.0, 200.0, 600.0, 0.0}, {rect.Left, rect.Top, rect.Right, rect.Bottom})
            ' A point on a block edge belongs to the block it starts.
            rect = GetBlockRect(New SdoPoint(400, 200))
            Assert.Equal({400.0, 400.0, 600.0, 200.0}, {rect.Left, rect.Top, rect.Right, rect.Bottom})
            ' Negative coordinates round down, not toward zero: -50 lies in -200 to 0 and -250 in
            ' -400 to -200.
            rect = GetBlockRect(New SdoPoint(-50, -250))
            Assert.Equal({-200.0, -200.0, 0.0, -400.0}, {rect.Left, rect.Top, rect.Right, rect.Bottom})
            ' The centre is the middle of the block: 437,10 lies in 400 to 600 by 0 to 200, whose
            ' centre is 500,100.
            Assert.True(GetBlockCenter(New SdoPoint(437, 10)).Identical(New SdoPoint(500, 100)))
        End Sub

        <Fact>
        Public Sub GetLineDirection_GivesTheSideATubeLeavesBy()
            ' Only the third point, the tube's other end, varies. Y grows upward, so a point with
            ' a higher Y gives Top.
            Dim pin As New SdoPoint(100, 100)
            Assert.Equal(TubeDirectionKeys.Left, GetLineDirection(pin, pin, New SdoPoint(0, 100)))
            Assert.Equal(TubeDirectionKeys.Right, GetLineDirection(pin, pin, New SdoPoint(300, 100)))
            Assert.Equal(TubeDirectionKeys.Top, GetLineDirection(pin, pin, New SdoPoint(100, 250)))
            Assert.Equal(TubeDirectionKeys.Bottom, GetLineDirection(pin, pin, New SdoPoint(100, -20)))
            ' A point that is neither level with the pin nor straight above or below it gives
            ' None.
            Assert.Equal(TubeDirectionKeys.None, GetLineDirection(pin, pin, New SdoPoint(200, 200)))
            ' A tee collects the sides of its tubes; the missing one picks its image.
            Dim tee As TubeDirectionKeys = GetLineDirection(pin, pin, New SdoPoint(0, 100)) Or
                GetLineDirection(pin, pin, New SdoPoint(300, 100)) Or GetLineDirection(pin, pin, New SdoPoint(100, 250))
            ' The keys are flags, so Or gathers the three sides and And with Bottom tests for the
            ' one left out.
            Assert.Equal(TubeDirectionKeys.None, tee And TubeDirectionKeys.Bottom)
            Assert.Equal(TubeDirectionKeys.Left Or TubeDirectionKeys.Top Or TubeDirectionKeys.Right, tee)
        End Sub

        ''' <summary>
        ''' Takes coordinates in x,y pairs, so Polyline(page, 0, 0, 100, 0) is one segment from 0,0
        ''' to 100,0.
        ''' </summary>
        Private Shared Function Polyline(ByVal page As SdoPage, ByVal ParamArray xy() As Double) As SdoPolylineShape
            Dim points As New SdoPointCollection()
            For i As Integer = 0 To xy.Length - 1 Step 2
                points.Add(xy(i), xy(i + 1))
            Next
            Return page.Shapes.AddPolyline(points, False)
        End Function

        ''' <summary>
        ''' Prints each vertex as "x,y" and joins them with spaces, giving for example "0,0 100,0
        ''' 100,50".
        ''' </summary>
        Private Shared Function Vertexes(ByVal shape As SdoShape) As String
            Dim texts As New List(Of String)
            For i As Integer = 0 To shape.Vertexes.Count - 1
                texts.Add(shape.Vertexes.Item(i).X & "," & shape.Vertexes.Item(i).Y)
            Next
            Return String.Join(" ", texts)
        End Function

        <Fact>
        Public Sub MergePolyline_JoinsTwoTubesAtTheirCommonEndInAnyOrder()
            Dim page As New SdoPage(New SdoRoot())
            Dim a As SdoPolylineShape = Polyline(page, 0, 0, 100, 0)
            ' The second tube starts where the first ends, so its later points are appended and
            ' the shared 100,0 appears once.
            MergePolyline(a, Polyline(page, 100, 0, 100, 50))
            Assert.Equal("0,0 100,0 100,50", Vertexes(a))
            ' The second tube drawn the other way round is reversed onto the end.
            a = Polyline(page, 0, 0, 100, 0)
            MergePolyline(a, Polyline(page, 100, 50, 100, 0))
            Assert.Equal("0,0 100,0 100,50", Vertexes(a))
            ' A second tube ending where the first starts goes in front.
            a = Polyline(page, 100, 0, 200, 0)
            MergePolyline(a, Polyline(page, 0, 50, 0, 0, 100, 0))
            Assert.Equal("0,50 0,0 100,0 200,0", Vertexes(a))
            a = Polyline(page, 100, 0, 200, 0)
            ' Both tubes start at 100,0, so the second is reversed and put in front, and 100,80
            ' comes before the shared point.
            MergePolyline(a, Polyline(page, 100, 0, 100, 80))
            Assert.Equal("100,80 100,0 200,0", Vertexes(a))
        End Sub

        <Fact>
        Public Sub SpgPointOnLine_TestsTheSegmentWithOrWithoutTolerance()
            Dim a As New SdoPoint(0, 0), b As New SdoPoint(100, 0)
            ' A negative tolerance asks for an exact hit: 40,0 lies on the segment, 40,3 lies
            ' beside it and 140,0 lies past its end.
            Assert.True(SpgPointOnLine(New SdoPoint(40, 0), a, b, -1.0#))
            Assert.False(SpgPointOnLine(New SdoPoint(40, 3), a, b, -1.0#))
            Assert.False(SpgPointOnLine(New SdoPoint(140, 0), a, b, -1.0#))
            ' With a tolerance of 5, a point 3 off the line passes, but 106,0 is 6 past the end
            ' and still fails.
            Assert.True(SpgPointOnLine(New SdoPoint(40, 3), a, b, 5))
            Assert.False(SpgPointOnLine(New SdoPoint(106, 0), a, b, 5))
            ' Overlap needs a shared stretch on the same line: 50 to 100 on the x axis counts, but
            ' a perpendicular tube touching at 50,0 does not.
            Assert.True(SpgIsLineOverlapped(a, b, New SdoPoint(50, 0), New SdoPoint(150, 0)))
            Assert.False(SpgIsLineOverlapped(a, b, New SdoPoint(50, 0), New SdoPoint(50, 80)))
        End Sub

        <Fact>
        Public Sub MakePowerSupplyTableKey_TellsWiringModelAndCountApart()
            Dim key As String = MakePowerSupplyTableKey(PowerSupplyWiringTypeKeys.電源配線3線式, "U-8ME2", 3)
            ' The wiring type may be passed as the enum or as its Integer for the same key;
            ' changing the wiring, the model or the count gives another key.
            Assert.Equal(key, MakePowerSupplyTableKey(CInt(PowerSupplyWiringTypeKeys.電源配線3線式), "U-8ME2", 3))
            Assert.NotEqual(key, MakePowerSupplyTableKey(PowerSupplyWiringTypeKeys.電源配線2線式, "U-8ME2", 3))
            Assert.NotEqual(key, MakePowerSupplyTableKey(PowerSupplyWiringTypeKeys.電源配線3線式, "U-10ME2", 3))
            Assert.NotEqual(key, MakePowerSupplyTableKey(PowerSupplyWiringTypeKeys.電源配線3線式, "U-8ME2", 4))
        End Sub

        <Fact>
        Public Sub TubingLengthCheckItem_ErrorsOnlyPastASetLimit()
            ' 120 is over the limit of 100, so it is an error; a limit of 0 counts as no limit, so
            ' the same value then passes.
            Dim item As New TubingLengthCheckItem(TubingLengthCheckItemKeys.最大配管長) With {.Value = 120, .MaxValue = 100}
            Assert.True(item.IsError)
            Assert.Equal(TextResourceKeys.配管長チェック_最大配管長, item.TextKey)
            item.MaxValue = 0
            Assert.False(item.IsError)
            ' A height below the outdoor unit counts by its size; the second limit is separate.
            Dim height As New TubingLengthCheckItem(TubingLengthCheckItemKeys.室外室内高低差) With {.Value = -45, .MaxValue = 40, .MaxValue2 = 50}
            ' 45 is over the first limit of 40 but under the second of 50, so only IsError is set.
            Assert.True(height.IsError)
            Assert.False(height.IsError2)
            ' Here the limit is a least value: 20 below 29.1 is the error.
            Dim area As New TubingLengthCheckItem(TubingLengthCheckItemKeys.室内最低床面積) With {.Value = 20, .MaxValue = 29.1}
            Assert.True(area.IsError)
        End Sub

        <Fact>
        Public Sub SdoPointAndCountArray_CountsTubeEndsPerPoint()
            Dim ends As New SdoPointAndCountArray()
            ' Adding at a point already held raises its count and appends the tag, so three adds
            ' at two points give two entries.
            ends.Add(New SdoPoint(10, 10), "t1")
            ends.Add(New SdoPoint(20, 10), "t2")
            ends.Add(New SdoPoint(10, 10), "t3")
            Assert.Equal(2, ends.Count)
            Assert.Equal(2, ends.Item(0).Count)
            Assert.Equal(New Object() {"t1", "t3"}, ends.Item(0).Tags.ToArray())
            ' Remove matches by point and drops the whole entry with both its tags, which leaves
            ' the entry for t2 at index 0.
            ends.Remove(New SdoPoint(10, 10))
            Assert.Equal(1, ends.Count)
            Assert.Equal("t2", ends.Item(0).Tags(0))
        End Sub

    End Class

End Namespace
