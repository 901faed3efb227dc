' Serves as the abstract base for editors of BACnet value objects. It adds two COV timing
' properties in seconds and a hidden reportable flag that is computed from whether the model has a
' priority table. It then moves Alarm to the end, where subclasses may place it elsewhere. The COV
' properties are also exposed through ICovSubscribableObject; those accessors return Nothing when
' the property is absent. Alarm support requires both the base class's approval and a priority
' table.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel

    Public MustInherit Class BacnetObjectValueResourceViewModel
        Inherits BacnetObjectResourceViewModel

        Implements ICovSubscribableObject

#Region "Properties"
        ''' <summary>
        ''' This explicit interface accessor returns Nothing when the property has not been added
        ''' yet. The public CovMinSendTime getter, by contrast, indexes the collection directly.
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
                ' The range 0 to 65535 bounds the value in seconds, and the default is 5.
                Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>Gets the COV change period.</summary>
        ''' <value>
        ''' The cov period.
        ''' </value>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <Range(0, 65535)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 0, "Commandable?")>
        Public ReadOnly Property ReportableCommandable As CustomGenericProperty(Of Boolean)
            Get
                Return CType(Properties("ReportableCommandable"), CustomGenericProperty(Of Boolean))
            End Get
        End Property

#End Region

        Public Sub New(owner As BacnetObjectValueResource)
            MyBase.New(owner)
        End Sub

        Protected Overrides Sub InitializeViewProperties()

            MyBase.InitializeViewProperties()

            ' Both COV times are created with seconds as their unit, taken from UnitsManager.
            AddViewModelPropertyWithReference(CType(ModelResource, BacnetObjectValueResource).CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            AddViewModelPropertyWithReference(CType(ModelResource, BacnetObjectValueResource).CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' This property is not linked to a model property. Its value is supplied by a function
            ' over the model's HasPriorityTable.
            AddProperty(New CustomGenericProperty(Of Boolean)(Me, "ReportableCommandable", Function() CType(ModelResource, BacnetObjectValueResource).HasPriorityTable()))

            ' Alarm moves to the next free index, after the properties just added.
            ' BacnetMultiStateValueResourceViewModel later moves it again, placing it after
            ' DefaultValue.
            MovePropertyToIndex(Alarm, GetNextAvailablePropertyIndex())

        End Sub

        ''' <summary>
        ''' Determines whether the Alarm Property is supported resource.
        ''' </summary>
        ''' <returns></returns>
        Protected Overrides Function IsAlarmSupported() As Boolean

            ' AndAlso short-circuits, so HasPriorityTable is only consulted when the base class
            ' already allows an alarm.
            Return MyBase.IsAlarmSupported() AndAlso CType(ModelResource, BacnetObjectValueResource).HasPriorityTable()

        End Function

    End Class

End Namespace
