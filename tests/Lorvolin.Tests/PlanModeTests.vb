Imports C1.Win.C1FlexGrid
Imports Lorvolin.DialogObjects
Imports Lorvolin.DocumentObjects
Imports ViewJobsTests

Namespace PlanModeTests

    Public Class FloorManagerTests

        ''' <summary>
        ''' The new-project dialog's floor button opens the floor manager modally on the document
        ''' it hands in; a floor added there and confirmed with OK must stay in that document, which
        ''' the new plan-mode project takes its floors from.
        ''' </summary>
        <Fact>
        Public Sub AFloorAddedInTheModalFloorManagerStaysInTheDocumentAfterOk()
            Dim root As New WindowTestRoot()
            Dim document As Document = root.ActiveDocument
            Using dialog As New FloorManagerDialog(root, document, True, False)
                AddHandler dialog.Shown, Sub()
                                             dialog.addFloorToolStripButton.PerformClick()
                                             dialog.mainGrid.SetCellCheck(1, 2, CheckEnum.Checked)
                                             CType(dialog.Controls.Find("okButton", True)(0), Windows.Forms.Button).PerformClick()
                                         End Sub
                Assert.Equal(Windows.Forms.DialogResult.OK, dialog.ShowDialog())
            End Using

            Assert.Equal(1, document.Floors.Count)
            Assert.True(document.Floors.ItemAt(0).IsGLFloor)
        End Sub

    End Class

End Namespace
