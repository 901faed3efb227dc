' Represents a schedule resource that takes part in the configurable-resource lifecycle without
' data of its own. Serialization writes only the base state, and reading from a device, saving,
' cancelling, copying and configuring the device all leave everything unchanged. The
' deserialization constructor keeps the SerializationInfo in a field, but no member shown here
' reads it.
Imports System.Runtime.Serialization

Namespace Configuration.NeuronChip

    <Serializable()>
    <IncludeInStatistics(True)>
    <LegacyTypeSupported(ResourceType.Schedule)>
    <ComponentModel.Description("Schedule")>
    Public Class NeuronChipSchedule
        Inherits ConfigurableResource

#Region " Private Data Members "
        <NonSerialized()>
        Private m_SerializedData As SerializationInfo
#End Region

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            InitializeObjects()

            m_SerializedData = info
        End Sub

#Region " Initialization "

        Private Sub InitializeObjects()
        End Sub

        Protected Overrides Sub InternalSetupResource()
        End Sub

#End Region

#Region "Serialization"
        ''' <summary>
        ''' Only base-class state is written, so a serialization round trip restores nothing beyond
        ''' the base.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub
#End Region

#Region "Configuration"

        Public Overrides Sub ReadConfigurationFromDevice(platform As Braretix.Gpl.Model.Platforms.Platform)
        End Sub

        Public Overrides Sub Save()
        End Sub

        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
        End Sub

        ''' <summary>
        ''' Unlike the device options, nothing is sent to the device and no resource version is
        ''' stamped.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)

        End Sub

#End Region

    End Class

End Namespace
