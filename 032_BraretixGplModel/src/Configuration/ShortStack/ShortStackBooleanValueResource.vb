' Represents one Boolean point on a ShortStack platform whose value and manual flag are fields of
' a network variable shared by a group of points. Index picks both the group (Index \ 124), which
' names a common resource created through ResourceManager, and the field within the group (Index
' Mod 124). The common resource supplies the variable's programmatic name, its format string and
' the send timing properties. Read, IsManual and GetValueNode look up that variable on the device,
' apply the program's type format, and then index into its root fields. Write is delegated to
' ShortStackObjectResourceModifyHelper.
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
    <ComponentModel.Description("Boolean Value")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("BooleanValue")>
    <PointTypeId(16)>
    Public Class ShortStackBooleanValueResource
        Inherits ShortStackObjectValueResource
        Implements IShortStackCommonResource
        Implements ICommonResourceAssociation

        ''' <summary>
        ''' Send timing belongs to the common resource, so a change here affects every point in the
        ''' group.
        ''' </summary>
        Public Overrides ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovMinSendTime
            End Get
        End Property

        ''' <summary>
        ''' Like CovMinSendTime, this comes from the shared common resource rather than from this
        ''' point's own property.
        ''' </summary>
        Public Overrides ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovPeriod
            End Get
        End Property

        ''' <summary>
        ''' GetNetworkVariable looks up the variable by this name, so every point whose Index falls
        ''' in the same group of 124 reads the same network variable.
        ''' </summary>
        Public ReadOnly Property OutputVariableName As String
            Get
                Return GetCommonResource().GetCommonVariableName()
            End Get
        End Property

        ''' <summary>
        ''' GetNetworkVariable passes this format string to TypeFormatInfo when it reformats the
        ''' variable.
        ''' </summary>
        Public ReadOnly Property OutputVariableFormat As String
            Get
                Return GetCommonResource().GetCommonVariableFormat()
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As ModifiableValueType
            Get
                Return ModifiableValueType.Boolean
            End Get
        End Property

        ''' <summary>
        ''' Index sets both the group and the field. For example, Index 250 uses common resource 2,
        ''' value field 2 and manual flag field 126.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
            ' Only the index constructor assigns a BooleanFormat; the deserialization constructor
            ' does not.
            ResourceFormat = New BooleanFormat
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Must follow MyBase.InitializeProperties, which creates DefaultValue as a 32-bit
            ' real.
            DefaultValue.Type = ScalarPropertyType.SignedInteger8Bits
        End Sub

        ''' <summary>
        ''' The group's common resource is configured before the base class configures this point.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            GetCommonResource().ConfigureDevice(platform)
            MyBase.InternalConfigureDevice(platform)
        End Sub


        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            'Check DefaultValue
            If DefaultValue.Value <> 0 AndAlso DefaultValue.Value <> 1 Then
                DefaultValue.Value = 1
                DefaultValue.Save()
            End If

            ' Negative indexes get no association with a common resource.
            If Index >= 0 Then
                ' The relation ties this point to its group's common resource.
                ResourceManager.AddRelation(Me, GetCommonResource(), ResourceRelationshipType.Association)
            End If
        End Sub

        ''' <summary>
        ''' Example: Index 130 gives 130 \ 124 = 1, so the point uses common resource 1 and field
        ''' 130 Mod 124 = 6. VB integer division truncates toward zero, so indexes -1 to -123 would
        ''' map to group 0.
        ''' </summary>
        Friend Function GetCommonResource() As ShortStackBooleanValueCommonResource
            ' The divisor 124 must match the Mod 124 used for field offsets, or a point reads
            ' another group's field.
            Return DirectCast(ResourceManager.CreateInactiveResource(GetType(ShortStackBooleanValueCommonResource), Index \ 124), ShortStackBooleanValueCommonResource)
        End Function

        ''' <summary>
        ''' Reports the group's variable name as the name of the associated common resource.
        ''' </summary>
        Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            Return GetCommonResource().GetCommonVariableName()
        End Function

        Public Overrides Sub Write(value As Double, modeIsManual As Boolean)
            ' DevicePlatform must be a ShortStackPlatform. DirectCast throws InvalidCastException
            ' for any other platform type.
            ShortStackObjectResourceModifyHelper.Write(DirectCast(Me.DevicePlatform, ShortStackPlatform), Me, value, modeIsManual)
        End Sub

        Public Overrides Function Read(forceRefresh As Boolean) As Object
            Dim nv As INetworkVariable = GetNetworkVariable()

            ' Without forceRefresh, no Refresh call is made before the field is read.
            If forceRefresh Then
                CType(nv, ILonDataObject).Refresh()
            End If

            ' The first 124 fields hold values. Fields 124 to 247 hold the matching manual flags.
            Dim offset As Integer = Index Mod 124

            ' The value is returned as whatever Object the field property holds. It is not
            ' converted to Boolean here.
            Return CType(CType(nv, ILonDataObject).RootFieldNode.Nodes(offset), [Shared].Properties.ObjectProperty).Value
        End Function

        Public Overrides Function IsManual(forceRefresh As Boolean) As Boolean
            Dim nv As INetworkVariable = GetNetworkVariable()

            If forceRefresh Then
                CType(nv, ILonDataObject).Refresh()
            End If

            ' Manual flags sit 124 fields after their values. Example: Index 3 reads field 127.
            Dim offset As Integer = (Index Mod 124) + 124

            ' Convert.ToBoolean maps any nonzero numeric field value to True and zero to False.
            Return Convert.ToBoolean(CType(CType(nv, ILonDataObject).RootFieldNode.Nodes(offset), [Shared].Properties.ObjectProperty).Value)
        End Function

        ''' <summary>
        ''' Each call repeats the lookup and the format change, so every Read, IsManual and
        ''' GetValueNode call does both.
        ''' </summary>
        Public Overrides Function GetNetworkVariable() As INetworkVariable
            Dim lons As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
            ' The variable is found by programmatic name among the "Program" LonMark object's
            ' network variables.
            Dim nv As INetworkVariable = CType(lons.LonMarkObjects("Program").GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & OutputVariableName, False), INetworkVariable)

            ' Fields are only indexed by position after the variable is given the program's type
            ' format.
            CType(nv, ILonDataObject).ChangeFormat(New Network.Data.Lon.TypeFormatInfo(OutputVariableFormat, Drf.FileScope.First, lons.ProgramId))

            Return nv
        End Function

        ''' <summary>
        ''' Returns the same value field that Read uses, without a refresh.
        ''' </summary>
        Private Function GetValueNode() As Drf.TreeNodeBase Implements IShortStackCommonResource.GetValueNode
            Dim offset As Integer = Index Mod 124

            Return CType(GetNetworkVariable(), ILonDataObject).RootFieldNode.Nodes(offset)
        End Function
    End Class

End Namespace
