Imports System
Imports System.ComponentModel

''' <summary>
''' Describe the way the unit of the edited value is displayed.
''' </summary>
''' <remarks>
''' </remarks>
''' <seealso cref="PropertyEditor.UnitsDisplayMode">UnitsDisplayMode property</seealso>
Public Enum UnitsDisplayMode As Integer

    ''' <summary>
    ''' Show the unit short name (a string representation of the selected unit).
    ''' </summary>
    ''' <remarks></remarks>
    <DescriptionAttribute("ShortName")> ShortName = 0

    ''' <summary>
    ''' Show the unit name (its full name).
    ''' </summary>
    ''' <remarks></remarks>
    <DescriptionAttribute("Name")> FullName = 1

    ''' <summary>
    ''' Hide units icons and groups.
    ''' </summary>
    ''' <remarks></remarks>
    <DescriptionAttribute("")> Hidden = 2

End Enum
