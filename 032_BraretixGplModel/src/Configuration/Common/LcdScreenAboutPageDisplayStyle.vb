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
        ''' <summary> The IP2 controller shows Values as Description (IP2LcdConverter). </summary>
        <Description("Show values")>
        Values
        <Description("Show description")>
        Description
    End Enum
End Namespace
