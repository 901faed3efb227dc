' Models the constant points of a ShortStack device as resources whose values live inside shared
' configuration properties. Numeric, enum and boolean constants are stored in groups. A common
' resource owns one array-valued configuration property for a group of 7, 31 or, for booleans, 248
' or a template-supplied number of values. Each individual constant divides its index by the group
' size to find its common resource, and takes the remainder as its element within that property.
' Individual constants reach the common resource through ResourceManager.CreateInactiveResource,
' read or write the device copy through GetConfigurationProperty, refresh before writing and save
' afterwards. The setpoint constant stands alone, with one structured SCPTsetPnts property holding
' six setpoints, defaults written on creation, a format that depends on the measurement system and
' its own binary layout.
Imports System.ComponentModel
Imports System.IO
Imports Braretix.Gpl.Model.Configuration.BacNet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Constants.ShortStack
Imports Braretix.Gpl.Model.Constants.ShortStack.ExposedObjectsCounters
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack

    ''' <summary>
    ''' Holds one group of numeric constants; its single Value property is bound to a configuration
    ''' property whose name carries the range of constant numbers in the group, so index 0 carries 1
    ''' to 7.
    ''' </summary>
    <[Serializable](), Description("Numeric Constant Common")> _
    <IncludeInStatistics(False)> _
    <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("NumericConstantCommon")> _
    Public Class ShortStackNumericConstantCommonResource
        Inherits ShortStackCommonResource

        ''' <summary>
        ''' Group size; ShortStackNumericConstantResource both divides its own index by it and takes
        ''' the remainder, so changing it moves every numeric constant to a different property and
        ''' element.
        ''' </summary>
        Public Const NumberOfValuesPerGroup As Integer = 7

#Region "Properties"

        Public ReadOnly Property Value As DrfConfigurationProperty
            Get
                Return CType(Me.Properties("Value"), DrfConfigurationProperty)
            End Get
        End Property

#End Region

#Region "Ctors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden methods"

        ''' <summary>
        ''' The key "Value" added here must match the key the Value property reads back.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Properties.Add(New DrfConfigurationProperty(Me, "Value"))

        End Sub

        ''' <summary>
        ''' Runs the base setup first, then registers a binding from Value to the query path built
        ''' from the group name, and gives Value a format made of that same name and the device's
        ''' program ID.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Setup binding
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.Value, String.Format("LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName={0}", GetConfigurationPropertyName)))

            'Setup format
            Dim lonService As ILonService = Me.DevicePlatform.Device.GetService(Of ILonService)()
            ' The format key is the same group name as the one in the binding path, so the two
            ' always change together when Index changes.
            Me.Value.Format = New TypeFormatInfo(GetConfigurationPropertyName, lonService.ProgramId)
        End Sub

#End Region

        ''' <summary>
        ''' Runs the same query path as the binding directly against the device's Lon service;
        ''' individual numeric constants reach the device copy of their value through this method.
        ''' </summary>
        Public Function GetConfigurationProperty() As IConfigurationProperty
            Return Me.DevicePlatform.Device.GetService(Of ILonService)().GetObjectFromQuery(String.Format("LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName={0}", GetConfigurationPropertyName()), False)
        End Function

        Public Function GetConfigurationPropertyName() As String

            ' Example: Index 2 gives StartValue 2*7+1 = 15 and EndValue 2*7+7 = 21, so the name is
            ' UCPT_constant_numf_15to21; consecutive groups neither overlap nor leave gaps, since
            ' group k ends at 7k+7 and group k+1 starts at 7k+8.
            Dim StartValue As Integer = (Me.Index * NumberOfValuesPerGroup) + 1
            Dim EndValue As Integer = (Me.Index * NumberOfValuesPerGroup) + NumberOfValuesPerGroup

            Return String.Format("UCPT_constant_numf_{0}to{1}", StartValue, EndValue)
        End Function

        ''' <summary>
        ''' The format key is the name itself, with no measurement-system suffix, unlike the
        ''' setpoint constant.
        ''' </summary>
        Public Function GetConfigurationPropertyFormat() As String

            Return GetConfigurationPropertyName()
        End Function

    End Class
    ''' <summary>
    ''' Uses the same grouping scheme as the numeric common resource, but with 31 values per group
    ''' and names of the form UCPT_constant_enum_StartToEnd.
    ''' </summary>
    <[Serializable](), Description("Enum Constant Common")> _
    <IncludeInStatistics(False)> _
    <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("EnumConstantCommon")> _
    Public Class ShortStackEnumConstantCommonResource
        Inherits ShortStackCommonResource

        ''' <summary>
        ''' Example: an enum constant with Index 40 maps to common index 40 \ 31 = 1 and element 40
        ''' Mod 31 = 9.
        ''' </summary>
        Public Const NumberOfValuesPerGroup As Integer = 31

#Region "Properties"

        Public ReadOnly Property Value As DrfConfigurationProperty
            Get
                Return CType(Me.Properties("Value"), DrfConfigurationProperty)
            End Get
        End Property

#End Region

#Region "Ctors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden methods"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Properties.Add(New DrfConfigurationProperty(Me, "Value"))

        End Sub

        ''' <summary>
        ''' Unlike the numeric class, the format here is built from GetConfigurationPropertyFormat,
        ''' which returns the same string as the name, so both classes end up with the same kind of
        ''' key.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Setup binding
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.Value, String.Format("LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName={0}", GetConfigurationPropertyName)))

            'Setup format
            Me.Value.Format = New TypeFormatInfo(GetConfigurationPropertyFormat, Me.DevicePlatform.Device.GetService(Of ILonService)().ProgramId)
        End Sub

#End Region

        Public Function GetConfigurationProperty() As IConfigurationProperty
            Return Me.DevicePlatform.Device.GetService(Of ILonService)().GetObjectFromQuery(String.Format("LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName={0}", GetConfigurationPropertyName()), False)
        End Function

        Public Function GetConfigurationPropertyName() As String

            ' Index 1 gives StartValue 32 and EndValue 62, so the name is
            ' UCPT_constant_enum_32to62.
            Dim StartValue As Integer = (Me.Index * NumberOfValuesPerGroup) + 1
            Dim EndValue As Integer = (Me.Index * NumberOfValuesPerGroup) + NumberOfValuesPerGroup

            Return String.Format("UCPT_constant_enum_{0}to{1}", StartValue, EndValue)
        End Function

        Public Function GetConfigurationPropertyFormat() As String

            Return GetConfigurationPropertyName()
        End Function


    End Class
    ''' <summary>
    ''' Boolean groups differ from the others in that their size is not a constant; it is read from
    ''' the device template each time a name, element or group index is computed.
    ''' </summary>
    <[Serializable](), Description("Boolean Constant Common")> _
    <IncludeInStatistics(False)> _
    <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("BooleanConstantCommon")> _
    Public Class ShortStackBooleanConstantCommonResource
        Inherits ShortStackCommonResource

#Region "Properties"

        Public ReadOnly Property Value As DrfConfigurationProperty
            Get
                Return CType(Me.Properties("Value"), DrfConfigurationProperty)
            End Get
        End Property

#End Region

#Region "Ctors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden methods"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Properties.Add(New DrfConfigurationProperty(Me, "Value"))

        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Setup binding
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.Value, String.Format("LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName={0}", GetConfigurationPropertyName)))

            'Setup format
            Dim lonService As ILonService = Me.DevicePlatform.Device.GetService(Of ILonService)()
            Me.Value.Format = New TypeFormatInfo(GetConfigurationPropertyFormat, lonService.ProgramId)
        End Sub

#End Region

        Public Function GetConfigurationProperty() As IConfigurationProperty
            Return Me.DevicePlatform.Device.GetService(Of ILonService)().GetObjectFromQuery(String.Format("LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName={0}", GetConfigurationPropertyName()), False)
        End Function

        Public Function GetConfigurationPropertyName() As String

            ' DirectCast needs DevicePlatform to be a ShortStackPlatform or Nothing; Nothing makes
            ' GetNumberOfValuesPerGroup fall back to its default size.
            Dim numberOfEmelentsPerGroup As Integer = GetNumberOfValuesPerGroup(DirectCast(Me.DevicePlatform, ShortStackPlatform))

            ' With the default size of 248, Index 1 gives 249 to 496, so the name is
            ' UCPT_constant_bool_249to496.
            Dim StartValue As Integer = (Me.Index * numberOfEmelentsPerGroup) + 1
            Dim EndValue As Integer = (Me.Index * numberOfEmelentsPerGroup) + numberOfEmelentsPerGroup

            Return String.Format("UCPT_constant_bool_{0}to{1}", StartValue, EndValue)
        End Function

        Public Function GetConfigurationPropertyFormat() As String

            Return GetConfigurationPropertyName()
        End Function

        ''' <summary>
        ''' Shared, so individual boolean constants can split their own index by exactly the same
        ''' group size as the name uses.
        ''' </summary>
        Public Shared Function GetNumberOfValuesPerGroup(platform As ShortStackPlatform) As Integer
            ' Default used when no platform is passed or when the template's component leaves the
            ' count empty.
            Dim numberOfEmelentsPerGroup As Integer = 248

            If platform IsNot Nothing Then
                Dim boolComp As CommonComponent = DirectCast(platform.DeviceTemplate.GetComponent(GetType(BooleanConstantComponent)), CommonComponent)
                ' The count is kept as text and converted with CInt, which throws on text that is
                ' not numeric.
                If Not String.IsNullOrEmpty(boolComp.NumberOfEmelentsPerGroup) Then
                    numberOfEmelentsPerGroup = CInt(boolComp.NumberOfEmelentsPerGroup)
                End If
            End If
            Return numberOfEmelentsPerGroup
        End Function
    End Class

    ''' <summary>
    ''' A single resource bound to one structured configuration property whose six setpoints are
    ''' exposed as named child nodes of its value tree.
    ''' </summary>
    <[Serializable](), Description("Setpoint Constant")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.SingleResource Or ResourceMode.SingleIndex Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <ResourceConfigurationInfo("SetpointConstant")> _
    <PointTypeId(ResourceId.SetpointConstant)> _
    Public Class ShortStackSetpointConstantResource
        Inherits ShortStackResource
        Implements IControllerSpecificValue

#Region "Properties"

        Public ReadOnly Property Setpoint As DrfConfigurationProperty
            Get
                Return CType(Me.Properties("Setpoint"), DrfConfigurationProperty)
            End Get
        End Property

        ''' <summary>
        ''' This property and the five after it each look up a named field of the Setpoint value
        ''' tree, so these names have to match the field names of that tree.
        ''' </summary>
        Public ReadOnly Property OccupiedCool As ScalarTreeNode
            Get
                Return CType(Me.Setpoint.ValueNode.Nodes("occupied_cool"), ScalarTreeNode)
            End Get
        End Property

        Public ReadOnly Property StandbyCool As ScalarTreeNode
            Get
                Return CType(Me.Setpoint.ValueNode.Nodes("standby_cool"), ScalarTreeNode)
            End Get
        End Property

        Public ReadOnly Property UnoccupiedCool As ScalarTreeNode
            Get
                Return CType(Me.Setpoint.ValueNode.Nodes("unoccupied_cool"), ScalarTreeNode)
            End Get
        End Property

        Public ReadOnly Property OccupiedHeat As ScalarTreeNode
            Get
                Return CType(Me.Setpoint.ValueNode.Nodes("occupied_heat"), ScalarTreeNode)
            End Get
        End Property

        Public ReadOnly Property StandbyHeat As ScalarTreeNode
            Get
                Return CType(Me.Setpoint.ValueNode.Nodes("standby_heat"), ScalarTreeNode)
            End Get
        End Property

        Public ReadOnly Property UnoccupiedHeat As ScalarTreeNode
            Get
                Return CType(Me.Setpoint.ValueNode.Nodes("unoccupied_heat"), ScalarTreeNode)
            End Get
        End Property

        ''' <summary>
        ''' Stored as an ordinary resource property, but InitializeProperties keeps it out of the
        ''' binary stream.
        ''' </summary>
        Public ReadOnly Property ControllerSpecific As BooleanProperty Implements IControllerSpecificValue.ControllerSpecific
            Get
                Return CType(Me.Properties("ControllerSpecific"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Picks the LonMark object name for the query path: "Program" unless the template's
        ''' SetpointConstantComponent supplies a non-empty name.
        ''' </summary>
        Public ReadOnly Property LmoName As String
            Get
                ' Get default lmo name
                Dim value As String = "Program"

                ' Override default lmo name if needed
                If Me.DevicePlatform IsNot Nothing Then
                    Dim component As LonworksCustomizableComponent
                    ' DevicePlatform must be a ShortStackPlatform here, or DirectCast throws.
                    Dim shortStackPlatform As ShortStackPlatform = DirectCast(Me.DevicePlatform, ShortStackPlatform)
                    component = DirectCast(shortStackPlatform.DeviceTemplate.GetComponent(GetType(SetpointConstantComponent)), LonworksCustomizableComponent)

                    ' An empty or Nothing name keeps the default "Program".
                    If Not String.IsNullOrEmpty(component.LmoName) Then
                        value = component.LmoName
                    End If
                End If

                Return value
            End Get
        End Property

#End Region

#Region "Ctors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden methods"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Properties.Add(New DrfConfigurationProperty(Me, "Setpoint"))
            Me.Properties.Add(New BooleanProperty(Me, "ControllerSpecific"))

            ' Only Setpoint goes into the binary stream, written in the custom layout of
            ' WriteDataPropertyToStream.
            Me.Setpoint.IncludeInBinaryStream = True
            Me.ControllerSpecific.IncludeInBinaryStream = False

        End Sub

        ''' <summary>
        ''' Unlike the common resources, this sets the binding and format before the base setup, and
        ''' quotes LmoName in the query path. It writes the default setpoints only for a new
        ''' resource.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            ' Setup binding
            Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.Setpoint, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/ConfigurationProperties:ProgrammaticName={1}", LmoName, GetConfigurationPropertyName)))

            'Setup format
            Me.Setpoint.Format = New TypeFormatInfo(GetConfigurationPropertyFormat)

            ' Defaults for a new resource: occupied 23 cool and 21 heat, unoccupied 28 and 16,
            ' standby 25 and 18; Save is called once, after all six are set.
            If IsNew Then
                Me.OccupiedCool.BaseValue = 23
                Me.OccupiedHeat.BaseValue = 21
                Me.UnoccupiedCool.BaseValue = 28
                Me.UnoccupiedHeat.BaseValue = 16
                Me.StandbyCool.BaseValue = 25
                Me.StandbyHeat.BaseValue = 18

                Me.Setpoint.Save()
            End If

            ' Base setup runs last, after the binding is registered and any defaults have been
            ' saved.
            MyBase.InternalSetupResource()
        End Sub

        ''' <summary>
        ''' Replaces the format with the #SI or #US variant for the new system; this override itself
        ''' touches only the format, not the six stored values.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)

            Me.Setpoint.Format = New TypeFormatInfo(GetConfigurationPropertyFormat(newSystem))
        End Sub

        Public Function GetConfigurationPropertyName() As String

            Return "SCPTsetPnts"
        End Function

        Public Function GetConfigurationPropertyFormat() As String
            ' Uses the project's current measurement system; InternalSetupResource relies on this
            ' for the initial format.
            Return GetConfigurationPropertyFormat(Me.Project.MeasurementSystem)
        End Function

        Private Function GetConfigurationPropertyFormat(ByVal selectedSystem As MeasurementSystem) As String

            ' Metric gives SCPTsetPnts#SI; any other system gives SCPTsetPnts#US.
            If selectedSystem = MeasurementSystem.Metric Then
                Return GetConfigurationPropertyName() & "#SI"
            Else
                Return GetConfigurationPropertyName() & "#US"
            End If
        End Function

        ''' <summary>
        ''' Writes each setpoint field as two bytes in reversed order, following the node order of
        ''' the value tree; every other property goes to the base writer.
        ''' </summary>
        Protected Overrides Sub WriteDataPropertyToStream(stream As IO.MemoryStream, prop As ResourceProperty)

            ' So far, this resource doesn't contain any date/time or double property
            If prop Is Me.Setpoint Then
                Dim ba As Byte()
                For Each vnode In Me.Setpoint.ValueNode.Nodes
                    ' Array.Reverse works on the array held in ba, and only its first two bytes
                    ' are written; a raw value of 0x01,0x02 reaches the stream as 0x02,0x01.
                    ba = DirectCast(vnode, ScalarTreeNode).RawValue

                    Array.Reverse(ba)
                    stream.Write(ba, 0, 2)
                Next

            Else

                MyBase.WriteDataPropertyToStream(stream, prop)
            End If
        End Sub

#End Region

    End Class
    ''' <summary>
    ''' An individual numeric constant with no storage of its own; its value is element Index Mod 7
    ''' of common resource Index \ 7.
    ''' </summary>
    <[Serializable](), Description("Numeric Constant")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <ResourceConfigurationInfo("NumericConstant")> _
    <PointTypeId(ResourceId.NumericConstant)> _
    Public Class ShortStackNumericConstantResource
        Inherits ShortStackObjectConstantResource
        Implements IShortStackCommonResource

#Region "Properties"

        Public Overrides ReadOnly Property Value As Network.Data.Lon.Drf.TreeNodeBase
            Get
                ' Gets this constant's group resource from the ResourceManager and returns its
                ' element of that resource's Value tree; Index 10, for example, reads element 3 of
                ' common resource 1.
                Return DirectCast(CType(ResourceManager.CreateInactiveResource(GetType(ShortStackNumericConstantCommonResource), GetCommonResourceIndex), ShortStackNumericConstantCommonResource).Value.ValueNode.Nodes(GetNodeIndex), TreeNodeBase)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As ModifiableValueType
            Get
                Return ModifiableValueType.Numeric
            End Get
        End Property

#End Region

#Region "Ctors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden methods"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
        End Sub

        ''' <summary>
        ''' Reads from the device-side configuration property rather than from the Value tree;
        ''' forceRefresh fetches that property again before reading.
        ''' </summary>
        Public Overrides Function ReadValue(ByVal forceRefresh As Boolean) As Double
            Dim configProp As IConfigurationProperty = GetConfigurationProperty()

            If forceRefresh Then
                configProp.Refresh()
            End If

            Return CDbl(configProp.RootFieldNode.Nodes(GetNodeIndex).Value)
        End Function

        Public Overrides Sub WriteValue(ByVal value As Double)
            Dim configProp As IConfigurationProperty = GetConfigurationProperty()
            ' Refreshes the shared property before changing this one element and saving it,
            ' because the saved property also carries the other constants of the group.
            configProp.Refresh()

            configProp.RootFieldNode.Nodes(GetNodeIndex).Value = value

            configProp.Save()

            ' Raises MemoryValue after the save so that listeners read the new device value.
            NotifyPropertyChanged(New PropertyChangedEventArgs(Me, "MemoryValue"))
        End Sub

        Public Overrides Function GetConfigurationProperty() As IConfigurationProperty
            Return CType(ResourceManager.CreateInactiveResource(GetType(ShortStackNumericConstantCommonResource), GetCommonResourceIndex), ShortStackNumericConstantCommonResource).GetConfigurationProperty()
        End Function

        ''' <summary>
        ''' Position within the group, 0 to 6.
        ''' </summary>
        Public Overrides Function GetNodeIndex() As Integer
            Return Me.Index Mod ShortStackNumericConstantCommonResource.NumberOfValuesPerGroup
        End Function

        Private Function GetCommonResourceIndex() As Integer
            ' Integer division picks the group, so Index always equals group * 7 + GetNodeIndex.
            Return Me.Index \ ShortStackNumericConstantCommonResource.NumberOfValuesPerGroup
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Copies a changed initial value into this constant's element of the common resource's
            ' Value tree; this is skipped without a ResourceManager, since Value needs one.
            If e.Property Is InitialValue AndAlso ResourceManager IsNot Nothing Then
                Me.Value.Value = InitialValue.Value
            End If
        End Sub


        ' IShortStackCommonResource
        Private Function GetValueNode() As Drf.TreeNodeBase Implements IShortStackCommonResource.GetValueNode
            ' Uses the same element as GetNodeIndex, but takes it from the device configuration
            ' property instead of the common resource's Value tree.
            Return GetConfigurationProperty().RootFieldNode.Nodes(Me.Index Mod ShortStackNumericConstantCommonResource.NumberOfValuesPerGroup)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Follows the same scheme as the numeric constant, with groups of 31 and the enum common
    ''' resource.
    ''' </summary>
    <[Serializable](), Description("Enum Constant")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <ResourceConfigurationInfo("EnumConstant")> _
    <PointTypeId(ResourceId.EnumConstant)> _
    Public Class ShortStackEnumConstantResource
        Inherits ShortStackObjectConstantResource
        Implements IShortStackCommonResource

#Region "Properties"

        Public Overrides ReadOnly Property Value As Network.Data.Lon.Drf.TreeNodeBase
            Get
                Return DirectCast(CType(ResourceManager.CreateInactiveResource(GetType(ShortStackEnumConstantCommonResource), GetCommonResourceIndex), ShortStackEnumConstantCommonResource).Value.ValueNode.Nodes(GetNodeIndex), TreeNodeBase)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As ModifiableValueType
            Get
                Return ModifiableValueType.Enum
            End Get
        End Property

#End Region

#Region "Ctors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden methods"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Initial values of enum constants are typed as signed 8-bit integers.
            Me.InitialValue.Type = ScalarPropertyType.SignedInteger8Bits
        End Sub

        Public Overrides Function ReadValue(ByVal forceRefresh As Boolean) As Double
            Dim configProp As IConfigurationProperty = GetConfigurationProperty()

            If forceRefresh Then
                configProp.Refresh()
            End If

            Return CDbl(configProp.RootFieldNode.Nodes(GetNodeIndex).Value)
        End Function

        Public Overrides Sub WriteValue(ByVal value As Double)
            Dim configProp As IConfigurationProperty = GetConfigurationProperty()
            configProp.Refresh()

            configProp.RootFieldNode.Nodes(GetNodeIndex).Value = value

            configProp.Save()

            NotifyPropertyChanged(New PropertyChangedEventArgs(Me, "MemoryValue"))
        End Sub

        Public Overrides Function GetConfigurationProperty() As IConfigurationProperty
            Return CType(ResourceManager.CreateInactiveResource(GetType(ShortStackEnumConstantCommonResource), GetCommonResourceIndex), ShortStackEnumConstantCommonResource).GetConfigurationProperty()
        End Function

        Public Overrides Function GetNodeIndex() As Integer
            ' Position within the group, 0 to 30.
            Return Me.Index Mod ShortStackEnumConstantCommonResource.NumberOfValuesPerGroup
        End Function

        Private Function GetCommonResourceIndex() As Integer
            ' Integer division picks the group, so Index always equals group * 31 + GetNodeIndex.
            Return Me.Index \ ShortStackEnumConstantCommonResource.NumberOfValuesPerGroup
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            If e.Property Is InitialValue AndAlso ResourceManager IsNot Nothing Then
                Me.Value.Value = Me.InitialValue.Value
            End If
        End Sub

        ' IShortStackCommonResource
        Private Function GetValueNode() As Drf.TreeNodeBase Implements IShortStackCommonResource.GetValueNode
            Return GetConfigurationProperty().RootFieldNode.Nodes(Me.Index Mod ShortStackEnumConstantCommonResource.NumberOfValuesPerGroup)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Follows the same scheme with a group size taken from GetNumberOfValuesPerGroup, which is 248
    ''' unless the device template gives another count.
    ''' </summary>
    <[Serializable](), Description("Boolean Constant")> _
    <IncludeInStatistics(True)> _
    <DefaultResourceMode(ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <ResourceConfigurationInfo("BooleanConstant")> _
    <PointTypeId(ResourceId.BooleanConstant)> _
    Public Class ShortStackBooleanConstantResource
        Inherits ShortStackObjectConstantResource
        Implements IShortStackCommonResource

#Region "Properties"

        Public Overrides ReadOnly Property Value As Network.Data.Lon.Drf.TreeNodeBase
            Get
                Return DirectCast(CType(ResourceManager.CreateInactiveResource(GetType(ShortStackBooleanConstantCommonResource), GetCommonResourceIndex), ShortStackBooleanConstantCommonResource).Value.ValueNode.Nodes(GetNodeIndex), TreeNodeBase)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As ModifiableValueType
            Get
                Return ModifiableValueType.Boolean
            End Get
        End Property

#End Region

#Region "Ctors"

        ''' <summary>
        ''' Only this constructor sets BooleanFormat; the deserialization constructor leaves the
        ''' format to the base class.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
            ' Specific format
            Me.ResourceFormat = New BooleanFormat()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden methods"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Initial values of boolean constants are also typed as signed 8-bit integers.
            Me.InitialValue.Type = ScalarPropertyType.SignedInteger8Bits
        End Sub

        Public Overrides Function ReadValue(ByVal forceRefresh As Boolean) As Double
            Dim configProp As IConfigurationProperty = GetConfigurationProperty()

            If forceRefresh Then
                configProp.Refresh()
            End If

            Return CDbl(configProp.RootFieldNode.Nodes(GetNodeIndex).Value)
        End Function

        Public Overrides Sub WriteValue(ByVal value As Double)
            Dim configProp As IConfigurationProperty = GetConfigurationProperty()
            configProp.Refresh()

            configProp.RootFieldNode.Nodes(GetNodeIndex).Value = value

            configProp.Save()

            NotifyPropertyChanged(New PropertyChangedEventArgs(Me, "MemoryValue"))
        End Sub

        Public Overrides Function GetConfigurationProperty() As IConfigurationProperty
            Return CType(ResourceManager.CreateInactiveResource(GetType(ShortStackBooleanConstantCommonResource), GetCommonResourceIndex), ShortStackBooleanConstantCommonResource).GetConfigurationProperty()
        End Function

        Public Overrides Function GetNodeIndex() As Integer
            ' Each call reads the group size from the template again; with 248, Index 300 is
            ' element 300 Mod 248 = 52.
            Return Me.Index Mod ShortStackBooleanConstantCommonResource.GetNumberOfValuesPerGroup(DirectCast(Me.DevicePlatform, ShortStackPlatform))
        End Function

        Private Function GetCommonResourceIndex() As Integer
            ' Uses the same group size as GetNodeIndex, so Index 300 falls in group 300 \ 248 = 1.
            Return Me.Index \ ShortStackBooleanConstantCommonResource.GetNumberOfValuesPerGroup(DirectCast(Me.DevicePlatform, ShortStackPlatform))
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            If e.Property Is InitialValue AndAlso ResourceManager IsNot Nothing Then
                Me.Value.Value = Me.InitialValue.Value
            End If
        End Sub

        ' IShortStackCommonResource
        Private Function GetValueNode() As Drf.TreeNodeBase Implements IShortStackCommonResource.GetValueNode
            ' Computes the group size the same way as GetNodeIndex, so both choose the same
            ' element.
            Return GetConfigurationProperty().RootFieldNode.Nodes(Me.Index Mod ShortStackBooleanConstantCommonResource.GetNumberOfValuesPerGroup(DirectCast(Me.DevicePlatform, ShortStackPlatform)))
        End Function

#End Region

    End Class

End Namespace
