' Represents one configuration property of an AX object, or a network configuration input when
' IsNci is set, and holds its type, length, flags, default value and list of elements. One of
' three initializers fills it. The two Friend template overloads build a single element and take
' Length from the lazily built Format. The XML device-template overload reads attributes, builds
' Format directly and may create an array of elements. When TypeInherited is set, TypeIndex,
' Length and TypeScope come from Format, which then comes from an owning network variable.
' ChangeFormat swaps the format only for a type of the same size and resets the elements that no
' longer share it.
Imports System.Collections.Generic
Imports System.Linq
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Shared
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Namespace Lon.AX
Public Class AXConfigurationProperty
    Inherits ConfigurationProperty
    Implements IAXEntity
#Region "public override string Name"
    Public Overrides Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Private m_Name As String
#End Region
#Region "BcsName"
    Public ReadOnly Property BcsName() As String
        Get
            ' Uses only the first element's name, so at least one element must exist; for an XML
            ' array this is the "_0" entry.
            Return CType(Elements(0), AXConfigurationPropertyElement).BcsName
        End Get
    End Property
#End Region
#Region "DefaultFormatName"
    Private m_DefaultFormatName As String
    Public ReadOnly Property DefaultFormatName() As String
        Get
            Return m_DefaultFormatName
        End Get
    End Property
#End Region
#Region "Flags"
    Public Overrides ReadOnly Property Flags() As ConfigurationPropertyFlags
        Get
            Return m_Flags
        End Get
    End Property
    Private m_Flags As ConfigurationPropertyFlags
#End Region
#Region "public override int TypeIndex"
    Public Overrides ReadOnly Property TypeIndex() As Integer
        Get
            ' An inherited type follows the format's root node, so a changed format also changes
            ' the reported index; otherwise the value stored by an initializer is returned.
            If TypeInherited AndAlso Format IsNot Nothing Then
                Return Format.TypeRootNode.NodeInfo.TypeIndex
            Else
                Return m_TypeIndex
            End If
        End Get
    End Property
    Private m_TypeIndex As Integer
#End Region
#Region "Length"
    Public Overrides ReadOnly Property Length() As Integer
        Get
            ' Same rule as TypeIndex: an inherited type reports its format's root node size
            ' instead of the stored m_Length.
            If TypeInherited AndAlso Format IsNot Nothing Then
                Return Format.TypeRootNode.NodeInfo.Size
            Else
                Return m_Length
            End If
        End Get
    End Property
    Private m_Length As Integer
#End Region
#Region "MaxLength"
    Public Overrides ReadOnly Property MaxLength() As Integer
        Get
            Return m_MaxLength
        End Get
    End Property
    Private m_MaxLength As Integer
#End Region
#Region "public override bool TypeInherited"
    Public Overrides ReadOnly Property TypeInherited() As Boolean
        Get
            Return m_TypeInherited
        End Get
    End Property
    Private m_TypeInherited As Boolean
#End Region
#Region "public override byte[] DefaultValue"
    Public Overrides ReadOnly Property DefaultValue() As Byte()
        Get
            Return m_DefaultValue
        End Get
    End Property
    Private m_DefaultValue() As Byte
#End Region
#Region "public override List<IConfigurationPropertyElement> Elements"
    Public Overrides ReadOnly Property Elements() As List(Of IConfigurationPropertyElement)
        Get
            Return m_Elements
        End Get
    End Property
    Private m_Elements As List(Of IConfigurationPropertyElement)
#End Region
    ''' <summary>
    ''' Cached format. Format fills it lazily, the XML initializer sets it directly, and
    ''' ChangeFormat replaces it; Nothing means the next Format read rebuilds it.
    ''' </summary>
    Private m_Format As TypeFormatInfo
#Region "public override Lon.Drf.FileScope TypeScope"
    Public Overrides ReadOnly Property TypeScope() As Lon.Drf.FileScope
        Get
            If TypeInherited AndAlso Format IsNot Nothing Then
                Return Format.TypeRootNode.NodeInfo.TypeFile.Scope
            End If
            Return m_TypeScope
        End Get
    End Property
    Private m_TypeScope As Lon.Drf.FileScope
#End Region
#Region "public override TypeFormatInfo Format"
    Public Overrides ReadOnly Property Format() As TypeFormatInfo
        Get
            ' An inherited CP shares its owner network variable's format and never caches its own.
            ' If the owner is not a network variable, the lazy path below runs even when
            ' TypeInherited is set.
            If TypeInherited AndAlso TypeOf Owner Is INetworkVariable Then
                Return CType(Owner, INetworkVariable).Format
            Else
                If m_Format Is Nothing Then
                    Try
                        ' Built from m_TypeIndex and m_TypeScope, so those fields must be set
                        ' before the first read; the new format is switched to its default SI
                        ' presentation before the caller sees it.
                        m_Format = New TypeFormatInfo(m_TypeIndex, m_TypeScope, Device.ProgramId, Lon.Drf.TypeTreeSource.ConfigurationProperty)
                        m_Format.ChangeToDefaultSI()
                    Catch ex As System.Exception
                        ' Failures are logged with the CP path and rethrown, and m_Format stays
                        ' Nothing so the next read tries again.
                        ErrorManager.LogErrorBackgroundOnly(ex,
                                                            "The CP " & Path &
                                                            " caused an exception when creating the format. The error was: ")
                        Throw
                    End Try
                End If
                Return m_Format
            End If
        End Get
    End Property
#End Region
#Region "IsNci"
    Private m_IsNci As Boolean
    Public Overrides ReadOnly Property IsNci() As Boolean
        Get
            Return m_IsNci
        End Get
    End Property
#End Region
#Region "public constructor(RootEntity owner)"
    Public Sub New(ByVal owner As RootEntity)
        MyBase.New(owner)
    End Sub
#End Region
#Region "public sub InitializeFromTemplate(TemplateCpInfo templateInfo)"
    ''' <summary>
    ''' Fills a plain CP from a template entry with exactly one element at index 0 that carries the
    ''' template raw value. Length and MaxLength come from the format's root node size, which is why
    ''' m_TypeIndex and m_TypeScope are assigned first; reading Format earlier would cache a format
    ''' built from their default values.
    ''' </summary>
    Friend Sub InitializeFromTemplate(ByVal templateInfo As TemplateCpInfo)
        m_DefaultFormatName = templateInfo.DefaultFormatName
        m_Flags = templateInfo.Flags
        m_Name = templateInfo.Name
        m_IsNci = False
        m_Elements = New List(Of IConfigurationPropertyElement)()
        Dim configurationPropertyElement As New AXConfigurationPropertyElement(Me, 0, templateInfo.BcsName)
        m_Elements.Add(configurationPropertyElement)
        configurationPropertyElement.FastSetRawValue(templateInfo.RawValue)
        m_TypeIndex = templateInfo.TypeIndex
        m_TypeScope = templateInfo.TypeScope
        m_Length = Format.TypeRootNode.NodeInfo.Size
        m_MaxLength = m_Length
    End Sub


    ''' <summary>
    ''' NCI variant of the overload above: it sets IsNci and creates the single element without
    ''' copying a raw value.
    ''' </summary>
    Friend Sub InitializeFromTemplate(ByVal templateInfo As TemplateNciInfo)
        m_DefaultFormatName = templateInfo.DefaultFormatName
        m_Flags = templateInfo.Flags
        m_Name = templateInfo.Name
        m_IsNci = True
        m_Elements = New List(Of IConfigurationPropertyElement)()
        Dim configurationPropertyElement As New AXConfigurationPropertyElement(Me, 0, templateInfo.BcsName)
        m_Elements.Add(configurationPropertyElement)
        m_TypeIndex = templateInfo.TypeIndex
        m_TypeScope = templateInfo.TypeScope
        m_Length = Format.TypeRootNode.NodeInfo.Size
        m_MaxLength = m_Length
    End Sub
#End Region
#Region "public override void InitializeFromDeviceTemplate"
    ''' <summary>
    ''' The format is built from the "fullTypeName" attribute and cached at once, so TypeIndex and
    ''' TypeScope are taken from it rather than from attributes.
    ''' </summary>
    Public Overrides Sub InitializeFromDeviceTemplate(ByVal cpNode As System.Xml.XmlNode)
        m_Name = XmlTools.GetAttributeValue("name", cpNode)
        Dim elementBcsName As String = XmlTools.GetAttributeValue("axName", cpNode)
        ' Flags are stored as hexadecimal text, so "1A" becomes 26.
        m_Flags = CType(Convert.ToInt32(XmlTools.GetAttributeValue("flags", cpNode), 16), ConfigurationPropertyFlags)
        m_DefaultFormatName = XmlTools.GetAttributeValue("fullTypeName", cpNode)
        m_Format = New TypeFormatInfo(m_DefaultFormatName, Device.ProgramId)

        m_TypeIndex = m_Format.TypeRootNode.NodeInfo.TypeIndex
        m_TypeScope = m_Format.Scope
        m_Type = m_Format.Type
        m_IsNci = XmlTools.GetAttributeValue("isNci", cpNode, False)
        m_Length = CInt(XmlTools.GetAttributeValue("length", cpNode))
        m_MaxLength = m_Length
        m_TypeInherited = XmlTools.GetAttributeValue("inherited", cpNode, False)
        m_Elements = New List(Of IConfigurationPropertyElement)()

        ' A dimension above 1 makes an array where each element gets the axName plus "_" and its
        ' index, and an offset that advances by MaxLength. With axName "x", dimension 3, offset 4
        ' and length 2 the elements are x_0 at 4, x_1 at 6 and x_2 at 8.
        Dim dimension As Integer = XmlTools.GetAttributeValue("dimension", cpNode, 1)
        Dim offset As Integer = XmlTools.GetAttributeValue("offset", cpNode)
        If (dimension > 1) Then
            For i As Integer = 0 To dimension - 1
                Dim element As New AXConfigurationPropertyElement(Me, i, String.Concat(elementBcsName, "_", CStr(i)), offset + (i * m_MaxLength))
                m_Elements.Add(element)
            Next i
        Else
            Dim element As New AXConfigurationPropertyElement(Me, 0, elementBcsName, offset)
            m_Elements.Add(element)
        End If


        Dim defaultValueString As String = XmlTools.GetAttributeValue("defaultValue", cpNode, String.Empty)
        ' Zeros are padded on the left to two characters per byte of Length, so "1F" with length 2
        ' becomes "001F". The string is empty only when no default is given and Length is 0, and
        ' DefaultValue then stays Nothing.
        defaultValueString = defaultValueString.PadLeft(m_Length * 2, "0"c)

        If (Not String.IsNullOrEmpty(defaultValueString)) Then
            m_DefaultValue = ArrayTools.ConvertStringToByteArray(defaultValueString)
        End If
    End Sub
#End Region
#Region "public override void ChangeFormat"
    ''' <summary>
    ''' Accepts Nothing, or a format whose root node size equals the current Length; any other
    ''' format is ignored without error, so this call never alters the byte size. After the swap,
    ''' each element whose own format differs from the new one is reset.
    ''' </summary>
    Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
        If newFormat Is Nothing OrElse _
            (newFormat.TypeRootNode IsNot Nothing AndAlso newFormat.TypeRootNode.NodeInfo.Size = Length) _
        Then
            m_Format = newFormat
            If m_Format IsNot Nothing Then
                m_Length = m_Format.TypeRootNode.NodeInfo.Size
            End If
            For Each AXElement As AXConfigurationPropertyElement In Elements
                If AXElement.Format IsNot newFormat Then
                    AXElement.ResetFormat()
                End If
            Next
        End If
    End Sub
#End Region
#Region "public override void ResetFormat"
    Public Overrides Sub ResetFormat()
        ' Clearing the cached format makes the next Format read rebuild it from the stored type
        ' index and scope.
        ChangeFormat(Nothing)
    End Sub
#End Region
End Class
End Namespace
