' Exposes a VAV actuator's command point as a separate resource by passing every value, name and
' network-variable request through to the linked ShortStackVavActuatorResource. The class keeps no
' value of its own: reads, writes, manual-mode checks and formatted text all come from the
' actuator, so Actuator must be set before any of them is used. Only the display format is local;
' it is created lazily as a percent engineering-units format and reused afterwards. The actuator
' link is saved and restored explicitly by GetObjectData and SetObjectData under the key
' "m_Actuator".
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    <Serializable()> <DefaultResourceMode(ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed), ComponentModel.Description("VAV Actuator Command")>
    Public Class ShortStackVavActuatorCommandResource
        Inherits ShortStackResource
        Implements INetworkVariableModifiableValue, IPresentValueHolder, IExplicitNetworkObjectFunction, IUnitHolder
#Region "Attributes"
        ''' <summary>
        ''' Excluded from default field serialization; GetObjectData and SetObjectData carry it by
        ''' hand instead. Every delegating member dereferences it, so a Nothing link makes those
        ''' members throw NullReferenceException.
        ''' </summary>
        <NonSerialized()>
        Private m_Actuator As ShortStackVavActuatorResource

#End Region

#Region "Properties"
        Public ReadOnly Property Actuator As ShortStackVavActuatorResource
            Get
                Return m_Actuator
            End Get
        End Property

        Public ReadOnly Property LmoName As String Implements INetworkObjectFunction.LmoName
            Get
                Return Actuator.LmoName
            End Get
        End Property

        Public ReadOnly Property NetworkVariableName As String Implements IExplicitNetworkObjectFunction.NetworkVariableName
            Get
                ' The command resource uses the actuator's control variable, while the position
                ' resource uses its position variable.
                Return Actuator.ControlNetworkVariableName
            End Get
        End Property

        Public ReadOnly Property DefaultValue As ScalarProperty Implements IUnitHolder.DefaultValue
            Get
                Return Actuator.DefaultValue
            End Get
        End Property

        Public ReadOnly Property ValueType As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
            Get
                Return ModifiableValueType.Numeric
            End Get
        End Property
        ''' <summary>
        ''' The getter always returns the Description attribute text, "VAV Actuator Command", and
        ''' the setter discards whatever is assigned.
        ''' </summary>
        Public Overrides Property Name As String
            Get
                Return GetDefaultName()
            End Get
            Set
            End Set
        End Property


#End Region

#Region "Public Interface"
        Public Sub New(index As Integer, value As ShortStackVavActuatorResource)
            MyBase.New(index)
            m_Actuator = value
            ' Fills ResourceFormat now so GetFormat and the actuator's formatting start from the
            ' percent format.
            UpdateResourceFormat()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Function GetNetworkVariable() As INetworkVariable Implements IExplicitNetworkObjectFunction.GetNetworkVariable
            Return Actuator.GetControlNetworkVariable()
        End Function

        Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
            ' The cast needs Actuator to implement IPresentValueHolder; otherwise it throws
            ' InvalidCastException.
            Return CType(Actuator, IPresentValueHolder).GetValue()
        End Function

        Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
            Return CType(Actuator, IPresentValueHolder).GetFormattedValue()
        End Function

        Private Function IPresentValueHolder_GetFormat() As PortFormat Implements IPresentValueHolder.GetFormat
            ' Fills the format on first use for instances that did not go through the public
            ' constructor.
            UpdateResourceFormat()
            Return ResourceFormat
        End Function

        Private Sub UpdateResourceFormat()
            ' Only fills an empty format, so a format assigned elsewhere is never overwritten.
            If ResourceFormat Is Nothing Then
                ResourceFormat = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Percent)
            End If
        End Sub

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' Appends a fixed instance number, giving "VAV Actuator Command 1".
            Return String.Format("{0} {1}", GetDefaultName(), 1)
        End Function

        Private Function GetDefaultName() As String
            ' inherit is False, so the Description attribute must sit on the runtime type itself;
            ' a derived class without its own attribute would get Nothing here.
            Return DirectCast(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute).Description
        End Function
        Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
            Return DirectCast(Actuator, INetworkVariableModifiableValue).IsManual(forceRefresh)
        End Function

        Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
            Return DirectCast(Actuator, INetworkVariableModifiableValue).Read(forceRefresh)
        End Function

        ''' <summary>
        ''' Writes go straight to the actuator; this resource keeps no copy of the value or of the
        ''' manual flag.
        ''' </summary>
        Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
            DirectCast(Actuator, INetworkVariableModifiableValue).Write(value, modeIsManual)
        End Sub

#End Region

#Region "Brute copy (for performance)"
        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("m_Actuator", m_Actuator)
        End Sub

        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            ' Restores the actuator link under the same key that GetObjectData writes, so the two
            ' key strings must stay identical.
            SerializationTools.TryGetElementInSerializationInfo(info, "m_Actuator", m_Actuator)
        End Sub
#End Region
    End Class

End Namespace
