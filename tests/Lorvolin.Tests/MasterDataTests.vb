Imports System.Windows.Forms
Imports Lorvolin
Imports Lorvolin.FixedDataObjects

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
