' Provides the writable ShortStack device configuration section, whose only setting is a
' collection of strings that the getter creates on first read when it is absent.
Imports System.Configuration
Imports Braretix.Shared.Configuration

Namespace Configuration.ShortStack

   ''' <summary>
   ''' Contains settings for ShortStack devices
   ''' </summary>
   <ConfigurationSectionName("DeviceConfiguration/ShortStack")> _
   Public Class ShortStackConfigurationSection
      Inherits WritableSection

      Private Shared _AutoIncludeChangeableTypes As New System.Configuration.ConfigurationProperty("AutoIncludeChangeableTypes", GetType(GenericElementCollection(Of String)))

      <System.Configuration.ConfigurationProperty("AutoIncludeChangeableTypes")> _
      Public ReadOnly Property AutoIncludeChangeableTypes As GenericElementCollection(Of String)
         Get
            ' The indexer can yield Nothing for an absent element, so a new empty collection is
            ' stored back into the section, and later reads and a save then share that same
            ' instance.
            Dim collection As GenericElementCollection(Of String) = DirectCast(Me(_AutoIncludeChangeableTypes), GenericElementCollection(Of String))
            If (collection Is Nothing) Then
               collection = New GenericElementCollection(Of String)()
               Me(_AutoIncludeChangeableTypes) = collection
            End If
            Return collection
         End Get
      End Property

   End Class

End Namespace
