Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Defines the SmartSense compilation values source.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseCompilationDefinitionDataSource

        ''' <summary>
        ''' The definition uses a Register as source.
        ''' </summary>
        ''' <remarks></remarks>
        Register

        ''' <summary>
        ''' The definition uses Extended data as source.
        ''' </summary>
        ''' <remarks></remarks>
        ExtendedData

        ''' <summary>
        ''' The definition uses a VALUE Config as source.
        ''' </summary>
        ''' <remarks></remarks>
        ValueConfig

        ''' <summary>
        ''' The definition uses an InternalValue as source.
        ''' </summary>
        ''' <remarks></remarks>
        InternalValue

        ''' <summary>
        ''' The definition uses the string count as source.
        ''' </summary>
        ''' <remarks></remarks>
        StringCount

        ''' <summary>
        ''' The definition uses the image count as source.
        ''' </summary>
        ''' <remarks></remarks>
        ImageCount

        ''' <summary>
        ''' The definition uses a constant.
        ''' </summary>
        Constant

        ''' <summary>
        ''' The definition uses another UI value property as source.
        ''' </summary>
        ''' <remarks></remarks>
        UiValue

    End Enum


End Namespace
