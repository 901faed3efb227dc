' Three states for an expander glyph: none, expanded or collapsed.
Namespace Controls

    Public Enum ExpansionIndicator

        NoExpander
        Expanded
        Collapsed

    End Enum

End Namespace
