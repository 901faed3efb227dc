' Builds "Curve" lookup tables from flat x/y lists. Each test registers its own table and entry
' writers or readers, then goes through ObjectJsonHelper.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

''' <summary>IP2 synchronization (034): a lookup table written to the controller as JSON and read back from it, through the writers and readers the IP2 platform registers.</summary>
Public Class IP2LookupTableJsonTests

    ''' <summary>
    ''' pairs holds x, y, x, y and so on. Integer division makes ten values five entries and drops
    ''' an odd last value.
    ''' </summary>
    Private Shared Function Table(ParamArray pairs As Double()) As BacnetIPLookupTable
        Dim result As New BacnetIPLookupTable("Curve")
        result.AdjustNumberOfEntries(pairs.Length \ 2)
        For i As Integer = 0 To result.Entries.Value.Count - 1
            ' Entry i takes values 2i and 2i+1. For example, entry 2 of Table(1, 2, 0, 0, 3, 4,
            ' ...) gets (3, 4).
            result.Entries.Value(i).SetValues(pairs(2 * i), pairs(2 * i + 1))
        Next
        Return result
    End Function

    <Fact>
    Public Sub WrittenEntriesStopAtTheSecondAllZeroPair()
        Dim writers As New ObjectWriterResolver()
        writers.RegisterObjectWriter(GetType(BacnetIPLookupTable), GetType(IP2LookupTableJsonWriter))
        writers.RegisterObjectWriter(GetType(BacnetIPLookupTableEntry), GetType(IP2LookupTableEntryJsonWriter))

        Dim node As New JProperty("lookup-table", Nothing)
        ' The entries are (1,2), (0,0), (3,4), (0,0), (5,6). The x values written are 1, 0, 3, so
        ' the first zero pair is kept, and neither the second zero pair nor (5,6) appears.
        ObjectJsonHelper.WriteToJToken(Table(1, 2, 0, 0, 3, 4, 0, 0, 5, 6), node, False, writers)

        ' The table is its entries: an array of x/y pairs, cut after the second (0, 0) pair.
        Dim entries = DirectCast(node.Value, JArray)
        Assert.Equal({1.0, 0.0, 3.0}, entries.Select(Function(e) CDbl(e("x"))).ToArray())
        Assert.Equal({2.0, 0.0, 4.0}, entries.Select(Function(e) CDbl(e("y"))).ToArray())
    End Sub

    <Fact>
    Public Sub ReadEntriesFillTheTableInPlaceAndResetTheRest()
        Dim readers As New ObjectReaderResolver()
        readers.RegisterObjectReader(GetType(BacnetIPLookupTable), GetType(IP2LookupTableJsonReader))
        readers.RegisterObjectReader(GetType(BacnetIPLookupTableEntry), GetType(IP2LookupTableEntryJsonReader))
        ' Three entries of 9s show which entries the read overwrites and which it resets.
        Dim target = Table(9, 9, 9, 9, 9, 9)

        ObjectJsonHelper.ReadFromJToken(target, JArray.Parse("[{""x"": 1.5, ""y"": 2}, {""x"": 3, ""y"": 4}]"), False, readers)

        ' Reading two items does not shrink the three-entry table.
        Assert.Equal(3, target.Entries.Value.Count)
        Assert.Equal({1.5, 3.0}, {target.Entries.Value(0).XValue.Value, target.Entries.Value(1).XValue.Value})
        Assert.Equal(4.0, target.Entries.Value(1).YValue.Value)
        ' The third entry, with no array item, is reset to (0, 0) instead of keeping its 9s.
        Assert.Equal({0.0, 0.0}, {target.Entries.Value(2).XValue.Value, target.Entries.Value(2).YValue.Value})
    End Sub

End Class
