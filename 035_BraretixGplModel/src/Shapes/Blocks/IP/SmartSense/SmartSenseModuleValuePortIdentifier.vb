Namespace Shapes.Blocks.IP.SmartSense


    ''' <summary>
    ''' Defines the identifiers of a SmartSense module value port.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseModuleValuePortIdentifier

        ''' <summary>
        ''' Values are implicit: Input 0, Output 1, Update 2. The declaration order sets them.
        ''' </summary>
        Input

        Output

        Update

    End Enum


End Namespace
