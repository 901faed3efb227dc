' Declares two resource kinds, persistent values and internal timers, as ResourceUsageInfo
' subclasses. Their behaviour comes from class attributes: the description, inclusion in
' statistics, the legacy ResourceType number that LegacyResourceTypeManager maps back to the
' class, default resource mode flags and the platform type. Apart from the persistent-value
' serialization flag, both classes only forward their constructors to the base.
Imports System.Runtime.Serialization
Imports System.ComponentModel

Namespace Configuration
  ''' <summary>
  ''' Represents a persistent value that can be used as a resource.
  ''' </summary>
  <Serializable(), Description("Persistent Value"), IncludeInStatistics(True), LegacyTypeSupported(ResourceType.PersistentValue), DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.Internal Or ResourceMode.AutoDisable), PlatformResource(GetType(Platforms.Platform))> _
  Public Class PersistentValueResource
    Inherits ResourceUsageInfo

    ''' <summary>
    ''' Overrides the base so that persistent values report they can be serialized; the timer class
    ''' keeps the base behaviour.
    ''' </summary>
    Friend Overrides ReadOnly Property CanBeSerialized() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class
End Namespace

Namespace Configuration
  ''' <summary>
  ''' Unlike persistent values, timers allow sharing in their default mode and omit AutoDisable.
  ''' </summary>
  <Serializable(), Description("Internal Timer"), IncludeInStatistics(True), LegacyTypeSupported(ResourceType.InternalTimer), DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.Internal), PlatformResource(GetType(Platforms.Platform))> _
  Public Class InternalTimerResource
    Inherits ResourceUsageInfo

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class
End Namespace
