' Holds the settings shared by every multi-sensor object on a ShortStack device: a change-of-value
' maximum and minimum send time, kept as two DRF configuration properties. InitializeProperties
' creates the two properties and gives them defaults. InternalSetupResource then binds each one to
' a configuration property of the shared output variable in the device's Program object, and gives
' it a type format taken from the program id. The interface members give the fixed name and format
' of that shared output variable, which sensor resources use to find and decode it.
Imports System
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.ShortStack

    <Serializable()>
    <IncludeInStatistics(False)>
    <System.ComponentModel.Description("MultiSensor Common")>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
    Public Class ShortStackMultiSensorCommonResource
        Inherits ShortStackCommonResource
        Implements INetworkVariableStatusResource

        ''' <summary>
        ''' Reported through NumberOfValuesPerNV. In ShortStackMultiSensorResource.Read, a value of
        ''' 1 makes Index Mod Min(limit, 1) equal 0 for any index, so every sensor lands in the
        ''' first slot.
        ''' </summary>
        Public Const NumberOfValuesPerGroup As Integer = 1

#Region " Constructor(s) "

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Public Properties "

        Public ReadOnly Property NumberOfValuesPerNV As Integer Implements INetworkVariableStatusResource.NumberOfValuesPerNV
            Get
                Return NumberOfValuesPerGroup
            End Get
        End Property

        Public ReadOnly Property CovPeriod As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovPeriod
            Get
                Return CType(Properties("CovPeriod"), DrfConfigurationProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovMinSendTime
            Get
                Return CType(Properties("CovMinSendTime"), DrfConfigurationProperty)
            End Get
        End Property

#End Region

#Region " Protected Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Both properties must be added to Properties before the next lines, because the
            ' CovPeriod and CovMinSendTime getters look them up there by name.
            Properties.Add(New DrfConfigurationProperty(Me, NameOf(CovPeriod)))
            Properties.Add(New DrfConfigurationProperty(Me, NameOf(CovMinSendTime)))
            ' Default values. The unit they are read in comes from the Format set later in
            ' InternalSetupResource.
            CovPeriod.Value = 600
            CovMinSendTime.Value = 10
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' The binding path goes from the Program object, to the variable named by
            ' GetCommonVariableName, to the SCPTmaxSendTime property. Changing that name moves
            ' both bindings.
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, $"LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={GetCommonVariableName()}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime"))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, $"LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={GetCommonVariableName()}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime"))

            ' Needs the device to offer an ILonService, since its ProgramId scopes the type
            ' lookups below.
            Dim lonService As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
            CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
            CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
        End Sub

#End Region

#Region " INetworkVariableStatusResource Implementation "

        Public Function GetCommonVariableName() As String Implements INetworkVariableStatusResource.GetCommonVariableName
            Return "nvoMultiSensr"
        End Function

        ''' <summary>
        ''' Private, but still reachable through INetworkVariableStatusResource.
        ''' ShortStackMultiSensorResource.GetCommonNetworkVariable calls it that way to apply the
        ''' variable's format.
        ''' </summary>
        Private Function GetCommonVariableFormat() As String Implements INetworkVariableStatusResource.GetCommonVariableFormat
            Return "UNVT_multiSensor"
        End Function

#End Region

    End Class

End Namespace
