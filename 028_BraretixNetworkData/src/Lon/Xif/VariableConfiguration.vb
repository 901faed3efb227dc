' Enumerates the variable configuration fields, numbered 0 to 12 in declaration order, with one
' attribute per member giving its label and kind: boolean flags, two constant reserved fields and
' a service type linked to VariableServiceType. Most booleans carry a trailing True or False. The
' Changeable members take True, while their default counterparts take False.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of variable configuration
    ''' </summary>
    Public Enum VariableConfiguration
        <BooleanValue(VariableConfiguration.OfflineOnly, "Offline Only", "Update when offline or online", "Update only when offline", False)> OfflineOnly
        ''' <summary>
        ''' ConstantValue fixes these two reserved members at 1 and &amp;H3F (63) instead of giving
        ''' a label with a range.
        ''' </summary>
        <ConstantValue(VariableConfiguration.ReservedFieldOne, 1, "Reserved Field")> ReservedFieldOne
        <ConstantValue(VariableConfiguration.ReservedFieldTwo, &H3F, "Reserved Field")> ReservedFieldTwo
        <BooleanValue(VariableConfiguration.Direction, "Direction", "Input", "Output")> Direction
        ''' <summary>
        ''' The default named here, VariableServiceType.Acknowledged, has code 0.
        ''' </summary>
        <LinkType(VariableConfiguration.ServiceType, "Service Type", GetType(VariableServiceType), VariableServiceType.Acknowledged)> ServiceType
        <BooleanValue(VariableConfiguration.ServiceTypeChangeable, "Service Type Changeable", True)> ServiceTypeChangeable
        <BooleanValue(VariableConfiguration.UseAuthentication, "Use Authentication By Default", False)> UseAuthentication
        <BooleanValue(VariableConfiguration.UseAuthenticationChangeable, "Use Authentication Changeable", True)> UseAuthenticationChangeable
        <BooleanValue(VariableConfiguration.UsePriority, "Use Priority By Default", False)> UsePriority
        <BooleanValue(VariableConfiguration.UsePriorityChangeable, "Use Priority Changeable", True)> UsePriorityChangeable
        <BooleanValue(VariableConfiguration.Polled, "Polled", False)> Polled
        <BooleanValue(VariableConfiguration.Synchronized, "Synchronized", False)> Synchronized
        <BooleanValue(VariableConfiguration.ConfigurationProperty, "Configuration Property", False)> ConfigurationProperty
    End Enum
End Namespace
