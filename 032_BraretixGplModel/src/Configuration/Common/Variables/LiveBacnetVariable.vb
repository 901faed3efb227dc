' Binds a variable's value to one property of a BACnet object and writes local value changes to
' the connected device. The variable's value type is derived from the target property's ASN
' primitive type. Property changes are routed through OnPropertyChanged, which dispatches to
' handlers for Target, its PropertyIdentifier and ReadOnly; those handlers re-apply operational
' and read-only attributes. A Value change instead triggers WriteValueToDevice. Adding to or
' removing from Subscribers is forwarded to the subscription manager held by the
' RequiresSubscriptionAttribute on Value, so that attribute must be attached, by
' CreateValueProperty or OnTreeChanged, before subscribers change.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.Common.Variables

    ''' <summary>
    ''' Serializable, but the subscriber list and the logger are excluded from serialization and are
    ''' rebuilt or re-initialised when an instance is constructed.
    ''' </summary>
    <Serializable()>
    Public Class LiveBacnetVariable

        Inherits SimpleVariable

        Implements ILiveVariable


#Region "Members"

        ' Stores the subscribers related to this variable
        <NonSerialized()>
        Private WithEvents m_Subscribers As PowerList(Of ISubscriber)

#End Region


#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the <see cref="LiveBacnetVariable"/> type.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' The list is set to reject repeated instances and null entries, so each subscriber is
            ' subscribed once at most.
            m_Subscribers = New PowerList(Of ISubscriber) With {.AllowMultipleInstances = False, .AllowNullValues = False}
        End Sub

        ''' <summary>
        ''' Creates a new instance of the <see cref="LiveBacnetVariable"/> type using serialization
        ''' info to set it up.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo,
                          ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' The field is NonSerialized and is therefore not restored from the stream; without
            ' recreating it here, Subscribers would be Nothing and its Inserted/Removed handlers
            ' would never fire.
            m_Subscribers = New PowerList(Of ISubscriber) With {.AllowMultipleInstances = False, .AllowNullValues = False}
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Returns the base property unchanged; the override exists only to attach the Browsable
        ''' and DefaultValue(-1) attributes.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue(-1)>
        Public Overrides ReadOnly Property SimpleValueType As GenericProperty(Of SimpleVariableType)
            Get
                Return MyBase.SimpleValueType
            End Get
        End Property

        <Category("Enumeration")>
        <DisplayName("Allow custom values")>
        <DefaultValue(False)>
        <Operational(False)>
        Public Overrides ReadOnly Property AllowCustomValues As GenericProperty(Of Boolean)
            Get
                ' Looked up by name in the Properties bag, so the string must match the name under
                ' which the base class registered the property.
                Return Properties("AllowCustomValues")
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Target")>
        <MergeInParent(True)>
        Public ReadOnly Property Target As GenericProperty(Of BacnetObjectReference)
            Get
                ' Holds the object type, instance, property identifier and local-device flag that
                ' reads and writes use; its defaults are set in InitializeProperties.
                Return Properties("Target")
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Read only")>
        <DefaultValue(False)>
        Public ReadOnly Property [ReadOnly] As GenericProperty(Of Boolean)
            Get
                Return Properties("ReadOnly")
            End Get
        End Property
        ''' <summary>
        ''' Explicit interface implementation that unwraps the GenericProperty so ILiveVariable
        ''' callers get a plain Boolean.
        ''' </summary>
        ReadOnly Property ILiveVariable_ReadOnly As Boolean Implements ILiveVariable.ReadOnly
            Get
                Return [ReadOnly].Value
            End Get
        End Property

        ''' <summary>
        ''' Provides write priority a variable while as a target.
        ''' </summary>
        <Category("Selection")>
        <DisplayName("Write priority")>
        <DefaultValue(16)>
        <Range(1, 16)>
        <Operational(False)>
        Public ReadOnly Property WritePriority As GenericProperty(Of Integer)
            Get
                ' Limited to 1 through 16 with a default of 16; WriteValueToDevice sends it only
                ' when the target is PresentValue, and sends -1 otherwise.
                Return Properties("WritePriority")
            End Get
        End Property

        ''' <summary>
        ''' Gets all the subscribers of this variable.
        ''' </summary>
        <AdvancedSerializationCache(SerializationCacheAttribute.CacheModes.Read)>
        Public ReadOnly Property Subscribers As PowerList(Of ISubscriber) Implements ILiveVariable.Subscribers
            Get
                ' Inserting into or removing from this list raises the events handled by
                ' OnSubscriberAdded and OnSubscriberRemoved.
                Return m_Subscribers
            End Get
        End Property

#End Region

#Region "Methods"

#Region "Initialization"

        Protected Overrides Sub InitializeProperties()
            ' Base properties are registered first, and the Target, ReadOnly and WritePriority
            ' accessors rely on the names added below.
            MyBase.InitializeProperties()

            AddProperty(New GenericProperty(Of BacnetObjectReference)(Me, "Target", New BacnetObjectReference()))
            AddProperty(New GenericProperty(Of Boolean)(Me, "ReadOnly"))
            AddProperty(New GenericProperty(Of Integer)(Me, "WritePriority"))

            ' Set the default value of the read property
            Target.Value.ObjectType.Value = ObjectType.Device
            ' Default target: the ObjectName property of device instance 0 on the local device,
            ' which matches the single "Current Device" entry that OnGetProjectObjectInstances
            ' offers for Device.
            Target.Value.ObjectInstance.Value = 0
            Target.Value.PropertyIdentifier.Value = PropertyIdentifier.ObjectName
            Target.Value.UseLocalDevice.Value = True
            Target.Value.Save()

            ' Attaches the project-based enum providers to Target's ObjectType and ObjectInstance,
            ' so the selectable values come from the project's resources.
            RefreshTargetAttributes(AttributeAction.Assign)
        End Sub

        Protected Overrides Function CreateValueProperty(ByVal valueType As Type, ByVal withUnits As Boolean) As ObjectProperty
            Dim prop As ObjectProperty = MyBase.CreateValueProperty(valueType, withUnits)

            ' VariableManager can be Nothing before the variable belongs to a tree; in that case
            ' OnTreeChanged attaches the subscription attribute later.
            If VariableManager IsNot Nothing Then
                prop.AddAttribute(New RequiresSubscriptionAttribute(True, VariableManager.GetSubscriptionManager(Of BacnetVariableSubscriptionManager)()))
            End If

            Return prop
        End Function

#End Region

#Region "Properties/Fields Handling"

        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            ' ManualChange stays True while a change is handled, and OnQuerySimpleValueType reads
            ' it. The Finally clause clears it even if a handler throws. Each Exit Try jumps to
            ' the Finally clause, so only the first matching branch runs.
            If ShouldHandleChange(e) Then
                ManualChange = True
                Try
                    ' Matching on the root event's property means a change to Target itself
                    ' refreshes everything, and the property-identifier branch below is reached
                    ' only when the root is that identifier.
                    If e.RootEvent.Property Is Me.Target Then
                        OnTargetChanged(e)
                        Exit Try
                    End If

                    ' GenericProperty can be not set because Target is of type BacnetObjectReference
                    If Target IsNot Nothing AndAlso e.RootEvent.Property Is Target.Value.PropertyIdentifier Then
                        OnTargetPropertyIdentifierChanged(e)
                        Exit Try
                    End If

                    If e.RootEvent.Property Is Me.ReadOnly Then
                        OnReadOnlyChanged(e)
                        Exit Try
                    End If

                    ' Only an actual change of Value triggers a device write. Write failures are
                    ' logged at trace level and swallowed, so the base handler still runs.
                    If e.Property Is Value AndAlso e.ValueChanged Then
                        Try
                            WriteValueToDevice()
                        Catch wex As Exception
                            m_Logger.Trace(String.Format("Unable to write the value of BACnet variable '{0}'.", FullName.Value), wex)
                        End Try

                        Exit Try
                    End If
                Finally
                    ManualChange = False
                End Try
            End If

            ' Runs whether or not this class handled the change.
            MyBase.OnPropertyChanged(e)
        End Sub

        Private Sub OnTargetChanged(e As PropertyValueChangedEventArgs)
            ' Reassigns the general attributes and then re-adds the enum providers, because the
            ' referenced Target object may have been replaced.
            RefreshAttributes(AttributeAction.Assign)
            RefreshTargetAttributes(AttributeAction.Assign)
        End Sub

        Private Sub OnTargetPropertyIdentifierChanged(e As PropertyValueChangedEventArgs)
            ' The value type must be updated before RefreshAttributes, because the operational
            ' state that RefreshAttributes assigns depends on the new type.
            ReloadSimpleValueTypeFromBacnetObjectReference()
            ReloadEnumMembersFromPropertyIdentifier()
            RefreshAttributes(AttributeAction.Assign)
        End Sub

        Private Sub OnReadOnlyChanged(e As PropertyValueChangedEventArgs)
            RefreshValueReadOnlyAttribute(AttributeAction.Assign)
        End Sub

        Private Sub ReloadSimpleValueTypeFromBacnetObjectReference()
            ' Clears the operational state first, so SimpleValueType can be changed, and then
            ' re-locks it for Boolean or String after the type and defaults are reset.
            RefreshSimpleValueTypeAttribute(AttributeAction.Reset)

            ' Determine the expected type of value based on the target property type. This allow only
            ' an appropriate selection of target property identifier
            SimpleValueType.Value = GetVariableTypeForPropertyIdentifier(Target.Value.PropertyIdentifier.Value)
            ' Resets the variable's remaining settings to defaults after the type changes, so
            ' values from the previous type are not carried over.
            ResetToDefaults()

            RefreshSimpleValueTypeAttribute(AttributeAction.Assign)
        End Sub

        Private Sub ReloadEnumMembersFromPropertyIdentifier()
        End Sub

        Protected Overrides Sub RefreshAttributes(ByVal action As AttributeAction)
            ' Both refresh overrides apply the same three local refreshes after the base refresh,
            ' so value and general refreshes leave the same attribute state.
            MyBase.RefreshAttributes(action)
            RefreshSimpleValueTypeAttribute(action)
            RefreshWritePriorityAttribute(action)
            RefreshValueReadOnlyAttribute(action)
        End Sub

        Protected Overrides Sub RefreshValueAttributes(action As AttributeAction)
            MyBase.RefreshValueAttributes(action)
            RefreshSimpleValueTypeAttribute(action)
            RefreshWritePriorityAttribute(action)
            RefreshValueReadOnlyAttribute(action)
        End Sub

        Private Sub RefreshTargetAttributes(ByVal action As AttributeAction)
            ' The list of selectable object types is variable. Indeed, in a Local Variables context,
            ' the list must be restricted to the object types existing in the project
            If action = AttributeAction.Assign Then
                Target.Value.ObjectType.AddAttribute(New CustomEnumProviderAttribute(AddressOf OnGetProjectObjectTypes, True, True))
                Target.Value.ObjectInstance.AddAttribute(New CustomEnumProviderAttribute(AddressOf OnGetProjectObjectInstances, True))
            End If
        End Sub

        Private Sub RefreshSimpleValueTypeAttribute(ByVal action As AttributeAction)
            ' A state of Nothing leaves the value type editable. For example, Reset, or an Assign
            ' with type Numeric or Enum, passes Nothing, while an Assign with Boolean or String
            ' passes AutoSet.
            Dim state As PropertyOperationState = Nothing
            If action = AttributeAction.Assign Then
                If SimpleValueType.Value = SimpleVariableType.Boolean OrElse
                   SimpleValueType.Value = SimpleVariableType.String Then
                    state = PropertyOperationState.AutoSet
                End If
            End If

            SetPropertyOperationalAttribute(SimpleValueType, state)
        End Sub

        Private Sub RefreshWritePriorityAttribute(ByVal action As AttributeAction)
            ' Example: with ReadOnly False and PropertyIdentifier PresentValue, the state stays
            ' Nothing and WritePriority remains editable.
            Dim state As PropertyOperationState = Nothing
            If action = AttributeAction.Assign Then
                ' The priority matters only for PresentValue writes, so it is AutoSet when the
                ' variable is read-only or targets another property.
                If [ReadOnly].Value OrElse Target.Value.PropertyIdentifier.Value <> PropertyIdentifier.PresentValue Then
                    state = PropertyOperationState.AutoSet
                End If
            End If

            SetPropertyOperationalAttribute(WritePriority, state)
        End Sub

        Private Sub RefreshValueReadOnlyAttribute(ByVal action As AttributeAction)
            If action = AttributeAction.Assign Then
                ' Mirrors the ReadOnly flag onto Value. A Reset does not remove the attribute but
                ' sets it to False, which leaves Value editable.
                Value.AddAttribute(New ReadOnlyPropertyAttribute([ReadOnly].Value))
            Else
                Value.AddAttribute(New ReadOnlyPropertyAttribute(False))
            End If
        End Sub

        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            ' The enum providers are re-added once the deserialized Target is in place.
            MyBase.OnDeserializationProcessCompleted(context)

            ' Update target's attributes
            RefreshTargetAttributes(AttributeAction.Assign)
        End Sub


        Private Sub WriteValueToDevice()
            ' No write is attempted while Value is in an update, or when any link from
            ' VariableManager to an online device platform is missing; in those cases nothing is
            ' written and nothing is logged.
            If Not Value.InUpdate AndAlso
               VariableManager IsNot Nothing AndAlso
               VariableManager.Project IsNot Nothing AndAlso
               VariableManager.Project.DevicePlatform IsNot Nothing AndAlso
               VariableManager.Project.DevicePlatform.DeviceIsOnline Then
                WriteValueToDevice(VariableManager.Project.DevicePlatform)
            End If
        End Sub

        ''' <summary>
        ''' Does not check whether the device is online; callers of the public interface method must
        ''' supply a usable platform. When ReadOnly is set, nothing is written and Value is not
        ''' saved.
        ''' </summary>
        Public Sub WriteValueToDevice(platform As Platforms.Platform) Implements ILiveVariable.WriteValueToDevice
            If Not [ReadOnly].Value Then
                Dim bacnetSvc As IBacnetService = platform.Device.GetService(Of IBacnetService)()
                ' Passes the connected device's own instance ID so that the reference can resolve
                ' a target marked as using the local device.
                Dim targetObject As ObjectPropertyReference = Target.Value.ToObjectPropertyReference(CType(bacnetSvc.DeviceObject, StandardBacnetObject).ObjectIdentifier.InstanceId)

                ' Returns -1 when the target is not PresentValue, so no priority is applied to
                ' other properties.
                Dim priority As Integer = -1
                If Target.Value.PropertyIdentifier.Value = PropertyIdentifier.PresentValue Then
                    priority = Me.WritePriority.Value
                End If

                Dim wrappedValue As Object = Value.Value
                Try
                    ' NaN becomes Nothing, so a null is written. CSng throws for values that
                    ' cannot be converted, and the catch lets those values pass through unchanged.
                    If Single.IsNaN(CSng(wrappedValue)) Then
                        wrappedValue = Nothing
                    End If
                Catch ex As Exception
                End Try

                If wrappedValue IsNot Nothing Then
                    ' Converts the value to the CLR type matching the value type before writing. A
                    ' value of Nothing skips conversion and is sent as is.
                    Select Case SimpleValueType.Value
                        Case SimpleVariableType.Boolean
                            wrappedValue = Convert.ToBoolean(wrappedValue)

                        Case SimpleVariableType.Enum
                            If Target.Value.ObjectType.Value = ObjectType.BinaryInput OrElse
                           Target.Value.ObjectType.Value = ObjectType.BinaryOutput OrElse
                           Target.Value.ObjectType.Value = ObjectType.BinaryValue Then
                                ' For binary objects the number maps to BinaryPV: 0 becomes
                                ' Inactive and any other number, for example 2, becomes Active.
                                ' Other enumerated targets are sent as UInt32.
                                wrappedValue = If(wrappedValue = 0, BinaryPV.Inactive, BinaryPV.Active)
                            Else
                                wrappedValue = Convert.ToUInt32(wrappedValue)
                            End If

                        Case SimpleVariableType.Numeric
                            wrappedValue = Convert.ToSingle(wrappedValue)

                        Case SimpleVariableType.String
                            wrappedValue = Convert.ToString(wrappedValue)

                    End Select
                End If

                bacnetSvc.WriteObjectProperty(targetObject.ObjectIdentifier, targetObject.PropertyIdentifier, wrappedValue, priority, -1, -1)
                ' Value is saved only after WriteObjectProperty returns without throwing.
                Value.Save()
            End If
        End Sub

#End Region

#Region "Enum Handling"

        Private Function OnGetProjectObjectTypes(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            ' Returning Nothing when there is no project gives the enum provider no members to
            ' list.
            If Project Is Nothing Then
                Return Nothing
            End If

            Dim members As New List(Of PropertyEnumMember)
            Dim objectTypes As New List(Of ObjectType)
            ' Yields one member per distinct object type among the project's BACnet object
            ' resources, in order of first appearance. For example, three AnalogValue resources
            ' and one BinaryInput produce two members.
            For Each obj As IBacnetObjectResource In Project.ResourceManager.GetResources(Of IBacnetObjectResource)(True)
                If Not objectTypes.Contains(obj.ObjectType) Then
                    objectTypes.Add(obj.ObjectType)
                    members.Add(New PropertyEnumMember(CType(obj.ObjectType, Integer), EnumTools.GetEnumMemberDescription(GetType(ObjectType), obj.ObjectType)))
                End If
            Next

            ' Members are sorted by display name only if the property's
            ' CustomEnumProviderAttribute asks for sorting; otherwise discovery order is kept.
            If prop.HasAttribute(Of CustomEnumProviderAttribute)() AndAlso prop.GetAttribute(Of CustomEnumProviderAttribute)().SortMembers Then
                Return members.OrderBy(Function(member) member.Name).ToList()
            Else
                Return members
            End If
        End Function

        Private Function OnGetProjectObjectInstances() As List(Of PropertyEnumMember)
            If Project Is Nothing Then
                Return Nothing
            End If

            Dim members As New List(Of PropertyEnumMember)

            ' A Device target always offers the single instance 0, labelled "Current Device". Any
            ' other type lists the instance IDs of the project resources of that type, labelled
            ' with the resource names.
            If Target.Value.ObjectType.Value = ObjectType.Device Then
                members.Add(New PropertyEnumMember(0, "Current Device"))
            Else
                For Each obj As IBacnetObjectResource In Project.ResourceManager.GetResources(Of IBacnetObjectResource)(True)
                    If obj.ObjectType = Target.Value.ObjectType.Value Then
                        members.Add(New PropertyEnumMember(obj.GetObjectIdentifier().InstanceId, DirectCast(obj, ResourceUsageInfo).Name))
                    End If
                Next
            End If

            Return members
        End Function

#End Region

#End Region

#Region "Bacnet Related Methods"

        Private Function GetAsnDataTypeForProperty(ByVal propertyId As PropertyIdentifier) As AsnPrimitiveType
            ' Builds an identifier from the current target and instantiates the matching standard
            ' object class to look up the property's ASN primitive type. -1 means that no standard
            ' class exists or that the class does not define the property.
            Dim targetId As New ObjectIdentifier(Me.Target.Value.ObjectType.Value, Me.Target.Value.ObjectInstance.Value)
            Dim psType As AsnPrimitiveType = CType(-1, AsnPrimitiveType)

            If targetId.GetAssociatedStandardObjectType() IsNot Nothing Then
                Dim bos As StandardBacnetObject = CType(Activator.CreateInstance(targetId.GetAssociatedStandardObjectType(), {Nothing, targetId}), StandardBacnetObject)
                Dim prop As BacnetProperty = bos.Properties.GetPropertyFromIdentifier(propertyId)
                If prop IsNot Nothing Then
                    psType = prop.PrimitiveType
                End If
            End If

            Return psType
        End Function

        Private Function GetVariableTypeForPropertyIdentifier(ByVal propertyId As PropertyIdentifier) As SimpleVariableType
            Dim psType As AsnPrimitiveType = GetAsnDataTypeForProperty(propertyId)
            ' An unknown type falls back to Real, which maps to Numeric.
            If psType = CType(-1, AsnPrimitiveType) Then
                psType = AsnPrimitiveType.Real
            End If

            Select Case psType
                Case AsnPrimitiveType.Boolean
                    Return SimpleVariableType.Boolean

                Case AsnPrimitiveType.CharacterString
                    Return SimpleVariableType.String

                Case AsnPrimitiveType.Enumerated
                    Return SimpleVariableType.Enum

                Case Else
                    ' Example: PresentValue on a MultiStateValue has no Boolean, CharacterString
                    ' or Enumerated primitive, so it reaches this branch and becomes Enum; the
                    ' same property on any other object type becomes Numeric.
                    If propertyId = PropertyIdentifier.PresentValue AndAlso
                       (Target.Value.ObjectType.Value = ObjectType.MultiStateValue OrElse
                        Target.Value.ObjectType.Value = ObjectType.MultiStateInput OrElse
                        Target.Value.ObjectType.Value = ObjectType.MultiStateOutput) Then
                        Return SimpleVariableType.Enum
                    End If

                    Return SimpleVariableType.Numeric
            End Select
        End Function

#End Region

#Region "Overrides"

        Protected Overrides Sub OnTreeChanged(ByVal oldTree As ITree(Of IVariableComponent),
                                              ByVal newTree As ITree(Of IVariableComponent))
            MyBase.OnTreeChanged(oldTree, newTree)

            ' When the variable joins a tree, Value gets the subscription attribute that points to
            ' the BACnet subscription manager, which the subscriber handlers below depend on.
            If newTree IsNot Nothing Then
                Value.AddAttribute(New RequiresSubscriptionAttribute(True, VariableManager.GetSubscriptionManager(Of BacnetVariableSubscriptionManager)()))
            End If
        End Sub

        Private Sub OnSubscriberAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ISubscriber)) Handles m_Subscribers.Inserted
            ' Registers Value with the new subscriber through the manager stored on Value's
            ' RequiresSubscriptionAttribute, so the attribute must already be attached.
            Value.GetAttribute(Of RequiresSubscriptionAttribute)(True).SubscriptionManager.Subscribe(Value, e.Element)
        End Sub

        Private Sub OnSubscriberRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ISubscriber)) Handles m_Subscribers.Removed
            ' Mirrors OnSubscriberAdded and unregisters the removed subscriber through the same
            ' manager.
            Value.GetAttribute(Of RequiresSubscriptionAttribute)(True).SubscriptionManager.Unsubscribe(Value, e.Element)
        End Sub

        ''' <summary>
        ''' Excluded from serialization. The logger is used only to trace failed device writes in
        ''' OnPropertyChanged.
        ''' </summary>
        <NonSerialized()>
        Private m_Logger As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Variables)
        Protected Overrides Function OnQuerySimpleValueType(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim enumMembers As New List(Of PropertyEnumMember)()
            'if ManualChange is true, it means user used Enumeration Editor to change value type
            If (Not ManualChange) Then
                Select Case SimpleValueType.Value
                    Case SimpleVariableType.Numeric, SimpleVariableType.Enum
                        enumMembers.Add(New PropertyEnumMember(CDbl(SimpleVariableType.Enum), EnumTools.GetEnumMemberDescription(GetType(SimpleVariableType), SimpleVariableType.Enum)))
                        enumMembers.Add(New PropertyEnumMember(CDbl(SimpleVariableType.Numeric), EnumTools.GetEnumMemberDescription(GetType(SimpleVariableType), SimpleVariableType.Numeric)))
                    Case Else
                        enumMembers = MyBase.OnQuerySimpleValueType(prop)
                End Select
            Else
                enumMembers = MyBase.OnQuerySimpleValueType(prop)
            End If
            Return enumMembers
        End Function

#End Region

    End Class

End Namespace
