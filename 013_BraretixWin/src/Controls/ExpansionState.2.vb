' Two expansion states, numbered from 1, so zero matches neither.
Namespace Controls

    Public Enum ExpansionState

        Expanded = 1
        Collapsed = 2

    End Enum

End Namespace
