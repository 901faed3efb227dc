' Defines a BACnet/IP binary alarm that adds one AlarmValue property, placed right after
' AlarmInhibitBinaryValue in the property list. The choices offered for AlarmValue come from
' OnQueryAlarmValue, named in a CustomEnumProvider attribute, which lists the binary state names
' of the owning resource's format. When the owner's ResourceFormat changes, that provider
' attribute is replaced so the choices are queried again. The Enabled state switches AlarmValue
' between operational and idle-only.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
imports Braretix.Shared.ObjectWrite.Xml
imports Braretix.Shared.ObjectRead.Xml
imports Braretix.Shared.Properties

Namespace Configuration.IP
<Serializable, ObjectXmlReader(GetType(BacnetIPBinaryAlarmXmlReader)), ObjectXmlWriter(GetType(BacnetIPBinaryAlarmXmlWriter))>
Public Class BacnetIPBInaryAlarm
    Inherits BacnetIPAlarm

#Region "Properties"

    <DisplayName("Alarm value"), DefaultValue(False), Operational(False, PropertyOperationState.Idle), CustomEnumProvider("OnQueryAlarmValue", False, True)>
    Public ReadOnly Property AlarmValue As GenericProperty(Of Boolean)
        Get
            Return Properties("AlarmValue")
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

#Region "Virtual protected methods"

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' The insertion point depends on the base having already added AlarmInhibitBinaryValue,
        ' which is why the base call comes first.
        Dim idx As Integer = IndexOfProperty(AlarmInhibitBinaryValue) + 1
        InsertProperty(idx + 0, New GenericProperty(Of Boolean)(Me, "AlarmValue"))
    End Sub

    ''' <summary>
    ''' Only a ResourceFormat change matters here, because the alarm value names are derived from
    ''' the format.
    ''' </summary>
    Protected Overrides Sub OnOwnerPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        MyBase.OnOwnerPropertyChanged(sender, e)

        Select Case e.PropertyName
            Case "ResourceFormat"
                Me.RefreshAlarmValues()
        End Select
    End Sub
    Protected Overrides Sub UpdateConfigurationAfterEnabledChanged()
        MyBase.UpdateConfigurationAfterEnabledChanged()

        Me.UpdateAlarmValueAttributes()
    End Sub

    Protected Overridable Sub UpdateAlarmValueAttributes()
        ' An enabled alarm makes the property operational in every state. A disabled one restricts
        ' it to the idle state.
        Me.AlarmValue.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Idle)))
    End Sub

    Protected Sub RefreshAlarmValues()
        ' The provider attribute is removed and added again with the same arguments as the
        ' declaration.
        Me.AlarmValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
        Me.AlarmValue.AddAttribute(New CustomEnumProviderAttribute("OnQueryAlarmValue", False, True))
    End Sub

#End Region

#Region "property enum provider"
    ''' <summary>
    ''' Member values are assigned in enumeration order starting at 0. Two states give 0 and 1.
    ''' </summary>
    Protected Function OnQueryAlarmValue(prop As ObjectProperty) As List(Of PropertyEnumMember)
        Dim enumElements As New List(Of PropertyEnumMember)
        If Me.Resource IsNot Nothing AndAlso Me.Resource.Project IsNot Nothing Then
            Dim idx As Integer = 0
            For Each state As String In EnumStatesHelper.GetBinaryStatesFromFormat(Me.Resource.ResourceFormat, Me.Resource.Project)
                enumElements.Add(New PropertyEnumMember(idx, state))
                idx += 1
            Next
        Else
            ' Without a resource or project, the default choices are 0 "Inactive" and 1 "Active".
            enumElements.Add(New PropertyEnumMember(0, "Inactive"))
            enumElements.Add(New PropertyEnumMember(1, "Active"))
        End If

        Return enumElements
    End Function
#End Region

End Class
End Namespace
