Namespace Configuration.IP2
    ''' <summary>
    ''' Interface implemented by an object capable of providing a device binding path.
    ''' </summary>
    Public Interface IIP2BindingUriProvider
        ''' <summary>
        ''' Gets the device binding path for this object.
        ''' </summary>
        Function GetBindingAbsoluteUri() As String
    End Interface
End Namespace
