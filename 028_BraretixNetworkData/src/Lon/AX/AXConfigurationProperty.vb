' Models a configuration property of an AX device. It can be filled from a template CP record, a
' template NCI record or an XML device-template node. Each initializer sets the type index and
' scope, length and flags, and builds the list of AXConfigurationPropertyElement objects, one per
' array slot. The property-wide format is built lazily from type index, scope and the device's
' program ID, or is taken from the owning network variable when the type is inherited. Elements
' without a format of their own fall back to it. ChangeFormat replaces that shared format and
' makes every element whose format then differs drop its own.
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports Braretix.Network.Data.Lon.AX.Protocol.ComponentModel
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Network.Data.Lon.ComponentModel
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Xml
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Lon.AX

    ''' <seealso cref="Braretix.Network.Data.Lon.ConfigurationProperty" />
    ''' <seealso cref="IAXEntity" />
    Public Class AXConfigurationProperty
        Inherits ConfigurationProperty
        Implements IAXEntity

        ' Fields the members below read and write.
        Private m_DefaultFormatName As String
        Private m_DefaultValue() As Byte
        Private m_Elements As List(Of ConfigurationPropertyElement)
        Private m_Flags As ConfigurationPropertyFlags
        ''' <summary>
        ''' Cached property-wide format; while it is Nothing, the Format getter rebuilds it on the
        ''' next read, so setting it to Nothing forces a rebuild from m_TypeIndex and m_TypeScope.
        ''' </summary>
        Private m_Format As TypeFormatInfo
        Private m_IsNci As Boolean
        ''' <summary>
        ''' Byte size of one element; in the XML path it is also the stride between array elements
        ''' and the width of the padded default value.
        ''' </summary>
        Private m_Length As Integer
        ''' <summary>
        ''' Equal to m_Length after every initializer shown here.
        ''' </summary>
        Private m_MaxLength As Integer
        Private m_Type As TypeFormatInfo
        Private m_TypeIndex As Integer
        ''' <summary>
        ''' Set only by the XML initializer's inherited attribute; the template initializers leave
        ''' it False.
        ''' </summary>
        Private m_TypeInherited As Boolean
        Private m_TypeScope As Lon.Drf.FileScope

        Public Overrides Property Name As String
            Get
                Return Me.m_Name
            End Get
            Set(value As String)
                Me.m_Name = value
            End Set
        End Property
        Private m_Name As String

        ''' <summary>
        ''' Reads element 0, so at least one element must exist; every initializer adds element 0
        ''' first. For an XML array named axName this gives axName_0.
        ''' </summary>
        Public ReadOnly Property BcsName As String
            Get
                Return DirectCast(Me.Elements(0), AXConfigurationPropertyElement).BcsName
            End Get
        End Property

        Public Overrides ReadOnly Property Format As TypeFormatInfo
            Get
                ' An inherited type takes the owning network variable's format and never touches
                ' the cache; with any other kind of owner it falls through to the cached or lazily
                ' built format.
                If Me.TypeInherited Then
                    If TypeOf Me.Owner Is NetworkVariable Then
                        Return DirectCast(Me.Owner, NetworkVariable).Format
                    End If
                End If

                ' The format is built on first use from the type index, scope and the device's
                ' program ID, and ChangeToDefaultSI is applied before the result is returned. On
                ' failure the error is logged and rethrown, and m_Format stays Nothing, so the
                ' next read tries again.
                If (Me.m_Format Is Nothing) Then
                    Try
                        Me.m_Format = New TypeFormatInfo(Me.m_TypeIndex, _
                                                         Me.m_TypeScope, _
                                                         Me.Device.ProgramId, _
                                                         TypeTreeSource.ConfigurationProperty)
                        Me.m_Format.ChangeToDefaultSI()

                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex, String.Format("The CP {0} caused an exception when creating the format. The error was: ", Me.Path))
                        Throw
                    End Try
                End If


                Return Me.m_Format
            End Get
        End Property

        Public ReadOnly Property DefaultFormatName As String
            Get
                Return Me.m_DefaultFormatName
            End Get
        End Property

        Public Overrides ReadOnly Property Flags As ConfigurationPropertyFlags
            Get
                Return Me.m_Flags
            End Get
        End Property

        Public Overrides ReadOnly Property TypeScope As Drf.FileScope
            Get
                ' For an inherited type, scope, index and length all come from the root node of
                ' the effective format; the stored fields are used only when there is no inherited
                ' format.
                If (Me.TypeInherited AndAlso (Me.Format IsNot Nothing)) Then
                    Return Me.Format.TypeRootNode.NodeInfo.TypeFile.Scope
                End If

                Return Me.m_TypeScope
            End Get
        End Property

        Public Overrides ReadOnly Property IsNci As Boolean
            Get
                Return Me.m_IsNci
            End Get
        End Property

        Public Overrides ReadOnly Property TypeIndex As Integer
            Get
                If (Me.TypeInherited AndAlso (Me.Format IsNot Nothing)) Then
                    Return Me.Format.TypeRootNode.NodeInfo.TypeIndex
                End If

                Return Me.m_TypeIndex
            End Get
        End Property

        Public Overrides ReadOnly Property MaxLength As Integer
            Get
                Return Me.m_MaxLength
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Integer
            Get
                If (Me.TypeInherited AndAlso (Me.Format IsNot Nothing)) Then
                    Return Me.Format.TypeRootNode.NodeInfo.Size
                End If

                Return Me.m_Length
            End Get
        End Property

        Public Overrides ReadOnly Property TypeInherited As Boolean
            Get
                Return Me.m_TypeInherited
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultValue As Byte()
            Get
                Return Me.m_DefaultValue
            End Get
        End Property

        Public Overrides ReadOnly Property Elements As List(Of ConfigurationPropertyElement)
            Get
                Return Me.m_Elements
            End Get
        End Property

        Public Sub New(ByVal owner As RootEntity)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Fills the property from a template CP record and creates a single element at index 0.
        ''' </summary>
        Friend Sub InitializeFromTemplate(ByVal templateInfo As TemplateCpInfo)
            Me.m_DefaultFormatName = templateInfo.DefaultFormatName
            Me.m_Flags = templateInfo.Flags
            Me.m_Name = templateInfo.Name
            Me.m_IsNci = False

            Me.m_Elements = New List(Of ConfigurationPropertyElement)()

            Dim element As New AXConfigurationPropertyElement(Me, 0, templateInfo.BcsName)
            Me.m_Elements.Add(element)
            ' Stores the template's raw value directly in the element without a write to the
            ' server.
            element.FastSetRawValue(templateInfo.RawValue)

            ' Type index and scope must be set before Me.Format is read below, because the lazy
            ' getter builds the format from them.
            Me.m_TypeIndex = templateInfo.TypeIndex
            Me.m_TypeScope = templateInfo.TypeScope

            ' Length comes from the size of the format's root node, so building the format here
            ' can throw through the logging path in Format.
            Me.m_Length = Me.Format.TypeRootNode.NodeInfo.Size
            Me.m_MaxLength = Me.m_Length
        End Sub

        ''' <summary>
        ''' NCI variant: IsNci is True, the flags are converted from the template's own flag type,
        ''' and no raw value is seeded into the element.
        ''' </summary>
        Friend Sub InitializeFromTemplate(ByVal templateInfo As TemplateNciInfo)
            Me.m_DefaultFormatName = templateInfo.DefaultFormatName
            Me.m_Flags = CType(templateInfo.Flags, ConfigurationPropertyFlags)
            Me.m_Name = templateInfo.Name
            Me.m_IsNci = True
            Me.m_Elements = New List(Of ConfigurationPropertyElement)()

            Dim element As New AXConfigurationPropertyElement(Me, 0, templateInfo.BcsName)
            Me.m_Elements.Add(element)

            Me.m_TypeIndex = templateInfo.TypeIndex
            Me.m_TypeScope = templateInfo.TypeScope
            Me.m_Length = Me.Format.TypeRootNode.NodeInfo.Size
            Me.m_MaxLength = Me.m_Length

        End Sub

        Public Overrides Sub InitializeFromDeviceTemplate(ByVal cpNode As System.Xml.XmlNode)
            Me.m_Name = XmlTools.GetAttributeValue("name", cpNode)
            Dim axName As String = XmlTools.GetAttributeValue("axName", cpNode)
            ' Flags are parsed as base 16, so an attribute of "1A" gives 26.
            Me.m_Flags = CType(Convert.ToInt32(XmlTools.GetAttributeValue("flags", cpNode), 16), ConfigurationPropertyFlags)
            Me.m_DefaultFormatName = XmlTools.GetAttributeValue("fullTypeName", cpNode)
            ' Unlike the template paths, the format is built eagerly from fullTypeName, and the
            ' type index, scope and type are then read from it.
            Me.m_Format = New TypeFormatInfo(Me.m_DefaultFormatName, Me.Device.ProgramId)
            Me.m_TypeIndex = Me.m_Format.TypeRootNode.NodeInfo.TypeIndex
            Me.m_TypeScope = Me.m_Format.Scope
            Me.m_Type = Me.m_Format.Type
            Me.m_IsNci = XmlTools.GetAttributeValue("isNci", cpNode, False)

            ' Here Length comes from the node's length attribute rather than from the format's
            ' size.
            Me.m_Length = XmlTools.GetAttributeValue("length", cpNode)
            Me.m_MaxLength = Me.m_Length

            Me.m_TypeInherited = XmlTools.GetAttributeValue("inherited", cpNode, False)


            Me.m_Elements = New List(Of ConfigurationPropertyElement)()

            Dim dimension As Integer = XmlTools.GetAttributeValue("dimension", cpNode, 1)
            Dim offset As Integer = XmlTools.GetAttributeValue("offset", cpNode)

            ' Each array slot gets its own name and offset. For example, axName "X", offset 10,
            ' length 4 and dimension 3 give X_0 at 10, X_1 at 14 and X_2 at 18.
            If (dimension > 1) Then

                For i As Integer = 0 To (dimension - 1)
                    Dim element As New AXConfigurationPropertyElement(Me, i, String.Concat(axName, "_", i), offset + (i * Me.m_MaxLength))
                    Me.m_Elements.Add(element)
                Next

            Else
                Dim element As New AXConfigurationPropertyElement(Me, 0, axName, offset)

                Me.m_Elements.Add(element)

            End If


            Dim defaultValue As String = XmlTools.GetAttributeValue("defaultValue", cpNode, String.Empty)
            ' The string is padded with leading zeros to two characters per byte of Length. For
            ' example, an absent attribute with Length 2 becomes "0000", so a default value is
            ' still produced.
            defaultValue = defaultValue.PadLeft(Me.m_Length * 2, "0"c)

            If (Not String.IsNullOrEmpty(defaultValue)) Then
                Me.m_DefaultValue = ArrayTools.ConvertStringToByteArray(defaultValue)
            End If
        End Sub


        ''' <summary>
        ''' A non-Nothing format is accepted only if it has a root node whose size equals the
        ''' current Length. Nothing is always accepted and means "rebuild lazily".
        ''' </summary>
        Public Overloads Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            'Check for compatibility before changing.
            If (newFormat IsNot Nothing AndAlso
                (newFormat.TypeRootNode Is Nothing OrElse
                 newFormat.TypeRootNode.NodeInfo.Size <> Me.Length)) Then
                Exit Sub
            End If

            ' When newFormat is Nothing, Length keeps its old value and the next read of Format
            ' rebuilds the format from the type index.
            Me.m_Format = newFormat

            If (Me.m_Format IsNot Nothing) Then
                Me.m_Length = Me.m_Format.TypeRootNode.NodeInfo.Size
            End If

            ' The cast requires every element to be an AXConfigurationPropertyElement, which is
            ' what all three initializers create. Resetting makes an element drop its pinned
            ' format and fall back to this property's format.
            For Each elt As AXConfigurationPropertyElement In Me.Elements
                If (elt.Format <> newFormat) Then
                    elt.ResetFormat()
                End If
            Next
        End Sub

        Public Overrides Sub ResetFormat()
            ' Goes through the base class's single-argument overload with Nothing, which clears
            ' the cached format.
            Me.ChangeFormat(Nothing)
        End Sub

    End Class


End Namespace
