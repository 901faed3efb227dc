Namespace Lon.Xif

    ''' <summary>
    ''' Position of each value in the line of a configuration property, as laid out by
    ''' <see cref="ConfigurationPropertyDimension"/>.
    ''' </summary>
    Friend Enum LineValueIndex
        LineType = ConfigurationPropertyDimension.ObjectScope
        Selection = ConfigurationPropertyDimension.Selection
        Mode = ConfigurationPropertyDimension.TypeScope
        Flags = ConfigurationPropertyDimension.Flag
        TypeIndex = ConfigurationPropertyDimension.TypeIndex
        Length = ConfigurationPropertyDimension.Length
        Dimension = ConfigurationPropertyDimension.Dimension
        SelfDocumentation = ConfigurationPropertyDimension.SelfDocumentation
    End Enum

End Namespace
