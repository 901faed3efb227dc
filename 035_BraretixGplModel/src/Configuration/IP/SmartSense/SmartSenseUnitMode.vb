' Unit modes take implicit values from 0 in declaration order, so DefaultUnit is 0 and DynamicUnit
' 3; reordering the members changes their values.
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Defines the SmartSense unit modes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseUnitMode

        <Description("Default Unit")>
        DefaultUnit

        <Description("Single Fixed Unit")>
        SingleUnit

        <Description("Dual Measurement System Units")>
        DualUnit

        <Description("Dynamic Units")>
        DynamicUnit

    End Enum


End Namespace
