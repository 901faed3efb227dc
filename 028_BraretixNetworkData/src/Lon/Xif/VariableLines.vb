' Numbers the four kinds of variable line from 0 to 3 and links each to the enum of its fields;
' SelfDocumentation uses LinkTypeSelfDoc instead of LinkType.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of variable lines 
    ''' </summary>
    Public Enum VariableLines
        <LinkType(VariableLines.Dimension, "Dimension", GetType(VariableDimension))> Dimension = 0
        <LinkType(VariableLines.Configuration, "Configuration", GetType(VariableConfiguration))> Configuration = 1
        <LinkTypeSelfDoc(VariableLines.SelfDocumentation, "Self Documentation", GetType(VariableSelfDocumentation))> SelfDocumentation = 2
        <LinkType(VariableLines.TypeInfo, "Type Information", GetType(VariableTypeInfo))> TypeInfo = 3
    End Enum
End Namespace
