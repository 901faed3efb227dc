Namespace Configuration.IP2

    ''' <summary>
    ''' The REST commands a device template component can answer; the resources take the command
    ''' names from its members (NameOf) to find the component request of that name.
    ''' </summary>
    Public Interface IIP2RestCommandComponent

        Sub ReadPointsMetadata()

        Sub Write()

    End Interface

End Namespace
