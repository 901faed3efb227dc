' Exposes the actuator's damper-command object as a resource. Its name, type and visibility come
' from the actuator's ActuatorSetpoint. Its identifier, object type and priority-table flag come
' from the actuator itself. The present value is read from the device as a Single through the
' BACnet service. The display format is rebuilt from the setpoint's engineering unit whenever it
' is asked for, during construction and in RefreshProperties.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.CompilerServices
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data.Diagnostics
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services

Namespace Configuration.Bacnet
    <Serializable()>
    <Description("VAV Actuator Command")>
    <DefaultResourceMode(ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
    Public Class BacnetVavActuatorCommandResource
        Inherits BacnetObjectResource
        ''' <summary>
        ''' Used only in the default display name, giving "VAV Actuator Command 7".
        ''' </summary>
        Public Const DamperObjectInstance As Integer = 7


        ''' <summary>
        ''' Marked NonSerialized, yet GetObjectData writes it explicitly under "m_Actuator" and
        ''' SetObjectData reads it back under the same key.
        ''' </summary>
        <NonSerialized()>
        Private m_Actuator As BacnetVavActuatorResource
        Public ReadOnly Property Actuator As BacnetVavActuatorResource
            Get
                Return m_Actuator
            End Get
        End Property
        ''' <summary>
        ''' The actuator-backed members dereference Actuator directly. IPresentValueHolder_GetValue
        ''' is the only member here that checks for a missing actuator, returning an empty string.
        ''' </summary>
        Public ReadOnly Property DefaultValue As ScalarProperty
            Get
                Return Actuator.DefaultValue
            End Get
        End Property

        Public ReadOnly Property ActuatorSetpoint As BacnetObjectParametersProperty
            Get
                Return Actuator.ActuatorSetpoint
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return ActuatorSetpoint.ObjectName
            End Get
        End Property
        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return ActuatorSetpoint.ObjectType
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return ActuatorSetpoint.Visible
            End Get
        End Property


        ''' <summary>
        ''' AutomaticRename is switched off here and is on only inside RefreshProperties.
        ''' </summary>
        Public Sub New(ByVal index As Integer, ByVal value As BacnetVavActuatorResource)
            MyBase.New(index)

            AutomaticRename = False
            m_Actuator = value

            UpdateResourceFormat()
        End Sub

        ''' <summary>
        ''' Leaves m_Actuator to be restored by SetObjectData.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Recomputes the format, then raises a change event for ObjectName. AutomaticRename is
        ''' switched on only for the duration of the event.
        ''' </summary>
        Public Sub RefreshProperties()
            AutomaticRename = True

            UpdateResourceFormat()

            OnResourcePropertyChanged(New ResourcePropertyChangedEventArgs(Me, ObjectName))

            AutomaticRename = False
        End Sub

        Protected Overrides Function IPresentValueHolder_GetValue() As Object
            If Actuator Is Nothing Then
                Return String.Empty
            End If
            ' Reads PresentValue of the damper-command object on the actuator's device, converted
            ' to Single.
            Return Actuator.DevicePlatform.Device.GetService(Of IBacnetService)().ReadObjectProperty(GetObjectIdentifier(), PropertyIdentifier.PresentValue, GetType(Single))
        End Function

        Public Overrides Function GetObjectType() As BacnetObjectType
            Return Actuator.GetObjectType()
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            Return Actuator.GetDamperCommandObjectIdentifier()
        End Function

        Public Overrides Function HasPriorityTable() As Boolean
            Return Actuator.HasPriorityTable()
        End Function

        ''' <summary>
        ''' NoUnits clears the format. Otherwise a new EngineeringUnitsFormat is made when there is
        ''' none, or when the current one holds a unit id other than the setpoint's. A format of any
        ''' other type is left as it is.
        ''' </summary>
        Private Sub UpdateResourceFormat()
            If ActuatorSetpoint.ObjectUnit.Value = EngineeringUnits.NoUnits Then
                ResourceFormat = Nothing
            ElseIf ResourceFormat Is Nothing OrElse (TypeOf (ResourceFormat) Is EngineeringUnitsFormat AndAlso DirectCast(ResourceFormat, EngineeringUnitsFormat).Units.Id <> ActuatorSetpoint.ObjectUnit.Value) Then
                ResourceFormat = New EngineeringUnitsFormat(CType(ActuatorSetpoint.ObjectUnit.Value, EngineeringUnits))
            End If
        End Sub

        Protected Overrides Function IPresentValueHolder_GetFormat() As PortFormat
            ' Refreshed first so a unit changed since the last call is reflected in the returned
            ' format.
            UpdateResourceFormat()
            Return ResourceFormat
        End Function


        Public Overrides Function GetDefaultNameToDisplay() As String
            ' Reads the Description attribute declared directly on the runtime type, not an
            ' inherited one.
            Dim descriptionAttr As DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType, GetType(DescriptionAttribute), False), DescriptionAttribute)
            Return String.Format("{0} {1}", descriptionAttr.Description, DamperObjectInstance)
        End Function

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("m_Actuator", m_Actuator)
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)
            SerializationTools.TryGetElementInSerializationInfo(info, "m_Actuator", m_Actuator)
        End Sub
    End Class

End Namespace
