Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet

Namespace UIPlatforms.ResourceViewers.Bacnet

    ''' <summary>
    ''' One row of the BACnet SmartVue viewer: one input (ModuleObjectType) of a SmartVue module,
    ''' shown through the BACnet object the module publishes for that input.
    ''' </summary>
    Public Class SmartVueModuleResourceWrapper
        Inherits ResourceWrapper

        Public Sub New(ByVal resource As ResourceUsageInfo)
            MyBase.New(resource)
        End Sub

        Public Property ModuleObjectType As SmartVueInputType

        Private ReadOnly Property ModuleResource As BacnetSmartVueModuleResource
            Get
                Return DirectCast(MyBase.Resource, BacnetSmartVueModuleResource)
            End Get
        End Property

        Public Function GetObjectName() As String
            Return ModuleResource.ModuleObjects(CInt(Me.ModuleObjectType)).ObjectName.Value
        End Function

        ''' <summary>
        ''' A null or empty name is ignored, so a name cannot be cleared here.
        ''' </summary>
        Public Sub SetObjectName(ByVal value As String)
            If String.IsNullOrEmpty(value) Then Return
            ModuleResource.ModuleObjects(CInt(Me.ModuleObjectType)).ObjectName.Value = value
        End Sub

        ''' <summary>
        ''' The format of the module block's output for this input when the first user of the module
        ''' is a SmartVue module block; otherwise the input's usual unit, the temperature following
        ''' the project measurement system.
        ''' </summary>
        Public Function GetObjectFormat() As Shapes.Blocks.PortFormat
            If MyBase.Resource.ResourceUsers.Count > 0 AndAlso TypeOf MyBase.Resource.ResourceUsers(0).User Is Shapes.Blocks.Bacnet.BacnetSmartVueModule Then
                Return DirectCast(MyBase.Resource.ResourceUsers(0).User, Shapes.Blocks.Bacnet.BacnetSmartVueModule).OutputPorts(Me.ModuleObjectType.ToString()).Format
            End If
            Select Case Me.ModuleObjectType
                Case SmartVueInputType.SpaceTemp
                    If MyBase.Resource.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
                        Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.DegreesFahrenheit)
                    End If
                    Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.DegreesCelsius)
                Case SmartVueInputType.Humidity
                    Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.PercentageRelativeHumidity)
                Case SmartVueInputType.CO2
                    Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.PartsPerMillion)
                Case SmartVueInputType.Motion
                    Return New Shapes.Blocks.BooleanFormat()
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the present value of the input's BACnet object from the device. While offline, and
        ''' when the read fails, the text says why instead.
        ''' </summary>
        Public Function GetPresentValue(ByVal application As GplApplication) As Object
            If Not application.DevicePlatform.DeviceIsOnline Then Return "Device is offline"
            Try
                Dim objectIdentifier As ObjectIdentifier = ModuleResource.GetObjectIdentifier(Me.ModuleObjectType)
                Dim value As Single = CSng(application.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService)().ReadObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, GetType(Single)))
                Return GetObjectFormat().GetFormattedText(value, application.ProjectManager.Project)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

End Namespace
