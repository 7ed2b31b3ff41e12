Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule

Namespace MasterDataTests

    ''' <summary>
    ''' Loads each edition's shipped MasterData folder through FixedDatas.Load, as MainWindow_Load
    ''' does. FixedDatas is a module, so these tests share one collection and never run side by side.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class ShippedMasterDataTests

        ' The editions' roots with the run arguments their Program_*.Main sets for the tables.
        Private Class JapaneseRoot
            Inherits Root_JP
            Public Sub New()
                MyBase.New({""})
                _rootRunArgs = New RootRunArgs With {.MaxAddChargeCount = 6, .MaxSizeUpIndex = 6, .HRBoxSizeUpIndex = 6}
            End Sub
        End Class

        Private Class OverseasRoot
            Inherits Root_OS
            Public Sub New()
                MyBase.New({""})
                _rootRunArgs = New RootRunArgs With {.MaxAddChargeCount = 7, .MaxSizeUpIndex = 9, .HRBoxSizeUpIndex = 7}
            End Sub
        End Class

        <Theory>
        <InlineData("003_Lorvolin", "AX-224M", 19.05, 9.52)>
        <InlineData("005_Lorvolin", "OX-224M", 19.05, 9.52)>
        Public Sub LoadFillsLinkedUnitsTubesAndBranchesAndSizesAnOutdoorUnit(edition As String, model As String, gas As Double, liquid As Double)
            Dim root As Root = If(edition = "003_Lorvolin", CType(New JapaneseRoot(), Root), New OverseasRoot())
            ShippedData.Load(root, edition)

            Assert.True(FixedDatas.OutdoorUnits.Count > 0)
            Assert.True(FixedDatas.IndoorUnits.Count > 0)
            Assert.True(FixedDatas.Tubes.Count > 0)
            Assert.True(FixedDatas.Branches.Count > 0)
            Dim unit As FixedOutdoorUnit = Nothing
            For Each outdoor As FixedOutdoorUnit In FixedDatas.OutdoorUnits
                Assert.NotNull(outdoor.Division)
                If outdoor.ModelName = model Then unit = outdoor
            Next
            For Each indoor As FixedIndoorUnit In FixedDatas.IndoorUnits
                Assert.NotNull(indoor.Division)
                Assert.True(indoor.Division.OutdoorUnitDivisions.ContainsKey(unit.DivisionKey))
            Next

            Dim tube As FixedTube = FixedDatas.Tubes.Find(CDbl(unit.GasPipeSize), CDbl(unit.LiquidPipeSize))
            Assert.NotNull(tube)
            Assert.Equal(gas, CDbl(tube.GasPipeSize))
            Assert.Equal(liquid, CDbl(tube.LiquidPipeSize))
            Assert.Contains(FixedDatas.TubeSizeTable_MainTube.Values, Function(row) row.TableKey = unit.Division.TubingTableKey)
        End Sub

    End Class

    ''' <summary>
    ''' The system elevation stands in for every indoor unit whose own elevation is 0, as each new unit's is
    ''' (its label shows [0.0]), so the shipped default (Default Value, 最大高低差) is 0: in either edition a new
    ''' system of the small outdoor unit (30 m allowed), tubed automatically, has no outdoor-indoor elevation
    ''' error in the results pane or the error list; 35 m entered in the system property dialog brings it to
    ''' both, and 0 takes it away.
    ''' </summary>
    <Collection("FixedDatas")>
    Public Class DefaultElevationTests

        Private Shared Function State(ByVal system As TubingSystem, ByVal window As MainWindow) As String
            Dim item As TubingLengthCheckItem = system.LengthCheckItems(TubingLengthCheckItemKeys.室外室内高低差)
            Dim errors As ListView = OverseasJobsTests.OverseasSession.Find(Of ListView)(window, "errorListView")
            Return item.Value & If(item.IsError, " red", "") & String.Concat(errors.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).
                                                                           Where(Function(t) t.Contains("高低差") OrElse t.Contains("height")).Select(Function(t) " " & t))
        End Function

        ' Answers the system property dialog with the given elevation.
        Private Shared Function Entering(ByVal elevation As String) As Func(Of Form, Boolean)
            Return Function(dialog)
                       If dialog.GetType().Name <> "systemPropertyDialog" Then Return False
                       JapaneseEditingTests.SchematicEditingJobsTests.Member(Of TextBox)(dialog, "elevationTextBox").Text = elevation
                       JapaneseEditingTests.SchematicEditingJobsTests.Member(Of Button)(dialog, "okButton").PerformClick()
                       Return True
                   End Function
        End Function

        <Fact>
        Public Sub ANewSystemHasNoElevationErrorUntilTheSystemPropertyGivesOne()
            Dim japanese As New List(Of String)
            DrawingJobsTests.JapaneseSession.Run(Sub(s)
                                                     RenewalJobsTests.RenewalJobsTests.PlaceTubedSystem(s, "AX-112S")
                                                     japanese.Add(State(s.System, s.Window))
                                                     For Each elevation As String In {"35.0", "0.0"}
                                                         DrawingJobsTests.JapaneseSession.Answer = Entering(elevation)
                                                         s.Menu("editSystemPropertyMenuItem")
                                                         DrawingJobsTests.JapaneseSession.Answer = Nothing
                                                         japanese.Add(State(s.System, s.Window))
                                                     Next
                                                 End Sub)
            Dim overseas As New List(Of String)
            Dim answer As Func(Of Form, Boolean) = Function(form) False
            OverseasJobsTests.OverseasSession.Run(Sub(s)
                                                      s.Place("OX-112S", New SdoPoint(300, 700))
                                                      s.Place("OI-056C", New SdoPoint(300, 300))
                                                      s.Menu("toolAutoTubingMenuItem")
                                                      overseas.Add(State(s.System, s.Window))
                                                      For Each elevation As String In {"35.0", "0.0"}
                                                          answer = Entering(elevation)
                                                          s.Menu("editSystemPropertyMenuItem")
                                                          answer = Function(form) False
                                                          overseas.Add(State(s.System, s.Window))
                                                      Next
                                                  End Sub, answer:=Function(form) answer(form))

            Assert.Equal({"0", "35 red 室外室内最大高低差が35mで、上限の30mを超えています。", "0"}, japanese)
            Assert.Equal({"0", "35 red Outdoor-indoor height difference 35m exceeds the limit of 30m.", "0"}, overseas)
        End Sub

    End Class

    ''' <summary>Loads an edition's shipped MasterData folder into FixedDatas, as MainWindow_Load does.</summary>
    Friend Module ShippedData
        Public Sub Load(ByVal root As Root, ByVal edition As String)
            Dim dataFolder As String = Path.Combine(RepositoryFolder(), edition, "src", "Data")
            ' LoadDatas reads SystemData.xml next to the running executable (under dotnet test, the
            ' test host) and shows a message box when it is missing.
            Dim systemData As String = Path.Combine(Application.StartupPath, "SystemData.xml")
            Dim copied As Boolean = Not File.Exists(systemData)
            If copied Then File.Copy(Path.Combine(dataFolder, "SystemData.xml"), systemData)
            Try
                FixedDatas.Load(root, Path.Combine(dataFolder, "MasterData", "master.mdb"))
            Finally
                If copied Then File.Delete(systemData)
            End Try
        End Sub

        ''' <summary>Puts an edition's SystemData.xml, MasterData and Pictures next to the test host, where the
        ''' program looks for them (Application.StartupPath), replacing what a killed run left there.</summary>
        Public Function PlaceNextToTestHost(ByVal edition As String) As List(Of String)
            Dim data As String = Path.Combine(RepositoryFolder(), edition, "src", "Data")
            Dim placed As New List(Of String)
            For Each name As String In {"SystemData.xml", "MasterData", "Pictures", "ExportDatas"}
                Dim target As String = Path.Combine(Application.StartupPath, name)
                Remove({target})
                If name.EndsWith(".xml") Then File.Copy(Path.Combine(data, name), target) Else FileIO.FileSystem.CopyDirectory(Path.Combine(data, name), target)
                placed.Add(target)
            Next
            Return placed
        End Function

        Public Sub Remove(ByVal placed As IEnumerable(Of String))
            For Each target As String In placed
                If File.Exists(target) Then File.Delete(target) Else If Directory.Exists(target) Then Directory.Delete(target, True)
            Next
        End Sub

        Friend Function RepositoryFolder() As String
            Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until Directory.Exists(Path.Combine(folder, "004_Lorvolin"))
                folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            Return folder
        End Function
    End Module

End Namespace
