' Exposes an analog value resource's engineering unit, COV increment and default value as editable
' view properties, each linked to the matching property of the underlying model resource.
' InitializeViewProperties registers these links, places the alarm property directly after the
' default value, derives base units from the selected engineering unit and then applies the
' project's measurement system. Whenever the model reports an ObjectUnit change, UpdateUnits
' pushes the unit from UnitFromObject onto the COV increment, the default value and, if the alarm
' is analog, its high limit, low limit and dead band. When the unit is units_no_units, all of
' these receive Nothing as their base unit.
Imports System.ComponentModel
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Network.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
<ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetAnalogValue))>
Public Class BacnetAnalogValueResourceViewModel
    Inherits BacnetObjectValueResourceViewModel


    <Category("BACnet Properties")>
    <DisplayName("Units")>
    <ValueRepresentation(ValueRepresentation.Enumeration)>
    <DefaultValue(EngineeringUnits.units_no_units)>
    Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
        Get
            Return Properties("ObjectUnit")
        End Get
    End Property

    <Category("BACnet Properties")>
    <DisplayName("COV increment")>
    <DefaultValue(1)>
    Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
        Get
            Return Properties("CovIncrement")
        End Get
    End Property

    <Category("BACnet Properties")>
    <DisplayName("Default value")>
    <DefaultValue(0)>
    <Reportable(True, 25, "Default Value")>
    <DisplayValueProvider("GetFormattedDefaultValue")>
    Public ReadOnly Property DefaultValue As PropertyWithUnits(Of Single)
        Get
            Return Properties("DefaultValue")
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectType As ObjectType
        Get
            Return ObjectType.AnalogValue
        End Get
    End Property

    Public Sub New(ByVal owner As AdvancedConfigurableResource)
        ' The owner is converted to BacnetObjectValueResource before it reaches the base
        ' constructor, so an owner of an incompatible type throws InvalidCastException here.
        MyBase.New(CType(owner, BacnetObjectValueResource))
    End Sub

    Protected Overloads Overrides Sub InitializeViewProperties()
        MyBase.InitializeViewProperties()
        AddViewModelPropertyWithReference(CType(Me.ModelResource, BacnetObjectValueResource).CovIncrement, New PropertyWithUnits(Of Single)(Me, NameOf(CovIncrement)))
        AddViewModelPropertyWithReference(CType(Me.ModelResource, BacnetObjectValueResource).ObjectUnit, New GenericProperty(Of Braretix.Network.Data.Units.EngineeringUnits)(Me, NameOf(ObjectUnit)))
        AddViewModelPropertyWithReference(CType(Me.ModelResource, BacnetObjectValueResource).DefaultValue, New PropertyWithUnits(Of Single)(Me, NameOf(DefaultValue)))
        ' DefaultValue has to be registered first because IndexOfProperty looks it up. The alarm
        ' then lands one slot after the default value and is shown directly below it.
        MovePropertyToIndex(Alarm, IndexOfProperty(DefaultValue) + 1)

        'Verify if the default unit can be used if not use the default one.
        UpdateUnits()
        ' Runs after UpdateUnits so the measurement system is applied to properties that already
        ' carry their base units.
        ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
    End Sub

    Private Function GetFormattedDefaultValue() As String
        If ModelResource.ResourceFormat IsNot Nothing Then
            ' With a resource format, the value is converted to Single and formatted for the
            ' current project. Without one, the raw value is returned and implicitly converted to
            ' text.
            Return ModelResource.ResourceFormat.GetFormattedText(CSng(CType(ModelResource, BacnetAnalogValueResource).DefaultValue.Value), ViewModelManager.Project)
        Else
            Return CType(ModelResource, BacnetAnalogValueResource).DefaultValue.Value
        End If
    End Function

    Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        MyBase.OnModelResourcePropertyChanged(sender, e)
        Select Case True
            ' Only ObjectUnit changes are handled. Any other property name falls through and does
            ' nothing beyond the base handling.
            Case e.PropertyName.Equals(NameOf(ObjectUnit))
                ' MeasurementUnit property has changed,
                ' so reload the available unit for the unit property
                UpdateUnits()
        End Select
    End Sub

    Private Sub UpdateUnits()
        UpdateDefaultUnit(UnitFromObject)
        UpdateAlarmUnitAndRange(UnitFromObject)
    End Sub

    Private Sub UpdateDefaultUnit(ByVal unit As Unit)
        Me.CovIncrement.SetBaseUnits(unit)
        Me.DefaultValue.SetBaseUnits(unit)
    End Sub

    '<summary>
    '   Update the unit of the Alarm High Limit, Low Limit and Dead Band if it has already been set.
    '<summary>
    Private Sub UpdateAlarmUnitAndRange(ByVal unit As Unit)
        ' The TypeOf test is what restricts unit updates to analog alarms. Any other alarm view
        ' model is left untouched.
        If Alarm.Value IsNot Nothing AndAlso TypeOf Alarm.Value Is BacnetAnalogAlarmViewModel Then
            Dim AlarmValue As BacnetAnalogAlarmViewModel = Me.Alarm.Value
            AlarmValue.HighLimit.SetBaseUnits(unit)
            AlarmValue.LowLimit.SetBaseUnits(unit)
            AlarmValue.DeadBand.SetBaseUnits(unit)
        End If
    End Sub

    Private Function UnitFromObject() As Unit
        Dim ObjectUnit As Braretix.Network.Data.Units.Unit = Nothing
        ' The lookup is skipped for units_no_units, so Nothing is returned and handed to every
        ' SetBaseUnits call.
        If Me.ObjectUnit.Value <> EngineeringUnits.units_no_units Then
            ObjectUnit = UnitsManager.GetUnit(Me.ObjectUnit.Value)
        End If
        Return ObjectUnit
    End Function

End Class

End Namespace
