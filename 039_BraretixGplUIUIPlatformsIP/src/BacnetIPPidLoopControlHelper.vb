' Connects a BACnet/IP PID loop resource to the PID control UI. The constructor resolves the
' input, setpoint and output resources once and wraps the PID resource in a property-container
' control docked to fill its parent. ReadData fetches the PresentValue of all three objects in a
' single multi-property request through the device's BACnet service and converts each value to
' Single, using NaN when conversion fails. OverrideSetpoint and ReturnSetpointToAuto switch the
' setpoint object's OutOfService flag on and off, and OverrideSetpoint writes the new value after
' setting the flag.
Imports System.ComponentModel

Imports Braretix.Gpl.Model.Configuration.IP

Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Forms

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Win.Graphics.TrendLog
Public Class BacnetIPPidLoopControlHelper
    Implements IPidControlHelper


    Private m_Application As GplApplication
    Private m_PidLoopConfigurator As PropertyContainerDynamicUI
    Private m_PidResource As BacnetIPPidResource
    ''' <summary>
    ''' These resource references are resolved only in the constructor; ReadData and the setpoint
    ''' methods use these cached objects.
    ''' </summary>
    Private m_InputResource As BacnetIPPidAnalogValueResource
    Private m_SetpointResource As BacnetIPPidAnalogValueResource
    Private m_OutputResource As BacnetIPPidAnalogValueResource


    Public ReadOnly Property Application As GplApplication Implements IPidControlHelper.Application
        Get
            Return m_Application
        End Get
    End Property

    Public ReadOnly Property Control As System.Windows.Forms.Control Implements IPidControlHelper.Control
        Get
            Return m_PidLoopConfigurator
        End Get
    End Property

    Public ReadOnly Property PidResource As AdvancedConfigurableResource Implements IPidControlHelper.PidResource
        Get
            Return m_PidResource
        End Get
    End Property


    Public Sub New(ByVal owner As GplApplication, ByVal value As BacnetIPPidResource)
        m_Application = owner
        m_PidResource = value
        m_InputResource = m_PidResource.GetInputResource()
        m_SetpointResource = m_PidResource.GetSetpointResource()
        m_OutputResource = m_PidResource.GetOutputResource()

        m_PidLoopConfigurator = New PropertyContainerDynamicUI()
        ' DirectCast throws InvalidCastException if the PID resource does not implement
        ' IObjectPropertyContainer.
        m_PidLoopConfigurator.PropertyContainer = DirectCast(value, IObjectPropertyContainer)
        m_PidLoopConfigurator.Dock = DockStyle.Fill
    End Sub

    Public Function ReadData() As PidData Implements IPidControlHelper.ReadData
        Dim propInput As New ObjectPropertyReference(m_InputResource.GetObjectIdentifier(), PropertyIdentifier.PresentValue)
        Dim propSetpoint As New ObjectPropertyReference(m_SetpointResource.GetObjectIdentifier(), PropertyIdentifier.PresentValue)
        Dim propOutput As New ObjectPropertyReference(m_OutputResource.GetObjectIdentifier(), PropertyIdentifier.PresentValue)
        ' A single request reads all three values, and the result is indexed with the same
        ' reference objects that were passed in.
        Dim result = (Application.DevicePlatform.Device).GetService(Of IBacnetService)().ReadObjectProperties(New ObjectPropertyReference() {propInput, propSetpoint, propOutput})
        Dim input As Single = GetPropertyDataAsSingle(result(propInput))
        Dim setpoint As Single = GetPropertyDataAsSingle(result(propSetpoint))
        Dim output As Single = GetPropertyDataAsSingle(result(propOutput))
        Return New PidData(input, setpoint, output)
    End Function

    ''' <summary>
    ''' Any value that cannot be converted, such as a non-numeric string, becomes Single.NaN. A
    ''' Nothing value converts to 0 rather than NaN, because VB converts Nothing to the default of a
    ''' value type.
    ''' </summary>
    Public Function GetPropertyDataAsSingle(readPropertyData As Object) As Object
        Dim result As Single
        Try
            result = CType(readPropertyData, Single)
        Catch ex As Exception
            result = Single.NaN
        End Try

        Return result
    End Function

    Public Sub OverrideSetpoint(ByVal value As Single) Implements IPidControlHelper.OverrideSetpoint
        Dim bacnetService As IBacnetService = Application.DevicePlatform.Device.GetService(Of IBacnetService)()
        Dim setpointId As ObjectIdentifier = m_SetpointResource.GetObjectIdentifier()
        ' OutOfService is written first, which under BACnet detaches PresentValue from its normal
        ' source so the value written next stays in place. If the second write fails, the object
        ' stays out of service.
        bacnetService.WriteObjectProperty(setpointId, PropertyIdentifier.OutOfService, True)
        bacnetService.WriteObjectProperty(setpointId, PropertyIdentifier.PresentValue, value)
    End Sub

    Public Sub ReturnSetpointToAuto() Implements IPidControlHelper.ReturnSetpointToAuto
        Dim bacnetService As IBacnetService = Application.DevicePlatform.Device.GetService(Of IBacnetService)()
        Dim setpointId As ObjectIdentifier = m_SetpointResource.GetObjectIdentifier()
        ' Only the OutOfService flag is cleared. PresentValue is not rewritten, so the object
        ' returns to taking its value from its own source.
        bacnetService.WriteObjectProperty(setpointId, PropertyIdentifier.OutOfService, False)
    End Sub
End Class
