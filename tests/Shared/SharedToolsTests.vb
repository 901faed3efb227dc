''' <summary>The query, option, number and serialization tools of part 012 (Braretix.Shared).</summary>
Public Class SharedToolsTests

    <Fact>
    Public Sub QueryReaderSplitsAfterAnEscapedCaret()
        ' A name ending in a caret is written with a doubled caret before the separator.
        Dim query As String = Braretix.Shared.Queries.QueryFormatingHelper.EscapeReservedCharacters("a^") & "/b"
        Dim reader As New Braretix.Shared.Queries.QueryReader(query)

        ' Reads the first element up to the first unescaped separator.
        Dim element As Braretix.Shared.Queries.IQueryElementInfo = reader.ReadElement()

        Assert.Equal("a^", element.Name.Value)
        ' The separator itself is consumed, so only "b" remains.
        Assert.Equal("b", reader.RemainingQuery)
    End Sub

    <Fact>
    Public Sub StringOptionLoadedFromXmlIsUnchangedUntilEdited()
        Dim document As New Xml.XmlDocument()
        document.LoadXml("<Option name=""Prefix"" defaultValue=""North"" />")
        ' The default value comes from the element's attribute.
        Dim [option] As New Braretix.Shared.Rules.StringOption(Me, document.DocumentElement)

        ' Freshly loaded, the option counts as unchanged.
        Assert.False([option].HasChanged())
        ' Cancelling with nothing edited leaves the loaded default in place.
        [option].Cancel()
        Assert.Equal("North", [option].Value)
    End Sub

    <Fact>
    Public Sub NumberTextWithTrailingWordsIsNotANumber()
        Dim result As Double

        Assert.True(Braretix.Shared.Tools.NumberTools.TryParseDouble("12.5", result))
        Assert.Equal(12.5, result)
        ' The whole text must parse; a number followed by words is rejected.
        Assert.False(Braretix.Shared.Tools.NumberTools.TryParseDouble("12 apples", result))
    End Sub

    Public Enum Distance As Long
        Near = 1
        ''' <summary>
        ''' 5000000000 is above the Int32 maximum of 2147483647, so a 32-bit round trip could not
        ''' keep it.
        ''' </summary>
        Far = 5000000000L
    End Enum

    <Serializable>
    Public Class Trip
        Public Length As Distance
    End Class

    <Fact>
    Public Sub XmlFormatterRoundTripKeepsA64BitEnumValue()
        Dim formatter As New Braretix.Shared.Serialization.Xml.XmlFormatter(False)
        Dim copy As Trip
        Using stream As New MemoryStream()
            formatter.Serialize(stream, New Trip With {.Length = Distance.Far})
            stream.Position = 0
            copy = DirectCast(formatter.Deserialize(stream), Trip)
        End Using

        Assert.Equal(Distance.Far, copy.Length)
    End Sub

    <Serializable>
    Public Class Labels
        Public Texts As String()
        Public Parts As Labels()
    End Class

    <Fact>
    Public Sub XmlFormatterRoundTripKeepsArraysWithAnEmptySlot()
        Dim formatter As New Braretix.Shared.Serialization.Xml.XmlFormatter(False)
        Dim copy As Labels
        Using stream As New MemoryStream()
            ' Empty slots in the middle of a string array and at the start of an object array,
            ' next to an empty object.
            formatter.Serialize(stream, New Labels With {.Texts = {"Hall", Nothing, "Roof"}, .Parts = {Nothing, New Labels()}})
            stream.Position = 0
            copy = DirectCast(formatter.Deserialize(stream), Labels)
        End Using

        Assert.Equal(New String() {"Hall", Nothing, "Roof"}, copy.Texts)
        Assert.Null(copy.Parts(0))
        Assert.NotNull(copy.Parts(1))
    End Sub

    <Fact>
    Public Sub FilterReadLeftToRightLetsALaterOrTermMatch()
        Dim rooms As New Braretix.Shared.Collections.PowerList(Of String)
        rooms.AddRange({"Hall", "Roof"})

        ' Read left to right, this is (Hall and Cellar) or Roof. For Hall: (true and false) or
        ' false gives false. For Roof: (false and false) or true gives true.
        Dim found = rooms.FindAll("This = Hall and This = Cellar or This = Roof")

        Assert.Equal({"Roof"}, found.ToArray())
    End Sub

    Public Class Floor
        Public Property Rooms As New List(Of String) From {"Hall", "Kitchen", "Roof"}
    End Class

    <Fact>
    Public Sub QueryWithABracketedIndexTakesThatItemOfTheCollection()
        ' The bracketed index is zero-based: 1 selects Kitchen.
        Dim found = Braretix.Shared.Tools.ObjectTools.GetAllObjectsFromQuery(Of String)(New Floor(), "Rooms[1]")

        Assert.Equal({"Kitchen"}, found.ToArray())
    End Sub

    <Fact>
    Public Sub FileModificationInFixedModeWritesItsValueIntoTheFile()
        Using folder As New TempFolder()
            Dim file As String = IO.Path.Combine(folder.Path, "site.xml")
            IO.File.WriteAllText(file, "<site><name>North</name></site>")
            Dim definition As New Braretix.Shared.FileModification.FileModificationDefinition()
            ' In Fixed mode the replacement text is written as the value of the node the XPath
            ' selects.
            definition.Modifications.Add(New Braretix.Shared.FileModification.FileModification() With {
                .Mode = Braretix.Shared.FileModification.QueryMode.Fixed, .XPathQuery = "/site/name", .ReplaceRegexPattern = "South"})

            definition.ProcessFiles(folder.Path)

            Assert.Contains("<name>South</name>", IO.File.ReadAllText(file))
        End Using
    End Sub

End Class
