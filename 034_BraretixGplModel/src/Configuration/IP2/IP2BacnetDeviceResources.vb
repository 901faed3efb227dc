' Adapts the BACnet IP device resource for the IP2 platform. Construction and deserialization go
' straight to the base class, and Tags keeps its base value but is hidden from property grids. The
' format-parameter and graphics Id interface members are answered by calling shared resource
' helpers on every read, so the class holds no state of its own.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Properties
Namespace Configuration.IP2

    <Serializable>
    <PlatformInheritedSurrogate>
    <PlatformResource(GetType(IP2Platform))>
    Partial Public Class IP2BacnetDeviceResource

        Inherits BacnetIPDeviceResource

        Implements IIP2Resource

        ''' <summary>
        ''' Overridden only to hide Tags from property browsing. The value is the base value.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property Tags As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
            Get
                Return MyBase.Tags
            End Get
        End Property

        ''' <summary>
        ''' The index is passed to the base constructor unchanged, and no IP2-specific state is set
        ''' up.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' The runtime formatter calls this when deserializing this Serializable type, and all
        ''' restoration is left to the base constructor.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Only the common format parameters are supplied. This resource adds none of its own.
        ''' </summary>
        Private ReadOnly Property IComponentFormatParameterProvider_FormatParameters As Dictionary(Of String, DeviceTemplates.ComponentFormatParameter) Implements DeviceTemplates.IComponentFormatParameterProvider.FormatParameters
            Get
                Return Me.GetComponentFormatParameters()
            End Get
        End Property

        Private ReadOnly Property IGfxConfigurableObject_Id As String Implements IGfxConfigurableObject.Id
            Get
                ' The graphics-facing Id is the same as the resource's configuration Id and is
                ' fetched afresh on every read.
                Return Me.GetResourceConfigurationId()
            End Get
        End Property

    End Class

End Namespace
