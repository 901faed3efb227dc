Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum LcdUserAccessRight
        <Description("Guest")>
        Guest

        ''' <summary>
        ''' Brackets are needed because Operator is a Visual Basic keyword.
        ''' </summary>
        <Description("Operator")>
        [Operator]

        <Description("Manager")>
        Manager

        <Description("Administrator")>
        Administrator
    End Enum
End Namespace
