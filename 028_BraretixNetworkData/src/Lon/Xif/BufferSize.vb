' Pairs each stored buffer size code with the size shown through DisplayName. Code 0 shows the
' largest value, 255, while codes 2 to 15 climb from 20 to 210.
Imports Braretix.Shared.v1
Namespace Lon.Xif
Public Enum BufferSize
    <DisplayName(BufferSize.Size255, "255")>
    Size255 = 0
    <DisplayName(BufferSize.Size20, "20")>
    Size20 = 2
    <DisplayName(BufferSize.Size21, "21")>
    Size21 = 3
    <DisplayName(BufferSize.Size22, "22")>
    Size22 = 4
    <DisplayName(BufferSize.Size24, "24")>
    Size24 = 5
    <DisplayName(BufferSize.Size26, "26")>
    Size26 = 6
    <DisplayName(BufferSize.Size30, "30")>
    Size30 = 7
    <DisplayName(BufferSize.Size34, "34")>
    Size34 = 8
    <DisplayName(BufferSize.Size42, "42")>
    Size42 = 9
    <DisplayName(BufferSize.Size50, "50")>
    Size50 = 10
    <DisplayName(BufferSize.Size66, "66")>
    Size66 = 11
    <DisplayName(BufferSize.Size82, "82")>
    Size82 = 12
    ''' <summary>
    ''' Code 13 is shown as 114, so the DisplayName text, not the member name, gives the shown size.
    ''' </summary>
    <DisplayName(BufferSize.Size95, "114")>
    Size95 = 13
    <DisplayName(BufferSize.Size146, "146")>
    Size146 = 14
    <DisplayName(BufferSize.Size210, "210")>
    Size210 = 15
End Enum
End Namespace
