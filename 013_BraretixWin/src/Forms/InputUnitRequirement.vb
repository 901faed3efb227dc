' Four levels of need for a unit on an input value.
Namespace Forms

    Public Enum InputUnitRequirement

        NoUnit
        [Optional]
        Mandatory
        IfRelevant

    End Enum

End Namespace
