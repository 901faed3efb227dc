' Pairs each stored buffer code with the count shown through DisplayName. The member name follows
' the code, not the shown count, and the shown counts climb from 0 to 191 as the codes go from 0
' to 15.
Imports Braretix.Shared.v1
Namespace Lon.Xif
Public Enum BufferNumber
    <DisplayName(BufferNumber.Item0, "0")>
    Item0 = 0
    ''' <summary>
    ''' No member has code 1, and code 2 is shown as 1.
    ''' </summary>
    <DisplayName(BufferNumber.Item2, "1")>
    Item2 = 2
    <DisplayName(BufferNumber.Item3, "2")>
    Item3
    <DisplayName(BufferNumber.Item4, "3")>
    Item4
    <DisplayName(BufferNumber.Item5, "5")>
    Item5
    <DisplayName(BufferNumber.Item6, "7")>
    Item6
    <DisplayName(BufferNumber.Item7, "11")>
    Item7
    <DisplayName(BufferNumber.Item8, "15")>
    Item8
    <DisplayName(BufferNumber.Item9, "23")>
    Item9
    <DisplayName(BufferNumber.Item10, "31")>
    Item10
    <DisplayName(BufferNumber.Item11, "47")>
    Item11
    <DisplayName(BufferNumber.Item12, "63")>
    Item12
    <DisplayName(BufferNumber.Item13, "95")>
    Item13
    <DisplayName(BufferNumber.Item14, "127")>
    Item14
    <DisplayName(BufferNumber.Item15, "191")>
    Item15
End Enum
End Namespace
