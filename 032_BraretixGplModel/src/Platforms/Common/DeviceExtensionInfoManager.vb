Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Platforms.Common
    ''' <summary>
    ''' Base class of a device extension info manager that uses a active device template.
    ''' </summary>
    Public MustInherit Class DeviceExtensionInfoManager

#Region "Fields - Constants"

        ''' <summary>
        ''' Representation of a empty model type as a hex number.
        ''' </summary>
        Public EmptyModelType As String = "0000000000000000"

        ''' <summary>
        ''' Hex extensions values size in byte per extension.
        ''' </summary>
        Public ExtensionsInfoByteSize As Int32 = 28

#End Region

#Region "Fields"

        ''' <summary>
        ''' Reference to the platform of this manager.
        ''' </summary>
		Private m_Platform As Platform

        ''' <summary>
        ''' Indicate if the platform is a legacy service platform.
        ''' </summary>
        Private m_LegacyService As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reference to the platform of this manager.
        ''' </summary>
        Public ReadOnly Property Platform() As Platform
            Get
                Return m_Platform
            End Get
        End Property

        ''' <summary>
        ''' Indicate if the platform is a legacy service platform.
        ''' </summary>
        Protected Property LegacyService() As Boolean
            Get
                Return m_LegacyService
            End Get
            Set(ByVal value As Boolean)
                m_LegacyService = value
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceExtensionInfoManager"/>.
        ''' </summary>
        ''' <param name="platform">
        ''' The platform of the manager.
        ''' </param>
        Protected Sub New(ByVal platform As Platform)

            'Set the platform
            Me.m_Platform = platform

        End Sub

#End Region

#Region "Methods - Interface"

        ''' <summary>
        ''' Gets all possible device extension info.
        ''' </summary>
        ''' <returns>Returns a list of all possible device extension info.</returns>
        Public MustOverride Function GetAllDeviceExtensionInfo() As List(Of DeviceExtensionInfo)

        ''' <summary>
        ''' Gets all possible device extensions info of a specific type.
        ''' </summary>
        ''' <returns>Returns the list of device extensions of a specific type.</returns>
        Public MustOverride Function GetDeviceExtensionInfo(extensionType As DeviceExtensionType) As List(Of DeviceExtensionInfo)

#End Region

#Region "Methods Protected"

        ''' <summary>
        ''' Retrieve the total number of device extension (of a specific type) that can be allocated on the device.
        ''' </summary>
        ''' <param name="deviceExtensionType">The type of device extension to look for.</param>
        ''' <returns>Returns the allocated number of device extension.</returns>
        Protected Function GetNumberOfSupportedDeviceExtension(deviceExtensionType As DeviceExtensionType) As Integer

            'Retrieve the correct component definition
            Dim supportsDeviceTemplate = CType(Platform, ISupportsDeviceTemplate)
            ' The CType above throws InvalidCastException when the platform does not implement
            ' ISupportsDeviceTemplate, so this count is only available on platforms that carry a
            ' device template.
            Select Case deviceExtensionType

                ' The string keys are looked up in the active device template, so they have to
                ' match its component names exactly; ComSensor is counted under the
                ' "SmartVueModule" component.
                Case DeviceExtensionType.ComSensor
                    Return supportsDeviceTemplate.DeviceTemplate.GetComponentMaximumQuantity("SmartVueModule")

                Case DeviceExtensionType.LightAndSunblind
                    Return supportsDeviceTemplate.DeviceTemplate.GetComponentMaximumQuantity("LightAndSunblindModule")

                Case DeviceExtensionType.MultiSensor
                    Return supportsDeviceTemplate.DeviceTemplate.GetComponentMaximumQuantity("MultiSensor")

                ' RemoteIO is the only case looked up by component class instead of by component
                ' name.
                Case DeviceExtensionType.RemoteIO
                    Return supportsDeviceTemplate.DeviceTemplate.GetComponentMaximumQuantity(GetType(ExtendedIOComponent))

                Case DeviceExtensionType.DisplayX50
                    Return supportsDeviceTemplate.DeviceTemplate.GetComponentMaximumQuantity("LcdConfig")

                Case DeviceExtensionType.GenericExtension
                    Return supportsDeviceTemplate.DeviceTemplate.GetComponentMaximumQuantity("GenericExtension")

                ' Extension types with no template component report zero supported extensions
                ' instead of throwing.
                Case Else
                    Return 0

            End Select

        End Function

#End Region

    End Class

End Namespace
