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
    End Enum
End Namespace
