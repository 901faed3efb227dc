' View models that present ShortStack resources (a SmartVue module, a calendar, a schedule, a
' timer and a VAV actuator) as editable, categorized properties. Each class builds its property
' set in InitializeViewProperties, links each view property to a model value or tree node through
' AddViewModelPropertyWithReference, and then calls AddLonWorksProperties. The SmartVue module
' caches its model choices so that the dropdown and the report text use the same list. It rebuilds
' its visible input list whenever the model resource reports a ModelType change. Calendar and
' schedule convert occupancy enum nodes to integer view values through paired callbacks, and
' rebuild every view property when the output format changes.
Imports System.ComponentModel
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace Configuration.ShortStack.ViewModel

    ''' <summary>
    ''' View model for a SmartVue module, exposing its model choice, subnet ID, bindings XML and the
    ''' subset of sensor input objects that the chosen model supports.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackSmartVueModule))>
    Public Class ShortStackSmartVueModuleResourceViewModel
        Inherits ShortStackCommonResourceUserViewModel

        ''' <summary>
        ''' RegisterBindings hands out this list itself, so callers share and change the same
        ''' instance.
        ''' </summary>
        Private m_RegisterBindings As New List(Of SmartVueBindingInfo)

        ''' <summary>
        ''' Maps each sensor input type to its input view model. It is filled once in
        ''' InitializeViewProperties, and ReloadSmartVueInputObjects reads from it to decide which
        ''' entries are shown.
        ''' </summary>
        Private m_SmartVueInputObjectReferences As Dictionary(Of SmartVueInputType, ShortStackSmartVueInputObjectPropertyViewModel)

        ''' <summary>
        ''' Cache of model choices, built on the first OnGetSmartVueModels call and Nothing until
        ''' then; GetFormattedObjectType also reads it.
        ''' </summary>
        Private m_ModelTypes As List(Of PropertyEnumMember)

        <Category("General")>
        <DisplayName("Common network name")>
        <[ReadOnly](True)>
        <BindableProperty(False)>
        Public Overrides ReadOnly Property CommonNetworkName As GenericProperty(Of String)
            Get
                ' Read-only and not bindable; its starting value is the common resource's network
                ' name (see InitializeViewProperties).
                Return DirectCast(Properties("CommonNetworkName"), GenericProperty(Of String))
            End Get
        End Property

        Public Overrides ReadOnly Property CommonResource As ShortStackResource
            Get
                ' Resolved through the module resource's GetCommonResource. Elsewhere in this
                ' class it is cast further to ShortStackNetworkVariableStatusResource, so the
                ' common resource must be of that type or those casts throw InvalidCastException.
                Return DirectCast(DirectCast(ModelResource, ShortStackSmartVueModuleResource).GetCommonResource(), ShortStackResource)
            End Get
        End Property

        <DisplayName("Model")>
        <Category("General")>
        <DefaultValue(0)>
        <CustomEnumProvider("OnGetSmartVueModels", False, True)>
        <ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property ModelType As GenericProperty(Of Integer)
            Get
                ' Choices come from OnGetSmartVueModels, named in the attribute. When the model
                ' resource raises a ModelType change, the visible input objects are rebuilt.
                Return DirectCast(Properties("ModelType"), GenericProperty(Of Integer))
            End Get
        End Property

        <DisplayName("Subnet ID")>
        <Category("General")>
        <DefaultValue(1)>
        Public ReadOnly Property MacAddress As GenericProperty(Of Integer)
            Get
                ' Shown to the user as "Subnet ID"; InitializeViewProperties sets
                ' KeepDefaultOnClone on it.
                Return DirectCast(Properties("MacAddress"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property RegisterBindings As List(Of SmartVueBindingInfo)
            Get
                Return m_RegisterBindings
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property BindingsXml As GenericProperty(Of String)
            Get
                ' Hidden from the grid, but still linked to the model's BindingsXml value.
                Return DirectCast(Properties("BindingsXml"), GenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SmartVueInputObjects As GenericProperty(Of ObjectPropertyContainerCollection(Of ShortStackSmartVueInputObjectPropertyViewModel))
            Get
                ' View-only collection with no model counterpart; ReloadSmartVueInputObjects fills
                ' it in place.
                Return DirectCast(Properties("SmartVueInputObjects"), GenericProperty(Of ObjectPropertyContainerCollection(Of ShortStackSmartVueInputObjectPropertyViewModel)))
            End Get
        End Property

        Private ReadOnly Property SmartVueInputObjectReferences As Dictionary(Of SmartVueInputType, ShortStackSmartVueInputObjectPropertyViewModel)
            Get
                ' Created lazily so that InitializeViewProperties can add to it on first use.
                ' Entries are added with Add, so a second InitializeViewProperties run on the same
                ' instance would throw ArgumentException for keys that are already present.
                If m_SmartVueInputObjectReferences Is Nothing Then
                    m_SmartVueInputObjectReferences = New Dictionary(Of SmartVueInputType, ShortStackSmartVueInputObjectPropertyViewModel)()
                End If
                Return m_SmartVueInputObjectReferences
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                ' Its value comes from the GetFormattedObjectType callback, which gives the report
                ' the model name instead of the numeric ModelType.
                Return DirectCast(Properties("ReportableType"), CustomGenericProperty(Of String))
            End Get
        End Property

        Public Sub New(value As ShortStackSmartVueModuleResource)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Order matters here: properties must be registered before their getters read them from
        ''' Properties. SmartVueInputObjects and the reference dictionary must both exist before
        ''' ReloadSmartVueInputObjects runs, because that method clears one and indexes the other.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim model As ShortStackSmartVueModuleResource = DirectCast(ModelResource, ShortStackSmartVueModuleResource)

            AddViewModelPropertyWithReference(model.ModelType, New GenericProperty(Of Integer)(Me, "ModelType"))
            AddViewModelPropertyWithReference(model.MacAddress, New GenericProperty(Of Integer)(Me, "MacAddress"))
            AddViewModelPropertyWithReference(model.BindingsXml, New GenericProperty(Of String)(Me, "BindingsXml"))
            ' Links the view property to the common resource's NetworkName and seeds it with the
            ' same value through GetNetworkObjectName.
            AddViewModelPropertyWithReference(DirectCast(Me.CommonResource, ShortStackNetworkVariableStatusResource).NetworkName,
                New GenericProperty(Of String)(Me, "CommonNetworkName", GetNetworkObjectName()))
            ' Nothing is passed as the model reference because this collection lives only in the
            ' view model.
            AddViewModelPropertyWithReference(Nothing,
                New GenericProperty(Of ObjectPropertyContainerCollection(Of ShortStackSmartVueInputObjectPropertyViewModel)) _
                    (Me, "SmartVueInputObjects", New ObjectPropertyContainerCollection(Of ShortStackSmartVueInputObjectPropertyViewModel)()))

            ' Every one of the four input types gets an entry here whether or not the current
            ' model supports it. Reload can then show any of them after a model change without a
            ' new lookup. Each input view model is found through ViewModelManager by the name that
            ' the module resource holds.
            SmartVueInputObjectReferences.Add(SmartVueInputType.SpaceTemp,
                DirectCast(ViewModelManager.GetViewModelObject(model.SpaceTempInputName), ShortStackSmartVueInputObjectPropertyViewModel))
            SmartVueInputObjectReferences.Add(SmartVueInputType.Humidity,
                DirectCast(ViewModelManager.GetViewModelObject(model.HumidityInputName), ShortStackSmartVueInputObjectPropertyViewModel))
            SmartVueInputObjectReferences.Add(SmartVueInputType.CO2,
                DirectCast(ViewModelManager.GetViewModelObject(model.CO2InputName), ShortStackSmartVueInputObjectPropertyViewModel))
            SmartVueInputObjectReferences.Add(SmartVueInputType.Motion,
                DirectCast(ViewModelManager.GetViewModelObject(model.MotionInputName), ShortStackSmartVueInputObjectPropertyViewModel))

            ' Added with AddProperty instead of a model reference, because the value is computed
            ' rather than stored.
            MyBase.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))

            ' Set only after the property is registered, since the MacAddress getter reads it from
            ' Properties.
            MacAddress.KeepDefaultOnClone = True

            AddLonWorksProperties()

            ' Builds the initial visible input list from the model type that is already set.
            ReloadSmartVueInputObjects()
        End Sub

        ''' <summary>
        ''' Passes the question to the module resource, which decides support from its own model
        ''' type.
        ''' </summary>
        Public Function SupportsInputType(inputType As SmartVueInputType) As Boolean
            Return DirectCast(ModelResource, ShortStackSmartVueModuleResource).SupportsInputType(inputType)
        End Function

        ''' <summary>
        ''' Called by name through the CustomEnumProvider attribute. Both branches return a fresh
        ''' list, so a caller that changes the result cannot corrupt the cache. The first call fills
        ''' m_ModelTypes, and later calls copy from it.
        ''' </summary>
        Private Function OnGetSmartVueModels() As List(Of PropertyEnumMember)
            If m_ModelTypes IsNot Nothing Then
                Return New List(Of PropertyEnumMember)(m_ModelTypes)
            End If
            Dim res As New List(Of PropertyEnumMember)()

            ' The add order sets the dropdown order. Entries whose text does not end in a one- or
            ' two-digit number are skipped, so the list can hold fewer than eight members.
            AddPropertyEnumMember(OdmInfo.ECSmartVue, res)
            AddPropertyEnumMember(OdmInfo.ECSmartVueC, res)
            AddPropertyEnumMember(OdmInfo.ECSmartVueH, res)
            AddPropertyEnumMember(OdmInfo.ECSmartVueCH, res)

            AddPropertyEnumMember(OdmInfo.ECSmartVueM, res)
            AddPropertyEnumMember(OdmInfo.ECSmartVueCM, res)
            AddPropertyEnumMember(OdmInfo.ECSmartVueHM, res)
            AddPropertyEnumMember(OdmInfo.ECSmartVueCHM, res)

            m_ModelTypes = New List(Of PropertyEnumMember)(res)
            Return res
        End Function

        Private Sub AddPropertyEnumMember(value As String, items As List(Of PropertyEnumMember))
            ' Like "*;#" matches text ending in a semicolon and one digit, and "*;##" matches a
            ' semicolon and two digits, so numeric values run from 0 to 99. For example,
            ' "Basic;12" gives LastIndexOf(";") = 5, number "12" → 12 and name "Basic". When a
            ' name contains more than one semicolon, the split is made at the last one.
            If value Like "*;#" OrElse value Like "*;##" Then
                items.Add(New PropertyEnumMember(CInt(value.Substring(value.LastIndexOf(";") + 1)),
                    value.Substring(0, value.LastIndexOf(";"))))
            End If
        End Sub

        ''' <summary>
        ''' Reads the network name live from the common resource, so it reflects the current model
        ''' value rather than the view copy.
        ''' </summary>
        Public Overrides Function GetNetworkObjectName() As String
            Return DirectCast(CommonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
        End Function

        ''' <summary>
        ''' Rebuilds the collection in place: it is cleared, then each supported type's entry is
        ''' added in the order Enum.GetValues returns. Every type that SupportsInputType accepts
        ''' must have a dictionary entry, otherwise the indexer throws KeyNotFoundException.
        ''' </summary>
        Private Sub ReloadSmartVueInputObjects()
            SmartVueInputObjects.Value.Clear()

            For Each inputType As SmartVueInputType In [Enum].GetValues(GetType(SmartVueInputType))
                If SupportsInputType(inputType) Then
                    SmartVueInputObjects.Value.Add(SmartVueInputObjectReferences(inputType))
                End If
            Next

            ' An explicit notification is needed because the collection object itself is
            ' unchanged; only its contents were replaced.
            NotifyPropertyValueChanged(SmartVueInputObjects, Nothing)
        End Sub

        ''' <summary>
        ''' A new model type changes which inputs are supported, so the visible list is rebuilt.
        ''' Other property changes only go to the base handler.
        ''' </summary>
        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            If e.PropertyName.Equals("ModelType") Then
                ReloadSmartVueInputObjects()
            End If
        End Sub

        ''' <summary>
        ''' Fills the cache first if the dropdown has not been opened yet, then searches it for the
        ''' current ModelType. A value that matches no cached member yields an empty string, for
        ''' example a number whose ODM entry was skipped by AddPropertyEnumMember.
        ''' </summary>
        Private Function GetFormattedObjectType() As String
            If m_ModelTypes Is Nothing Then
                OnGetSmartVueModels()
            End If

            For Each enumMember As PropertyEnumMember In m_ModelTypes
                If ModelType.Value = enumMember.NumericValue Then
                    Return enumMember.Name
                End If
            Next

            Return String.Empty
        End Function

        ''' <summary>
        ''' Uses the "SmartSensorInput" block image from the shared resource store and passes
        ''' "SpaceTemp" to the inherited GetImage overload.
        ''' </summary>
        Public Overrides Function GetImage() As Image
            Return GetImage(DirectCast(ResourceObjectStore.GetResourceObject("SmartSensorInput", "BlockImages", My.Resources.BlockImages.ResourceManager), Image), "SpaceTemp")
        End Function
    End Class

    ''' <summary>
    ''' View model for a calendar whose default output is either a SNVT_tod_event structure or a
    ''' single SNVT_occupancy value; the format decides which output properties exist.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackCalendar))>
    Public Class ShortStackCalendarResourceViewModel
        Inherits ShortStackResourceViewModel
        Implements ICovSubscribableObject

        ''' <summary>
        ''' Reachable only through ICovSubscribableObject. It returns Nothing when no
        ''' "CovMinSendTime" property has been registered, so consumers must handle Nothing.
        ''' </summary>
        Private ReadOnly Property CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        Private ReadOnly Property CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                ' Same rule as CovMinSendTime: Nothing when "CovPeriod" is not registered.
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Current state")>
        <CustomEnumProvider("OnQueryOccupancyMembers", False, True)>
        Public ReadOnly Property CurrentState As GenericProperty(Of Integer)
            Get
                ' Registered only when the default output format is SNVT_tod_event; the integer
                ' holds an occupancy enum index.
                Return DirectCast(Properties("CurrentState"), GenericProperty(Of Integer))
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Next state")>
        <CustomEnumProvider("OnQueryOccupancyMembers", False, True)>
        Public ReadOnly Property NextState As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("NextState"), GenericProperty(Of Integer))
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Time to next state")>
        <Range(0, UShort.MaxValue)>
        Public ReadOnly Property TimeToNextState As PropertyWithUnits(Of Integer)
            Get
                ' Registered only for SNVT_tod_event, in minutes. The range attribute limits it to
                ' 0 through 65535 (UShort.MaxValue).
                Return DirectCast(Properties("TimeToNextState"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Value")>
        <CustomEnumProvider("OnQueryOccupancyMembers", False, True)>
        Public ReadOnly Property Value As GenericProperty(Of Integer)
            Get
                ' Registered only when the default output format is SNVT_occupancy.
                Return DirectCast(Properties("Value"), GenericProperty(Of Integer))
            End Get
        End Property

        Public Sub New(resource As ShortStackCalendarResource)
            MyBase.New(resource)
        End Sub

        ''' <summary>
        ''' The set of output properties depends on the default output's format name. A format other
        ''' than the two handled here adds no output properties, only the LonWorks ones.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim model As ShortStackCalendarResource = DirectCast(ModelResource, ShortStackCalendarResource)

            If model.DefaultOutput.Format.FormatName = "SNVT_tod_event" Then
                ' Matches the structure's child nodes by field name; children with other names are
                ' ignored. Select Case True runs the first case whose condition is true.
                For Each node As TreeNodeBase In model.DefaultOutput.ValueNode.Nodes
                    Select Case True
                        Case node.Name.Equals("current_state")
                            ' The named callbacks convert between the model's enum node and the
                            ' view's integer.
                            AddViewModelPropertyWithReference(node, New GenericProperty(Of Integer)(Me, "CurrentState"),
                                "OnModelOccupancyValueChanged", "OnViewOccupancyValueChanged")
                        Case node.Name.Equals("next_state")
                            AddViewModelPropertyWithReference(node, New GenericProperty(Of Integer)(Me, "NextState"),
                                "OnModelOccupancyValueChanged", "OnViewOccupancyValueChanged")
                        Case node.Name.Equals("time_to_next_state")
                            ' No conversion callbacks are given, so this node's value is linked
                            ' directly, with Minutes as its unit.
                            AddViewModelPropertyWithReference(node,
                                New PropertyWithUnits(Of Integer)(Me, "TimeToNextState",
                                    UnitsManager.GetUnit(EngineeringUnits.Minutes)))
                    End Select
                Next

                TimeToNextState.FreezeUnits = True 'To make sure they update together.
            ElseIf model.DefaultOutput.Format.FormatName = "SNVT_occupancy" Then
                ' In the single-value format, the value node itself is the occupancy enum.
                AddViewModelPropertyWithReference(model.DefaultOutput.ValueNode, New GenericProperty(Of Integer)(Me, "Value"),
                    "OnModelOccupancyValueChanged", "OnViewOccupancyValueChanged")
            End If

            AddLonWorksProperties()
        End Sub

        ''' <summary>
        ''' Builds the choices from the SNVT_occupancy type definition on every call, whatever
        ''' property is asking. All three occupancy properties therefore offer the same members,
        ''' keyed by member index.
        ''' </summary>
        Private Function OnQueryOccupancyMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim res As New List(Of PropertyEnumMember)()

            Dim formatInfo As New TypeFormatInfo("SNVT_occupancy")
            For Each enumMember As EnumMemberInfo In DirectCast(formatInfo.TypeRootNode, EnumTreeNode).Members.Values
                res.Add(New PropertyEnumMember(enumMember.MemberIndex, enumMember.MemberName))
            Next

            Return res
        End Function

        Private Sub OnModelOccupancyValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' Treats the model property as an EnumTreeNode and shows its numeric value as an
            ' Integer. Only enum nodes may be bound with this callback, which is why
            ' time_to_next_state is linked without it.
            viewProp.FastSetValue(CInt(CType(CObj(modelProp), EnumTreeNode).NumericValue))
        End Sub

        Private Sub OnViewOccupancyValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' Writes the integer index back unchanged; the model property receives the raw view
            ' value.
            modelProp.FastSetValue(viewProp.Value)
        End Sub

        ''' <summary>
        ''' A format change can add or remove whole output properties, so the entire view property
        ''' set is rebuilt rather than updated.
        ''' </summary>
        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            If e.PropertyName.Equals("Format") Then
                ReinitializeViewProperties()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' View model for a schedule; it builds, converts and rebuilds its default output properties
    ''' exactly as the calendar view model does.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackSchedule))>
    Public Class ShortStackScheduleResourceViewModel
        Inherits ShortStackResourceViewModel
        Implements ICovSubscribableObject

        Private ReadOnly Property CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Returns Nothing when "CovMinSendTime" is absent, as for the calendar.
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        Private ReadOnly Property CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                ' Returns Nothing when "CovPeriod" is absent.
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Current state")>
        <CustomEnumProvider("OnQueryOccupancyMembers", False, True)>
        Public ReadOnly Property CurrentState As GenericProperty(Of Integer)
            Get
                ' Present only for the SNVT_tod_event format.
                Return DirectCast(Properties("CurrentState"), GenericProperty(Of Integer))
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Next state")>
        <CustomEnumProvider("OnQueryOccupancyMembers", False, True)>
        Public ReadOnly Property NextState As GenericProperty(Of Integer)
            Get
                ' Present only for the SNVT_tod_event format.
                Return DirectCast(Properties("NextState"), GenericProperty(Of Integer))
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Time to next state")>
        <Range(0, UShort.MaxValue)>
        Public ReadOnly Property TimeToNextState As PropertyWithUnits(Of Integer)
            Get
                ' Present only for SNVT_tod_event, measured in minutes and limited to 0 through
                ' 65535.
                Return DirectCast(Properties("TimeToNextState"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Category("Default Output")>
        <DisplayName("Value")>
        <CustomEnumProvider("OnQueryOccupancyMembers", False, True)>
        Public ReadOnly Property Value As GenericProperty(Of Integer)
            Get
                ' Present only for the SNVT_occupancy format.
                Return DirectCast(Properties("Value"), GenericProperty(Of Integer))
            End Get
        End Property

        Public Sub New(resource As ShortStackScheduleResource)
            MyBase.New(resource)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim model As ShortStackScheduleResource = DirectCast(ModelResource, ShortStackScheduleResource)

            ' Branches on the format name; any other format leaves only the LonWorks properties.
            If model.DefaultOutput.Format.FormatName = "SNVT_tod_event" Then
                ' Child nodes are matched by field name, and unknown children are skipped.
                For Each node As TreeNodeBase In model.DefaultOutput.ValueNode.Nodes
                    Select Case True
                        Case node.Name.Equals("current_state")
                            AddViewModelPropertyWithReference(node, New GenericProperty(Of Integer)(Me, "CurrentState"),
                                "OnModelOccupancyValueChanged", "OnViewOccupancyValueChanged")
                        Case node.Name.Equals("next_state")
                            AddViewModelPropertyWithReference(node, New GenericProperty(Of Integer)(Me, "NextState"),
                                "OnModelOccupancyValueChanged", "OnViewOccupancyValueChanged")
                        Case node.Name.Equals("time_to_next_state")
                            AddViewModelPropertyWithReference(node,
                                New PropertyWithUnits(Of Integer)(Me, "TimeToNextState",
                                    UnitsManager.GetUnit(EngineeringUnits.Minutes)))
                    End Select
                Next

                TimeToNextState.FreezeUnits = True 'To make sure they update together.
            ElseIf model.DefaultOutput.Format.FormatName = "SNVT_occupancy" Then
                ' The whole value node is the occupancy enum in this format.
                AddViewModelPropertyWithReference(model.DefaultOutput.ValueNode, New GenericProperty(Of Integer)(Me, "Value"),
                    "OnModelOccupancyValueChanged", "OnViewOccupancyValueChanged")
            End If

            AddLonWorksProperties()
        End Sub

        ''' <summary>
        ''' Occupancy choices are read fresh from the SNVT_occupancy type definition on each call.
        ''' </summary>
        Private Function OnQueryOccupancyMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim res As New List(Of PropertyEnumMember)()

            Dim formatInfo As New TypeFormatInfo("SNVT_occupancy")
            For Each enumMember As EnumMemberInfo In DirectCast(formatInfo.TypeRootNode, EnumTreeNode).Members.Values
                res.Add(New PropertyEnumMember(enumMember.MemberIndex, enumMember.MemberName))
            Next

            Return res
        End Function

        Private Sub OnModelOccupancyValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' The model side must be an EnumTreeNode; its numeric value is shown as an Integer.
            viewProp.FastSetValue(CInt(CType(CObj(modelProp), EnumTreeNode).NumericValue))
        End Sub

        Private Sub OnViewOccupancyValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' The view's integer goes to the model property unchanged.
            modelProp.FastSetValue(viewProp.Value)
        End Sub

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            ' The format determines which properties exist, so the whole set is rebuilt.
            If e.PropertyName.Equals("Format") Then
                ReinitializeViewProperties()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' View model for a timer, exposing its counting direction and time base as enum properties
    ''' linked straight to the model values.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackTimer))>
    Public Class ShortStackTimerResourceViewModel
        Inherits ShortStackResourceViewModel

        <Category("General")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Value)>
        <Reportable(True, 20, "Direction")>
        Public ReadOnly Property Direction As GenericProperty(Of TimerDirection)
            Get
                ' Linked without conversion callbacks, so the enum value passes unchanged between
                ' view and model.
                Return DirectCast(Properties("Direction"), GenericProperty(Of TimerDirection))
            End Get
        End Property

        <DisplayName("Time base")>
        <Category("General")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Value)>
        <Reportable(True, 10, "Time Base")>
        Public ReadOnly Property TimeBase As GenericProperty(Of TimerBaseTime)
            Get
                Return DirectCast(Properties("TimeBase"), GenericProperty(Of TimerBaseTime))
            End Get
        End Property

        Public Sub New(value As ShortStackTimerResource)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim model As ShortStackTimerResource = DirectCast(ModelResource, ShortStackTimerResource)

            AddViewModelPropertyWithReference(model.Direction, New GenericProperty(Of TimerDirection)(Me, "Direction"))
            ' Linked directly to the model's TimeBase, as Direction is.
            AddViewModelPropertyWithReference(model.TimeBase, New GenericProperty(Of TimerBaseTime)(Me, "TimeBase"))

            AddLonWorksProperties()
        End Sub
    End Class

    ''' <summary>
    ''' View model for a VAV actuator; besides the inherited and LonWorks properties, it only
    ''' narrows the range of COV increment properties.
    ''' </summary>
    <ResourceBlockInfo(GetType(ShortStackActuatorControl))>
    Public Class ShortStackVavActuatorResourceViewModel
        Inherits ShortStackResourceViewModel

        Public Sub New(value As ShortStackVavActuatorResource)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' AddLonWorksProperties must run before the loop so that the properties it adds are also
        ''' checked.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            AddLonWorksProperties()

            For Each prop As ObjectProperty In Properties
                ' The match ignores case and accepts the text anywhere in the name, so every
                ' property whose name contains "covincrement" gets the 0 to 163.835 range.
                If prop.Name.ToLower().Contains("covincrement") Then
                    prop.AddAttribute(New RangeAttribute(0, 163.835))
                End If
            Next
        End Sub
    End Class

End Namespace
