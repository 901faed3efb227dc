' Turns ShortStack model objects into editing view models. CreateViewModelObject asks
' GetViewModelObjectType for a view model type that matches the resource's exact runtime type,
' then builds it by reflection with the resource as its only constructor argument. A string
' property owned by a SmartVue module resource is handled apart and gets its own view model
' directly. Anything else yields Nothing. A dictionary of network variable view models is
' allocated lazily on first access, exposed to callers and emptied when the creator is disposed.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Data.Lon

Namespace Configuration.ShortStack.ViewModel
    ''' <summary>
    ''' Maps ShortStack model resources to the view model classes that edit them.
    ''' </summary>
    Public Class ShortStackViewModelCreator
        Inherits ViewModelCreator


        ''' <summary>
        ''' Created on first access, so this property never returns Nothing.
        ''' </summary>
        Public ReadOnly Property NetworkVariableViewModels As Dictionary(Of INetworkVariable, Common.ViewModel.ComponentViewModel)
            Get
                If m_NetworkVariableViewModels Is Nothing Then
                    m_NetworkVariableViewModels = New Dictionary(Of INetworkVariable, ComponentViewModel)
                End If
                Return m_NetworkVariableViewModels
            End Get
        End Property
        ''' <summary>
        ''' Stays Nothing until the property getter first runs, so code in this class reads it
        ''' through NetworkVariableViewModels rather than directly.
        ''' </summary>
        Private m_NetworkVariableViewModels As Dictionary(Of INetworkVariable, ComponentViewModel)

        ''' <summary>
        ''' Only the manager is passed to the base class; the dictionary is not allocated here.
        ''' </summary>
        Public Sub New(manager As ViewModelManager)
            MyBase.New(manager)
        End Sub

        ''' <summary>
        ''' Returns Nothing for anything it cannot map, including ShortStack resources whose exact
        ''' type has no entry below.
        ''' </summary>
        Public Overrides Function CreateViewModelObject(value As Object) As ComponentViewModel
            ' The outer test needs an AdvancedConfigurableResource, and the inner one also needs a
            ' ShortStackResource. A value that passes the outer test but fails the inner one never
            ' reaches the StringProperty branch, because that branch is an ElseIf, and it ends at
            ' Return Nothing.
            If TypeOf value Is AdvancedConfigurableResource Then
                If TypeOf value Is ShortStackResource Then
                    ' The resource's runtime type is passed, not its declared type, so a
                    ' ShortStackPidResource held as Object still resolves to
                    ' ShortStackPidResourceViewModel. The call is virtual, so a derived creator
                    ' that overrides the mapping also changes what is built here.
                    Dim type = Me.GetViewModelObjectType(value.GetType)
                    ' Nothing here means the exact type has no entry in the mapping, and control
                    ' falls through to Return Nothing.
                    If type IsNot Nothing Then
                        ' The view model type needs a public constructor that takes this resource.
                        ' Each one takes its concrete resource type, and a mismatch only fails
                        ' here at run time.
                        Return CType(Activator.CreateInstance(type, value), ComponentViewModel)
                    End If
                End If
            ElseIf TypeOf value Is StringProperty AndAlso TypeOf CType(value, StringProperty).Owner Is ShortStackSmartVueModuleResource Then
                ' Reached only for a StringProperty whose Owner is a
                ' ShortStackSmartVueModuleResource. TypeOf also accepts subclasses of that owner,
                ' unlike the exact-type match used for resources. An Owner of Nothing fails
                ' TypeOf, so such a property gets no view model.
                Return New ShortStackSmartVueInputObjectPropertyViewModel(CType(value, StringProperty))
            End If

            ' Also the result for a value of Nothing, since every TypeOf test above is False for
            ' it.
            Return Nothing
        End Function

        ''' <summary>
        ''' The comparison is on exact type identity, so a subclass of a listed resource does not
        ''' match and gets Nothing. Map every new resource type here explicitly.
        ''' </summary>
        Public Overrides Function GetViewModelObjectType(value As Type) As Type
            ' Select Case True tests each Case in order and stops at the first one that is True.
            ' Every resource type appears once and the tests are identity comparisons, so the
            ' order of the entries does not change the result.
            Select Case True
                Case value Is GetType(ShortStackNumericConstantResource)
                    Return GetType(ShortStackNumericConstantResourceViewModel)
                Case value Is GetType(ShortStackBooleanConstantResource)
                    Return GetType(ShortStackBooleanConstantResourceViewModel)
                Case value Is GetType(ShortStackEnumConstantResource)
                    Return GetType(ShortStackEnumConstantResourceViewModel)
                Case value Is GetType(ShortStackSetpointConstantResource)
                    Return GetType(ShortStackSetpointConstantResourceViewModel)
                Case value Is GetType(ShortStackNumericValueResource)
                    Return GetType(ShortStackNumericValueResourceViewModel)
                Case value Is GetType(ShortStackBooleanValueResource)
                    Return GetType(ShortStackBooleanValueResourceViewModel)
                Case value Is GetType(ShortStackEnumValueResource)
                    Return GetType(ShortStackEnumValueResourceViewModel)
                Case value Is GetType(ShortStackNumericValueCommonResource)
                    Return GetType(ShortStackNumericValueCommonResourceViewModel)
                Case value Is GetType(ShortStackBooleanValueCommonResource)
                    Return GetType(ShortStackBooleanValueCommonResourceViewModel)
                Case value Is GetType(ShortStackEnumValueCommonResource)
                    Return GetType(ShortStackEnumValueCommonResourceViewModel)
                Case value Is GetType(ShortStackHardwareOutputResource)
                    Return GetType(ShortStackHardwareOutputResourceViewModel)
                Case value Is GetType(ShortStackHardwareInputResource)
                    Return GetType(ShortStackHardwareInputResourceViewModel)
                Case value Is GetType(ShortStackFloatingOutputResource)
                    Return GetType(ShortStackFloatingOutputResourceViewModel)
                Case value Is GetType(ShortStackHardwareOutputCommonResource)
                    Return GetType(ShortStackHardwareOutputCommonResourceViewModel)
                Case value Is GetType(ShortStackHardwareInputCommonResource)
                    Return GetType(ShortStackHardwareInputCommonResourceViewModel)
                Case value Is GetType(ShortStackMultiSensorResource)
                    Return GetType(ShortStackMultiSensorResourceViewModel)
                Case value Is GetType(ShortStackPidResource)
                    Return GetType(ShortStackPidResourceViewModel)
                Case value Is GetType(ShortStackTimerResource)
                    Return GetType(ShortStackTimerResourceViewModel)
                Case value Is GetType(ShortStackCalendarResource)
                    Return GetType(ShortStackCalendarResourceViewModel)
                Case value Is GetType(ShortStackScheduleResource)
                    Return GetType(ShortStackScheduleResourceViewModel)
                Case value Is GetType(ShortStackNetworkVariableStatusResource)
                    Return GetType(ShortStackNetworkVariableStatusResourceViewModel)
                Case value Is GetType(ShortStackLightAndSunblindModuleInputResource)
                    Return GetType(ShortStackLightAndSunblindModuleInputResourceViewModel)
                Case value Is GetType(ShortStackLightOutputResource)
                    Return GetType(ShortStackLightOutputResourceViewModel)
                Case value Is GetType(ShortStackSunblindOutputResource)
                    Return GetType(ShortStackSunblindOutputResourceViewModel)
                Case value Is GetType(ShortStackLightAndSunblindModuleResource)
                    Return GetType(ShortStackLightAndSunblindModuleResourceViewModel)
                ' This maps only the module resource itself. The string properties it owns get
                ' their view model from the separate branch in CreateViewModelObject.
                Case value Is GetType(ShortStackSmartVueModuleResource)
                    Return GetType(ShortStackSmartVueModuleResourceViewModel)
                Case value Is GetType(ShortStackGenericExtensionResource)
                    Return GetType(ShortStackGenericExtensionResourceViewModel)
                Case value Is GetType(ShortStackVavActuatorResource)
                    Return GetType(ShortStackVavActuatorResourceViewModel)
                Case value Is GetType(ShortStackVavDiffPressureResource)
                    Return GetType(ShortStackVavDiffPressureResourceViewModel)
                ' The real-time clock has no view model of its own and uses the generic device
                ' view model.
                Case value Is GetType(ShortStackRealTimeClockResource)
                    Return GetType(ShortStackDeviceResourceViewModel)
                Case value Is GetType(ShortStackWirelessModuleResource)
                    Return GetType(ShortStackWirelessModuleResourceViewModel)
                Case value Is GetType(ShortStackWirelessInputResource)
                    Return GetType(ShortStackWirelessInputResourceViewModel)
                ' Network variable input and output resources each have their own view model type.
                ' The NetworkVariableViewModels dictionary is keyed by INetworkVariable and is not
                ' filled by this mapping.
                Case value Is GetType(ShortStackNetworkVariableInputResource)
                    Return GetType(ShortStackNetworkVariableInputResourceViewModel)
                Case value Is GetType(ShortStackNetworkVariableOutputResource)
                    Return GetType(ShortStackNetworkVariableOutputResourceViewModel)
                Case value Is GetType(ShortStackSpaceComfortControllerResource)
                    Return GetType(ShortStackSpaceComfortControllerResourceViewModel)
                Case value Is GetType(ShortStackLcdScreenResource)
                    Return GetType(ShortStackLcdScreenResourceViewModel)
                ' Also taken when value is Nothing or any type outside the list.
                ' CreateViewModelObject then creates nothing for that resource.
                Case Else
                    Return Nothing
            End Select
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Clears the map before the base class disposes. Going through the property means this
            ' cannot hit Nothing.
            Me.NetworkVariableViewModels.Clear()
            ' The disposing flag is passed on unchanged, so the map above is cleared whether
            ' disposal is explicit or comes from finalization. Dictionary.Clear only drops the
            ' entries and does not dispose the view models it held.
            MyBase.Dispose(disposing)
        End Sub

    End Class
End Namespace
