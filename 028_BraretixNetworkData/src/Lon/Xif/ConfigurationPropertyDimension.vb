' Lists, in order 0 to 7, the fields of a configuration property dimension line. The attributes on
' each field give its value type, its allowed range or fixed text, its default and the separator
' text tied to it.
Imports Braretix.Shared.v1

Namespace Lon.Xif
''' <summary>
''' Fields of a configuration property dimension line.
''' </summary>
''' <remarks></remarks>
Public Enum ConfigurationPropertyDimension
    <LinkType(ConfigurationPropertyDimension.ObjectScope, "Object Scope", GetType(ConfigPropertyObjectScope))>
    ObjectScope = 0

    <StringValue(ConfigurationPropertyDimension.Selection, "Select")>
    <FieldSeparator(",")>
    Selection = 1

    <FieldSeparator(",")>
    <LinkType(ConfigurationPropertyDimension.TypeScope, "Type Scope", GetType(Drf.FileScope), Drf.FileScope.Standard)>
    TypeScope = 2

    ''' <summary>
    ''' X2 writes the flag as two uppercase hex digits, so NoRestrictions, 128, is written as 80
    ''' next to the \x in its separator.
    ''' </summary>
    <LinkTypeFormated(ConfigurationPropertyDimension.Flag, "Flag", GetType(ConfigurationPropertyFlag), "X2")>
    <FieldSeparator(",\x")>
    Flag = 3

    <LinkTypeRange(ConfigurationPropertyDimension.TypeIndex, "Type Index", GetType(UShort), 0, 65535)>
    <FieldSeparator(",")>
    TypeIndex = 4

    <FieldSeparator(",")>
    <LinkTypeRange(ConfigurationPropertyDimension.Length, "Length", GetType(Byte), 0, 255)>
    Length = 5

    ''' <summary>
    ''' Dimension defaults to 1 and cannot be 0, unlike Length, whose range starts at 0.
    ''' </summary>
    <FieldSeparator(",")>
    <LinkTypeRange(ConfigurationPropertyDimension.Dimension, "Dimension", GetType(Byte), 1, 255, 1)>
    <Conditional("1")>
    Dimension = 6

    <StringValue(ConfigurationPropertyDimension.SelfDocumentation, "Self Documentation")>
    <FieldSeparator(";")>
    SelfDocumentation = 7
End Enum
End Namespace
