' LCD user access rights numbered 0 to 6; the first four take implicit values 0 to 3.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum LcdUserAccessRight
        <Description("Guest")>
        Guest

        <Description("Operator")>
        [Operator]

        <Description("Manager")>
        Manager

        <Description("Administrator")>
        Administrator
        ''' <summary>
        ''' Explicit values continue the implicit run, so inserting a member above this one would
        ''' shift Administrator to 4 and collide with ReadOnly1.
        ''' </summary>
        <Description("Read Only 1")>
        ReadOnly1 = 4
        <Description("Programmer")>
        Programmer = 5
        <Description("Admin")>
        Admin = 6
    End Enum
End Namespace
