' Builds EDE state texts for two enumerations of different lengths and checks one row written as a
' delimited string.
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms.Common

''' <summary>The state texts of an EDE export, one row per list of texts (032).</summary>
Public Class EdeStateTextTests

    <Fact>
    Public Sub AListOfThreeTextsIsPaddedToTheLongestList()
        Dim texts As New EdeStateTextDictionary(Nothing)
        Dim threeSpeeds = texts.Add(MakeEnumeration("Off", "Low", "High"))
        texts.Add(MakeEnumeration("Off", "Low", "Medium", "High"))

        ' Expected row: the key that Add returned, the three texts, then one empty field where the
        ' four-text list has High, so both rows have the same number of fields.
        Assert.Equal($"{threeSpeeds};Off;Low;High;", texts.GetEdeString(threeSpeeds, ";"c))
    End Sub

    Private Shared Function MakeEnumeration(ParamArray names As String()) As Enumeration
        Dim enumeration As New Enumeration("Speed")
        For i As Integer = 0 To names.Length - 1
            enumeration.Members.Add(New FixedValueEnumerationMember(names(i), i))
        Next
        Return enumeration
    End Function

End Class
