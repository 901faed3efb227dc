' Configures an EnOcean device whose device type selects a profile from
' EnOceanDeviceProfileManager, and that profile decides which properties are shown and which
' points exist. InitializeProperties registers each property under a name, and the typed accessors
' read it back by that name. Edits pass through OnResourcePropertyChanged, which sends each one to
' a handler for that property under the m_ManualChange guard, so values that a handler sets do not
' start the handlers again. The Points collection's Inserted event gives each new point an id and
' sets it up, and the handler is moved whenever the collection is deserialized or replaced.
' Validation checks the profile, then each point, then that no other EnOcean device has the same
' identifier.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Model.Configuration.IP.EnOcean

    <Serializable, System.ComponentModel.Description("EnOcean Device")>
    <DefaultResourceMode(ResourceMode.Unique Or ResourceMode.Named Or ResourceMode.System)>
    <ResourceConfigurationInfo("EnOceanDevice")>
    <ResourceBlockInfo(GetType(Shapes.Blocks.IP.EnOcean.EnOceanDevice))>
    <Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(IP.EnOcean.EnOceanDeviceResourceXmlReader))>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(IP.EnOcean.EnOceanDeviceResourceXmlWriter))>
    Public Class EnOceanDeviceResource
        Inherits IPResource
        Implements IResourcesReferrer, IControllerSpecificConfigurable, IControllerSpecificObjectPropertyProvider
#Region "Member Variables"
        ''' <summary>
        ''' True only while a handler started by OnResourcePropertyChanged is running.
        ''' ShouldHandleChange then returns False, so values a handler writes (the normalized
        ''' DeviceId, the cleared RepeatTime, a renamed point) do not reach the handlers again.
        ''' </summary>
        <NonSerialized> Private m_ManualChange As Boolean
        ''' <summary>
        ''' RepeatTime choices (value to display text) copied from the current profile by
        ''' SetDisplayableProperties and cleared when the device type changes. It is not serialized,
        ''' so it is rebuilt after deserialization through RefreshAttributes(Assign).
        ''' </summary>
        <NonSerialized> Private m_EnumerationValues As Dictionary(Of Double, String)
#End Region
#Region "Properties"
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False), [Shared].Properties.XmlElementName("Name")>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                ' Each accessor fetches the property registered under the same name in
                ' InitializeProperties and casts it to the type created there. The name and the
                ' type must match that registration, or CType throws.
                Return CType(Properties("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Holds up to eight hex digits. OnDeviceIdChanged stores it as exactly eight upper-case
        ''' digits, so "1a2b" becomes "00001A2B".
        ''' </summary>
        <Category("Device Information")>
        <DisplayName("Device ID")>
        <DefaultValue("00000000")>
        <RegexValidator("^[A-Fa-f0-9]{0,8}$", "Invalid hexadecimal string"), MaxLength(8)>
        Public ReadOnly Property DeviceId As GenericProperty(Of String)
            Get
                Return CType(Properties("DeviceId"), GenericProperty(Of String))
            End Get
        End Property

        <Category("Device Information")>
        <DisplayName("Device type")>
        Public ReadOnly Property DeviceType As GenericProperty(Of Integer)
            Get
                Return CType(Properties("DeviceType"), GenericProperty(Of Integer))
            End Get
        End Property


        ''' <summary>
        ''' Its choices come from OnQueryEnumMembers. Its value is the number of points that
        ''' OnRepeatTimeChanged keeps in Points. It stays hidden unless the profile binds it.
        ''' </summary>
        <Category("Device Information")>
        <CustomEnumProvider("OnQueryEnumMembers", False, True)>
        <Operational(False), XmlVisible(False)>
        Public ReadOnly Property RepeatTime As GenericProperty(Of Integer)
            Get
                Return CType(Properties("RepeatTime"), GenericProperty(Of Integer))
            End Get
        End Property


        ''' <summary>
        ''' Kept in seconds because the units are frozen. It is made operational only when the
        ''' profile binds it.
        ''' </summary>
        <Category("Device Information")>
        <DisplayName("Max receive time")>
        <Operational(False)>
        Public ReadOnly Property MaxReceiveTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("MaxReceiveTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Holds one EnOceanPoint for each non-repeated profile input, plus the repeated points
        ''' added for RepeatTime.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property Points As GenericProperty(Of ObjectPropertyContainerCollection(Of EnOceanPoint))
            Get
                Return CType(Properties("Points"), GenericProperty(Of ObjectPropertyContainerCollection(Of EnOceanPoint)))
            End Get
        End Property


        <Category("General")>
        <DisplayName("Controller specific")>
        <XmlVisible(False)>
        <DefaultValue(False)>
        <Reportable(True, "Controller Specific")>
        Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("ControllerSpecific"), GenericProperty(Of Boolean))
            End Get
        End Property

#Region "IControllerSpecificConfigurable Implementation"

        Public ReadOnly Property ControllerSpecificProperty As GenericProperty(Of Boolean) Implements IControllerSpecificConfigurable.ControllerSpecificProperty
            Get
                Return ControllerSpecific
            End Get
        End Property

        Public ReadOnly Property ControllerSpecificEnabled As Boolean Implements IControllerSpecificConfigurable.ControllerSpecificEnabled
            Get
                Return ControllerSpecific.Value
            End Get
        End Property

        Private ReadOnly Property ResourceType As String Implements IControllerSpecificObjectPropertyProvider.ResourceType
            Get
                Return MyBase.GetDeviceResourceName()
            End Get
        End Property

        ''' <summary>
        ''' Index is zero-based, so the resource at index 0 reports number 1.
        ''' </summary>
        Private ReadOnly Property ResourceNumber As Integer Implements IControllerSpecificObjectPropertyProvider.ResourceNumber
            Get
                Return Me.Index + 1
            End Get
        End Property
#End Region
#End Region
#Region "Lifecycle"
        Public Overridable ReadOnly Property SupportsResourcesReference As Boolean Implements IResourcesReferrer.SupportsResourcesReference
            Get
                Return True
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The platform must list the same "EnOceanDevice" component name that the
        ''' ResourceConfigurationInfo attribute uses.
        ''' </summary>
        Public Shared Function IsSupportedByPlatform(ByVal platform As IPPlatform) As Boolean
            Return platform.DeviceTemplate.IsComponentSupported("EnOceanDevice")
        End Function

        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
            ' RefreshAttributes does nothing for Reset. The visible work happens in EndUpdate,
            ' where Assign re-reads the profile once after the batch of edits.
            RefreshAttributes(AttributeAction.Reset)
        End Sub

        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()
            RefreshAttributes(AttributeAction.Assign)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Inserted before ObjectDescription so that the name comes ahead of it in the property
            ' order, while the properties below are appended.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "ControllerSpecific"))
            Properties.Add(New GenericProperty(Of String)(Me, "DeviceId"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "DeviceType"))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "MaxReceiveTime", EngineeringUnits.Second))
            Properties.Add(New GenericProperty(Of Integer)(Me, "RepeatTime"))
            Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of EnOceanPoint))(Me, "Points", New ObjectPropertyContainerCollection(Of EnOceanPoint)))
            ' DeserializeProperty repeats this setting and the handler below for the collection
            ' read from storage.
            Points.Value.EnsureNamesUnique = True
            MaxReceiveTime.FreezeUnits = True

            ' Gives DeviceId the controller-specific attribute for the current ControllerSpecific
            ' value.
            AssignDeviceIdAttributes()


            ' Points added later get an id and are set up through OnPointInserted.
            AddHandler Points.Value.Inserted, AddressOf OnPointInserted
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' Runs after the base setup so that every stored point is set up as well.
            SetupPoints()
        End Sub

        Private Sub SetupPoints()
            For Each point In Points.Value
                point.SetupPoint()
            Next
        End Sub

        Public Overrides Sub Save()
            MyBase.Save()
            MyBase.UpdateResourceDrivenUsers()
        End Sub

        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)
            ' The display attributes and m_EnumerationValues are not stored, so they are rebuilt
            ' from the profile here. loadValues stays False, so the stored MaxReceiveTime is not
            ' overwritten with the profile default.
            RefreshAttributes(AttributeAction.Assign)
            AssignDeviceIdAttributes()
        End Sub

        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            MyBase.DeserializeProperty(prop, info)
            ' The deserialized collection does not carry the handler or the uniqueness flag, so
            ' both are attached to it here.
            If prop Is Points Then
                AddHandler Points.Value.Inserted, AddressOf OnPointInserted
                Points.Value.EnsureNamesUnique = True
            End If
        End Sub

#End Region

#Region "Validations"
        ''' <summary>
        ''' Returns False while a handler is already running, when the root event did not change a
        ''' value, or during deserialization. Otherwise it returns True.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            Return If(Me.m_ManualChange, False,
                If(Not e.RootEvent.ValueChanged, False,
                   If(MyBase.InDeserializationProcess, False, True)))
        End Function

        Protected Function ShouldHandleAttributes() As Boolean
            Return If(MyBase.InDeserializationProcess, False,
                      If(MyBase.InUpdate, False, True))
        End Function
        ''' <summary>
        ''' Select Case True tests the cases in order and runs only the first match. The handlers
        ''' run before the base call. The Points handler move after it runs even when
        ''' ShouldHandleChange is False, including during deserialization. The Finally clears
        ''' m_ManualChange, so an exception in a handler does not leave later edits ignored.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            If Me.ShouldHandleChange(e) Then
                Me.m_ManualChange = True
                Try
                    Select Case True
                        Case e.RootEvent.Property Is Me.DeviceId
                            Me.OnDeviceIdChanged(e)

                        Case e.RootEvent.Property Is Me.DeviceType
                            Me.OnDeviceTypeChanged(e)

                        Case e.RootEvent.Property Is Me.MaxReceiveTime
                            Me.OnMaxReceiveTimeChanged(e)

                        Case e.RootEvent.Property Is Me.RepeatTime
                            Me.OnRepeatTimeChanged(e)

                        Case e.RootEvent.Property Is Me.ControllerSpecific
                            Me.OnControllerSpecificChanged()

                        ' Matches when the changed property is the Name of an EnOceanPoint, found
                        ' by comparing it with its owner's Name.
                        Case TypeOf CType(e.RootEvent.Property, ObjectMember).Owner Is EnOceanPoint AndAlso CType(CType(e.RootEvent.Property, ObjectMember).Owner, EnOceanPoint).Name Is e.RootEvent.Property
                            Me.OnPointNameChanged(e)
                    End Select
                Finally
                    Me.m_ManualChange = False
                End Try
            End If
            MyBase.OnResourcePropertyChanged(e)

            ' When the whole Points value is replaced, the Inserted handler moves from the old
            ' collection to the new one, so only the current collection calls OnPointInserted.
            ' Outside deserialization the new points are also set up.
            If e.RootEvent.Property Is Me.Points AndAlso e.RootEvent.ValueChanged Then
                If e.OldValue IsNot Nothing Then
                    RemoveHandler CType(e.OldValue, ObjectPropertyContainerCollection(Of EnOceanPoint)).Inserted, AddressOf OnPointInserted
                End If
                If e.NewValue IsNot Nothing Then
                    AddHandler CType(e.NewValue, ObjectPropertyContainerCollection(Of EnOceanPoint)).Inserted, AddressOf OnPointInserted
                    If Not MyBase.InDeserializationProcess Then
                        SetupPoints()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' An empty value falls back to the default. Any other value is parsed as hex and written
        ''' back with eight digits: "ff" parses to 255 and becomes "000000FF". "FFFFFFFF" parses to
        ''' -1 and formats back to "FFFFFFFF". The write-back raises a change event, but
        ''' m_ManualChange stops it from re-entering the handlers.
        ''' </summary>
        Private Sub OnDeviceIdChanged(e As ResourcePropertyChangedEventArgs)
            If String.IsNullOrEmpty(CType(e.NewValue, String)) Then
                CType(Me.DeviceId, ObjectProperty).ResetToDefault()
            Else
                Me.DeviceId.Value = Integer.Parse(Me.DeviceId.Value, NumberStyles.AllowHexSpecifier).ToString("X8")
            End If
        End Sub

        Private Sub OnDeviceTypeChanged(e As ResourcePropertyChangedEventArgs)
            Me.m_EnumerationValues = Nothing
            ' Because m_ManualChange is set, clearing RepeatTime here does not run
            ' OnRepeatTimeChanged. CreatePoints below rebuilds the points instead.
            ' The old type's choices are gone, so the cleared value is not checked against them.
            Me.PropertyValidatorsEnabled = False
            Me.RepeatTime.Value = Nothing
            Me.PropertyValidatorsEnabled = True
            Me.SetDisplayableProperties(True)
            ' Order matters here. The old choices are dropped, RepeatTime is cleared, then
            ' SetDisplayableProperties(True) reads the new profile and loads defaults. Last,
            ' CreatePoints replaces every point with the new profile's non-repeated inputs.
            Me.CreatePoints()
        End Sub

        Private Sub OnMaxReceiveTimeChanged(e As ResourcePropertyChangedEventArgs)
            ' A missing or empty new value resets MaxReceiveTime to its default.
            If String.IsNullOrEmpty(CType(e.NewValue, String)) Then
                CType(Me.MaxReceiveTime, ObjectProperty).ResetToDefault()
            End If
        End Sub

        ''' <summary>
        ''' Runs only when RepeatTime is displayable and the profile is known. It compares
        ''' RepeatTime with the whole Points count. The For bounds are evaluated once. For example,
        ''' RepeatTime 3 with 1 point adds 2 points named "&lt;input&gt; 2" and "&lt;input&gt; 3",
        ''' and RepeatTime 1 with 4 points removes the last 3.
        ''' </summary>
        Private Sub OnRepeatTimeChanged(e As ResourcePropertyChangedEventArgs)
            ' create/remove the necessary repeated points to satisfy the current repeat time
            If CType(Me.RepeatTime, ObjectProperty).IsOperationDisplayable Then
                Dim deviceInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(Me.DeviceType.Value)
                If deviceInfo IsNot Nothing Then
                    If Me.RepeatTime.Value > Me.Points.Value.Count Then
                        ' add missing repeated inputs
                        For counter As Integer = 0 To Me.RepeatTime.Value - Me.Points.Value.Count - 1
                            ' The profile input property bound to RepeatTime names a repeat node.
                            ' The input with that name is the template for each added point.
                            Dim repeatNode As String = (From wsp In deviceInfo.DeviceInputProperties Where wsp.BoundProperty = Me.RepeatTime.Name).FirstOrDefault().RepeatNode
                            Dim wsi As EnOceanDeviceInputInfo = (From wpi In deviceInfo.DeviceInputs Where wpi.Name = repeatNode).FirstOrDefault()
                            Dim newPoint As EnOceanPoint = CreatePoint(wsi)
                            ' The number is the count plus one, taken before the Add, so names
                            ' follow the position each point gets.
                            newPoint.Name.FastSetValue(wsi.Name & " " & (Me.Points.Value.Count + 1))
                            newPoint.ChangeMeasurementSystem(Me.Project.MeasurementSystem, False)
                            Me.Points.Value.Add(newPoint)
                        Next
                    Else
                        ' remove extra repeated inputs
                        For counter As Integer = 0 To Me.Points.Value.Count - Me.RepeatTime.Value - 1
                            ' Points are removed from the end, so the earliest points stay.
                            Me.Points.Value.Remove(Me.Points.Value.Last())
                        Next
                    End If
                End If
            End If
        End Sub

        Private Sub OnControllerSpecificChanged()
            AssignDeviceIdAttributes()
        End Sub

        Private Sub OnPointNameChanged(ByVal e As ResourcePropertyChangedEventArgs)
            Me.EnsureUniquePointName(CType(CType(e.RootEvent.Property, ObjectMember).Owner, EnOceanPoint))
        End Sub

        ''' <summary>
        ''' Acts only when another point already has the same name. GetUniqueNameForNewElement
        ''' supplies the replacement, and the name is saved only if it actually changed. Because
        ''' m_ManualChange is set, this rename does not call the handler again.
        ''' </summary>
        Private Sub EnsureUniquePointName(renamedPoint As EnOceanPoint)
            If (From p In Me.Points.Value Where p IsNot renamedPoint AndAlso p.Name.Value = renamedPoint.Name.Value).FirstOrDefault() IsNot Nothing Then
                renamedPoint.Name.Value = Me.Points.Value.GetUniqueNameForNewElement(renamedPoint.Name.Value)
                If renamedPoint.Name.HasChanged Then
                    CType(renamedPoint.Name, ObjectProperty).Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' MaxReceiveTime's operational state is read before both properties are reset to hidden,
        ''' and each binding found in the profile then makes its property operational again. With
        ''' loadValues True, MaxReceiveTime takes the profile default only if it was hidden before.
        ''' A value the user could already see is kept. Unknown device types leave every attribute
        ''' unchanged.
        ''' </summary>
        Private Sub SetDisplayableProperties(Optional ByVal loadValues As Boolean = False)
            Dim deviceInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(Me.DeviceType.Value)
            If deviceInfo IsNot Nothing Then
                Dim wasOperational As Boolean = Me.MaxReceiveTime.GetAttribute(Of OperationalAttribute)().Operational
                ' Both properties start hidden. Only bindings present in the device profile switch
                ' them back on; a profile without repeat time hides its (empty) list.
                Me.MaxReceiveTime.AddAttribute(New OperationalAttribute(False))
                Me.RepeatTime.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Hidden))
                For Each p As EnOceanDeviceInputPropertyInfo In deviceInfo.DeviceInputProperties
                    Select Case True
                        ' Binding names are compared without regard to case.
                        Case String.Equals(p.BoundProperty, "MaxReceiveTime", StringComparison.InvariantCultureIgnoreCase)
                            Me.MaxReceiveTime.AddAttribute(New OperationalAttribute(True))
                            If loadValues AndAlso wasOperational = False Then
                                Me.MaxReceiveTime.Value = Integer.Parse(CStr(p.DefaultValue))
                            End If
                        Case String.Equals(p.BoundProperty, "RepeatTime", StringComparison.InvariantCultureIgnoreCase)
                            Me.m_EnumerationValues = p.EnumerationValues
                            Me.RepeatTime.AddAttribute(New OperationalAttribute(True))
                            ' The profile's property name becomes RepeatTime's display name.
                            Me.RepeatTime.AddAttribute(New DisplayNameAttribute(p.Name))
                    End Select
                Next
            End If
        End Sub

        ''' <summary>
        ''' Makes the point for one device input; the IP2 resource makes its own point type.
        ''' </summary>
        Protected Overridable Function CreatePoint(inputInfo As EnOceanDeviceInputInfo) As EnOceanPoint
            Return New EnOceanPoint(inputInfo)
        End Function

        ''' <summary>
        ''' Unknown device types keep the existing points. Otherwise all points are removed and one
        ''' point is added for each non-repeated input. Repeated inputs are added later by
        ''' OnRepeatTimeChanged. Each Add raises Inserted, so OnPointInserted gives the new point an
        ''' id.
        ''' </summary>
        Private Sub CreatePoints()
            Dim deviceInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(Me.DeviceType.Value)
            If deviceInfo IsNot Nothing Then
                ' clear out old points
                Me.Points.Value.Clear()
                For Each p As EnOceanDeviceInputInfo In deviceInfo.DeviceInputs
                    If Not p.IsRepeated Then
                        Dim newPoint As EnOceanPoint = CreatePoint(p)
                        newPoint.ChangeMeasurementSystem(Me.Project.MeasurementSystem, False)
                        Me.Points.Value.Add(newPoint)
                    End If
                Next
            End If
        End Sub

        Private Sub OnPointInserted(sender As Object, e As PowerListEventArgs(Of EnOceanPoint))
            ' Skipped during deserialization, so stored ids and point state stay as they were
            ' read.
            If Not MyBase.InDeserializationProcess Then
                Me.GeneratePointId(e.Element)
                e.Element.SetupPoint()
            End If
        End Sub
        Private Sub RefreshAttributes(ByVal action As AttributeAction)
            If action = AttributeAction.Assign Then
                SetDisplayableProperties()
            End If
        End Sub

        ''' <summary>
        ''' Called at initialization, after deserialization and when ControllerSpecific changes, so
        ''' DeviceId's attribute follows the flag.
        ''' </summary>
        Private Sub AssignDeviceIdAttributes()
            DeviceId.AddAttribute(New ControllerSpecificPropertyAttribute(ControllerSpecific.Value))
        End Sub
        ''' <summary>
        ''' Checks run in order, and the first failure throws. The base checks come first, then a
        ''' known profile, then each point, then a unique identifier with Critical severity. A
        ''' point's exception is wrapped in a message that names both this device and the point.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)
            MyBase.ValidateConfiguration(platform)

            If EnOceanDeviceProfileManager.GetDeviceInfo(Me.DeviceType.Value) Is Nothing Then
                ' The message uses the lower-cased display name, which gives "Invalid device
                ' type." here.
                Throw New InvalidConfigurationException($"Invalid {Me.DeviceType.DisplayName.ToLower()}.")
            End If


            For Each point In Me.Points.Value
                Try
                    point.ValidateProperties()
                Catch e As Exception
                    Throw New InvalidConfigurationException($"Invalid configuration of {Me.Name} {point.Name.Value} point.", e)
                End Try
            Next

            If IsDeviceIdentifierAlreadyInUse() Then
                Throw New InvalidConfigurationException("More than one EnOcean devices are using the same identifier.", Nothing, ErrorSeverity.Critical)
            End If
        End Sub

        ''' <summary>
        ''' As for the points, a property the profile leaves non-operational (a RepeatTime without choices) is not validated.
        ''' </summary>
        Public Overrides Sub ValidateProperty(ByVal prop As ObjectProperty)
            ' Properties that are not operationally displayable are skipped, so a hidden
            ' RepeatTime or MaxReceiveTime is not validated.
            If prop.IsOperationDisplayable Then MyBase.ValidateProperty(prop)
        End Sub

        Public Function IsDeviceIdentifierAlreadyInUse() As Boolean
            Return IsDeviceIdentifierAlreadyInUse(Me.DeviceId.Value)
        End Function

        Public Function IsDeviceIdentifierAlreadyInUse(ByVal deviceId As String) As Boolean
            ' Compares this DeviceId with those of every EnOcean resource from the ResourceManager
            ' except this one, using exact string equality. OnDeviceIdChanged normalizes case and
            ' length, so this matches equal hex values entered differently.
            Return (From res In Me.ResourceManager.GetResources(Of EnOceanDeviceResource)(True) Where res IsNot Me AndAlso res.DeviceId.Value = deviceId).FirstOrDefault() IsNot Nothing
        End Function

        ''' <summary>
        ''' Acts only when the point has no positive id. The seed is the low 31 bits of the current
        ''' ticks. Next(1, 65535) yields 1 to 65534, and the loop draws again until no point holds
        ''' the candidate. The new point's own id is not positive, so it never blocks a candidate.
        ''' The chosen id is saved at once.
        ''' </summary>
        Private Sub GeneratePointId(point As EnOceanPoint)
            If point.Id.Value <= 0 Then
                Dim rnd As New Random(CInt(DateTime.Now.Ticks And 2147483647))
                Dim newId As Integer
                Do
                    newId = rnd.Next(1, 65535)
                    If (From loopPoint In Me.Points.Value Where loopPoint.Id.Value = newId).FirstOrDefault() Is Nothing Then
                        point.Id.Value = newId
                        CType(point.Id, ObjectProperty).Save()
                    End If
                Loop While point.Id.Value <= 0
            End If
        End Sub
        ''' <summary>
        ''' Without a profile choice list the method returns an empty list. Otherwise it returns one
        ''' member for each dictionary entry, in the dictionary's order.
        ''' </summary>
        Protected Function OnQueryEnumMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            ' An empty list means the current device type offers no RepeatTime choices (the editor lists what it gets).
            If Me.m_EnumerationValues Is Nothing Then
                Return New List(Of PropertyEnumMember)
            Else
                Dim list As New List(Of PropertyEnumMember)
                For Each value As Double In Me.m_EnumerationValues.Keys
                    list.Add(New PropertyEnumMember(value, Me.m_EnumerationValues(value)))
                Next
                Return list
            End If
        End Function
#End Region

        ''' <summary>
        ''' Stored points are converted with True, whereas new points get False when created.
        ''' Resource-driven users are then updated.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)
            For Each p In Me.Points.Value
                p.ChangeMeasurementSystem(newSystem, True)
            Next
            Me.UpdateResourceDrivenUsers()
        End Sub

        ''' <summary>
        ''' Only enabled references that resolve to a ResourceUsageInfo are listed. Points that
        ''' refer to the same resource share one list, grouped by the dictionary's key equality.
        ''' Each point gets its own EnOceanPointContext.
        ''' </summary>
        Public Function GetReferredResources() As Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext)) Implements IResourcesReferrer.GetReferredResources
            Dim result As New Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext))

            For Each point In Me.Points.Value
                If point.ResourceReference.Value.Enabled.Value Then
                    Dim resInfo As ResourceUsageInfo = point.ResourceReference.Value.GetResourceReference()
                    If resInfo IsNot Nothing Then
                        Dim contexts As List(Of IResourceBasedContext) = Nothing
                        If Not result.TryGetValue(resInfo, contexts) Then
                            contexts = New List(Of IResourceBasedContext)
                            result.Add(resInfo, contexts)
                        End If
                        Dim context As New EnOceanPointContext(Me, point)
                        contexts.Add(context)
                    End If
                End If
            Next

            Return result
        End Function

        Public Sub ChangeResourceReference(context As IResourceBasedContext, res As ResourceUsageInfo) Implements IResourcesReferrer.ChangeResourceReference
            ' Contexts that are not EnOceanPointContext are ignored.
            Dim pointContext As EnOceanPointContext = TryCast(context, EnOceanPointContext)
            If pointContext IsNot Nothing Then
                pointContext.ChangeResourceReference(res)
            End If
        End Sub

#Region "IControllerSpecificObjectPropertyProvider Implementation"
        Public Function GetControllerSpecificProperties() As List(Of ObjectProperty) Implements IControllerSpecificObjectPropertyProvider.GetControllerSpecificProperties
            Return ObjectPropertyControllerSpecificHelper.GetContainerControllerSpecificProperties(Me, True)
        End Function

#End Region
#Region "Private class AttributeAction"
        ''' <summary>
        ''' Only Assign triggers work in RefreshAttributes, and Reset is a no-op.
        ''' </summary>
        Private Enum AttributeAction
            Reset = 0
            Assign
        End Enum
#End Region


    End Class

End Namespace
