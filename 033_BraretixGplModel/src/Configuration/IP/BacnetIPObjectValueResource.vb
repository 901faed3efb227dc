' An abstract BACnet/IP object resource that stores every setting in the inherited Properties
' collection under a string key. InitializeProperties registers each key, and the typed getters
' read them back by the same name, so the two must stay in step. Besides COV timing, broadcast
' mode, alarm, controller-specific and persist flags, it adds report-only values computed through
' delegates. Change handling keeps the alarm's back-reference to this resource current. Outside
' deserialization it also ties Persist16 to ControllerSpecific, and that rule runs once more after
' loading completes.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP
    <Serializable()>
    <ObjectXmlReader(GetType(BacnetIPObjectValueResourceXmlReader))>
    Public MustInherit Class BacnetIPObjectValueResource
        Inherits BacnetIPObjectResource
        Implements ICovSubscribableObject, IBacnetIPAlarmProvider, IControllerSpecificConfigurable

        ''' <summary>
        ''' Guarded with Contains, so interface callers get Nothing when no property of that name is
        ''' in the collection, whereas the public CovMinSendTime indexes the collection directly.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property

        <Category("General"),
         DisplayName("Persist value 16"),
         Reportable(True, 28, "Persist 16")>
        Public ReadOnly Property Persist16 As GenericProperty(Of Boolean)
            Get
                Return Properties("Persist16")
            End Get
        End Property

        <Category("BACnet Properties"),
         DisplayName("Broadcast mode"),
         ValueRepresentation(ValueRepresentation.DisplayName),
         DefaultValue(0),
         ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return Properties("BroadcastMode")
            End Get
        End Property

        <Category("BACnet Properties"),
         DisplayName("COV min send time"),
         DefaultValue(5)>
        Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovMinSendTime")
            End Get
        End Property

        ''' <summary>
        ''' The internal key is "CovPeriod" but the XML element and the display name call it the max
        ''' send time, so XML readers and writers must use "CovMaxSendTime".
        ''' </summary>
        <Category("BACnet Properties"),
         DisplayName("COV max send time"),
         [Shared].Properties.XmlElementName("CovMaxSendTime"),
         DefaultValue(300)>
        Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        <Category("General"),
         DisplayName("Controller specific"),
         XmlElementPath("General"),
         Reportable(True, 29, "Controller Specific"),
         DefaultValue(False)>
        Public ReadOnly Property ControllerSpecific As GenericProperty(Of Boolean)
            Get
                Return Properties("ControllerSpecific")
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid; it exposes the same ControllerSpecific instance for the
        ''' interface, so both names observe one value.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ControllerSpecificProperty As GenericProperty(Of Boolean) Implements IControllerSpecificConfigurable.ControllerSpecificProperty
            Get
                Return ControllerSpecific
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ControllerSpecificEnabled As Boolean Implements IControllerSpecificConfigurable.ControllerSpecificEnabled
            Get
                Return ControllerSpecific.Value
            End Get
        End Property

        ''' <summary>
        ''' The empty XML element name together with MergeInParent places the alarm's fields
        ''' directly in this resource's element and grid category rather than nesting them.
        ''' </summary>
        <Category("Alarm"),
         MergeInParent(True),
         [Shared].Properties.XmlElementName("")>
        Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return CType(Properties("Alarm"), GenericProperty(Of BacnetIPAlarm))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' Short-circuits to False when the property is absent or holds no alarm; otherwise
                ' it returns the alarm's own Enabled flag.
                Return Not AlarmProperty Is Nothing AndAlso
                       Not AlarmProperty.Value Is Nothing AndAlso
                       AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' This and the three properties below exist only for reports: they are hidden, not
        ''' serialized and not written to XML, and their values come from the delegates supplied in
        ''' InitializeProperties.
        ''' </summary>
        <Browsable(False),
         SerializableProperty(False),
         XmlVisible(False),
         Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableType")
            End Get
        End Property

        <Browsable(False),
         SerializableProperty(False),
         XmlVisible(False),
         Reportable(True, 10, "Format")>
        Public ReadOnly Property ReportableFormat As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableFormat")
            End Get
        End Property

        <Browsable(False),
         SerializableProperty(False),
         XmlVisible(False),
         Reportable(True, 50, "")>
        Public ReadOnly Property ReportableTrendLogImage As CustomGenericProperty(Of Image)
            Get
                Return Properties("ReportableTrendLogImage")
            End Get
        End Property

        <Browsable(False),
         SerializableProperty(False),
         XmlVisible(False),
         Reportable(True, 40, "")>
        Public ReadOnly Property ReportableAlarmImage As CustomGenericProperty(Of Image)
            Get
                Return Properties("ReportableAlarmImage")
            End Get
        End Property

        Protected Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The base must register its properties first; the FreezeUnits lines at the end rely on
        ''' the keys added here, because the getters look them up in the collection.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            ' Both COV timings are stored in seconds; with the default of 5 and 300, a change
            ' notification is sent at most every 5 seconds and at least every 300.
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "ControllerSpecific"))
            ' Unlike the other flags, Persist16 gets an explicit initial value of False.
            Properties.Add(New GenericProperty(Of Boolean)(Me, "Persist16", False))

            ' Reportables
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableFormat", AddressOf GetFormatAsString))

            ' The image is chosen each time the delegate runs: the trend-log icon when
            ' TrendLogEnabled is True, otherwise Nothing, so the report cell stays empty.
            Properties.Add(
                New CustomGenericProperty(Of Image)(
                    Me,
                    "ReportableTrendLogImage",
                    Function() If(TrendLogEnabled, My.Resources.trendlog16, Nothing)))
            Properties.Add(
                New CustomGenericProperty(Of Image)(
                    Me,
                    "ReportableAlarmImage",
                    Function() If(AlarmEnabled, My.Resources.alarm, Nothing)))

            ' Locks both COV timings to the seconds unit assigned above.
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
        End Sub

        Public Overrides Function HasPriorityTable() As Boolean
            Return True
        End Function

        Private Function GetFormatAsString() As String
            ' The cast to IPresentValueHolder throws InvalidCastException if the concrete type
            ' does not implement that interface; a Nothing format yields an empty string rather
            ' than an error.
            Dim pf As PortFormat = CType(Me, IPresentValueHolder).GetFormat()
            If Not pf Is Nothing Then
                Return pf.ToString(Project)
            Else
                Return String.Empty
            End If
        End Function

        Private Function GetFormattedObjectType() As String
            ' GetType returns the runtime type even through MyBase, so the display name is that of
            ' the concrete subclass, not of this abstract class.
            Return ResourceManager.GetResourceDisplayName(MyBase.GetType())
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            ' Matching on the root event also catches a change that started at the alarm property.
            ' Object.Equals treats two Nothing values as equal and skips them. The old alarm is
            ' detached before the new one is attached, so a replaced alarm no longer points back
            ' to this resource.
            If e.RootEvent.Property Is AlarmProperty Then
                If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                    ' First we need to remove the forced parent on the object if it exists till now.
                    If Not e.RootEvent.OldValue Is Nothing Then
                        CType(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                    End If

                    If Not e.RootEvent.NewValue Is Nothing Then
                        CType(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                    End If
                End If
            End If

            ' ControllerSpecific values set while loading do not rewrite Persist16 here;
            ' OnDeserializationProcessCompleted applies the rule once the load has finished.
            If Not InDeserializationProcess Then
                If e.Property Is ControllerSpecific Then
                    UpdatePersist16ValueAndAttributes()
                End If
            End If

            ' The base handler runs last, after the alarm link and Persist16 have been brought up
            ' to date.
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)

            UpdatePersist16ValueAndAttributes()
        End Sub

        ''' <summary>
        ''' For example, when ControllerSpecific turns True, Persist16 becomes True and is disabled.
        ''' When it turns False again, Persist16 is re-enabled but keeps True until the user changes
        ''' it.
        ''' </summary>
        Private Sub UpdatePersist16ValueAndAttributes()
            If ControllerSpecific.Value Then
                Persist16.Value = True
                Persist16.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Disabled))
            Else
                Persist16.AddAttribute(New OperationalAttribute(True))
            End If
        End Sub
    End Class
End Namespace
