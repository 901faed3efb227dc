Namespace Model.Configuration.Common

    ''' <summary>
    ''' The weights that place a reportable property in a resource's report. DefaultValue takes the
    ''' weight the other resources give their "Default Value" (40).
    ''' </summary>
    Public Enum PresentationProperty
        DefaultValue = 40
    End Enum

End Namespace
