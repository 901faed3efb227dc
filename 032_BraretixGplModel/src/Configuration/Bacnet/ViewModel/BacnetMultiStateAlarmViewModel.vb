' Shows the fault and alarm states of a multi-state alarm as text. FaultStateNames is linked to
' the alarm parameters' LowLimit and AlarmStateNames to HighLimit. The model stores each as a bits
' value, and the view stores it as state names built from the owner's enumeration. The two
' callbacks convert between the forms: FormatEnumStateNames turns bits into names and
' FormatBitsValue turns names back into bits. Both fields can be edited only while Enabled is
' true, and both are formatted again whenever the owner's EnumID changes.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.BACnet.Model
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
    Public Class BacnetMultiStateAlarmViewModel
        Inherits BacnetAlarmViewModel
        <DisplayName("Fault values")>
        <Operational(False, PropertyOperationState.Edit),
         MaxLength(&H7FFF),
         BindableProperty(False),
         ReadOnlyProperty(True)>
        Public ReadOnly Property FaultStateNames As GenericProperty(Of String)
            Get
                Return Properties("FaultStateNames")
            End Get
        End Property
        <DisplayName("Alarm values")>
        <Operational(False, PropertyOperationState.Edit),
         MaxLength(&H7FFF),
         BindableProperty(False),
         ReadOnlyProperty(True)>
        Public ReadOnly Property AlarmStateNames As GenericProperty(Of String)
            Get
                Return Properties("AlarmStateNames")
            End Get
        End Property
        Public Sub New(prop As BacnetAlarmParametersProperty)
            MyBase.New(prop)
        End Sub
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            ' OnModelPropertyValueChanged and OnViewPropertyChanged are given by name as the
            ' model-to-view and view-to-model converters.
            AddViewModelPropertyWithReference(DirectCast(ModelObject, BacnetAlarmParametersProperty).LowLimit, New GenericProperty(Of String)(Me, NameOf(FaultStateNames)), NameOf(OnModelPropertyValueChanged), NameOf(OnViewPropertyChanged))
            AddViewModelPropertyWithReference(DirectCast(ModelObject, BacnetAlarmParametersProperty).HighLimit, New GenericProperty(Of String)(Me, NameOf(AlarmStateNames)), NameOf(OnModelPropertyValueChanged), NameOf(OnViewPropertyChanged))
            ' Both fields are inserted right after Enabled, alarm first and then fault. The fault
            ' field pushes the alarm field down, so the order becomes Enabled, then fault values,
            ' then alarm values.
            MovePropertyToIndex(AlarmStateNames, IndexOfProperty(Enabled) + 1)
            MovePropertyToIndex(FaultStateNames, IndexOfProperty(Enabled) + 1)
            ' Applies the editable state that matches the current Enabled value, so the fields
            ' start out correct before Enabled ever changes.
            UpdateConfigurationAfterEnabledChanged()
        End Sub
        Private Sub OnModelPropertyValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            Dim enumValue As UInteger
            Try
                ' If the model value cannot be converted, the exception is ignored and enumValue
                ' stays 0, so the names are formatted from an empty bit set.
                enumValue = Convert.ToUInt32(modelProp.Value)
            Catch ex As Exception
            End Try
            ' The names come from the enumeration of the resource that owns the alarm parameters.
            viewProp.FastSetValue(BacnetFaultAndAlarmStatesHelper.FormatEnumStateNames(DirectCast(DirectCast(ModelObject, BacnetAlarmParametersProperty).Owner, IEnumerationResource).Enumeration, enumValue))
        End Sub
        Private Sub OnViewPropertyChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            modelProp.FastSetValue(BacnetFaultAndAlarmStatesHelper.FormatBitsValue(DirectCast(DirectCast(ModelObject, BacnetAlarmParametersProperty).Owner, IEnumerationResource).Enumeration, CStr(viewProp.Value)))
        End Sub
        Protected Overridable Sub UpdateStateNamesAttributes()
            ' Enabled true makes the field operational. Otherwise it is non-operational in the
            ' Edit state.
            FaultStateNames.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Edit)))
            AlarmStateNames.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Edit)))
        End Sub
        ''' <summary>
        '''   Updates the various property attributes depending on enabled value.
        ''' </summary>
        Protected Overrides Sub UpdateConfigurationAfterEnabledChanged()
            MyBase.UpdateConfigurationAfterEnabledChanged()
            ' Attributes
            UpdateStateNamesAttributes()
        End Sub
        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)
            ' The state names depend on the enumeration, so both fields are formatted again from
            ' the current model values whenever EnumID changes.
            If e.PropertyName = "EnumID" Then
                OnModelPropertyValueChanged(FaultStateNames, DirectCast(ModelObject, BacnetAlarmParametersProperty).LowLimit)
                OnModelPropertyValueChanged(AlarmStateNames, DirectCast(ModelObject, BacnetAlarmParametersProperty).HighLimit)
            End If
        End Sub
    End Class
End Namespace
