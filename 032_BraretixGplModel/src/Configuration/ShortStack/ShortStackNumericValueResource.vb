' Exposes one numeric value slot of a ShortStack device as a resource whose data lives inside a
' shared network variable. Seven consecutive indexes share one
' ShortStackNumericValueCommonResource, picked by Index \ 7, which supplies the variable's name,
' format and COV timing properties; the slot's position inside that variable is Index Mod 7. Reads
' find the output variable through the device's ILonService, reapply its format, optionally
' refresh it, then take the value node at that offset or the manual flag seven nodes further on.
' Writes go through ShortStackObjectResourceModifyHelper with the ShortStack platform.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace Configuration.ShortStack

    <Serializable()>
    <ComponentModel.Description("Numeric Value")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("NumericValue")>
    <PointTypeId(8)>
    Public Class ShortStackNumericValueResource
        Inherits ShortStackObjectValueResource
        Implements IShortStackCommonResource
        Implements ICommonResourceAssociation


        ''' <summary>
        ''' Both COV timings are not stored here but taken from the common resource for this slot's
        ''' group of seven.
        ''' </summary>
        Public Overrides ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovMinSendTime
            End Get
        End Property

        Public Overrides ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovPeriod
            End Get
        End Property

        ''' <summary>
        ''' Used by GetNetworkVariable to find the variable, while OutputVariableFormat is reapplied
        ''' to it on each lookup.
        ''' </summary>
        Public ReadOnly Property OutputVariableName As String
            Get
                Return GetCommonResource().GetCommonVariableName()
            End Get
        End Property

        Public ReadOnly Property OutputVariableFormat As String
            Get
                Return GetCommonResource().GetCommonVariableFormat()
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As ModifiableValueType
            Get
                Return ModifiableValueType.Numeric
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
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Only non-negative indexes are linked to their common resource as an association.
            If Index >= 0 Then
                ResourceManager.AddRelation(Me, GetCommonResource(), ResourceRelationshipType.Association)
            End If
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            ' The common resource is configured on the platform before the base class configures
            ' this slot.
            GetCommonResource().ConfigureDevice(platform)
            MyBase.InternalConfigureDevice(platform)
        End Sub

        Friend Function GetCommonResource() As ShortStackNumericValueCommonResource
            ' Integer division groups indexes in sevens: indexes 0 to 6 map to common index 0, and
            ' index 9 maps to common index 1.
            Return DirectCast(ResourceManager.CreateInactiveResource(GetType(ShortStackNumericValueCommonResource), Index \ 7), ShortStackNumericValueCommonResource)
        End Function

        Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            Return GetCommonResource().GetCommonVariableName()
        End Function

        Public Overrides Sub Write(value As Double, modeIsManual As Boolean)
            ShortStackObjectResourceModifyHelper.Write(DirectCast(Me.DevicePlatform, ShortStackPlatform), Me, value, modeIsManual)
        End Sub

        Public Overrides Function Read(forceRefresh As Boolean) As Object
            Dim nv As INetworkVariable = GetNetworkVariable()

            If forceRefresh Then
                CType(nv, ILonDataObject).Refresh()
            End If

            ' Position of this slot among the variable's root field nodes, so index 9 reads node
            ' 2.
            Dim offset As Integer = Index Mod 7

            Return CType(CType(nv, ILonDataObject).RootFieldNode.Nodes(offset), [Shared].Properties.ObjectProperty).Value
        End Function

        Public Overrides Function IsManual(forceRefresh As Boolean) As Boolean
            Dim nv As INetworkVariable = GetNetworkVariable()

            If forceRefresh Then
                CType(nv, ILonDataObject).Refresh()
            End If

            ' Manual flags follow the seven value nodes, so index 9 reads node 2 + 7 = 9 and
            ' converts it to Boolean.
            Dim offset As Integer = (Index Mod 7) + 7

            Return Convert.ToBoolean(CType(CType(nv, ILonDataObject).RootFieldNode.Nodes(offset), [Shared].Properties.ObjectProperty).Value)
        End Function

        Public Overrides Function GetNetworkVariable() As INetworkVariable
            Dim lons As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
            ' Looks up the Program LonMark object's network variable whose programmatic name
            ' equals the common resource's variable name.
            Dim nv As INetworkVariable = CType(lons.LonMarkObjects("Program").GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & OutputVariableName, False), INetworkVariable)

            ' Each lookup resets the variable's format to the common resource's format, scoped to
            ' the first file and the device's program id, before any field node is read.
            CType(nv, ILonDataObject).ChangeFormat(New Network.Data.Lon.TypeFormatInfo(OutputVariableFormat, Drf.FileScope.First, lons.ProgramId))

            Return nv
        End Function

        Private Function GetValueNode() As Drf.TreeNodeBase Implements IShortStackCommonResource.GetValueNode
            ' Same offset as Read, but returns the node itself for IShortStackCommonResource
            ' callers.
            Dim offset As Integer = Index Mod 7

            Return CType(GetNetworkVariable(), ILonDataObject).RootFieldNode.Nodes(offset)
        End Function


    End Class

End Namespace
