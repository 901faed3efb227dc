' Wraps one LNS interop configuration property as a ConfigurationProperty. Reads go to the interop
' object, and format, length and elements are cached lazily in fields.
' InitializeFromDeviceTemplate fills those same fields from an XML template node instead, so after
' it runs the cached length, name and elements take precedence over LNS. ChangeFormat and
' ResetFormat keep the property, its LnsConfigurationPropertyElement children and, when permanent,
' the interop format name in step. Every interop access logs a failure in the background and
' rethrows it unchanged.
Imports System.Collections.Generic
Imports System.Xml
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports Echelon.LNS.Interop
Imports System

Namespace Lon.Lns
    Public Class LnsConfigurationProperty
        Inherits ConfigurationProperty
        Implements ILnsEntity

        ' Fields the members below read and write.
        Private m_Elements As List(Of ConfigurationPropertyElement)
        ''' <summary>
        ''' Cached format built on first Format read, or set by InitializeFromDeviceTemplate and
        ''' ChangeFormat; Nothing means it is rebuilt from the interop format name on the next read.
        ''' </summary>
        Private m_Format As TypeFormatInfo
        ''' <summary>
        ''' Set only by InitializeFromDeviceTemplate; when empty, ProgrammaticName fills it from
        ''' Name on first read.
        ''' </summary>
        Private m_ProgrammaticName As String

#Region " Properties "

        ''' <summary>
        ''' Reads and writes go straight to the interop object, so a rename is visible to LNS
        ''' immediately.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Try
                    Name = m_LnsConfigurationProperty.Name
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsConfigurationProperty.Name = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The fallback to Name is stored, so a later rename through Name does not change an
        ''' already read ProgrammaticName.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                If String.IsNullOrEmpty(m_ProgrammaticName) Then
                    m_ProgrammaticName = Name
                End If
                Return m_ProgrammaticName
            End Get
        End Property

        ''' <summary>
        ''' An inherited type on a network variable owner always yields the owner's current format
        ''' and is never cached here; any other case uses the lazily built m_Format.
        ''' </summary>
        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get

                ' Probably case where the type is inherited (CPTYPE_INHERIT_TYPE)
                If TypeInherited AndAlso TypeOf Owner Is NetworkVariable Then
                    Return DirectCast(Owner, NetworkVariable).Format
                End If

                ' The format is built from the interop format name and mode, with the mode cast to
                ' FileScope, scoped to the device's program ID.
                If m_Format Is Nothing Then
                    Try
                        m_Format = New TypeFormatInfo(m_LnsConfigurationProperty.FormatName, CType(m_LnsConfigurationProperty.Mode, FileScope), Device.ProgramId)
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex, "The CP " & Path & " caused an exception when creating the format. The error was: ")
                        Throw
                    End Try
                End If
                Return m_Format
            End Get
        End Property

        ''' <summary>
        ''' Element count reported by LNS; Elements uses it only when the list was not built from a
        ''' template.
        ''' </summary>
        Public ReadOnly Property Dimension() As Integer
            Get
                Try
                    Dimension = CType(m_LnsConfigurationProperty.Dimension, Integer)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Low level access to the lon configuration property.
        ''' </summary>
        Friend ReadOnly Property ae() As LcaConfigProperty
            Get
                Return m_LnsConfigurationProperty
            End Get
        End Property

        ''' <summary>
        ''' m_MaxLength stays -1 unless InitializeFromDeviceTemplate ran, in which case it equals
        ''' the template length.
        ''' </summary>
        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                If m_MaxLength = -1 Then
                    Return Length
                End If
                Return m_MaxLength
            End Get
        End Property

        ''' <summary>
        ''' With an inherited type the size of the resolved format's root node wins over both the
        ''' template length and the LNS byte length.
        ''' </summary>
        Public Overrides ReadOnly Property Length() As Integer
            Get
                If TypeInherited AndAlso Format IsNot Nothing AndAlso Format.TypeRootNode IsNot Nothing Then
                    Return Format.TypeRootNode.NodeInfo.Size
                End If
                ' -1 marks "not yet known"; the LNS byte length is fetched once and kept, and a
                ' template length set earlier means LNS is never asked.
                If m_Length = -1 Then
                    Try
                        m_Length = m_LnsConfigurationProperty.ByteLength
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If
                Return m_Length
            End Get
        End Property

        Public Overrides ReadOnly Property Flags() As ConfigurationPropertyFlags
            Get
                Try
                    Return CType(m_LnsConfigurationProperty.FlagsByte, ConfigurationPropertyFlags)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' TypeIndex and TypeScope follow the same rule as Length: an inherited type with a
        ''' resolved root node takes its data from the format, otherwise from the interop object.
        ''' </summary>
        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                If TypeInherited AndAlso Format IsNot Nothing AndAlso Format.TypeRootNode IsNot Nothing Then
                    Return Format.TypeRootNode.NodeInfo.TypeIndex
                End If
                Try
                    Return m_LnsConfigurationProperty.TypeIndex
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        Public Overrides ReadOnly Property TypeScope() As FileScope
            Get
                If TypeInherited AndAlso Format IsNot Nothing AndAlso Format.TypeRootNode IsNot Nothing Then
                    Return Format.TypeRootNode.NodeInfo.TypeFile.Scope
                End If

                Try
                    Return CType(m_LnsConfigurationProperty.Mode, FileScope)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        Public Overrides ReadOnly Property TypeInherited() As Boolean
            Get
                Return m_TypeInherited
            End Get
        End Property

        Public Overrides ReadOnly Property IsNci() As Boolean
            Get
                Return m_IsNci
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultValue() As Byte()
            Get
                Return m_DefaultValue
            End Get
        End Property

        ''' <summary>
        ''' Built lazily with one element per Dimension; elements created here get no memory offset,
        ''' unlike those built from a template.
        ''' </summary>
        Public Overrides ReadOnly Property Elements() As List(Of ConfigurationPropertyElement)
            Get
                If m_Elements Is Nothing Then
                    m_Elements = New List(Of ConfigurationPropertyElement)
                    For count As Integer = 0 To Dimension - 1
                        m_Elements.Add(New LnsConfigurationPropertyElement(Me, count))
                    Next
                End If
                Return m_Elements
            End Get
        End Property

#End Region

#Region " Fields "

        ''' <summary>
        ''' Low level access to the lon configuration properties.
        ''' </summary>
        Private m_LnsConfigurationProperty As LcaConfigProperty

        ''' <summary>
        ''' The possibly new default value.
        ''' </summary>
        Private m_DefaultValue() As Byte

        ''' <summary>
        ''' -1 is the "not loaded" sentinel checked by Length and MaxLength.
        ''' </summary>
        Private m_Length As Integer = -1
        Private m_MaxLength As Integer = -1 'for cp having length ~ 0 in LNS
        Private m_TypeInherited As Boolean
        Private m_IsNci As Boolean

#End Region

        ''' <summary>
        ''' Binds to an existing interop object, so every property reads LNS directly.
        ''' </summary>
        Public Sub New(ByVal owner As RootEntity, ByVal lnsConfigProperty As LcaConfigProperty)
            MyBase.New(owner)
            m_LnsConfigurationProperty = lnsConfigProperty
        End Sub

        ''' <summary>
        ''' Leaves the interop object unset; InitializeFromDeviceTemplate must run before any member
        ''' that touches it.
        ''' </summary>
        Public Sub New(ByVal owner As RootEntity)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Fills length, name, flags and format from the template node, then binds to the matching
        ''' interop object and builds the elements with their memory offsets.
        ''' </summary>
        Public Overrides Sub InitializeFromDeviceTemplate(ByVal cpNode As XmlNode)
            m_ProgrammaticName = XmlTools.GetAttributeValue("name", cpNode)
            m_Length = CType(XmlTools.GetAttributeValue("length", cpNode), Integer)
            ' MaxLength equals the template length, and that value sets the stride between element
            ' offsets below.
            m_MaxLength = m_Length
            m_TypeInherited = CBool(XmlTools.GetAttributeValue("inherited", cpNode, False))
            m_IsNci = CBool(XmlTools.GetAttributeValue("isNci", cpNode, False))

            Dim fullTypeName As String = XmlTools.GetAttributeValue("fullTypeName", cpNode)
            If Device IsNot Nothing Then
                m_Format = New TypeFormatInfo(fullTypeName, Device.ProgramId)
            Else
                m_Format = New TypeFormatInfo(fullTypeName)
            End If

            Dim lonConfigProperties As LcaConfigProperties

            ' The interop object chosen is the item at an index equal to the owner's current
            ' ConfigurationProperties count, so template properties must be initialized in the
            ' same order as the LNS collection.
            If TypeOf Owner Is LonMarkObject Then
                lonConfigProperties = DirectCast(LonMarkObject, LnsLonMarkObject).LnsInteropLonMarkObject.ConfigProperties
                With DirectCast(LonMarkObject, LnsLonMarkObject)
                    m_LnsConfigurationProperty = CType(lonConfigProperties.Item(.ConfigurationProperties.Count), LcaConfigProperty)
                End With
            Else
                lonConfigProperties = DirectCast(Owner, LnsNetworkVariable).LnsInteropNetworkVariable.ConfigProperties
                With DirectCast(Owner, LnsNetworkVariable)
                    m_LnsConfigurationProperty = CType(lonConfigProperties.Item(.ConfigurationProperties.Count), LcaConfigProperty)
                End With
            End If

            ' The configuration element.
            Dim offset As Integer
            ' The template dimension defaults to 1, and elements are built here rather than from
            ' LNS Dimension.
            m_Elements = New List(Of ConfigurationPropertyElement)
            Dim dimension As Integer = CType(XmlTools.GetAttributeValue("dimension", cpNode, 1), Integer)
            offset = CType(XmlTools.GetAttributeValue("offset", cpNode), Integer)
            For count As Integer = 0 To dimension - 1
                ' Each element sits one MaxLength further on; for example offset 10, length 4 and
                ' dimension 3 give offsets 10, 14 and 18.
                Dim element As LnsConfigurationPropertyElement = New LnsConfigurationPropertyElement(Me, count, offset + count * m_MaxLength)
                m_Elements.Add(element)
            Next

            ' An inherited type whose template type differs from the owner variable's is switched
            ' permanently to the variable's format, which also writes that format name to LNS.
            If TypeInherited AndAlso TypeOf Owner Is NetworkVariable Then
                Dim netvar As NetworkVariable = CType(Owner, NetworkVariable)
                If m_Format.Type <> netvar.Format.Type Then
                    ChangeFormat(netvar.Format, True)
                End If
            End If

            Dim strDefaultValue As String = XmlTools.GetAttributeValue("defaultValue", cpNode, String.Empty)
            ' Pads with leading zeros to two characters per byte of length; for example length 2
            ' and "1F" give "001F".
            strDefaultValue = strDefaultValue.PadLeft(m_Length * 2, "0"c)
            ' Only an empty attribute together with a length of 0 leaves the string empty, and
            ' then DefaultValue stays Nothing.
            If Not String.IsNullOrEmpty(strDefaultValue) Then
                m_DefaultValue = ArrayTools.ConvertStringToByteArray(strDefaultValue)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the format on the property and its elements, and optionally stores the format
        ''' name in LNS.
        ''' </summary>
        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)

            ' A format with no root node, or whose size differs from Length, is silently ignored,
            ' so a format change can never alter the byte size.
            If newFormat IsNot Nothing AndAlso (newFormat.TypeRootNode Is Nothing OrElse newFormat.TypeRootNode.NodeInfo.Size <> Length) Then
                Return
            End If

            ' Nothing is accepted and clears the cache, so the next Format read rebuilds it from
            ' the interop format name.
            m_Format = newFormat
            If m_Format IsNot Nothing Then
                m_Length = m_Format.TypeRootNode.NodeInfo.Size
            End If

            ' Elements whose effective format differs from the new one are reset, so they go back
            ' to following this property's format.
            For Each element As LnsConfigurationPropertyElement In Elements
                If element.Format <> newFormat Then
                    element.ResetFormat()
                End If
            Next

            ' Only a permanent change writes the format name to LNS; Nothing writes an empty name.
            If permanent Then
                Try
                    If m_Format IsNot Nothing Then
                        m_LnsConfigurationProperty.FormatName = m_Format.FullFormatName
                    Else
                        m_LnsConfigurationProperty.FormatName = String.Empty
                    End If
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The interop format name is cleared first, so the Format rebuild after
        ''' ChangeFormat(Nothing) reads the cleared name.
        ''' </summary>
        Public Overrides Sub ResetFormat()
            m_LnsConfigurationProperty.FormatName = String.Empty
            ChangeFormat(Nothing, False)
        End Sub

    End Class
End Namespace
