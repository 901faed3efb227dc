' Maps BACnet model objects to the view models that present them. GetViewModelObjectType is a
' lookup from an exact resource type to a view model type. CreateViewModelObject uses it for
' resources, building the instance through reflection with the resource as the only constructor
' argument. Property objects that are not resources are dispatched by runtime type to helpers that
' pick a specific view model from the property's owner, its identity within that owner or its
' name. Every path returns Nothing when no mapping applies, so callers must expect an absent view
' model.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Info
Imports System.Drawing.Design
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel

Namespace Configuration.Bacnet.ViewModel

  ''' <summary>
  ''' the factory used by the Bacnet Gpl
  ''' </summary>
  ''' <remarks></remarks>
  Public Class BacnetViewModelCreator
    Inherits ViewModelCreator

    Sub New(ByVal manager As ViewModelManager)
      MyBase.New(manager)
    End Sub

    ''' <summary>
    ''' Compares with Is, so only an exact type matches: a subclass of a listed resource falls to
    ''' Case Else and gets Nothing. The first true case wins, and several resource types share one
    ''' view model type, such as the three multi-sensor object resources.
    ''' </summary>
    Public Overrides Function GetViewModelObjectType(ByVal value As Type) As Type

      Select Case True
        '--- COMMON BACNET OBJECTS
        Case value Is GetType(BacnetAnalogValueResource) : Return GetType(BacnetAnalogValueResourceViewModel)
        Case value Is GetType(BacnetBinaryValueResource) : Return GetType(BacnetBinaryValueResourceViewModel)
        Case value Is GetType(BacnetMultiStateValueResource) : Return GetType(BacnetMultiStateValueResourceViewModel)
        Case value Is GetType(BacnetNotificationClassResource) : Return GetType(BacnetNotificationClassViewModel)
        Case value Is GetType(BacnetHardwareOutputResource) : Return GetType(BacnetHardwareOutputResourceViewModel)
        Case value Is GetType(BacnetHardwareInputResource) : Return GetType(BacnetHardwareInputResourceViewModel)
        Case value Is GetType(BacnetFloatingOutputResource) : Return GetType(BacnetFloatingOutputResourceViewModel)
        Case value Is GetType(BacnetMultiSensorResource) : Return GetType(BacnetMultiSensorResourceViewModel)

          '--- MULTI_SENSOR
        Case value Is GetType(BacnetMultiSensorIlluminanceObjectResource), _
             value Is GetType(BacnetMultiSensorRemoteTemperatureObjectResource), _
             value Is GetType(BacnetMultiSensorTemperatureObjectResource)
          Return GetType(BacnetMultiSensorObjectResourceViewModel)

          '--- BACNET SPECIFIC
        Case value Is GetType(BacnetPidResource) : Return GetType(BacnetPidResourceViewModel)

          '--- LIGHT AND SUNBLIND MODULE IO
        Case value Is GetType(BacnetLightAndSunblindModuleInputObjectResource) : Return GetType(BacnetLightAndSunblindModuleInputResourceViewModel)
        Case value Is GetType(BacnetLightOutputObjectResource) : Return GetType(BacnetLightOutputResourceViewModel)

        Case value Is GetType(BacnetTimerResource) : Return GetType(BacnetTimerResourceViewModel)
        Case value Is GetType(BacnetCalendarResource) : Return GetType(BacnetCalendarResourceViewModel)
        Case value Is GetType(BacnetScheduleResource) : Return GetType(BacnetScheduleResourceViewModel)

        Case value Is GetType(BacnetLightAndSunblindModuleInputResource) : Return GetType(BacnetLightAndSunblindModuleInputResourceViewModel)
        Case value Is GetType(BacnetLightOutputResource) : Return GetType(BacnetLightOutputResourceViewModel)
        Case value Is GetType(BacnetSunblindOutputResource) : Return GetType(BacnetSunblindOutputResourceViewModel)

          '--- Smart Vue Module
        Case value Is GetType(BacnetSmartVueModuleResource) : Return GetType(BacnetSmartVueModuleResourceViewModel)

        Case value Is GetType(BacnetGenericExtensionResource) : Return GetType(BacnetGenericExtensionResourceViewModel)

        Case value Is GetType(BacnetSunblindOutputRotationObjectResource), value Is GetType(BacnetSunblindOutputTranslationObjectResource) : Return GetType(BacnetSunblindOutputObjectResourceViewModel)

        Case value Is GetType(BacnetLightAndSunblindModuleResource) : Return GetType(BacnetLightAndSunblindModuleResourceViewModel)

        Case value Is GetType(BacnetVavActuatorResource) : Return GetType(BacnetVavActuatorResourceViewModel)
        Case value Is GetType(BacnetVavDiffPressureResource) : Return GetType(BacnetVavDiffPressureResourceViewModel)

        Case value Is GetType(BacnetWirelessModuleResource) : Return GetType(BacnetWirelessModuleResourceViewModel)

        ' External points and the real-time clock reuse view models named for other resources
        ' rather than having their own.
        Case value Is GetType(BacnetExternalPointResource) : Return GetType(BacnetNetworkValueResourceViewModel)
        Case value Is GetType(BacnetRealTimeClockResource) : Return GetType(BacnetDeviceResourceViewModel)
        Case value Is GetType(BacnetLcdScreenResource) : Return GetType(BacnetLcdScreenResourceViewModel)

        Case Else : Return Nothing

      End Select
    End Function

    ''' <summary>
    ''' Resources take the first branch and other property objects the second. Within each Select
    ''' Case True the first matching TypeOf wins, so a value matching several cases is handled by
    ''' the earliest one.
    ''' </summary>
    Public Overrides Function CreateViewModelObject(ByVal value As Object) As ComponentViewModel

      If TypeOf value Is AdvancedConfigurableResource Then
        Select Case True

          ' Wireless inputs are tested before the general BacnetResource case and get their view
          ' model from a factory method on the wireless module view model.
          Case TypeOf value Is BacnetWirelessInputResource : Return BacnetWirelessModuleResourceViewModel.GetSensorInputViewModel(DirectCast(value, BacnetWirelessInputResource))
          Case TypeOf value Is BacnetResource
            Dim viewModelType As Type = GetViewModelObjectType(value.GetType)

            If Not viewModelType Is Nothing Then
              ' Activator.CreateInstance needs each mapped view model type to have a public
              ' constructor taking the resource, and throws otherwise. A BacnetResource whose type
              ' is not mapped falls through and returns Nothing.
              Return Activator.CreateInstance(viewModelType, value)

            End If
        End Select
      Else
        Select Case True
          Case TypeOf value Is BacnetRecipientProperty : Return New BacnetRecipientViewModel(DirectCast(value, BacnetRecipientProperty))
          Case TypeOf value Is BacnetDestinationProperty : Return New BacnetNotificationRecipientViewModel(DirectCast(value, BacnetDestinationProperty))
          Case TypeOf value Is BacnetAlarmParametersProperty : Return GetBacnetAlarmParametersPropertyViewModel(DirectCast(value, BacnetAlarmParametersProperty))
          Case TypeOf value Is BitFieldProperty : Return GetBitFieldPropertyViewModel(DirectCast(value, BitFieldProperty))
          Case TypeOf value Is ExtendedBitFieldProperty : Return GetExtendedBitFieldPropertyViewModel(DirectCast(value, ExtendedBitFieldProperty))
          ' Tested before plain object parameters, so a value matching both cases gets the
          ' SmartVue input view model.
          Case TypeOf value Is BacnetObjectAndAlarmParametersProperty : Return New BacnetSmartVueInputObjectPropertyViewModel(DirectCast(value, BacnetObjectAndAlarmParametersProperty))
          Case TypeOf value Is BacnetObjectParametersProperty : Return GetBacnetObjectParametersPropertyViewModel(CType(value, BacnetObjectParametersProperty))
        End Select
      End If

      Return Nothing
    End Function

    ''' <summary>
    ''' The owner decides the result. Any bit field of a notification class is shown as transitions.
    ''' A destination's bit fields are told apart by reference identity: EventTransitionBits as
    ''' transitions and ValidDays as days of the week. Any other owner or field yields Nothing.
    ''' </summary>
    Private Function GetBitFieldPropertyViewModel(ByVal value As BitFieldProperty) As ComponentViewModel
      If TypeOf value.Owner Is BacnetNotificationClassResource Then
        Return New BacnetTransitionsPropertyViewModel(value)
      ElseIf TypeOf value.Owner Is BacnetDestinationProperty Then
        If DirectCast(value.Owner, BacnetDestinationProperty).EventTransitionBits Is value Then
          Return New BacnetTransitionsPropertyViewModel(value)

        ElseIf DirectCast(value.Owner, BacnetDestinationProperty).ValidDays Is value Then
          Return New BacnetDaysOfWeekPropertyViewModel(value)

        End If
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Same identity test for alarm parameters: EventEnable becomes a transitions view and
    ''' LimitEnable a limits view, and anything else yields Nothing.
    ''' </summary>
    Private Function GetExtendedBitFieldPropertyViewModel(ByVal value As ExtendedBitFieldProperty) As ComponentViewModel
      If TypeOf value.Owner Is BacnetAlarmParametersProperty Then
        If DirectCast(value.Owner, BacnetAlarmParametersProperty).EventEnable Is value Then
          Return New BacnetTransitionsPropertyViewModel(value)

        ElseIf DirectCast(value.Owner, BacnetAlarmParametersProperty).LimitEnable Is value Then
          Return New BacnetLimitsPropertyViewModel(value)
        End If
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Only properties owned by a VAV actuator are handled, matched by name ignoring case, so
    ''' "actuatorposition" also selects the position view model; other names or owners yield
    ''' Nothing.
    ''' </summary>
    Private Function GetBacnetObjectParametersPropertyViewModel(ByVal value As BacnetObjectParametersProperty) As ComponentViewModel

      If TypeOf value.ResourceOwner Is BacnetVavActuatorResource Then
        If String.Equals(value.Name, "ActuatorSetpoint", StringComparison.InvariantCultureIgnoreCase) Then
          Return New BacnetVavActuatorCommandResourceViewModel(value)
        ElseIf String.Equals(value.Name, "ActuatorPosition", StringComparison.InvariantCultureIgnoreCase) Then
          Return New BacnetVavActuatorPositionResourceViewModel(value)
        End If
      End If

      Return Nothing
    End Function

    ''' <summary>
    ''' Starts from Hidden, so an owner of neither recognised kind, or an object type with no alarm
    ''' view model, returns Nothing. Otherwise the type comes from the owning parameters property's
    ''' ObjectType value or from the owning object resource.
    ''' </summary>
    Private Function GetBacnetAlarmParametersPropertyViewModel(ByVal value As BacnetAlarmParametersProperty) As ComponentViewModel
      Dim objectType As BacnetObjectType = BacnetObjectType.Hidden

      If TypeOf value.Owner Is BacnetObjectParametersProperty Then
        objectType = CType(CType(value.Owner, BacnetObjectParametersProperty).ObjectType.Value, BacnetObjectType)
      ElseIf TypeOf value.Owner Is BacnetObjectResource Then
        objectType = DirectCast(value.Owner, BacnetObjectResource).GetObjectType
      End If

      Select Case objectType
        Case BacnetObjectType.Analog : Return New BacnetAnalogAlarmViewModel(value)
        Case BacnetObjectType.Binary

          ' Among binary objects, only those whose owner is a hardware output get the general
          ' alarm view model; all others get the binary one.
          If TypeOf value.Owner Is BacnetHardwareOutputResource Then
            Return New BacnetAlarmViewModel(value)

          Else
            Return New BacnetBinaryAlarmViewModel(value)
          End If

        Case BacnetObjectType.MultiState : Return New BacnetMultiStateAlarmViewModel(value)
        Case Else : Return Nothing
      End Select

    End Function

  End Class

End Namespace
