Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DocumentObjects
Imports DrawingJobsTests

Namespace DisplayModeTests

    ''' <summary>The display modes of the Japanese edition on a tubed system, from its start.</summary>
    Public Class DisplayModeTests

        <Fact>
        Public Sub ADisplayModeKeepsTheUnitAndTubeLabelsAndOneElevationLabelAUnit()
            ' The system and page are captured inside the job, which runs in the main window's
            ' loop; the assertions run after Run returns.
            Dim system As TubingSystem = Nothing
            Dim page As SdoPage = Nothing
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(3)
                                    s.Menu("toolAutoTubingMenuItem")
                                    s.Menu("viewShowBranchModelsMenuItem")
                                    s.Menu("viewShowBranchCodeMenuItem")
                                    system = s.System
                                    page = s.Page
                                End Sub)

            ' The labels kept are the outdoor unit's model number and each tube's length text.
            Dim labels = system.Comments.Cast(Of Comment)().Where(Function(c) c.Status = CommentStatusKeys.OU_ModelNumber OrElse c.Status = CommentStatusKeys.Tube_LengthText).ToList()
            ' With one outdoor unit, the expected count is 1 plus one per tube.
            Assert.Equal(1 + system.Tubes.Count, labels.Count)
            ' After both view menus have been toggled, every label's shape is still on the page.
            Assert.All(labels, Sub(c) Assert.True(page.Shapes.Contains(c.Shape)))
            ' Three shapes on the Elevation layer means one for each of the three indoor units
            ' placed.
            Assert.Equal(3, page.Shapes.GetLayerShapeKeys(ReservedLayerKeys.Elevation).Count)
        End Sub

    End Class

End Namespace
