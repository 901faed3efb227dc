' Exposes a BACnet object resource's name, type, instance and alarm settings as view properties,
' and keeps the alarm view model in step with the model. InitializeViewProperties registers the
' properties and then calls InitializeAlarm, which attaches an alarm view model only when the
' device platform supports alarms. The model-change handlers call InitializeAlarm again when
' AlarmParameters changes or the resource becomes visible. On an Index change they refresh the
' instance enum provider and show or hide the Alarm property. m_AlarmProperty records which model
' AlarmParameters object the current alarm view model was built from, so a repeat call for that
' same object only reinitializes its values.
Imports System.Drawing
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
    Public MustInherit Class BacnetObjectResourceViewModel
        Inherits BacnetResourceViewModel
        Implements IBacnetAlarmProvider

        ''' <summary>
        ''' The model AlarmParameters property that the current Alarm value was built from, or
        ''' Nothing when no alarm is attached. InitializeAlarm compares it by reference to decide
        ''' between reinitializing and rebuilding.
        ''' </summary>
        Private m_AlarmProperty As Object
        Private m_SupportingAlarms As Boolean

        Public MustOverride ReadOnly Property ObjectType As ObjectType

        Public ReadOnly Property ObjectInstance As Integer
            Get
                ' Read from the model resource's object identifier on every access, so it follows
                ' any renumbering of the model. The cast requires ModelResource to be a
                ' BacnetObjectResource.
                Return CType(ModelResource, BacnetObjectResource).GetObjectIdentifier.InstanceId
            End Get
        End Property

        <ComponentModel.Category("General")>
        <ComponentModel.DisplayName("Object name")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As [Shared].Properties.GenericProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property

        <ComponentModel.Category("Alarm")>
        <MergeInParent(True)>
        Public ReadOnly Property Alarm As [Shared].Properties.GenericProperty(Of BacnetAlarmViewModel)
            Get
                Return Properties("Alarm")
            End Get
        End Property

        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetAlarmProvider.AlarmEnabled
            Get
                ' A missing alarm counts as disabled, so callers such as the ReportableAlarmImage
                ' lambda need no null check.
                Return If(Alarm.Value IsNot Nothing, Alarm.Value.Enabled.Value, False)
            End Get
        End Property

        Public ReadOnly Property AlarmProperty As [Shared].Properties.GenericProperty(Of BacnetAlarmViewModel) Implements IBacnetAlarmProvider.AlarmProperty
            Get
                Return Alarm
            End Get
        End Property

        <ComponentModel.Browsable(False)>
        <Reportable(True, 40, "")>
        Public ReadOnly Property ReportableAlarmImage As [Shared].Properties.CustomGenericProperty(Of Image)
            Get
                ' This entry is only added in InitializeViewProperties, and only if
                ' IsAlarmSupported returned True at that time.
                Return Properties("ReportableAlarmImage")
            End Get
        End Property

        <ComponentModel.DisplayName("Object instance")>
        <ReadOnlyProperty(True)>
        <ComponentModel.Category("BACnet Properties")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <BindableProperty(False)>
        Public ReadOnly Property BacnetObjectInstanceProperty As [Shared].Properties.ReflectionMemberProperty(Of Integer)
            Get
                Return Properties("BacnetObjectInstanceProperty")
            End Get
        End Property

        <ComponentModel.DisplayName("Object type")>
        <ReadOnlyProperty(True)>
        <ComponentModel.Category("BACnet Properties")>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        <BindableProperty(False)>
        Public ReadOnly Property BacnetObjectTypeProperty As [Shared].Properties.ReflectionMemberProperty(Of ObjectType)
            Get
                Return Properties("BacnetObjectTypeProperty")
            End Get
        End Property

        Public Sub New(owner As BacnetObjectResource)
            MyBase.New(owner)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim resource As BacnetObjectResource = CType(ModelResource, BacnetObjectResource)

            ' Seeded with the model's current name and linked to the model's ObjectName property.
            AddViewModelPropertyWithReference(resource.ObjectName, New [Shared].Properties.GenericProperty(Of String)(Me, "ObjectName", resource.ObjectName.Value))
            ' Created with no model reference and no value; InitializeAlarm sets its value at the
            ' end of InitializeViewProperties.
            AddViewModelPropertyWithReference(Nothing, New [Shared].Properties.GenericProperty(Of BacnetAlarmViewModel)(Me, "Alarm"))

            ' These reflection properties read the ObjectType and ObjectInstance members by name,
            ' so renaming those members breaks both entries.
            AddProperty(New [Shared].Properties.ReflectionMemberProperty(Of ObjectType)(Me, "BacnetObjectTypeProperty", "ObjectType"))
            AddProperty(New [Shared].Properties.ReflectionMemberProperty(Of Integer)(Me, "BacnetObjectInstanceProperty", "ObjectInstance"))
            ' The provider returns a single member, the current instance, so the read-only field
            ' shows its number. The provider is attached again after an Index change.
            BacnetObjectInstanceProperty.AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function() GetObjectInstanceValue()))

            If IsAlarmSupported() Then
                ' The lambda runs on every read, so the image appears or disappears as the alarm's
                ' Enabled value changes, without re-adding the property.
                AddProperty(New [Shared].Properties.CustomGenericProperty(Of Image)(Me, "ReportableAlarmImage", Function()
                                                                                                                  If Not AlarmEnabled Then Return Nothing
                                                                                                                  Return BacnetResourceViewModel.AlarmImage
                                                                                                              End Function))
            End If

            ' Called last because it assigns Alarm.Value, which requires the Alarm property
            ' registered above.
            InitializeAlarm(resource)
        End Sub

        Protected Overrides Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            MyBase.OnModelResourceResourcePropertyChanged(sender, e)

            ' Only the first matching case runs. The AlarmParameters test uses RootEvent, so
            ' changes nested inside AlarmParameters also rebuild or refresh the alarm.
            Select Case True
                Case e.RootEvent.Property.Name.Equals("AlarmParameters")
                    InitializeAlarm(CType(ModelResource, BacnetObjectResource))
                Case e.Property.Name.Equals("Visible") AndAlso e.NewValue IsNot Nothing AndAlso e.NewValue = True ' If block shown again, initialize the alarm
                    InitializeAlarm(CType(ModelResource, BacnetObjectResource))
            End Select
        End Sub

        Private Sub InitializeAlarm(resource As BacnetObjectResource)
            ' Does nothing on platforms without alarm support, leaving Alarm as it is.
            If IsAlarmSupported() Then
                Dim alarmProp As Object = If(resource.Properties.Contains("AlarmParameters"), resource.Properties("AlarmParameters"), Nothing)

                If m_AlarmProperty IsNot Nothing Then
                    ' Looks up the view model registered for the previously attached model
                    ' property. If that lookup returns Nothing, the branch below clears Alarm and
                    ' rebuilds.
                    Dim currentAlarm As BacnetAlarmViewModel = CType(ViewModelManager.GetViewModelObject(m_AlarmProperty, False), BacnetAlarmViewModel)
                    If currentAlarm IsNot Nothing AndAlso alarmProp Is m_AlarmProperty Then
                        currentAlarm.ReinitializeValues()
                        Return
                    Else
                        If currentAlarm IsNot Nothing Then
                            currentAlarm.Dispose()
                        End If
                        Me.Alarm.Value = Nothing
                    End If
                End If
                ' Cleared before rebuilding, so a failed GetAlarm leaves no stale reference and a
                ' later call tries again.
                m_AlarmProperty = Nothing

                If alarmProp IsNot Nothing Then
                    Dim newAlarm As BacnetAlarmViewModel = GetAlarm(CType(ModelResource, BacnetObjectResource))

                    If newAlarm IsNot Nothing Then
                        ' Recorded only when a view model was actually obtained.
                        m_AlarmProperty = alarmProp
                        Me.Alarm.Value = newAlarm
                    End If
                End If
            End If
        End Sub

        Protected Overridable Function IsAlarmSupported() As Boolean
            ' Without a device platform, alarms are treated as unsupported.
            Return ModelResource.DevicePlatform IsNot Nothing AndAlso ModelResource.DevicePlatform.SupportsRequirement("Alarms")
        End Function

        Protected Function GetAlarm(resource As BacnetObjectResource) As BacnetAlarmViewModel
            ' Indexes AlarmParameters directly, so callers must first check that it exists, as
            ' InitializeAlarm does.
            Return CType(ViewModelManager.GetViewModelObject(resource.Properties("AlarmParameters")), BacnetAlarmViewModel)
        End Function

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            ' The name is copied only when the value really changed, which avoids a redundant view
            ' update.
            If e.PropertyName = "Name" AndAlso Not e.NewValue.Equals(e.OldValue) Then
                Name.Value = ModelResource.Name
            ElseIf e.PropertyName = "Index" Then ' When a SmartVue board is inserted/removed, the instance number may change, therefore we need to refresh the enum value provider of BacnetObjectInstanceProperty
                BacnetObjectInstanceProperty.AddAttribute(New [Shared].Properties.CustomEnumProviderAttribute(Function() GetObjectInstanceValue()))
                ' Alarm support is checked again here. If alarms are supported, a missing alarm is
                ' attached and the Alarm property is shown. Otherwise any attached alarm is reset
                ' to defaults and the property is hidden, while the view model itself is kept.
                If IsAlarmSupported() Then
                    If m_AlarmProperty Is Nothing Then
                        InitializeAlarm(CType(ModelResource, BacnetObjectResource))
                    End If
                    Alarm.AddAttribute(New ComponentModel.BrowsableAttribute(True))
                Else
                    If m_AlarmProperty IsNot Nothing Then
                        If Alarm.Value IsNot Nothing Then Alarm.Value.ResetToDefaultValues()
                    End If
                    Alarm.AddAttribute(New ComponentModel.BrowsableAttribute(False))
                End If
            End If
        End Sub

        Private Function GetFormattedObjectType() As String
            Return ResourceManager.GetResourceDisplayName(ModelResource.GetType)
        End Function

        Private Function GetObjectInstanceValue() As List(Of [Shared].Properties.PropertyEnumMember)
            ' For example, instance 7 gives one member with value 7 and label "7".
            Return New List(Of [Shared].Properties.PropertyEnumMember)() From {New [Shared].Properties.PropertyEnumMember(ObjectInstance, ObjectInstance.ToString())}
        End Function
    End Class
End Namespace
