' Tells whether code is running in the designer or at runtime.
Namespace Controls

    Public Enum DesignRuntimeContext

        Design
        Runtime

    End Enum

End Namespace
