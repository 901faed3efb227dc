' Presents a sunblind rotation or translation BACnet object as an analog output view model with
' COV timing, COV increment and engineering unit. InitializeViewProperties binds these four view
' properties to the model object's matching properties when the model is one of the two sunblind
' object types. When the object unit changes, UpdateUnits makes that unit the base unit of the COV
' increment and, for an analog alarm, of its high limit, low limit and dead band.
#Region "Imports"
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools.EnumTools
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
#End Region

Namespace Configuration.Bacnet.ViewModel
    <ResourceBlockInfo(GetType(BacnetSunblindOutput))>
    Public Class BacnetSunblindOutputObjectResourceViewModel
        Inherits BacnetObjectResourceViewModel
        Implements ICovSubscribableObject

        Private m_ManualChange As Boolean

#Region "Constructors"
        Sub New(owner As AdvancedConfigurableResource)
            ' The owner is cast to BacnetObjectResource for the base constructor, which throws
            ' InvalidCastException for any other resource.
            MyBase.New(CType(owner, BacnetObjectResource))
        End Sub
#End Region

#Region "Properties"

#Region "ICovSubscribableObject properties"
        ''' <summary>
        ''' Gets the minimum time between COV notifications of the object.
        ''' </summary>
        ''' <value>
        ''' The <see cref="Shared.Properties.ObjectProperty"/> object containing the duration used for in COVs.
        ''' </value>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Contains is checked first because a model that is neither sunblind object type
                ' never registers the COV properties, and this then yields Nothing.
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum duration between two COV notifications for two successive values of the object.
        ''' </summary>
        ''' <value>
        ''' The <see cref="GenericProperty(Of PropertyWithUnitsDataType)"/> object containing the <see cref="PropertyWithUnitsDataType"/>
        ''' having a <see cref="TimeSpan"/> representing the COV period
        ''' </value>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property
#End Region

#Region "Common properties"
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        <Range(0, UInt16.MaxValue)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <Range(0, UInt16.MaxValue)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Fixed to AnalogOutput whichever of the two sunblind objects is the model.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.AnalogOutput
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <ValueRepresentation(ValueRepresentation.User)>
        <DefaultValue(Units.EngineeringUnits.NO_UNITS)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of Units.EngineeringUnits)
            Get
                Return CType(Properties("ObjectUnit"), GenericProperty(Of Units.EngineeringUnits))
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property
#End Region

#End Region

#Region "Methods"
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            ' The rotation and translation objects expose the same four settings and are bound
            ' identically; a model of any other type gets none of them.
            If TypeOf ModelResource Is BacnetSunblindOutputRotationObjectResource Then
                Dim objectResource As BacnetSunblindOutputRotationObjectResource = CType(ModelResource, BacnetSunblindOutputRotationObjectResource)

                AddViewModelPropertyWithReference(objectResource.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(objectResource.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(objectResource.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
                AddViewModelPropertyWithReference(objectResource.ObjectUnit, New GenericProperty(Of Units.EngineeringUnits)(Me, "ObjectUnit"))

            ElseIf TypeOf ModelResource Is BacnetSunblindOutputTranslationObjectResource Then

                Dim objectResource As BacnetSunblindOutputTranslationObjectResource = CType(ModelResource, BacnetSunblindOutputTranslationObjectResource)

                AddViewModelPropertyWithReference(objectResource.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(objectResource.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(objectResource.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
                AddViewModelPropertyWithReference(objectResource.ObjectUnit, New GenericProperty(Of Units.EngineeringUnits)(Me, "ObjectUnit"))

            End If

            ' The presence of CovPeriod shows that one of the branches ran, so all four COV and
            ' unit keys exist before they are frozen and their units are updated.
            If Properties.Contains("CovPeriod") Then
                CovPeriod.FreezeUnits = True
                CovMinSendTime.FreezeUnits = True
                CovIncrement.FreezeUnits = True

                Me.UpdateUnits()
            End If

        End Sub

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim shouldUpdateUnits As Boolean = True
            MyBase.OnModelResourcePropertyChanged(sender, e)
            ' Because True is compared with the result of Equals, units are refreshed only when
            ' the changed property is named ObjectUnit.
            If shouldUpdateUnits = e.PropertyName.Equals("ObjectUnit") Then
                UpdateUnits()
            End If

        End Sub

        Private Sub UpdateUnits()
            'Update units
            UpdateDefaultUnit(UnitFromObject())
            ' The alarm limits take the same unit as the COV increment, so thresholds stay in the
            ' object's unit when it changes.
            UpdateAlarmUnitAndRange(UnitFromObject())
        End Sub

        Private Sub UpdateDefaultUnit(unit As Units.Unit)
            CovIncrement.SetBaseUnits(unit)
        End Sub

        Private Sub UpdateAlarmUnitAndRange(unit As Units.Unit)
            ' Only an analog alarm view model has the high limit, low limit and dead band rebased;
            ' any other alarm value is left unchanged.
            If Alarm.Value IsNot Nothing AndAlso TypeOf Alarm.Value Is BacnetAnalogAlarmViewModel Then
                Dim alarmViewModel As BacnetAnalogAlarmViewModel = CType(Alarm.Value, BacnetAnalogAlarmViewModel)

                alarmViewModel.HighLimit.SetBaseUnits(unit)
                alarmViewModel.LowLimit.SetBaseUnits(unit)
                alarmViewModel.DeadBand.SetBaseUnits(unit)
            End If
        End Sub
        Private Function UnitFromObject() As Units.Unit
            Dim result As Units.Unit = Nothing
            ' NO_UNITS yields Nothing as the base unit for the increment and alarm limits; any
            ' other engineering unit is resolved through UnitsManager.
            If Not ObjectUnit.Value = Units.EngineeringUnits.NO_UNITS Then
                result = Units.UnitsManager.GetUnit(ObjectUnit.Value)
            End If
            Return result
        End Function

#End Region

    End Class
End Namespace
