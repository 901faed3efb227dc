Imports Braretix.Shared.v1

Namespace Lon.Xif
''' <summary>
''' Definition of a configuration property as used by the XIF File.
''' </summary>
''' <remarks>Backslash (\) is an escape character that may be used to represent a character that is otherwise interpreted as a field delimiter, for example a comma in a String_value.</remarks>
Public Enum ConfigurationPropertyDefinitionFlag

    ''' <summary>
    ''' The 1 character is defining the File Type.
    ''' </summary>
    <LinkType(ConfigurationPropertyDefinitionFlag.ResourceFileScope, "Resource FileScope", GetType(Drf.FileScope))>
    ResourceFileScope = 0

    ''' <summary>
    ''' The second character is a separator. It is defined as a constant.
    ''' </summary>
    <ConstantStringValue(ConfigurationPropertyDefinitionFlag.PrefixFlag, "\x", "ParentIndex")>
    PrefixFlag = 1

    ''' <summary>
    ''' The third character is the Flag Code values. Multiple flags may be specified by summing the values. One Byte.
    ''' </summary>
    <LinkType(ConfigurationPropertyDefinitionFlag.Flag, "Flag", GetType(ConfigurationPropertyFlag))>
    Flag = 2
End Enum
End Namespace
