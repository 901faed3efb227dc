' Represents one group of seven numeric values that share a single common LON network variable,
' whose name and type name are derived from the resource index. InitializeProperties creates the
' COV period and minimum send time properties with defaults of 600 and 10. InternalSetupResource
' later binds them to the SCPTmaxSendTime and SCPTminSendTime configuration properties of that
' variable, gives them formats tied to the device program ID, and saves them. Setup therefore
' needs InitializeProperties to have run and a device that exposes an ILonService.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack
    <Serializable> _
    <Description("Numeric Value Common")> _
    <IncludeInStatistics(False)> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("NumericValueCommon")> _
    Public Class ShortStackNumericValueCommonResource
        Inherits ShortStackCommonResource

        ''' <summary>
        ''' Number of instances of this variable in each common variable.
        ''' </summary>
        Public Const NumberOfValuesPerGroup As Integer = 7

#Region "Properties"
        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return DirectCast(Me.Properties("CovPeriod"), DrfConfigurationProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return DirectCast(Me.Properties("CovMinSendTime"), DrfConfigurationProperty)
            End Get
        End Property

#End Region

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub


        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
            Me.Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))

            Me.CovPeriod.Value = 600
            Me.CovMinSendTime.Value = 10
        End Sub

        Protected Overrides Sub InternalSetupResource()
            ' Base setup runs first. The binding paths embed the name from GetCommonVariableName,
            ' so changing how names are built changes which device properties get bound.
            MyBase.InternalSetupResource()

            'Add property bindings between COV configuration properties and drf configuration properties
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", Me.GetCommonVariableName)))
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName={0}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", Me.GetCommonVariableName)))

            Dim lonService As ILonService = Me.DevicePlatform.Device.GetService(Of ILonService)()
            ' Both formats are resolved against the program ID that the device's ILonService
            ' reports, so the same SCPT names can map to different definitions on different
            ' programs.
            Me.CovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime", lonService.ProgramId)
            Me.CovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime", lonService.ProgramId)
            Me.CovMinSendTime.Save()
            Me.CovPeriod.Save()
        End Sub

        Public Function GetCommonVariableName() As String
            ' Each index covers seven consecutive 1-based value numbers: index 0 gives nvoVn01_07
            ' and index 2 gives nvoVn15_21. The 00 format pads to two digits only, so numbers from
            ' 100 up print in full.
            Dim minIndex As Integer = Me.Index * NumberOfValuesPerGroup + 1
            Dim maxIndex As Integer = Me.Index * NumberOfValuesPerGroup + NumberOfValuesPerGroup
            Return String.Format("nvoVn{0:00}_{1:00}", minIndex, maxIndex)
        End Function

        Public Function GetCommonVariableFormat() As String
            Dim minIndex As Integer = Me.Index * NumberOfValuesPerGroup + 1
            Dim maxIndex As Integer = Me.Index * NumberOfValuesPerGroup + NumberOfValuesPerGroup
            ' Uses the same range as GetCommonVariableName but without padding, e.g. index 2 gives
            ' UNVT_variable_numf_15to21.
            Return String.Format("UNVT_variable_numf_{0}to{1}", minIndex, maxIndex)
        End Function

    End Class


End Namespace
