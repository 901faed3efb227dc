Imports Braretix.Gpl.Model.Blocks
Imports Braretix.Gpl.Model.BlockReplace

Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.Drawing
Imports Braretix.Shared.Xml
Imports Braretix.Shared.IO

Namespace Platforms

''' <summary>
''' Represents a platform extension.
''' </summary>
''' <remarks>
''' A platform extension allows to add, remove or modify specific behaviors representative of the platform.
''' </remarks>

Public Class PlatformExtension

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PlatformExtension"></see> class.
    ''' </summary>
    ''' <param name="platform">The associated platform.</param>
    Public Sub New(ByVal platform As Platform)
        MyBase.New()
        ' Stored as given, with no check for Nothing.
        Me.m_Platform = platform

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the platform targeted by this extension.
    ''' </summary>
    Public ReadOnly Property Platform() As Platform
        Get
            Return (Me.m_Platform)
        End Get
    End Property

    ''' <summary>
    ''' Gets the default toolbox extensions provided specifically for this platform.
    ''' </summary>
    Public ReadOnly Property DefaultToolboxExtensions() As List(Of Toolbox)
        Get
            ' Returns the live list, so callers add toolboxes to it directly.
            Return (Me.m_DefaultToolboxExtensions)
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Initializes a <see cref="EnumMemberRepresentationMapper"/> specific to a particular platform.
    ''' </summary>
    ''' <param name="enumMemberRepresentationMapper">The enum member representation mapper to initialize with platform-specific representation overrides.</param>
    Public Overridable Sub InitializeEnumMemberRepresentationMapper(ByVal enumMemberRepresentationMapper As EnumMemberRepresentationMapper)
    End Sub

    ''' <summary>
    ''' Initializes <see cref="ObjectTypePropertyNameAlias"/> specific to a particular platform.
    ''' </summary>
    ''' <param name="variableNameResolver">The VariableName resolver to initialise with VariableName specific to the platform.</param>
    Public Overridable Sub InitializeVariableNameResolver(ByVal variableNameResolver As ObjectTypePropertyNameAliasCollection)
    End Sub

    ''' <summary>
    ''' Registers the reference analyzer handlers specific to a provider.
    ''' </summary>
    ''' <param name="analyzer">The reference analyzer.</param>
    ''' <remarks>This should be overriden by subclasses.</remarks>
    Public Overridable Sub RegisterReferenceAnalysisHandlers(ByVal analyzer As ReferenceAnalyzer)
    End Sub

    ''' <summary>
    ''' Registers the template components specific to a provider.
    ''' </summary>
    ''' <param name="template">The template to register.</param>
    ''' <remarks>This should be overriden by subclasses.</remarks>
    Public Overridable Sub RegisterTemplateComponents(ByVal template As DeviceTemplate)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>The platform targeted by this extension.</summary>
    Private m_Platform As Platform

    ''' <summary>The default toolboxes extensions provided specifically for this platform.</summary>
    Private m_DefaultToolboxExtensions As New List(Of Toolbox)

    ''' <summary>
    ''' A list of resource types supported by this plugin
    ''' </summary>
    Private m_SupportedResourceTypes As New List(Of Type)

    ''' <summary>
    ''' Always Nothing here, and the property is not Overridable, so callers must handle Nothing.
    ''' </summary>
    Public ReadOnly Property BlockReplaceManager() As BlockReplaceManager
        Get
            Return Nothing
        End Get

    End Property
    ''' <summary>
    ''' Gets the resources types supported by this plugin.
    ''' </summary>
    Public ReadOnly Property SupportedResourceTypes() As List(Of Type)
        Get
            ' Returns the live list, so plugins register types by adding to it.
            Return (Me.m_SupportedResourceTypes)
        End Get
    End Property

#End Region

End Class

End Namespace
