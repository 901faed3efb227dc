' Provides the property-grid editor for a BACnet PID loop resource. It adds COV settings, tuning
' parameters, three option flags and the loop's object unit. InitializeViewProperties links each
' view property to its model counterpart, freezes the units of every unit-bearing property, and
' then applies the object unit. The object unit becomes the base unit of CovIncrement and of the
' analog alarm's high limit, low limit and deadband. Each later change to the model's ObjectUnit
' repeats that step. When ObjectUnit is NoUnits, Nothing is passed as the unit.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
    ''' <summary>
    ''' Defines the editor of <see cref="BacnetPidResource"/>.
    ''' </summary>
    ''' <seealso cref="Braretix.Gpl.Model.Configuration.Bacnet.ViewModel.BacnetObjectResourceViewModel" />
    <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetPidLoop))>
    Public Class BacnetPidResourceViewModel
        Inherits BacnetObjectResourceViewModel

        Implements ICovSubscribableObject

#Region "Properties"
        ''' <summary>
        ''' As in the value-object base class, the interface accessors return Nothing instead of
        ''' failing when the COV property is missing.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the cov min send time.
        ''' </summary>
        ''' <value>
        ''' The cov min send time.
        ''' </value>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        <Range(0, 65535)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>Gets the COV change period.</summary>
        ''' <value>
        ''' The cov period.
        ''' </value>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(600)>
        <Range(0, 65535)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                ' The default here is 600 seconds, whereas BacnetObjectValueResourceViewModel uses
                ' 300.
                Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets the cov Increment.
        ''' </summary>
        ''' <value>
        ''' The cov increment.
        ''' </value>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(5)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                ' CovIncrement is created without a unit and receives its base unit from
                ' ObjectUnit in UpdateDefaultUnit.
                Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                ' Loop is bracketed because it is a Visual Basic keyword.
                Return ObjectType.[Loop]
            End Get
        End Property

        ''' <summary>
        ''' The lower bound of 0.001 excludes zero, and values are shown with three decimals.
        ''' </summary>
        <Category("Parameters")>
        <DisplayName("Proportional band")>
        <DefaultValue(4)>
        <Range(0.001, Double.PositiveInfinity)>
        <NumericPrecision(3)>
        <Reportable(True, 100, "Proportional Band")>
        Public ReadOnly Property ProportionalBand As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("ProportionalBand"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Parameters")>
        <DisplayName("Integral time")>
        <DefaultValue(300)>
        <Range(0, Double.PositiveInfinity)>
        <Reportable(True, 90, "Integral Time")>
        Public ReadOnly Property IntegralTime As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("IntegralTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Parameters")>
        <DisplayName("Derivative time")>
        <DefaultValue(0)>
        <Range(0, Double.PositiveInfinity)>
        <Reportable(True, 80, "Derivative Time")>
        Public ReadOnly Property DerivativeTime As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("DerivativeTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("Parameters")>
        <DisplayName("Deadband")>
        <DefaultValue(0)>
        <Range(0, Double.PositiveInfinity)>
        <Reportable(True, 70, "Deadband")>
        Public ReadOnly Property DeadBand As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("DeadBand"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Bias is limited to 0 to 100 and is created with percent units.
        ''' </summary>
        <Category("Parameters")>
        <DefaultValue(0)>
        <Range(0, 100)>
        <Reportable(True, 60, "Bias")>
        Public ReadOnly Property Bias As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("Bias"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other parameters, RampTime and SaturationTime declare no DefaultValue
        ''' attribute.
        ''' </summary>
        <Category("Parameters")>
        <DisplayName("Ramp time")>
        <Range(0, 65535)>
        <Reportable(True, 50, "Ramp Time")>
        Public ReadOnly Property RampTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("RampTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Category("Parameters")>
        <DisplayName("Saturation time")>
        <Range(0, 65535)>
        <Reportable(True, 40, "Saturation Time")>
        Public ReadOnly Property SaturationTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("SaturationTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property


        ''' <summary>
        ''' The three option flags are read from positions 0, 1 and 2 of the model's Options value.
        ''' </summary>
        <Category("Options")>
        <DisplayName("Reverse action")>
        <Reportable(True, 30, "Reverse Action")>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("ReverseAction"), GenericProperty(Of Boolean))
            End Get
        End Property

        <Category("Options")>
        <DisplayName("Saturation low limit enabled")>
        <Reportable(True, 20, "Sat. Low Limit")>
        Public ReadOnly Property SaturationLowLimitEnabled As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("SaturationLowLimitEnabled"), GenericProperty(Of Boolean))
            End Get
        End Property

        <Category("Options")>
        <DisplayName("Saturation high limit enabled")>
        <Reportable(True, 10, "Sat. High Limit")>
        Public ReadOnly Property SaturationHighLimitEnabled As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("SaturationHighLimitEnabled"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Gets the object unit of the loop.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Object unit")>
        <DefaultValue(EngineeringUnits.Percent)>
        <ValueRepresentation(ValueRepresentation.Enumeration)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return CType(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

#End Region

        Public Sub New(value As BacnetPidResource)
            MyBase.New(value)
        End Sub


        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            ' Inside this With block, members starting with a dot refer to the model cast to
            ' BacnetPidResource.
            With CType(ModelResource, BacnetPidResource)
                AddViewModelPropertyWithReference(.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
                AddViewModelPropertyWithReference(.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
                ' No unit is given here. UpdateUnits later sets the base unit from the object
                ' unit.
                AddViewModelPropertyWithReference(.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))

                ' ObjectUnit must exist before UpdateUnits runs, because UnitFromObject reads its
                ' value.
                AddViewModelPropertyWithReference(.ObjectUnit, New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
                AddViewModelPropertyWithReference(.ProportionalBand, New PropertyWithUnits(Of Single)(Me, "ProportionalBand"))
                AddViewModelPropertyWithReference(.IntegralTime, New PropertyWithUnits(Of Single)(Me, "IntegralTime", EngineeringUnits.Seconds))
                AddViewModelPropertyWithReference(.DerivativeTime, New PropertyWithUnits(Of Single)(Me, "DerivativeTime", EngineeringUnits.Seconds))
                AddViewModelPropertyWithReference(.Deadband, New PropertyWithUnits(Of Single)(Me, "DeadBand"))
                AddViewModelPropertyWithReference(.Bias, New PropertyWithUnits(Of Single)(Me, "Bias", EngineeringUnits.Percent))
                AddViewModelPropertyWithReference(.RampTime, New PropertyWithUnits(Of Integer)(Me, "RampTime", EngineeringUnits.Seconds))
                AddViewModelPropertyWithReference(.SaturationTime, New PropertyWithUnits(Of Integer)(Me, "SaturationTime", EngineeringUnits.Seconds))

                ' The index decides which flag each bit feeds: 0 is ReverseAction, 1 is the low
                ' saturation limit, and 2 is the high saturation limit. Reordering these lines
                ' would swap the flags.
                AddViewModelPropertyWithReference(.Options.Value(0), New GenericProperty(Of Boolean)(Me, "ReverseAction"))
                AddViewModelPropertyWithReference(.Options.Value(1), New GenericProperty(Of Boolean)(Me, "SaturationLowLimitEnabled"))
                AddViewModelPropertyWithReference(.Options.Value(2), New GenericProperty(Of Boolean)(Me, "SaturationHighLimitEnabled"))
            End With

            ' Units are frozen on all ten PropertyWithUnits properties added above, including
            ' CovIncrement, whose base unit is still changed afterwards through SetBaseUnits.
            CovMinSendTime.FreezeUnits = True
            CovPeriod.FreezeUnits = True
            IntegralTime.FreezeUnits = True
            DerivativeTime.FreezeUnits = True
            Bias.FreezeUnits = True
            RampTime.FreezeUnits = True
            SaturationTime.FreezeUnits = True

            DeadBand.FreezeUnits = True
            ProportionalBand.FreezeUnits = True
            CovIncrement.FreezeUnits = True


            ' This runs last because it needs ObjectUnit from the block above and Alarm from the
            ' base class's InitializeViewProperties.
            UpdateUnits()
        End Sub

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' The variable val is True and is used as the Select Case subject. Each Case
            ' expression is evaluated, and a case runs only when its result equals True, so only a
            ' change to "ObjectUnit" reaches UpdateUnits.
            Dim val = True
            ' The base handler runs first, and the unit update follows it.
            MyBase.OnModelResourcePropertyChanged(sender, e)

            Select Case val
                Case e.PropertyName.Equals("ObjectUnit")
                    UpdateUnits()
            End Select
        End Sub

        Private Sub UpdateUnits()
            ' UnitFromObject is called once for each target; both calls read the same ObjectUnit
            ' value and give the same unit.
            UpdateDefaultUnit(UnitFromObject())
            UpdateAlarmUnitAndRange(UnitFromObject())
        End Sub


        Private Sub UpdateDefaultUnit(unit As Unit)
            ' Only CovIncrement follows the object unit. The other unit-bearing properties keep
            ' the fixed units they were created with.
            CovIncrement.SetBaseUnits(unit)
        End Sub


        Private Sub UpdateAlarmUnitAndRange(unit As Unit)
            ' The limits are adjusted only when the alarm is an analog alarm view model. With no
            ' alarm, or an alarm of another kind, nothing changes.
            If Alarm.Value IsNot Nothing AndAlso TypeOf Alarm.Value Is BacnetAnalogAlarmViewModel Then

                With CType(Alarm.Value, BacnetAnalogAlarmViewModel)

                    ' The high limit, low limit and deadband all share the loop's object unit, so
                    ' they are expressed in the same unit as the loop value.
                    .HighLimit.SetBaseUnits(unit)
                    .LowLimit.SetBaseUnits(unit)
                    .DeadBand.SetBaseUnits(unit)

                End With

            End If


        End Sub

        Private Function UnitFromObject() As Unit
            Dim unit As Unit = Nothing
            ' For example, if ObjectUnit is Percent, UnitsManager returns the percent unit; if
            ' ObjectUnit is NoUnits, unit stays Nothing and Nothing is returned.
            If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                unit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If

            Return unit
        End Function

    End Class


End Namespace
