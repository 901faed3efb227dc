' Exposes a VAV actuator's position feedback as a read-only resource that reads its value straight
' from the device's LON network variable. GetNetworkVariable looks up the actuator's LonMark
' object by name, finds the position variable by programmatic name and switches it to the
' SNVT_lev_percent type before returning it. GetValue and GetFormattedValue repeat that lookup on
' every call, so nothing is cached. Formatting uses a lazily created percent engineering-units
' format, and the actuator link is persisted by hand under "m_Actuator".
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    <Serializable(), DefaultResourceMode(ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed), ComponentModel.Description("VAV Actuator Position")>
    Public Class ShortStackVavActuatorPositionResource
        Inherits ShortStackResource
        Implements IPresentValueHolder

#Region "Attributes"
        ''' <summary>
        ''' Not included in default field serialization; the custom GetObjectData and SetObjectData
        ''' carry it explicitly.
        ''' </summary>
        <NonSerialized()>
        Private m_Actuator As ShortStackVavActuatorResource

#End Region

#Region "Properties"
        Public ReadOnly Property Actuator() As ShortStackVavActuatorResource
            Get
                Return m_Actuator
            End Get
        End Property

        Public ReadOnly Property LmoName As String
            Get
                Return Actuator.LmoName
            End Get
        End Property

        Public ReadOnly Property NetworkVariableName As String
            Get
                ' Takes the actuator's position variable rather than its control variable, which
                ' the command resource uses.
                Return Actuator.PositionNetworkVariableName
            End Get
        End Property

        ''' <summary>
        ''' Reads return the class's Description text, "VAV Actuator Position"; assignments have no
        ''' effect.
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
            UpdateResourceFormat()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function GetDefaultNameToDisplay() As String
            Return String.Format("{0} {1}", GetDefaultName(), 1)
        End Function

        Private Function GetDefaultName() As String
            Return DirectCast(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute).Description
        End Function

        Public Function GetNetworkVariable() As INetworkVariable
            ' Needs Actuator, its DevicePlatform and Device to be set and the device to supply an
            ' ILonService; a Nothing anywhere along that chain throws.
            Dim lonService = Actuator.DevicePlatform.Device.GetService(Of ILonService)()
            ' Builds a query string such as "NetworkVariables:ProgrammaticName=" plus the
            ' actuator's position variable name. The direct casts throw if the LonMark object or
            ' the query result is not of the expected interface type.
            Dim nv As INetworkVariable = CType(CType(lonService.LonMarkObjects(LmoName), ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & NetworkVariableName, False), INetworkVariable)
            ' Re-applies the percent type on every lookup so Value is always read in that format,
            ' using the first matching type file for the service's program ID.
            CType(nv, ILonDataObject).ChangeFormat(New TypeFormatInfo("SNVT_lev_percent", FileScope.First, lonService.ProgramId))
            Return nv
        End Function

        Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
            Return CType(GetNetworkVariable(), ILonDataObject).Value
        End Function

        Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
            ' CSng converts the raw variable value and throws if it is not numeric.
            Dim value As Single = CSng(IPresentValueHolder_GetValue())
            ' The constructor and GetFormat both fill ResourceFormat; the CStr branch only runs on
            ' an instance where neither has done so, and it formats the number without units.
            If ResourceFormat IsNot Nothing Then
                Return ResourceFormat.GetFormattedText(value, Actuator.Project)
            Else
                Return CStr(value)
            End If
        End Function

        Private Function IPresentValueHolder_GetFormat() As PortFormat Implements IPresentValueHolder.GetFormat
            UpdateResourceFormat()
            Return ResourceFormat
        End Function

        ''' <summary>
        ''' Lazy and idempotent, so a format that is already set is kept.
        ''' </summary>
        Private Sub UpdateResourceFormat()
            If ResourceFormat Is Nothing Then
                ResourceFormat = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Percent)
            End If
        End Sub

#End Region

#Region "Brute copy (for performance)"
        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("m_Actuator", m_Actuator)
        End Sub

        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            ' Reads back the key that GetObjectData writes; both strings must match.
            SerializationTools.TryGetElementInSerializationInfo(info, "m_Actuator", m_Actuator)
        End Sub
#End Region
    End Class

End Namespace
