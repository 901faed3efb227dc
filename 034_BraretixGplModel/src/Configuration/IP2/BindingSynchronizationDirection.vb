Imports System.ComponentModel

Namespace Configuration.IP2
    ''' <summary>
    ''' Identifies the synchronization direction of a binding.
    ''' </summary>
    Public Enum BindingSynchronizationDirection
        ''' <summary>
        ''' Code reading the Description gets these lowercase strings, not the member names.
        ''' </summary>
        <Description("a-to-b")>
        [FromAToB]
        <Description("b-to-a")>
        [FromBToA]
    End Enum
End Namespace
