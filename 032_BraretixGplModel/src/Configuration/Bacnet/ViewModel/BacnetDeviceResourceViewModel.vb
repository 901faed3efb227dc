' Exposes a BACnet device resource to the configuration UI as a "Device" node with a fixed object
' name, a date/time field, a time zone picker and, when the platform supports the time
' synchronization service, the interval settings and two recipient lists of the automatic time
' sync resource. InitializeViewProperties builds each view property and links it to its model
' property, so it must run before any property getter is used. The time zone picker stores an
' index into a shared, lazily built table, while the model stores that zone's standard name. The
' two callbacks convert between the two forms. CreateObject and RemoveObject add and remove
' recipients in the model, keeping each recipient list in step by position with its list of names.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.BACnet.Model
Imports Braretix.Gpl.Model.Configuration.Common.Model
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Data

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet.ViewModel
    <DisplayName("Device")>
    Public Class BacnetDeviceResourceViewModel
        Inherits BacnetResourceViewModel
        Implements IBacnetUINodeSubObjectManager
        ''' <summary>
        ''' Shared by every instance and filled on first access; keys run 0 to count-1 in the order
        ''' the zones are enumerated.
        ''' </summary>
        Private Shared m_TimeZones As Dictionary(Of Integer, [Shared].Tools.TimeZoneInfo)
        Protected Shared ReadOnly Property TimeZones() As Dictionary(Of Integer, [Shared].Tools.TimeZoneInfo)
            Get
                ' Lazy initialization, so the zone list is built only when a time zone is first
                ' read.
                If m_TimeZones Is Nothing Then
                    InitlializeTimeZones()
                End If
                Return m_TimeZones
            End Get
        End Property

        <Operational(False),
         MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property
        <Category("Action"),
         DisplayName("Date/Time")>
        Public ReadOnly Property DateTime As GenericProperty(Of String)
            Get
                Return Properties("DateTime")
            End Get
        End Property
        <Category("General"),
         DisplayName("Time zone"),
         CustomEnumProvider(NameOf(GetTimeZoneDisplayNames), False, True)>
        Public ReadOnly Property TimeZoneIndex As GenericProperty(Of Integer)
            Get
                Return Properties("TimeZoneIndex")
            End Get
        End Property

        <Category("Time Synchronization"),
         DisplayName("Synchronization interval"),
         DefaultValue(15),
         NumericPrecision(0),
         Range(0, 7 * 24 * 60 * 60 * 1000)>
        Public ReadOnly Property TimeSyncInterval As PropertyWithUnits(Of Double)
            Get
                Return Properties("TimeSyncInterval")
            End Get
        End Property
        <Category("Time Synchronization"),
         DisplayName("Align interval"),
         DefaultValue(True)>
        Public ReadOnly Property TimeSyncAlignInterval As GenericProperty(Of Boolean)
            Get
                Return Properties("TimeSyncAlignInterval")
            End Get
        End Property
        <Category("Time Synchronization"),
         DisplayName("Interval offset"),
         DefaultValue(0),
         NumericPrecision(0),
         Range(0, 7 * 24 * 60 * 60 * 1000)>
        Public ReadOnly Property TimeSyncIntervalOffset As PropertyWithUnits(Of Single)
            Get
                Return Properties("TimeSyncIntervalOffset")
            End Get
        End Property
        <Category("Recipients"),
         Browsable(False),
         Operational(False, PropertyOperationState.View)>
        Public ReadOnly Property TimeSyncRecipients As GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetRecipientViewModel))
            Get
                Return Properties("TimeSyncRecipients")
            End Get
        End Property
        <Category("Recipients"),
         Browsable(False),
         Operational(False, PropertyOperationState.View)>
        Public ReadOnly Property UtcTimeSyncRecipients As GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetRecipientViewModel))
            Get
                Return Properties("UtcTimeSyncRecipients")
            End Get
        End Property
        Public Sub New(value As BacnetRealTimeClockResource)
            MyBase.New(value)
        End Sub
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            ' Set up the linked properties below only after the base class has set up its own.
            Dim deviceResource As BacnetRealTimeClockResource = DirectCast(ModelResource, BacnetRealTimeClockResource)
            ' Device object name is not modifiable, has fixed value "Device".
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, NameOf(ObjectName)))
            ' Has no model reference, so the value lives only in the view model and every device
            ' shows the same name.
            ObjectName.Value = "Device"
            ' Add date/time.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, NameOf(DateTime)))
            ' Add Time zone.
            AddViewModelPropertyWithReference(deviceResource.TimeZoneName, New GenericProperty(Of Integer)(Me, NameOf(TimeZoneIndex)), NameOf(OnModelTimeZoneChanged), NameOf(OnViewTimeZoneChanged))
            ' Add time synchronization if supported.
            If deviceResource.DevicePlatform.SupportsRequirement("TimeSyncService") Then
                ' The automatic time sync resource is fetched from the resource manager with index
                ' 0, and CreateObject and RemoveObject fetch it again the same way.
                Dim autoTimeSyncResource As BacnetAutomaticTimeSyncResource = DirectCast(ModelResource.ResourceManager.CreateInactiveResource(GetType(BacnetAutomaticTimeSyncResource), 0), BacnetAutomaticTimeSyncResource)
                ' The range attribute allows 0 to 604,800,000 (7*24*60*60*1000), and the unit
                ' attached here is minutes.
                AddViewModelPropertyWithReference(autoTimeSyncResource.TimeSyncInterval, New PropertyWithUnits(Of Double)(Me, NameOf(TimeSyncInterval), Units.EngineeringUnits.min))
                AddViewModelPropertyWithReference(autoTimeSyncResource.AlignInterval, New GenericProperty(Of Boolean)(Me, NameOf(TimeSyncAlignInterval)))
                AddViewModelPropertyWithReference(autoTimeSyncResource.IntervalOffset, New PropertyWithUnits(Of Single)(Me, NameOf(TimeSyncIntervalOffset), Units.EngineeringUnits.min))
                ' The recipient collections have no model reference; they are filled from the
                ' model lists just below and changed afterwards through CreateObject.
                AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetRecipientViewModel))(Me, NameOf(TimeSyncRecipients), New ObjectPropertyContainerCollection(Of BacnetRecipientViewModel)))
                AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetRecipientViewModel))(Me, NameOf(UtcTimeSyncRecipients), New ObjectPropertyContainerCollection(Of BacnetRecipientViewModel)))
                ' Wraps each model recipient in its view model, in model order, so the UI list
                ' starts in the same order as the model list.
                For i As Integer = 0 To autoTimeSyncResource.Recipients.Elements.Count - 1 Step 1
                    TimeSyncRecipients.Value.Add(DirectCast(ViewModelManager.GetViewModelObject(autoTimeSyncResource.Recipients.Elements(i)), BacnetRecipientViewModel))
                Next i
                For i As Integer = 0 To autoTimeSyncResource.UtcRecipients.Elements.Count - 1 Step 1
                    UtcTimeSyncRecipients.Value.Add(DirectCast(ViewModelManager.GetViewModelObject(autoTimeSyncResource.UtcRecipients.Elements(i)), BacnetRecipientViewModel))
                Next i
                ' Set after both unit properties exist so they stay on the minute unit they were
                ' created with.
                TimeSyncInterval.FreezeUnits = True
                TimeSyncIntervalOffset.FreezeUnits = True
            End If
        End Sub
        ''' <summary>
        ''' Searches the table in key order and selects the first zone whose standard name equals
        ''' the model value. If no zone matches, the view index is left unchanged.
        ''' </summary>
        Private Sub OnModelTimeZoneChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            For i As Integer = 0 To TimeZones.Count - 1 Step 1
                If modelProp.Value.Equals(TimeZones.Item(i).StandardName) Then
                    viewProp.Value = i
                    Return
                End If
            Next i
        End Sub
        Private Sub OnViewTimeZoneChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' The view value is used directly as a table key. For example, index 3 writes the
            ' standard name of the fourth zone enumerated.
            modelProp.Value = TimeZones.Item(CInt(viewProp.Value)).StandardName
        End Sub
        ''' <summary>
        ''' Supplies the choices for the time zone picker through the CustomEnumProvider attribute,
        ''' which names this method. Each choice's value is its table key and its text is the zone's
        ''' display name.
        ''' </summary>
        Private Function GetTimeZoneDisplayNames() As List(Of PropertyEnumMember)
            Dim names As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
            For i As Integer = 0 To TimeZones.Count - 1 Step 1
                names.Add(New PropertyEnumMember(i, TimeZones.Item(i).DisplayName))
            Next i
            Return names
        End Function
        ''' <summary>
        ''' The zones are numbered in the order GetTimeZones returns them, so the same stored index
        ''' only means the same zone while that order stays the same.
        ''' </summary>
        Private Shared Sub InitlializeTimeZones()
            ' Initialize time zones.
            m_TimeZones = New Dictionary(Of Integer, [Shared].Tools.TimeZoneInfo)()
            Dim key As Integer = 0
            For Each timeZoneInfo As [Shared].Tools.TimeZoneInfo In [Shared].Tools.TimeZoneInfo.GetTimeZones
                m_TimeZones.Add(key, timeZoneInfo)
                key += 1
            Next timeZoneInfo
        End Sub

        ''' <summary>
        ''' The recipient goes into the UTC list only when the given collection is the same object
        ''' as the UTC recipients collection; any other collection adds to the standard list. The
        ''' name is added to the matching names list at the same time, so names and recipients keep
        ''' the same positions.
        ''' </summary>
        Public Sub CreateObject(collection As IList) Implements IBacnetUINodeSubObjectManager.CreateObject
            Dim recipients As ObjectPropertyContainerCollection(Of BacnetRecipientViewModel) = TryCast(collection, ObjectPropertyContainerCollection(Of BacnetRecipientViewModel))
            Dim ndestinationName As String = GeteDestinatioName(recipients)
            Dim autoTimeSyncResource As BacnetAutomaticTimeSyncResource = DirectCast(ModelResource.ResourceManager.CreateInactiveResource(GetType(BacnetAutomaticTimeSyncResource), 0), BacnetAutomaticTimeSyncResource)
            Dim neRecipient As BacnetRecipientProperty = New BacnetRecipientProperty(autoTimeSyncResource, ndestinationName)
            If DirectCast(recipients, Object) Is UtcTimeSyncRecipients.Value Then
                autoTimeSyncResource.UtcRecipients.Add(neRecipient)
                autoTimeSyncResource.UtcRecipientNames.Add(New StringProperty(Nothing, String.Empty, 32) With {.Value = ndestinationName})
            Else
                autoTimeSyncResource.Recipients.Add(neRecipient)
                autoTimeSyncResource.RecipientNames.Add(New StringProperty(Nothing, String.Empty, 32) With {.Value = ndestinationName})
            End If
            ' The new recipient is added to the UI collection last, after both model lists have
            ' been updated.
            recipients.Add(DirectCast(ViewModelManager.GetViewModelObject(neRecipient), BacnetRecipientViewModel))
        End Sub
        ''' <summary>
        ''' Counts down from count+1 until it finds a "Recipient N" name that is not taken. With n
        ''' recipients, at most n of the n+1 candidates can be taken, so N is always between 1 and
        ''' n+1. For example, with "Recipient 1" and "Recipient 3", 3 is taken and the result is
        ''' "Recipient 2". With an empty collection the result is "Recipient 1".
        ''' </summary>
        Private Function GeteDestinatioName(items As [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetRecipientViewModel)) As String
            Dim namesList As List(Of String) = New List(Of String)()
            Dim index As Integer = items.Count + 1
            For Each recipient As BacnetRecipientViewModel In items
                namesList.Add(recipient.Name.Value)
            Next

            While namesList.Contains("Recipient " & index)
                index -= 1
            End While

            Return "Recipient " & index
        End Function
        Public Sub RemoveObject(element As ComponentViewModel, collection As IList) Implements IBacnetUINodeSubObjectManager.RemoveObject
            Dim autoTimeSyncResource As BacnetAutomaticTimeSyncResource = DirectCast(ModelResource.ResourceManager.CreateInactiveResource(GetType(BacnetAutomaticTimeSyncResource), 0), BacnetAutomaticTimeSyncResource)
            ' The recipient is looked up in the UTC list first, so a recipient found in both lists
            ' is removed only from the UTC list.
            Dim recipient As BacnetRecipientProperty = DirectCast(element, BacnetRecipientViewModel).ModelProperty
            If autoTimeSyncResource.UtcRecipients.Contains(recipient) Then
                ' The name's position is read before the recipient is removed, because removing
                ' the recipient first would shift the position used to find the name.
                ' ElementAtOrDefault returns Nothing when the position is out of range.
                autoTimeSyncResource.UtcRecipientNames.Remove(autoTimeSyncResource.UtcRecipientNames.ElementAtOrDefault(autoTimeSyncResource.UtcRecipients.Elements.IndexOf(recipient)))
                autoTimeSyncResource.UtcRecipients.Remove(recipient)
            ElseIf autoTimeSyncResource.Recipients.Contains(recipient) Then
                autoTimeSyncResource.RecipientNames.Remove(autoTimeSyncResource.RecipientNames.ElementAtOrDefault(autoTimeSyncResource.Recipients.Elements.IndexOf(recipient)))
                autoTimeSyncResource.Recipients.Remove(recipient)
            End If
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                ' The null checks guard against a missing property or an empty value before the
                ' child view models are disposed.
                If TimeSyncRecipients IsNot Nothing AndAlso TimeSyncRecipients.Value IsNot Nothing Then
                    For Each r As BacnetRecipientViewModel In TimeSyncRecipients.Value
                        r.Dispose()
                    Next

                    ' Clearing after disposal leaves no disposed view models in the collection.
                    TimeSyncRecipients.Value.Clear()
                End If

                If UtcTimeSyncRecipients IsNot Nothing AndAlso UtcTimeSyncRecipients.Value IsNot Nothing Then
                    For Each r As BacnetRecipientViewModel In UtcTimeSyncRecipients.Value
                        r.Dispose()
                    Next

                    UtcTimeSyncRecipients.Value.Clear()
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub
        Protected Overrides Function GetInternalImage() As System.Drawing.Image
            ' Uses the "Device" image from the BlockImages resources as this node's icon.
            Return ResourceObjectStore.GetResourceObject("Device", "BlockImages", My.Resources.BlockImages.ResourceManager)
        End Function
    End Class
End Namespace
