' Defines a BACnet/IP multi-state alarm that keeps two lists of 1-based state indexes, FaultStates
' and AlarmStates, which are hidden from browsing. It also keeps two read-only display strings,
' FaultStateNames and AlarmStateNames, that are derived from those lists. The names are rebuilt
' from the owning resource's format whenever a list is edited, a list is replaced, the resource
' changes or its format changes. List edits are tracked through Inserted and Removed handlers that
' must follow whichever list instance the property currently holds. A change to the resource
' format also drops indexes that no longer fall within the new state count.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP
<Serializable, ObjectXmlReader(GetType(BacnetIPMultiStateAlarmXmlReader)), ObjectXmlWriter(GetType(BacnetIPMultiStateAlarmXmlWriter))>
Public Class BacnetIPMultiStateAlarm
    Inherits BacnetIPAlarm

#Region "Properties"

    <Browsable(False)>
    Public ReadOnly Property FaultStates As GenericProperty(Of PowerList(Of Integer))
        Get
            Return Properties("FaultStates")
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property AlarmStates As GenericProperty(Of PowerList(Of Integer))
        Get
            Return Properties("AlarmStates")
        End Get
    End Property
    ''' <summary>
    ''' Derived text that is not written to XML and not bindable, so its value comes only from the
    ''' refresh methods.
    ''' </summary>
    <DisplayName("Fault values"), ReadOnlyProperty(True), Operational(False, PropertyOperationState.Idle), XmlVisible(False), BindableProperty(False)>
    Public ReadOnly Property FaultStateNames As GenericProperty(Of String)
        Get
            Return Properties("FaultStateNames")
        End Get
    End Property

    <DisplayName("Alarm values"), ReadOnlyProperty(True), Operational(False, PropertyOperationState.Idle), XmlVisible(False), BindableProperty(False)>
    Public ReadOnly Property AlarmStateNames As GenericProperty(Of String)
        Get
            Return Properties("AlarmStateNames")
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

#Region "Object ovveriden methods"
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Dim idx As Integer = IndexOfProperty(AlarmInhibitBinaryValue) + 1
        ' The four properties are inserted consecutively after AlarmInhibitBinaryValue. Each list
        ' property starts with its own empty PowerList.
        InsertProperty(idx + 0, New GenericProperty(Of PowerList(Of Integer))(Me, "FaultStates", New PowerList(Of Integer)))
        InsertProperty(idx + 1, New GenericProperty(Of PowerList(Of Integer))(Me, "AlarmStates", New PowerList(Of Integer)))
        InsertProperty(idx + 2, New GenericProperty(Of String)(Me, "FaultStateNames"))
        InsertProperty(idx + 3, New GenericProperty(Of String)(Me, "AlarmStateNames"))

        ' Handlers must be attached before any edits so that changes to the initial lists refresh
        ' the names.
        AttachStateListHandlers(Me.FaultStates.Value)
        AttachStateListHandlers(Me.AlarmStates.Value)

        RefreshStatesNames()
    End Sub

    Public Overrides Sub CopyPropertyTo(source As ObjectProperty, target As ObjectProperty)
        ' Name properties are not copied, because the target recomputes them from its own lists.
        If source Is Me.FaultStateNames OrElse source Is Me.AlarmStateNames Then
            Exit Sub
        End If

        If source Is Me.FaultStates OrElse source Is Me.AlarmStates Then
            ' The target receives a fresh list holding the same indexes, so source and target
            ' never share one list instance.
            Dim list As New Braretix.Shared.Collections.PowerList(Of Integer)
            list.AddRange(source.Value)
            target.Value = list
            Exit Sub
        End If

        MyBase.CopyPropertyTo(source, target)
    End Sub

#End Region

#Region "private methods"
    ''' <summary>
    ''' Sorts a copy, so the stored list order is untouched. Index i maps to names(i - 1), and an
    ''' index outside 1..count is printed as the number itself. For example, states {3, 1} with
    ''' names ["Off", "On"] give "Off;3". An empty list gives "No values".
    ''' </summary>
    Private Function FormatStatesNames(states As PowerList(Of Integer)) As String
        Dim ilist As New List(Of Integer)(states)
        ilist.Sort(Function(v1, v2) v1.CompareTo(v2))
        If ilist Is Nothing OrElse ilist.Count = 0 Then
            Return "No values"
        End If

        Dim names As New List(Of String)
        ' With no resource or project the name list stays empty, so every index is printed as a
        ' number.
        If Me.Resource IsNot Nothing AndAlso Me.Resource.Project IsNot Nothing Then
            names = EnumStatesHelper.GetStatesFromFormat(Me.Resource.ResourceFormat, Me.Resource.Project)
        End If

        Dim formattedStates As String = String.Empty
        For Each i As Integer In ilist
            If Not String.IsNullOrEmpty(formattedStates) Then formattedStates &= ";"
            If i >= 1 AndAlso i <= names.Count Then
                formattedStates &= names(i - 1)
            Else
                formattedStates &= i
            End If
        Next
        Return formattedStates
    End Function
    Private Sub RefreshFaultStateNames()
        ' The read-only attribute is lifted around the assignment and restored after it.
        Me.FaultStateNames.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
        Me.FaultStateNames.Value = FormatStatesNames(Me.FaultStates.Value)
        FaultStateNames.AddAttribute(New ReadOnlyPropertyAttribute(True))
    End Sub
    Private Sub RefreshAlarmStateNames()
        Me.AlarmStateNames.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
        Me.AlarmStateNames.Value = FormatStatesNames(Me.AlarmStates.Value)
        AlarmStateNames.AddAttribute(New ReadOnlyPropertyAttribute(True))
    End Sub
    Private Sub RefreshStatesNames()
        Me.RefreshFaultStateNames()
        Me.RefreshAlarmStateNames()
    End Sub
    ''' <summary>
    ''' Walks backward so each RemoveAt does not shift entries still to be visited. With no resource
    ''' or project there are no available states, so every entry is removed. Each removal raises
    ''' Removed, which refreshes the matching names.
    ''' </summary>
    Private Sub CleanupStateList(states As PowerList(Of Integer))
        Dim availableStates As New List(Of String)
        If Me.Resource IsNot Nothing AndAlso Me.Resource.Project IsNot Nothing Then
            availableStates = EnumStatesHelper.GetStatesFromFormat(Me.Resource.ResourceFormat, Me.Resource.Project)
        End If

        For i As Integer = states.Count - 1 To 0 Step -1
            Dim iState As Integer = states(i)
            If iState < 1 OrElse iState > availableStates.Count Then
                states.RemoveAt(i)
            End If
        Next
    End Sub
    Private Sub CleanupInvalidFaultStates()
        CleanupStateList(Me.FaultStates.Value)
    End Sub
    Private Sub CleanupInvalidAlarmStates()
        CleanupStateList(Me.AlarmStates.Value)
    End Sub
    Private Sub CleanupInvalidStates()
        Me.CleanupInvalidFaultStates()
        Me.CleanupInvalidAlarmStates()
    End Sub
    ''' <summary>
    ''' Nothing is tolerated, because property change events can carry a missing old or new list.
    ''' </summary>
    Private Sub AttachStateListHandlers(stateList As PowerList(Of Integer))
        If stateList Is Nothing Then Exit Sub
        AddHandler stateList.Inserted, AddressOf OnStateListItemAdded
        AddHandler stateList.Removed, AddressOf OnStateListItemRemoved
    End Sub
    Private Sub DetachStateListHandlers(stateList As PowerList(Of Integer))
        If stateList Is Nothing Then Exit Sub
        RemoveHandler stateList.Inserted, AddressOf OnStateListItemAdded
        RemoveHandler stateList.Removed, AddressOf OnStateListItemRemoved
    End Sub
    ''' <summary>
    ''' Reference comparison with the current list values decides which display string to rebuild. A
    ''' sender that matches neither list causes no refresh.
    ''' </summary>
    Private Sub OnStateListItemAdded(sender As Object, e As PowerListEventArgs(Of Integer))
        If sender Is Me.FaultStates.Value Then
            Me.RefreshFaultStateNames()
        End If
        If sender Is Me.AlarmStates.Value Then
            Me.RefreshAlarmStateNames()
        End If
    End Sub
    Private Sub OnStateListItemRemoved(sender As Object, e As PowerListEventArgs(Of Integer))
        If sender Is Me.FaultStates.Value Then
            Me.RefreshFaultStateNames()
        End If
        If sender Is Me.AlarmStates.Value Then
            Me.RefreshAlarmStateNames()
        End If
    End Sub

#End Region

#Region "abstract class BacnetObject implementation"
    Protected Overrides Sub OnOwnerPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        MyBase.OnOwnerPropertyChanged(sender, e)

        Select Case e.PropertyName
            Case "ResourceFormat"
                ' Cleanup runs only when an existing format actually changes. The first
                ' assignment, from Nothing, keeps the stored indexes.
                If e.OldValue IsNot Nothing AndAlso e.OldValue <> e.NewValue Then
                    Me.CleanupInvalidStates()
                End If
                ' Names are rebuilt even without cleanup, because the same indexes may now map to
                ' different names.
                Me.RefreshStatesNames()
        End Select

    End Sub
    Protected Overrides Sub OnPropertyChanged(e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        If Me.ShouldHandleChange(e) Then
            Try
                Select Case True
                    ' When a whole list is replaced, handlers move from the old instance to the
                    ' new one so later edits on the new list still refresh the names.
                    Case e.RootEvent.Property Is Me.FaultStates
                        Me.DetachStateListHandlers(e.RootEvent.OldValue)
                        Me.AttachStateListHandlers(e.RootEvent.NewValue)
                        Me.ManualChange = True
                        'update configuration and ui
                        Me.UpdateConfigurationAfterFaultStatesChanged()
                    Case e.RootEvent.Property Is Me.AlarmStates
                        Me.DetachStateListHandlers(e.RootEvent.OldValue)
                        Me.AttachStateListHandlers(e.RootEvent.NewValue)
                        Me.ManualChange = True
                        'update configuration and ui
                        Me.UpdateConfigurationAfterAlarmStatesChanged()
                End Select
            Finally
                ' ManualChange is reset even if an update throws, and the base handler runs in
                ' every case.
                Me.ManualChange = False
            End Try
        End If

        MyBase.OnPropertyChanged(e)
    End Sub

#End Region

#Region "Virtual Protected methods"

    Protected Overrides Sub UpdateConfigurationAfterEnabledChanged()
        MyBase.UpdateConfigurationAfterEnabledChanged()

        Me.UpdateFaultStateNamesAttributes()
        Me.UpdateAlarmStateNamesAttributes()
    End Sub

    Protected Overridable Sub UpdateConfigurationAfterFaultStatesChanged()
        Me.UpdateFaultStateNamesAttributes()
        Me.RefreshFaultStateNames()
    End Sub

    Protected Overridable Sub UpdateConfigurationAfterAlarmStatesChanged()
        Me.UpdateAlarmStateNamesAttributes()
        Me.RefreshAlarmStateNames()
    End Sub

    ''' <summary>
    ''' The names depend on the resource's format, so a new resource needs fresh display strings.
    ''' </summary>
    Protected Overrides Sub OnResourceChanged(oldResource As IPResource, newResource As IPResource)
        MyBase.OnResourceChanged(oldResource, newResource)
        Me.RefreshStatesNames()
    End Sub

    ''' <summary>
    ''' An enabled alarm makes the names operational in every state. A disabled one restricts them
    ''' to the idle state.
    ''' </summary>
    Protected Overridable Sub UpdateFaultStateNamesAttributes()
        Me.FaultStateNames.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Idle)))
    End Sub

    Protected Overridable Sub UpdateAlarmStateNamesAttributes()
        Me.AlarmStateNames.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Idle)))
    End Sub

#End Region

End Class
End Namespace
