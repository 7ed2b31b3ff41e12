Imports Belnedex.BaseCollections

Namespace BaseCollectionsTests

    ''' <summary>
    ''' This bare collection and item pair leaves the generic bases unchanged, so the tests exercise
    ''' only the bases' numbering, naming, ordering and XML.
    ''' </summary>
    Public Class Floors
        Inherits DataCountKeyCollectionBase(Of Floors, Floor)
    End Class

    Public Class Floor
        Inherits DataCountKeyObjectItemBase(Of Floors, Floor)
        Public Sub New(ownerCollection As Floors, key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub
    End Class

    Public Class CountKeyCollectionTests

        <Fact>
        Public Sub CreateKeyNeverReusesARemovedKeyAndClearRestartsAtTheStartKey()
            Dim floors As New Floors()
            Dim first = floors.Add("1F")
            Dim second = floors.Add("2F")
            Assert.Equal({1, 2}, {first.Key, second.Key})
            floors.Remove(second)
            ' Key 2 was removed, yet the next key is 3. After 7 is added explicitly, CreateKey
            ' gives 8, so new keys run one past the largest key seen and never fill a gap.
            Assert.Equal(3, floors.Add("3F").Key)
            floors.Add(7, "7F")
            Assert.Equal(8, floors.CreateKey())
            floors.Clear()
            Assert.Equal(0, floors.Count)
            Assert.Equal(1, floors.Add("B1").Key)
        End Sub

        <Fact>
        Public Sub GetUniqueTextNumbersTheLastDigitsOfATakenText()
            Dim floors As New Floors()
            Assert.Equal("Floor", floors.GetUniqueText("Floor"))
            floors.Add("Floor")
            Assert.Equal("Floor2", floors.GetUniqueText("Floor"))
            floors.Add("Floor2")
            floors.Add("Floor9")
            ' Trailing digits are read as a number, so 9 + 1 gives 10 with an extra digit.
            ' Full-width digits stay full-width, as 19 to 20 shows below.
            Assert.Equal("Floor10", floors.GetUniqueText("Floor9"))
            floors.Add("階１９")
            Assert.Equal("階２０", floors.GetUniqueText("階１９"))
        End Sub

        <Fact>
        Public Sub AnItemMovedFromEarlierLandsRightBeforeOrAfterItsNeighbour()
            Dim floors As New Floors()
            Dim a = floors.Add("A")
            Dim b = floors.Add("B")
            Dim c = floors.Add("C")
            floors.Add("D")
            ' The order starts as A B C D, and moving A before C gives B A C D. Moving B after C
            ' then removes B, leaving A C D, and puts it after C, giving A C B D.
            floors.MovePositionBefore(a, c)
            Assert.Equal("BACD", String.Concat(floors.Select(Function(f) f.Text)))
            floors.MovePositionAfter(b, c)
            Assert.Equal("ACBD", String.Concat(floors.Select(Function(f) f.Text)))
        End Sub

        <Fact>
        Public Sub XmlWriteAndReadKeepsKeysTextsAndNumbering()
            Dim floors As New Floors()
            floors.Add("1F").Note = "lobby"
            floors.Add(5, "5F")
            Dim doc As New XmlDocument()
            Dim root = doc.AppendChild(doc.CreateElement("Floors"))
            floors.AppendXml(root, New XmlIOArgs(""))

            Dim loaded As New Floors()
            loaded.LoadXml(root, New XmlIOArgs(""))
            Assert.Equal(2, loaded.Count)
            Assert.Equal("lobby", loaded.ItemOfText("1F").Note)
            Assert.Equal(5, loaded.ItemOfText("5F").Key)
            ' Numbering after a load resumes past the highest key read (5), so the next key is 6.
            Assert.Equal(6, loaded.Add("6F").Key)
        End Sub

    End Class

End Namespace
