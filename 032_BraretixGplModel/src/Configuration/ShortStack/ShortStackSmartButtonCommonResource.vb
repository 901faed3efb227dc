' Holds the settings shared by SmartButton resources on a ShortStack device: the name and type of
' the nvoSmrtButton output variable and its send-time configuration properties.
' InitializeProperties creates CovPeriod and CovMinSendTime with defaults of 600 and 10, and
' InternalSetupResource then binds them to that variable's SCPTmaxSendTime and SCPTminSendTime
' configuration properties and sets their formats from the device's program id.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Boards.Common.Components.Shortstack

Namespace Configuration.ShortStack

    <Serializable()>
    <ComponentModel.Description("SmartButton Common")>
    <IncludeInStatistics(False)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
    <ResourceConfigurationInfo("SmartButtonCommon")>
    Public Class ShortStackSmartButtonCommonResource
        Inherits ShortStackCommonResource

        Implements INetworkVariableStatusResource

        ''' <summary>
        ''' Each network variable carries one value, so this group size and NumberOfValuesPerNV both
        ''' equal 1.
        ''' </summary>
        Public Const NumberOfValuesPerGroup As Integer = 1
        Public ReadOnly Property NumberOfValuesPerNV As Integer Implements INetworkVariableStatusResource.NumberOfValuesPerNV
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property CovPeriod As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovPeriod
            Get
                Return DirectCast(Properties("CovPeriod"), DrfConfigurationProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty Implements INetworkVariableStatusResource.CovMinSendTime
            Get
                Return DirectCast(Properties("CovMinSendTime"), DrfConfigurationProperty)
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))

            ' Defaults are set here, before InternalSetupResource binds or formats these
            ' properties.
            CovPeriod.Value = 600
            CovMinSendTime.Value = 10
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Both binding paths embed GetCommonVariableName, giving paths such as
            ' NetworkVariables:ProgrammaticName=nvoSmrtButton, so changing that name moves both
            ' bindings.
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", GetCommonVariableName())))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", GetCommonVariableName())))

            ' Unlike the PID resource, this setup dereferences DevicePlatform directly, so it
            ' needs a device platform to be present.
            Dim lons As Network.Data.Lon.ILonService = DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()

            CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", lons.ProgramId)
            CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", lons.ProgramId)
        End Sub

        Public Function GetCommonVariableName() As String Implements INetworkVariableStatusResource.GetCommonVariableName
            Return "nvoSmrtButton"
        End Function

        ''' <summary>
        ''' Private implementation, so callers reach the format string only through
        ''' INetworkVariableStatusResource.
        ''' </summary>
        Private Function GetCommonVariableFormat() As String Implements INetworkVariableStatusResource.GetCommonVariableFormat
            Return "UNVT_smrtButton"
        End Function

    End Class

End Namespace
