' Holds a ShortStack device schedule in two forms: XML, which is saved to its own file, and a
' binary block whose size comes from the device memory map. The XML is converted into the binary
' block during validation and before the block is written to the stream. The resource binds its
' change-of-value properties to SCPT configuration properties of the LonMark object and network
' variables named from Index. It also tracks a network variable type and format, defaulting to
' SNVT_tod_event, and pushes type changes to unbound variables on the device. InitializeProperties
' must run before the property accessors work, and InternalSetupResource needs a DevicePlatform.
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration.Common
Imports System.Xml.Serialization
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports System.IO
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace Configuration.ShortStack
    <Serializable, System.ComponentModel.Description("Schedule"), IncludeInStatistics(True), _
    DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic Or ResourceMode.MultipleResources)> _
    <ResourceConfigurationInfo("Schedule")> _
    <ResourceBlockInfo(GetType(Shapes.Blocks.ShortStack.ShortStackCalendar))> _
    Public Class ShortStackScheduleResource
        Inherits ShortStackObjectResource
        Implements INetworkVariableChangeableType, IScheduleResource

        ''' <summary>
        ''' Not serialized directly: GetObjectData stores only the full type name, and SetObjectData
        ''' rebuilds the object from that name.
        ''' </summary>
        <NonSerialized> _
        Private m_Type As TypeFormatInfo
        <NonSerialized> _
        Private m_Format As TypeFormatInfo

        ''' <summary>
        ''' Filled by TransformScheduleXmlToBinary from XmlConfiguration. Its byte count is set in
        ''' InternalSetupResource, and it is excluded from serialization.
        ''' </summary>
        Public ReadOnly Property BinaryConfiguration As BinaryProperty Implements IScheduleResource.BinaryConfiguration
            Get
                Return Properties.Item("ScheduleConfiguration")
            End Get
        End Property

        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return Properties.Item("CovPeriod")
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return Properties.Item("CovMinSendTime")
            End Get
        End Property

        Public ReadOnly Property CovPeriodNetworkControl As DrfConfigurationProperty
            Get
                Return Properties.Item("CovPeriodNetworkControl")
            End Get
        End Property

        ''' <summary>
        ''' Contains the Unique name of the associated variable.
        ''' </summary>
        Public ReadOnly Property VariableName As String
            Get
                ' Index is zero-based, so Index 0 gives "Schedule_1" and the variables
                ' nvoSchedule_1 and nviSchedule_1.
                Return String.Format("Schedule_{0}", Index + 1)
            End Get
        End Property

        Public ReadOnly Property DefaultOutput As DrfConfigurationProperty
            Get
                Return Properties.Item("DefaultOutput")
            End Get
        End Property

        Public ReadOnly Property LmoName As String
            Get
                ' Unlike VariableName this has no underscore, so Index 0 gives "Schedule1". That
                ' name selects the LonMark object in the binding paths and in the variable
                ' lookups.
                Return String.Format("Schedule{0}", Index + 1)
            End Get
        End Property

        Public ReadOnly Property OutputVariableName As String
            Get
                Return "nvo" & Me.VariableName
            End Get
        End Property

        Public ReadOnly Property InputVariableName As String
            Get
                Return "nvi" & Me.VariableName
            End Get
        End Property


        ''' <summary>
        ''' The LonMark type of the associated network variables.
        ''' </summary>
        Public Overloads Property Type As TypeFormatInfo Implements INetworkVariableChangeableType.Type
            Get
                Return m_Type
            End Get
            Set(value As TypeFormatInfo)
                ' The incoming value is reduced to its Type part before the comparison, so any
                ' format information in it is dropped here.
                value = value.Type

                ' The change event and the project notification fire only when the type actually
                ' differs.
                If Not m_Type = value Then
                    Dim change = New PropertyChangedEventArgs(Me, "Type", m_Type, value)
                    m_Type = value.Clone()
                    OnPropertyChanged(change)
                    Project.NotifyProjectChanged()
                End If

                ' Format is reset to the type whenever it is missing or belongs to another type.
                ' This goes through the Format setter, which also updates DefaultOutput.
                If Format Is Nothing OrElse m_Type <> Format.Type Then
                    Format = m_Type.Clone()
                End If
            End Set
        End Property


        Public Overloads Property Format As TypeFormatInfo Implements INetworkVariableChangeableType.Format
            Get
                Return m_Format
            End Get
            Set(value As TypeFormatInfo)
                ' Unlike Type, this raises the change event even when the value is unchanged.
                ' DefaultOutput takes the same format so the default-output configuration property
                ' is encoded consistently.
                Dim change = New PropertyChangedEventArgs(Me, "Format", m_Format, value)
                m_Format = value
                DefaultOutput.Format = value.Clone()
                OnPropertyChanged(change)

            End Set
        End Property

        Public ReadOnly Property XmlConfiguration As StringProperty Implements IScheduleResource.XmlConfiguration
            Get
                Return Properties.Item("XmlConfiguration")
            End Get
        End Property

        Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' Only names are stored, and SetObjectData turns them back into TypeFormatInfo
            ' objects.
            info.AddValue("Type", m_Type.FullTypeName)
            info.AddValue("Format", m_Format.FullFormatName)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)
            Dim typeName As String = String.Empty
            ' Data without a "Type" entry falls back to SNVT_tod_event. A missing "Format" then
            ' falls back to a clone of that type.
            If SerializationTools.TryGetElementInSerializationInfo(info, "Type", typeName) Then
                m_Type = New TypeFormatInfo(typeName)
            Else
                m_Type = New TypeFormatInfo("SNVT_tod_event")
            End If
            Dim formatName As String = String.Empty
            If SerializationTools.TryGetElementInSerializationInfo(info, "Format", formatName) Then
                m_Format = New TypeFormatInfo(formatName)
            End If
            If m_Format Is Nothing AndAlso m_Type IsNot Nothing Then
                m_Format = m_Type.Clone()
            End If
        End Sub


        Protected Overrides Sub SerializeProperty(prop As [Shared].Properties.ObjectProperty, info As SerializationInfo)
            If prop Is XmlConfiguration Then
                ' The XML is written as an OuterableObject with a relative path. For example,
                ' Index 2 gives Config\ShortStack\Schedules\Schedule3.xml. Every other property
                ' goes through the base serialization.
                info.AddValue(XmlConfiguration.Name, New OuterableObject(String.Format("Config\ShortStack\Schedules\Schedule{0}.xml", Index + 1), XmlConfiguration.GetSerializedValue()))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The properties must be added before the accessors below are used, since each
            ' accessor looks its property up by name.
            Me.Properties.Add(New BinaryProperty(Me, "ScheduleConfiguration"))
            Me.Properties.Add(New StringProperty(Me, "XmlConfiguration"))
            Me.Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
            Me.Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
            Me.Properties.Add(New DrfConfigurationProperty(Me, "CovPeriodNetworkControl"))
            Me.Properties.Add(New DrfConfigurationProperty(Me, "DefaultOutput"))
            ' The XML stays out of the binary stream and the binary block stays out of
            ' serialization, because the binary form is regenerated from the XML whenever it is
            ' needed.
            Me.XmlConfiguration.IncludeInBinaryStream = False
            Me.BinaryConfiguration.CanBeSerialized = False
            ' Defaults are set only for a newly created resource. Save commits 600, 10 and 600 so
            ' that a deserialized resource keeps its stored values.
            If IsNew Then
                CovPeriod.Value = 600
                CovMinSendTime.Value = 10
                CovPeriodNetworkControl.Value = 600
                Save()
            End If
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' m_Type is still Nothing when the resource was not restored by SetObjectData, so both
            ' type and format default to SNVT_tod_event.
            If m_Type Is Nothing Then
                m_Type = New TypeFormatInfo("SNVT_tod_event")
                m_Format = New TypeFormatInfo("SNVT_tod_event")
            End If
            UpdateResourceDrivenUsers()
            ' For Index 0 this path reads
            ' LonMarkObjects:ProgrammaticName="Schedule1"/NetworkVariables:ProgrammaticName=nvoSchedule_1/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime.
            ' Three bindings target the output variable, while CovPeriodNetworkControl
            ' (SCPTmaxRcvTime) targets the input variable.
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriod, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", LmoName, OutputVariableName)))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovMinSendTime, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", LmoName, OutputVariableName)))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(DefaultOutput, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTdefOutput", LmoName, OutputVariableName)))
            ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(CovPeriodNetworkControl, String.Format("LonMarkObjects:ProgrammaticName=""{0}""/NetworkVariables:ProgrammaticName={1}/ConfigurationProperties:ProgrammaticName=SCPTmaxRcvTime", LmoName, InputVariableName)))

            ' Each change-of-value property is formatted from its SCPT name and the device program
            ' id. DefaultOutput instead follows the resource's own format.
            Dim service = DevicePlatform.Device.GetService(Of ILonService)()
            CovMinSendTime.Format = New TypeFormatInfo("SCPTminSendTime", service.ProgramId)
            CovPeriod.Format = New TypeFormatInfo("SCPTmaxSendTime", service.ProgramId)
            CovPeriodNetworkControl.Format = New TypeFormatInfo("SCPTmaxRcvTime", service.ProgramId)
            DefaultOutput.Format = Me.Format.Clone()

            ' The binary size is the element length of the "Schedule" memory-map entry. This needs
            ' a ShortStackPlatform whose template has a MemoryMapComponent, otherwise the casts
            ' throw.
            Dim lenght As Integer = DirectCast(DirectCast(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("Schedule").ElementLength
            BinaryConfiguration.NumberOfBytes = lenght

        End Sub

        Protected Overrides Sub WriteDataPropertyToStream(stream As MemoryStream, prop As Configuration.ResourceProperty)
            ' The XML is converted just before the binary property is written, so the stream
            ' carries the current schedule rather than a stale block.
            If prop Is BinaryConfiguration Then
                TransformScheduleXmlToBinary()
            End If
            MyBase.WriteDataPropertyToStream(stream, prop)
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
            ' The device's output variable is refreshed first, and SetType runs only when its type
            ' no longer matches the resource.
            Dim variable = Me.GetNetworkVariableOutput()
            variable.RefreshType()
            If Not Me.Type = variable.Type Then
                Me.SetType()
            End If

            MyBase.InternalConfigureDevice(platform)
        End Sub

        Public Function GetNetworkVariables() As INetworkVariable() Implements INetworkVariableChangeableType.GetNetworkVariables
            ' Output comes first, then input. Either entry is Nothing when there is no
            ' DevicePlatform.
            Return {GetNetworkVariableOutput(), GetNetworkVariableInput()}
        End Function

        Public Function GetNetworkVariableOutput() As INetworkVariable
            If DevicePlatform Is Nothing Then Return Nothing
            Return DevicePlatform.Device.GetService(Of ILonService)().LonMarkObjects.Item(LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & OutputVariableName, False)
        End Function

        Private Function GetNetworkVariableInput() As INetworkVariable
            If DevicePlatform Is Nothing Then Return Nothing
            Return DevicePlatform.Device.GetService(Of ILonService)().LonMarkObjects.Item(LmoName).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & InputVariableName, False)
        End Function

        Public Overridable Sub SetType() Implements INetworkVariableChangeableType.SetType
            If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then Exit Sub
            Dim variables = Me.GetNetworkVariables()
            ' Types change only when the server supports offline type changes or the device is
            ' online. Bound variables are skipped in either case.
            If DevicePlatform.Device.GetService(Of ILonService)().IsFeatureSupported(ServerFeature.NetworkVariableChangeTypeOffline) OrElse DevicePlatform.DeviceIsOnline Then
                For Each var In variables
                    If Not var.IsBound Then
                        var.ChangeType(Me.Type.Clone(), False)
                        var.ChangeFormat(Me.Format, True)
                    End If
                Next
                UpdateResourceDrivenUsers()
                ' After the variables change, an inactive NV definition resource at index 0 is
                ' created and configured asynchronously to send the updated definitions.
                Dim output = DirectCast(ResourceManager.CreateInactiveResource(GetType(ShortStackNvDefinitionResource), 0), ShortStackNvDefinitionResource)
                output.ConfigureDeviceAsync(DevicePlatform)
            End If
        End Sub

        Private Function GetIncludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetIncludedTypes
            ' Only SNVT_tod_event and SNVT_occupancy are offered, matched on their Name member.
            Return New List(Of IObjectMemberEvaluator) From {New GenericObjectMemberEvaluator(Of String)("SNVT_tod_event", "Name"), _
                        New GenericObjectMemberEvaluator(Of String)("SNVT_occupancy", "Name")}
        End Function

        Private Function GetExcludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetExcludedTypes
            Return New List(Of IObjectMemberEvaluator) From {New StaticObjectMemberEvaluator(True)}
        End Function

        Private Sub TransformScheduleXmlToBinary()
            Dim transformService As IScheduleTransformService = Nothing

            ' With no platform, no transform service or empty XML, BinaryConfiguration keeps
            ' whatever value it already had.
            If DevicePlatform IsNot Nothing Then
                transformService = DevicePlatform.GetService(Of IScheduleTransformService)()
            End If

            If transformService IsNot Nothing Then
                If Not String.IsNullOrEmpty(XmlConfiguration.Value) Then
                    Try
                        BinaryConfiguration.Value = transformService.TransformScheduleXmlToBinary(XmlConfiguration.Value)
                    Catch ex As Exception
                        ' The original error is kept as the inner exception. The message uses the
                        ' one-based schedule number, for example Index 0 becomes schedule 1.
                        Throw New InvalidConfigurationException(String.Format("There are some errors in the configuration of the schedule {0} that prevent sending it to the controller.", Me.Index + 1), ex)
                    End Try

                End If
            End If
        End Sub

        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)
            ' Running the same conversion during validation reports broken XML before anything is
            ' sent to the controller.
            TransformScheduleXmlToBinary()
        End Sub

        Private Sub ConfigureFromScheduleInfo(scheduleInfo As ScheduleFileInfo) Implements IScheduleResource.ConfigureFromScheduleInfo
            ' The XML from the schedule file replaces the current value and is saved. The binary
            ' block is regenerated on the next validation or write.
            XmlConfiguration.Value = scheduleInfo.XmlConfiguration
            XmlConfiguration.Save()
        End Sub

    End Class


End Namespace
