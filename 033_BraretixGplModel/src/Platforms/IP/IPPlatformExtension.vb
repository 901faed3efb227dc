' Base class of hooks through which an IP platform extension takes part in several stages:
' resource creation and deletion, resource allocation, compilation, configuration synchronization,
' project saving, and registration of configuration readers and writers. Every hook has a neutral
' default. No resource type is known for an object identifier, device files can always be created
' and deleted, there are no internal point resources, and the remaining hooks do nothing. A
' subclass therefore overrides only the stages it needs.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.Common.Synchronization

Namespace Platforms.IP
  Public Class IPPlatformExtension
    Inherits Platforms.Common.StackBasedPlatformExtension

#Region "Public Properties"
    ''' <summary>
    ''' Shadows the base property to return it as an IPPlatform. The constructor accepts only an
    ''' IPPlatform and passes it to the base, so the cast matches the object given at construction.
    ''' </summary>
    Public Shadows ReadOnly Property Platform As IPPlatform
      Get
        Return DirectCast(MyBase.Platform, IPPlatform)
      End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(platform As IPPlatform)
      MyBase.New(platform)
    End Sub
#End Region

#Region "Resources/Points creation/deletion"
    ''' <summary>
    ''' Nothing means the extension knows no resource type for the identifier, so callers must
    ''' handle a Nothing result.
    ''' </summary>
    Public Overridable Function GetResourceTypeFromObjectIdentifier(identifier As Network.Data.Bacnet.ObjectIdentifier) As Type
      Return Nothing
    End Function

    Public Overridable Function CanCreateResourceDeviceFile(resourceType As Type, index As Integer) As Boolean
      Return True
    End Function
    Public Overridable Function CanDeleteResourceDeviceFile(resourceType As Type, index As Integer) As Boolean
      Return True
    End Function

#End Region

#Region "Resources allocation"
    ''' <summary>
    ''' Returns a new empty list on every call, so a caller can add to it without affecting anyone
    ''' else.
    ''' </summary>
    Public Overridable Function GetInternalPointsResources(project As Project) As List(Of Configuration.ResourceUsageInfo)
      Return New List(Of Configuration.ResourceUsageInfo)
    End Function
#End Region

#Region "Compilation"
    Public Overridable Sub AddOutputSenderTasks(sender As Compilation.OutputSender)
    End Sub
#End Region

#Region "Event Handlers"
    Public Overridable Sub OnCompilerCreated(compiler As Compilation.IP.IPProjectCodeCompiler)
    End Sub
    Public Overridable Sub OnConfigurationAnalyserCompilerCreated(analyzer As IConfigurationAnalyzer, compiler As Compilation.IP.IPProjectCodeCompiler)
    End Sub
#End Region

#Region "Configuration Synchronization"
    Public Overridable Sub InitializeSynchronizationTasks(manager As Configuration.SynchronizationManager)
    End Sub
#End Region

#Region "Serialization"
    Public Overridable Sub SaveProject(project As Project)
    End Sub
#End Region

#Region "Configuration service"
    Public Overridable Sub RegisterConfigurationDefaultWriters(resolver As [Shared].ObjectWrite.ObjectWriterResolver)
    End Sub
    Public Overridable Sub RegisterConfigurationDefaultReaders(resolver As [Shared].ObjectRead.ObjectReaderResolver)
    End Sub
#End Region ' Configuration service

  End Class
End Namespace
