' Lists the EcoVue icon states, each with its display text in a Description attribute, under the
' SmartVueSelectableIcon(5) tag. Values count up from Hidden at 1000.
Imports System.ComponentModel

Namespace Configuration.Common
    <SmartVueSelectableIcon(5)>
    <Description("EcoVue")>
    Public Enum SmartVueEcoVueIcon
        <Description("(Hide)")>
        Hidden = 1000

        ''' <summary>
        ''' The offset from 1000 equals the leaf count, so FourLeaf is 1000 + 4.
        ''' </summary>
        <Description("Eco Vue 1")>
        OneLeaf = 1001

        <Description("Eco Vue 2")>
        TwoLeaf = 1002

        <Description("Eco Vue 3")>
        ThreeLeaf = 1003

        <Description("Eco Vue 4")>
        FourLeaf = 1004

        ''' <summary>
        ''' 1005 is unused: blink variants start at 1006, each five above its steady leaf value.
        ''' </summary>
        <Description("Blink Eco Vue 1")>
        BlinkOneLeaf = 1006

        <Description("Blink Eco Vue 2")>
        BlinkTwoLeaf = 1007

        <Description("Blink Eco Vue 3")>
        BlinkThreeLeaf = 1008

        <Description("Blink Eco Vue 4")>
        BlinkFourLeaf = 1009
    End Enum
End Namespace
