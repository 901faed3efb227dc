Namespace Platforms.IP.SmartSense


    ''' <summary>
    ''' Represents a device template component that is at the same time a SmartSense module.
    ''' </summary>
    Public Interface ISmartSenseModuleComponent
        Inherits Braretix.Gpl.Model.IDeviceTemplateComponent


#Region "Properties"

        ''' <summary>
        ''' Gets a flag indicating if the module is internal only or not.
        ''' </summary>
        ReadOnly Property InternalOnly() As Boolean

        ''' <summary>
        ''' Gets the internal module type.
        ''' </summary>
        ReadOnly Property InternalModelType() As Integer

        ''' <summary>
        ''' Gets a flag indicating if the module is using an internal model or not.
        ''' </summary>
        ReadOnly Property HasInternalModule() As Boolean

#End Region

    End Interface

End Namespace
