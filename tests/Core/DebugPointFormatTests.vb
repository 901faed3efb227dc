Imports Braretix.Gpl.Model.Debug.Bacnet

''' <summary>A debug value as the debugger shows it in hexadecimal (032).</summary>
Public Class DebugPointFormatTests

    <Fact>
    Public Sub APositiveValueOfSevenHexDigitsIsShownWhole()
        Dim point As New BacnetDebugPoint(Nothing, Nothing, Nothing)

        Assert.Equal("0x1234567", point.GetFormattedValue(&H1234567, True))
        Assert.Equal("0xFFFFFF", point.GetFormattedValue(-1, True))
    End Sub

End Class
