Imports System.ComponentModel

Namespace Configuration.Common
    ''' <summary>
    ''' Implicit values 0 to 2 follow declaration order.
    ''' </summary>
    Public Enum LcdScreenAboutPageDisplayStyle
        <Description("Show image and text")>
        ImageAndText
        <Description("Show image only")>
        ImageOnly
        <Description("Show text only")>
        TextOnly
        <Description("Classic")>
        Classic = 3
        <Description("Text left, image right")>
        TextLeftImageRight = 4
        <Description("Custom")>
        Custom = 5
        ''' <summary> The IP2 controller shows Values as Description (IP2LcdConverter). </summary>
        <Description("Show values")>
        Values
        <Description("Show description")>
        Description
        ''' <summary> The IP controller's own About screen, which the IP2 LCD does not offer. </summary>
        <Description("Show IP information")>
        IP
        None = 9
    End Enum
End Namespace
