Imports System.Collections.Generic
Imports System.ComponentModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.ShortStack.Variables

    ''' <summary>
    ''' Class that describes a short stack live variable. The live variable can be directly linked to a datapoint on the short stack
    ''' </summary>
    <Serializable()> _
    Public Class ShortStackLiveVariable
        Inherits SimpleVariable
        Implements ILiveVariable

#Region "Attributes"
        ''' <summary>
        ''' Set once the DevicePlatformChanged handler is attached, so later property changes do not
        ''' attach it again.
        ''' </summary>
        <NonSerialized()> Private m_ProjectHandlerAdded As Boolean
        ''' <summary>
        ''' Not serialized, so both constructors must create the list. Inserts and removes are
        ''' forwarded to the subscription manager.
        ''' </summary>
        <NonSerialized()> Private WithEvents m_Subscribers As PowerList(Of ISubscriber)
        <NonSerialized()> Private m_Logger As NLog.Logger = NLog.LogManager.GetLogger(Logging.LoggerNameProvider.Variables)
#End Region
#Region "Properties"

        ''' <summary>
        ''' Get the list of subscribers. N.B.: Subscribers can change anytime, even when the resources are reloading..
        ''' </summary>
        Public ReadOnly Property Subscribers As PowerList(Of ISubscriber) Implements ILiveVariable.Subscribers
            Get
                Return m_Subscribers
            End Get
        End Property

        <Browsable(True)> _
        <DefaultValue(-1)> _
        Public Overrides ReadOnly Property SimpleValueType As GenericProperty(Of SimpleVariableType)
            Get
                Return MyBase.SimpleValueType
            End Get
        End Property

        ''' <summary>
        ''' Flag that indicates whether custom values can be entered bu the user for enum variables
        ''' </summary>
        <Category("Enumeration")> _
        <DisplayName("Allow custom values")> _
        <DefaultValue(False)> _
        <Operational(False)> _
        Public Overrides ReadOnly Property AllowCustomValues As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("AllowCustomValues"), GenericProperty(Of Boolean))
            End Get
        End Property
        <Category("Selection")> _
        <DisplayName("Target")> _
        <MergeInParent(True)> _
        Public ReadOnly Property Target As GenericProperty(Of ShortStackVariableReference)
            Get
                Return DirectCast(Properties("Target"), GenericProperty(Of ShortStackVariableReference))
            End Get
        End Property

        <Category("Selection")> _
        <DisplayName("Read only")> _
        <DefaultValue(False)> _
        Public ReadOnly Property [ReadOnly] As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("ReadOnly"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Exposes the current state of the ReadOnly flag to ILiveVariable callers.
        ''' </summary>
        Private ReadOnly Property ILiveVariable_ReadOnly As Boolean Implements ILiveVariable.ReadOnly
            Get
                Return [ReadOnly].Value
            End Get
        End Property

#End Region

#Region "Public Interface"
        ''' <summary>
        ''' Creates a short stack live variable.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' Duplicates and nulls are rejected, so each subscriber is subscribed at most once and
            ' never as Nothing.
            m_Subscribers = New PowerList(Of ISubscriber) With {.AllowMultipleInstances = False, .AllowNullValues = False}
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The subscriber list is not serialized, so a deserialized variable starts with an
            ' empty list.
            m_Subscribers = New PowerList(Of ISubscriber) With {.AllowMultipleInstances = False, .AllowNullValues = False}
        End Sub
#End Region

#Region "Overrides"
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of Boolean)(Me, "ReadOnly"))
            AddProperty(New GenericProperty(Of ShortStackVariableReference)(Me, "Target", New ShortStackVariableReference()))
        End Sub

        Protected Overrides Function CreateValueProperty(valueType As Type, withUnits As Boolean) As ObjectProperty
            Dim valueProp = MyBase.CreateValueProperty(valueType, withUnits)
            If VariableManager IsNot Nothing Then
                valueProp.AddAttribute(New RequiresSubscriptionAttribute(True, VariableManager.GetSubscriptionManager(Of ShortStackVariableSubscriptionManager)()))
            End If
            Return valueProp
        End Function

        Protected Overloads Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            ' With no device platform yet, wait for DevicePlatformChanged to bind the target
            ' device later.
            If Project IsNot Nothing AndAlso Project.DevicePlatform Is Nothing AndAlso Not m_ProjectHandlerAdded Then
                m_ProjectHandlerAdded = True
                AddHandler Project.DevicePlatformChanged, AddressOf OnDevicePlatformChanged
            End If
            ' Binds the target to the platform device only when it offers an ILonService. Once
            ' bound, the pending platform handler is no longer needed.
            If Project IsNot Nothing AndAlso Project.DevicePlatform IsNot Nothing AndAlso Target.Value.Device Is Nothing AndAlso Project.DevicePlatform.Device.GetService(Of ILonService)() IsNot Nothing Then
                Target.Value.Device = Project.DevicePlatform.Device
                RemoveHandler Project.DevicePlatformChanged, AddressOf OnDevicePlatformChanged
            End If
            If Not ShouldHandleChange(e) Then
                Exit Sub
            End If

            ' ManualChange stays set while the change is handled. OnQuerySimpleValueType reads it
            ' to decide which value types to offer.
            ManualChange = True
            Try
                ' Matching event handler
                Const ON_RELOAD = True
                ' Only the first matching case runs, so a ReadOnly change takes precedence over a
                ' path change, which takes precedence over a value change.
                Select Case ON_RELOAD
                    Case e.RootEvent.Property Is [ReadOnly]
                        OnReadOnlyChanged(e)
                    Case e.RootEvent.Property.Name = "DataPointPath"
                        OnDataPointPathChanged(e)
                    Case e.Property Is Value
                        ' A failed device write is only traced, so the property change itself
                        ' still completes.
                        Try
                            WriteValueToDevice()
                        Catch ex As Exception
                            m_Logger.Trace($"Unable to write the value of the ShortStack live variable '{FullName.Value}'.", ex)
                        End Try
                End Select
            Finally
                ManualChange = False
            End Try
        End Sub

        Private Sub OnDataPointPathChanged(e As PropertyValueChangedEventArgs)
            ' Reloading from the data point only happens once a device is bound to the target.
            If Target.Value.Device IsNot Nothing Then
                ' The value type is reloaded before the enum members and read-only state, and
                ' attributes are reassigned last.
                ReloadSimpleValueTypeFromDataPoint()
                ReloadEnumMembersFromDataPoint()
                ReloadReadOnlyFromDataPoint()
                RefreshAttributes(AttributeAction.Assign)
            End If
        End Sub
        Private Sub OnReadOnlyChanged(e As PropertyValueChangedEventArgs)
            RefreshValueReadOnlyAttribute(AttributeAction.Assign)
        End Sub

        Private Sub ReloadReadOnlyFromDataPoint()
            ' Reset locks the ReadOnly flag and makes Value editable. The flag is then taken from
            ' the data point, and both attributes are assigned again from that new state.
            RefreshReadOnlyAttribute(AttributeAction.Reset)
            RefreshValueReadOnlyAttribute(AttributeAction.Reset)
            [ReadOnly].Value = IsValueReadOnly()
            RefreshReadOnlyAttribute(AttributeAction.Assign)
            RefreshValueReadOnlyAttribute(AttributeAction.Assign)
        End Sub

        Private Function IsValueReadOnly() As Boolean
            ' Defaults to read-only when there is no target to ask.
            Dim isReadOnly = True
            If Target IsNot Nothing AndAlso Target.Value IsNot Nothing Then
                isReadOnly = ShortStackLiveVariableCreationHelper.IsValueReadOnly(Target.Value.GetDataPointNode())
            End If
            Return isReadOnly
        End Function

        Private Sub ReloadSimpleValueTypeFromDataPoint()
            Dim treeNode = Target.Value.GetDataPointNode()
            If treeNode IsNot Nothing Then
                RefreshSimpleValueTypeAttribute(AttributeAction.Reset)
                SimpleValueType.Value = ShortStackLiveVariableCreationHelper.GetValueType(treeNode)
                ResetToDefaults()
                RefreshSimpleValueTypeAttribute(AttributeAction.Assign)
            End If
        End Sub

        Private Sub ReloadEnumMembersFromDataPoint()
            ' Cleared first so members from a previous data point never remain. A non-enum data
            ' point leaves the list empty.
            EnumMembers.Value.Clear()
            Dim enumNode = TryCast(Target.Value.GetDataPointNode(), EnumTreeNode)
            If enumNode IsNot Nothing Then
                For Each member In enumNode.Members.Values
                    EnumMembers.Value.Add(New VariableEnumMember(member.MemberName, member.MemberIndex))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Both refresh overrides apply the same three attribute updates after the base class.
        ''' </summary>
        Protected Overrides Sub RefreshAttributes(action As AttributeAction)
            MyBase.RefreshAttributes(action)
            RefreshReadOnlyAttribute(action)
            RefreshSimpleValueTypeAttribute(action)
            RefreshValueReadOnlyAttribute(action)
        End Sub
        Protected Overrides Sub RefreshValueAttributes(action As AttributeAction)
            MyBase.RefreshValueAttributes(action)
            RefreshReadOnlyAttribute(action)
            RefreshSimpleValueTypeAttribute(action)
            RefreshValueReadOnlyAttribute(action)
        End Sub

        Private Sub RefreshSimpleValueTypeAttribute(action As AttributeAction)
            Dim pos As PropertyOperationState = 0
            If action = AttributeAction.Assign Then
                ' Boolean and String variables cannot switch type. Other types stay editable.
                If (SimpleValueType.Value = SimpleVariableType.Boolean OrElse SimpleValueType.Value = SimpleVariableType.String) Then
                    pos = PropertyOperationState.ReadOnly
                End If
            End If
            SetPropertyOperationalAttribute(SimpleValueType, pos)
        End Sub

        Private Sub RefreshReadOnlyAttribute(action As AttributeAction)
            ' The ReadOnly flag is locked on Reset and for read-only data points. The user can
            ' only change it for writable points.
            Dim pos As PropertyOperationState = PropertyOperationState.ReadOnly
            If action = AttributeAction.Assign Then
                If Not IsValueReadOnly() Then
                    pos = 0
                End If
            End If
            SetPropertyOperationalAttribute([ReadOnly], pos)
        End Sub

        Private Sub RefreshValueReadOnlyAttribute(action As AttributeAction)
            If action = AttributeAction.Assign Then
                ' After Assign, Value's read-only state follows the ReadOnly flag. A reset always
                ' makes Value editable.
                Value.AddAttribute(New ReadOnlyPropertyAttribute([ReadOnly].Value))
            Else
                Value.AddAttribute(New ReadOnlyPropertyAttribute(False))
            End If
        End Sub


        Protected Overrides Sub OnTreeChanged(oldTree As ITree(Of IVariableComponent), newTree As ITree(Of IVariableComponent))
            MyBase.OnTreeChanged(oldTree, newTree)
            If newTree IsNot Nothing Then
                ' Each new tree gets a RequiresSubscriptionAttribute bound to that tree's
                ' subscription manager.
                Value.AddAttribute(New RequiresSubscriptionAttribute(True, VariableManager.GetSubscriptionManager(Of ShortStackVariableSubscriptionManager)()))
            End If
        End Sub

        Private Sub OnDevicePlatformChanged(sender As Object, e As EventArgs)
            If Project.DevicePlatform IsNot Nothing AndAlso Target.Value.Device Is Nothing AndAlso Project.DevicePlatform.Device.GetService(Of ILonService)() IsNot Nothing Then
                Target.Value.Device = Project.DevicePlatform.Device
                RemoveHandler Project.DevicePlatformChanged, AddressOf OnDevicePlatformChanged
                If Target.Value.Device IsNot Nothing Then
                    RefreshAttributes(AttributeAction.Assign)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets the value
        ''' </summary>
        Public Sub SetValue(data As ILonDataObject)
            ' Enum data points are stored by their numeric value. Node types not listed are stored
            ' as text.
            Dim treeNode As TreeNodeBase = Target.Value.GetDataPointNode(data)
            Select Case True
                Case TypeOf treeNode Is BitFieldTreeNode
                    Value.FastSetValue(DirectCast(treeNode, ObjectProperty).Value)
                Case TypeOf treeNode Is EnumTreeNode
                    Value.FastSetValue(DirectCast(treeNode, EnumTreeNode).NumericValue)
                Case TypeOf treeNode Is ScalarTreeNode
                    Value.FastSetValue(DirectCast(treeNode, ObjectProperty).Value)
                Case Else
                    Value.FastSetValue(DirectCast(treeNode, ObjectProperty).Value.ToString())
            End Select
        End Sub

        Private Sub OnSubscriberAdded(sender As Object, e As PowerListEventArgs(Of ISubscriber)) Handles m_Subscribers.Inserted
            ' Relies on the RequiresSubscriptionAttribute added in CreateValueProperty or
            ' OnTreeChanged.
            Value.GetAttribute(Of RequiresSubscriptionAttribute)(True).SubscriptionManager.Subscribe(Value, e.Element)
        End Sub

        Private Sub OnSubscriberRemoved(sender As Object, e As PowerListEventArgs(Of ISubscriber)) Handles m_Subscribers.Removed
            Value.GetAttribute(Of RequiresSubscriptionAttribute)(True).SubscriptionManager.Unsubscribe(Value, e.Element)
        End Sub

        Private Sub WriteValueToDevice()
            ' Skipped while Value is inside a BeginUpdate/EndUpdate block, such as the one below,
            ' and whenever the device is not online.
            If Not Me.Value.InUpdate AndAlso VariableManager IsNot Nothing AndAlso VariableManager.Project IsNot Nothing AndAlso VariableManager.Project.DevicePlatform IsNot Nothing AndAlso VariableManager.Project.DevicePlatform.DeviceIsOnline Then
                WriteValueToDevice(VariableManager.Project.DevicePlatform)
            End If
        End Sub

        Public Sub WriteValueToDevice(platform As Platforms.Platform)
            ' Read-only variables are never written, and no error is raised.
            If [ReadOnly].Value Then
                Exit Sub
            End If

            Dim treeNode As TreeNodeBase = Target.Value.GetDataPointNode()
            If treeNode Is Nothing Then
                ' Thrown when the data point path does not resolve. The property-change path logs
                ' and swallows it.
                Throw New InvalidConfigurationException("Invalid data point path")
            End If
            Try
                ' EndUpdate runs even if the device save fails. Value.Save is reached only after a
                ' successful save.
                Value.BeginUpdate()
                treeNode.FastSetValue(Value.Value)
                treeNode.OwnerEntity.Save(True)
            Finally
                Value.EndUpdate()
            End Try
            Value.Save()
        End Sub
        Protected Overrides Function OnQuerySimpleValueType(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)
            ' Without a data point path, only None is offered.
            If String.IsNullOrEmpty(Target.Value.DataPointPath.Value) Then
                result.Add(New PropertyEnumMember(CSng(SimpleVariableType.None), EnumTools.GetEnumMemberDescription(GetType(SimpleVariableType), SimpleVariableType.None)))
                Return result
            Else
                ' Outside a manual change, Numeric and Enum variables may only switch between
                ' these two types.
                If Not ManualChange Then
                    If SimpleValueType.Value = SimpleVariableType.Numeric OrElse SimpleValueType.Value = SimpleVariableType.Enum Then
                        result.Add(New PropertyEnumMember(CSng(SimpleVariableType.Enum), EnumTools.GetEnumMemberDescription(GetType(SimpleVariableType), SimpleVariableType.Enum)))
                        result.Add(New PropertyEnumMember(CSng(SimpleVariableType.Numeric), EnumTools.GetEnumMemberDescription(GetType(SimpleVariableType), SimpleVariableType.Numeric)))
                        Return result
                    End If
                End If
                result = MyBase.OnQuerySimpleValueType(prop)
            End If
            Return result
        End Function
#End Region

    End Class
End Namespace
