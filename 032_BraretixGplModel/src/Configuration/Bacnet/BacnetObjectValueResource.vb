' Defines the shared base for BACnet value object resources. It registers a fixed set of named
' properties with defaults, exposes each through a typed accessor that looks it up by name, and
' gives callers the alarm settings through IBacnetAlarmParametersProvider. Whenever ObjectUnit
' changes, and after deserialization, the base units of CovIncrement and DefaultValue are derived
' again from it. Validation checks that enabled alarms point at an existing notification class.
' When alarms are disabled, the alarm parameters are still written to the binary stream, but from
' a copy whose notification class instance is 255.
Imports Braretix.Network.Data.Units

Namespace Configuration.Bacnet

    <Serializable()> _
    Public MustInherit Class BacnetObjectValueResource
        Inherits BacnetObjectResource
        Implements IBacnetAlarmParametersProvider

#Region " Properties "

        ''' <summary>
        ''' Every accessor below DirectCasts the entry registered under the same name in
        ''' InitializeProperties, so the name strings in both places must match or the getter fails.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName() As StringProperty
            Get
                Return DirectCast(Properties.Item("ObjectName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectUnit() As ScalarProperty
            Get
                Return DirectCast(Properties.Item("ObjectUnit"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriod() As Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovPeriod"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime() As Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovMinSendTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement() As Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovIncrement"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As ScalarProperty
            Get
                Return DirectCast(Properties.Item("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property DefaultValue() As Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("DefaultValue"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible() As BooleanProperty
            Get
                Return DirectCast(Properties.Item("Visible"), BooleanProperty)
            End Get
        End Property

        Public ReadOnly Property ControllerSpecific() As BooleanProperty
            Get
                Return DirectCast(Properties.Item("ControllerSpecific"), BooleanProperty)
            End Get
        End Property

        Public ReadOnly Property AlarmParameters() As BacnetAlarmParametersProperty Implements IBacnetAlarmParametersProvider.AlarmParameters
            Get
                Return DirectCast(Properties.Item("AlarmParameters"), BacnetAlarmParametersProperty)
            End Get
        End Property

        Public ReadOnly Property AlarmEnable() As BooleanProperty Implements IBacnetAlarmParametersProvider.AlarmEnable
            Get
                Return DirectCast(Properties.Item("AlarmEnable"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' These members are implemented privately, so AlarmEnableValue and AlarmType can be
        ''' reached only through an IBacnetAlarmParametersProvider reference.
        ''' </summary>
        Private ReadOnly Property AlarmEnableValue() As Boolean Implements IBacnetAlarmParametersProvider.AlarmEnableValue
            Get
                Return Me.AlarmEnable.Value
            End Get
        End Property

        Private ReadOnly Property AlarmType() As BacnetAlarmType Implements IBacnetAlarmParametersProvider.AlarmType
            Get
                ' The cast maps by underlying numeric value, not by name, so the alarm type
                ' follows whatever number GetObjectType returns.
                Return CType(Me.GetObjectType(), BacnetAlarmType)
            End Get
        End Property

#End Region

#Region " Constructors "

        Protected Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            ' Properties must be added before any accessor is used further down, because each
            ' accessor resolves its property by name from this collection.
            Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            ' CovPeriod and CovMinSendTime carry fixed seconds units, while CovIncrement and
            ' DefaultValue start without base units; UpdateUnits assigns theirs from ObjectUnit.
            Me.Properties.Add(New Common.ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Me.Properties.Add(New Common.ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Me.Properties.Add(New Common.ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New Common.ScalarWithUnitsProperty(Me, "DefaultValue", ScalarPropertyType.Real32Bits))
            Me.Properties.Add(New BacnetAlarmParametersProperty(Me, "AlarmParameters"))
            Me.Properties.Add(New BooleanProperty(Me, "Visible"))
            Me.Properties.Add(New BooleanProperty(Me, "ControllerSpecific"))
            Me.Properties.Add(New BooleanProperty(Me, "AlarmEnable"))

            ' Analog is the default type, and AlarmType is derived from it through GetObjectType.
            ' The default name built next is numbered from 1, so the resource at Index 0 gets its
            ' display name followed by 1.
            Me.ObjectType.Value = BacnetObjectType.Analog

            'Build the default object name
            Me.ObjectName.Value = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType()), CStr(Me.Index + 1))

            ' Visible is kept in the configuration but excluded from the binary stream, and it
            ' starts hidden.
            Me.Visible.IncludeInBinaryStream = False
            Me.Visible.Value = False

            ' The COV timing defaults use the seconds units set above: at least 5 s between sends
            ' and a 300 s period. The increment is 1 in the object's unit.
            Me.CovMinSendTime.Value = 5
            Me.CovPeriod.Value = 300
            Me.CovIncrement.Value = 1
            Me.CovIncrement.FreezeUnits = True
            Me.DefaultValue.FreezeUnits = True
            ' With ObjectUnit at NoUnits, UpdateUnits leaves CovIncrement and DefaultValue without
            ' base units.
            Me.ObjectUnit.Value = EngineeringUnits.NoUnits
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True

            ' ControllerSpecific and AlarmEnable stay out of the binary stream, like Visible.
            ' AlarmEnable reaches the device only through the notification class instance written
            ' in WriteDataPropertyToStream.
            Me.ControllerSpecific.IncludeInBinaryStream = False

            'Add the requirement has the alarm parameters are automaticaly added by the BacnetOject resource parent
            'So the Useralarm requirement will not be added in the platform
            Me.AlarmParameters.Requirements.Add("Alarms")
            Me.AlarmEnable.IncludeInBinaryStream = False

            ' Save runs last so that it sees every default assigned above.
            Me.Save()
        End Sub

        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            ' The notification class check runs only when the platform supports the Alarms
            ' requirement and alarms are enabled; otherwise any instance value passes.
            If platform.SupportsRequirement("Alarms") AndAlso Me.AlarmEnable.Value Then
                ' The instance number is 1-based and the resource index is 0-based, so instance 3
                ' looks up notification class resource index 2.
                Dim notificationClass As ResourceUsageInfo = Me.ResourceManager.GetResourceInfo(GetType(Model.Configuration.Bacnet.BacnetNotificationClassResource), CInt(Me.AlarmParameters.NotificationClassInstance.Value - 1))
                If notificationClass Is Nothing Then
                    Throw New InvalidConfigurationException(String.Format("Unable to apply the configuration on value #{0} due to the following error: The alarm parameters are referring an invalid notification class.", Me.GetIndexToDisplay()))
                End If
            End If

        End Sub

        ''' <summary>
        ''' Need to overrride because this prop must be considered but not send on the wires
        ''' </summary>
        ''' <param name="stream"></param>
        ''' <param name="prop"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As System.IO.MemoryStream, ByVal prop As ResourceProperty)
            Dim propertyToWrite As ResourceProperty = prop

            ' Only AlarmParameters is ever replaced. Every other property, and AlarmParameters
            ' while alarms are enabled, is written unchanged.
            If prop Is AlarmParameters AndAlso Not Me.AlarmEnable.Value Then
                'If the Alarm parameter is disabled then set the NotificiationClassInstance to NULL (instance# 255)

                'Create a copy to not break the original alarm parameters
                propertyToWrite = New BacnetAlarmParametersProperty(Me, "AlarmParametersCopy")
                ' The copy is filled by a big-endian round trip through the original's binary
                ' data, so both hold identical values before the copy's instance is overwritten.
                propertyToWrite.SetBinaryData(prop.GetBinaryData(Braretix.Shared.Tools.Endianness.BigEndian), Braretix.Shared.Tools.Endianness.BigEndian, True, False)

                'Set it to NULL before sending, so this is the device side that will interpret the NC instance
                Dim alarmParametersCopy As BacnetAlarmParametersProperty = CType(propertyToWrite, BacnetAlarmParametersProperty)
                alarmParametersCopy.NotificationClassInstance.Value = 255
            End If

            'Write "allways" the prop to the binary stream event if the binary stream should not contains the property
            'Which will override the "IncludeInBinaryStream" config on the property a bit, we will check if it's unconsistant
            MyBase.WriteDataPropertyToStream(stream, propertyToWrite)
        End Sub

        Protected Overrides Sub OnAfterDeserialization(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)
            ' Derives the base units again from the deserialized ObjectUnit so that CovIncrement
            ' and DefaultValue match it after loading.
            UpdateUnits()
        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Only an ObjectUnit change triggers a unit update; other property changes go only to
            ' the base handler.
            If e.Property Is Me.ObjectUnit Then
                UpdateUnits()
            End If
        End Sub

        Private Sub UpdateUnits()
            'Dynamically set the increment unit base on the object unit

            If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
                'Allow user defined unit (no units)
                Me.CovIncrement.SetBaseUnits(Nothing)
                Me.DefaultValue.SetBaseUnits(Nothing)
            Else
                ' ObjectUnit holds the EngineeringUnits number in an 8-bit scalar, so it is
                ' converted to Integer and then cast to the enum before the lookup.
                Me.CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(CInt(Me.ObjectUnit.Value), EngineeringUnits)))
                Me.DefaultValue.SetBaseUnits(UnitsManager.GetUnit(CType(CInt(Me.ObjectUnit.Value), EngineeringUnits)))
            End If

            'Send the change indexes/reupdate the conversion for the properties which are units dependant
            'to force the recalculation of the opposite conversion
            Me.CovIncrement.NotifyValueChanged(Me.CovIncrement, Nothing)
            Me.DefaultValue.NotifyValueChanged(Me.DefaultValue, Nothing)
        End Sub

        Public Overrides Sub ChangeResourceIndexValidation(ByVal resource As ResourceUsageInfo)
            MyBase.ChangeResourceIndexValidation(resource)
            ' After the base validation, the index-based overload runs with the index of the given
            ' resource.
            Me.ChangeResourceIndexValidation(resource.Index)
        End Sub

#End Region

#Region " Private methods "

        Private Function IsCompatibleConfigurations(ByVal index1 As Integer, ByVal index2 As Integer) As Boolean
            ' All alarms need to be either commandable or not (when there are any active alarms)
            If Me.IsCommandableResourceIndex(index2) <> Me.IsCommandableResourceIndex(index1) Then
                Dim index As Integer = Math.Min(index1, index2)
                ' A missing resource, or one that is not an alarm parameters provider, yields
                ' Nothing, and the pair counts as compatible.
                Dim value = TryCast(Me.ResourceManager.GetResourceInfo(Me.GetType(), index, True), IBacnetAlarmParametersProvider)
                If value IsNot Nothing AndAlso value.AlarmEnable.Value Then
                    Return False
                End If
            End If

            Return True
        End Function

        Private Function IsCommandableResourceIndex(ByVal index As Integer) As Boolean
            ' Indexes below the platform's supported commandable count are commandable, so a count
            ' of 4 makes indexes 0 to 3 commandable. The DirectCast requires the project's device
            ' platform to be a BacnetPlatform.
            Return index < DirectCast(Me.ResourceManager.Project.DevicePlatform, Platforms.Bacnet.BacnetPlatform).GetSupportedCommandableNumber(Me.GetType())
        End Function

#End Region

    End Class
End Namespace
