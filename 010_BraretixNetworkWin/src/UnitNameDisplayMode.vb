' Lists two ways to show a unit name: full or short.
Imports System


Public Enum UnitNameDisplayMode As Integer

    ''' <summary>
    ''' Implicitly 0 and ShortName 1, the reverse of UnitsDisplayMode's numbering.
    ''' </summary>
    FullName

    ShortName

End Enum
