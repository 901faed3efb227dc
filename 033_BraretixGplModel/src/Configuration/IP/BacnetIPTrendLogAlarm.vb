' Defines a BACnet/IP trend log alarm. It hides the time delay properties and
' AlarmInhibitBinaryValue from browsing and adds a NotificationThreshold property right after
' Enabled. During initialization it gives NotifyType a default of 1 and then resets every property
' to its default. Changes to Enabled switch NotificationThreshold between operational and
' idle-only.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Network.Data
Imports Braretix.Shared.ObjectWrite.Xml
imports Braretix.Shared.Properties

Namespace Configuration.IP
<Serializable, ObjectXmlWriter(GetType(BacnetIPTrendLogAlarmXmlWriter))>
Public Class BacnetIPTrendLogAlarm
    Inherits BacnetIPAlarm

#Region "Properties"

        ''' <summary>
        ''' Overridden only to change its attributes: not browsable, not written to XML and not
        ''' operational. The value still comes from the base.
        ''' </summary>
        <Browsable(False), XmlVisible(False), Operational(False)>
        Public Overrides ReadOnly Property TimeDelay As PropertyWithUnits(Of Single)
            Get
                Return MyBase.TimeDelay
            End Get
        End Property

        <Browsable(False), XmlVisible(False), Operational(False)>
        Public Overrides ReadOnly Property TimeDelayNormal As PropertyWithUnits(Of Single)
            Get
                Return MyBase.TimeDelayNormal
            End Get
        End Property

        ''' <summary>
        ''' Accepts values from 0 to 100, with a default of 4.
        ''' </summary>
        <DisplayName("Notification threshold"), DefaultValue(4), Operational(False, PropertyOperationState.Idle), Range(0, 100)>
        Public ReadOnly Property NotificationThreshold As GenericProperty(Of Integer)
            Get
                Return Properties("NotificationThreshold")
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property AlarmInhibitBinaryValue As GenericProperty(Of Integer)
            Get
                Return Properties("AlarmInhibitBinaryValue")
            End Get
        End Property

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(name As String)
        MyBase.new(name)
    End Sub

    Public Sub New(info As SerializationInfo, ctx As StreamingContext)
        MyBase.new(info, ctx)
    End Sub

#End Region

#Region "Protected virtual methods"

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Dim idx As Integer = IndexOfProperty(Enabled) + 1
        InsertProperty(idx + 0, New GenericProperty(Of Integer)(Me, "NotificationThreshold"))

        ' The default attribute is added before ResetToDefault so that NotifyType resets to 1.
        Me.NotifyType.AddAttribute(New DefaultValueAttribute(1))

        ' Runs after all properties exist, so NotificationThreshold also receives its default of
        ' 4.
        Me.ResetToDefault()
    End Sub

    Protected Overrides Sub UpdateConfigurationAfterEnabledChanged()
        MyBase.UpdateConfigurationAfterEnabledChanged()

        Me.UpdateNotificationThresholdAttributes()
    End Sub

    ''' <summary>
    ''' Left empty so that calls for the hidden time delay attributes change nothing on this class.
    ''' </summary>
    Protected Overrides Sub UpdateTimeDelayAttributes()
        ' nothing to do here
    End Sub

    Protected Overrides Sub UpdateTimeDelayNormalAttributes()
        ' nothing to do here
    End Sub

    Protected Overridable Sub UpdateNotificationThresholdAttributes()
        ' An enabled alarm makes the threshold operational in every state. A disabled one
        ' restricts it to the idle state.
        Me.NotificationThreshold.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Idle)))
    End Sub

#End Region

End Class
End Namespace
