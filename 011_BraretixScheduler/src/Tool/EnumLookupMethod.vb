Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Tool
    ''' <summary>
    ''' ByDisplayNameAndMembers is 0, so an unset variable of this type uses it.
    ''' </summary>
    Public Enum EnumLookupMethod
        ByDisplayNameAndMembers = 0

        ByMembers = 1

        ''' <summary>
        ''' Search enumValue by DisplayName.
        ''' </summary>
        ByDisplayName = 2
    End Enum

End Namespace
