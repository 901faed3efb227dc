' Models a notification class resource whose settings live in a keyed property bag: three
' transition priorities, per-transition acknowledgement flags, and two recipient collections.
' InitializeProperties registers these entries, sets the acknowledgement defaults and attaches
' both collections. Attaching subscribes to a collection's Inserted and Removed events and points
' each recipient's Resource at this instance. Detaching reverses this, and it runs when Delete is
' called or when either collection property is replaced, before the new collection is attached.
Namespace Configuration.IP
''' <summary>
''' IP Notification class resource
''' </summary>
<Serializable()> _
<Configuration.Common.PresentValueCompatible(False)> _
<ComponentModel.Description("Notification Class")> _
<IncludeInStatistics(True)> _
<DefaultResourceMode(ResourceMode.Include Or ResourceMode.Exclusive Or ResourceMode.All)> _
<Configuration.Common.ResourceConfigurationInfo("BacnetNotificationClass")> _
<Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(BacnetIPNotificationClassResourceXmlReader))> _
<Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BacnetIPNotificationClassResourceXmlWriter))> _
Public Class BacnetIPNotificationClassResource

   Inherits BacnetIPObjectResource

#Region " Properties "

   ''' <summary>
   ''' Fixed per class, so every instance reports the NotificationClass object type whatever its
   ''' property values.
   ''' </summary>
   Public Overrides ReadOnly Property ObjectType As Network.Data.Bacnet.ObjectType
      Get
         Return Network.Data.Bacnet.ObjectType.NotificationClass
      End Get
   End Property

   ''' <summary>
   ''' The three priorities share one XML element path and differ only by element name, so they are
   ''' grouped under that path.
   ''' </summary>
   <ComponentModel.Category("Class Configuration")>
   <ComponentModel.DisplayName("To offnormal priority")>
   <ComponentModel.DefaultValue(255)>
   <[Shared].Properties.Range(0, 255)>
   <[Shared].Properties.XmlElementPath("Configuration\Priority")>
   <[Shared].Properties.XmlElementName("ToOffNormal")>
   Public ReadOnly Property ToOffNormalPriority As [Shared].Properties.GenericProperty(Of Integer)
      Get
         ' The key must match the name registered in InitializeProperties, and the cast is to the
         ' same generic type created there; renaming either side alone breaks the getter.
         Return DirectCast(Me.Properties("ToOffNormalPriority"), [Shared].Properties.GenericProperty(Of Integer))
      End Get
   End Property

   <ComponentModel.Category("Class Configuration")>
   <ComponentModel.DisplayName("To fault priority")>
   <ComponentModel.DefaultValue(255)>
   <[Shared].Properties.Range(0, 255)>
   <[Shared].Properties.XmlElementPath("Configuration\Priority")>
   <[Shared].Properties.XmlElementName("ToFault")>
   Public ReadOnly Property ToFaultPriority As [Shared].Properties.GenericProperty(Of Integer)
      Get
         Return DirectCast(Me.Properties("ToFaultPriority"), [Shared].Properties.GenericProperty(Of Integer))
      End Get
   End Property

   <ComponentModel.Category("Class Configuration")>
   <ComponentModel.DisplayName("To normal priority")>
   <ComponentModel.DefaultValue(255)>
   <[Shared].Properties.Range(0, 255)>
   <[Shared].Properties.XmlElementPath("Configuration\Priority")>
   <[Shared].Properties.XmlElementName("ToNormal")>
   Public ReadOnly Property ToNormalPriority As [Shared].Properties.GenericProperty(Of Integer)
      Get
         Return DirectCast(Me.Properties("ToNormalPriority"), [Shared].Properties.GenericProperty(Of Integer))
      End Get
   End Property

   <ComponentModel.Category("Class Configuration")>
   <ComponentModel.DisplayName("Ack required")>
   <[Shared].Properties.GroupProperties(True)>
   Public ReadOnly Property AckRequired As [Shared].Properties.GenericProperty(Of BacnetIPTransitionsProperty)
      Get
         ' The value is a BacnetIPTransitionsProperty holding one flag per transition
         ' (ToOffNormal, ToFault, ToNormal), which InitializeProperties sets to True.
         Return DirectCast(Me.Properties("AckRequired"), [Shared].Properties.GenericProperty(Of BacnetIPTransitionsProperty))
      End Get
   End Property

   <ComponentModel.Category("Recipients")>
   <[Shared].Properties.Operational(False, [Shared].Properties.PropertyOperationState.Saving Or [Shared].Properties.PropertyOperationState.Serialization)>
   <ComponentModel.Browsable(False)>
   <[Shared].Properties.XmlElementName("RecipientList")>
   Public ReadOnly Property Recipients As [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPNotificationRecipient))
      Get
         ' Hidden from the property grid; the collection instance held here is the one whose
         ' events are subscribed, so replacing it goes through OnResourcePropertyChanged.
         Return DirectCast(Me.Properties("Recipients"), [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPNotificationRecipient)))
      End Get
   End Property

   <ComponentModel.Category("Recipients")>
   <[Shared].Properties.Operational(False, [Shared].Properties.PropertyOperationState.Saving Or [Shared].Properties.PropertyOperationState.Serialization)>
   <ComponentModel.Browsable(False)>
   <[Shared].Properties.XmlElementName("EmailRecipientList")>
   Public ReadOnly Property EmailRecipients As [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPEmailRecipient))
      Get
         Return DirectCast(Me.Properties("EmailRecipients"), [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPEmailRecipient)))
      End Get
   End Property

#End Region

#Region " Constructor "

   ''' <summary>
   ''' The index is passed straight to the base resource.
   ''' </summary>
   Public Sub New(ByVal index As Integer)
      MyBase.New(index)
   End Sub
   ''' <summary>
   ''' Deserialization constructor, required by the Serializable attribute.
   ''' </summary>
   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
   End Sub

#End Region

#Region " Methods "

   ''' <summary>
   ''' Initializes resource properties.
   ''' </summary>
   Protected Overrides Sub InitializeProperties()
      ' The base entries, including Tags, must exist before the move below uses them.
      MyBase.InitializeProperties()

      ' Add order matters: EmailRecipients is added last, so the Tags move below lands Tags just
      ' before it; adding entries after EmailRecipients would change where Tags ends up.
      Me.Properties.Add(New [Shared].Properties.GenericProperty(Of Integer)(Me, "ToOffNormalPriority"))
      Me.Properties.Add(New [Shared].Properties.GenericProperty(Of Integer)(Me, "ToFaultPriority"))
      Me.Properties.Add(New [Shared].Properties.GenericProperty(Of Integer)(Me, "ToNormalPriority"))
      ' AckRequired starts with a fresh transitions object, whose flags are then set below.
      Me.Properties.Add(New [Shared].Properties.GenericProperty(Of BacnetIPTransitionsProperty)(Me, "AckRequired", New BacnetIPTransitionsProperty))
      ' The collection comes from an overridable factory, so subclasses can supply their own
      ' collection instance.
      Me.Properties.Add(New [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPNotificationRecipient))(Me, "Recipients", Me.CreateRecipientCollection))
      Me.Properties.Add(New [Shared].Properties.GenericProperty(Of [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPEmailRecipient))(Me, "EmailRecipients", New [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPEmailRecipient)))

      '   Move the 'Tags' property in the second last position to match the Audit.
      Me.Properties.MoveItemToIndex(Me.Tags, Me.Properties.Count - 2)

      ' By default every transition requires acknowledgement.
      Me.AckRequired.Value.ToOffNormal.Value = True
      Me.AckRequired.Value.ToFault.Value = True
      Me.AckRequired.Value.ToNormal.Value = True

      ' Wiring runs only after both collection values exist, so handlers are attached to the
      ' instances the properties actually hold.
      Me.AttachRecipientCollection(Of BacnetIPNotificationRecipient)(Me.Recipients.Value)
      Me.AttachRecipientCollection(Of BacnetIPEmailRecipient)(Me.EmailRecipients.Value)

      ' Save is called after all defaults and wiring, so every value set above is included.
      Me.Save()
   End Sub

   ''' <summary>
   ''' Creates the recipient collection.
   ''' </summary>
   Protected Overridable Function CreateRecipientCollection() As [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPNotificationRecipient)
      ' Returns a new, empty collection.
      Return New [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPNotificationRecipient)
   End Function

   Public Overrides Sub Delete()
      ' Unsubscribes and releases owned recipients before the base delete, so no handler on either
      ' collection still targets this resource.
      Me.DetachRecipientCollection(Of BacnetIPNotificationRecipient)(Me.Recipients.Value)
      Me.DetachRecipientCollection(Of BacnetIPEmailRecipient)(Me.EmailRecipients.Value)
      MyBase.Delete()
   End Sub
   Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)
      ' Runs only when the root event's property is Recipients and the value really changed;
      ' Object.Equals also handles Nothing on either side. Replacing collection A with B removes
      ' A's handlers and clears ownership of A's recipients that pointed here, then wires B.
      If e.RootEvent.Property Is Me.Recipients AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
         Me.DetachRecipientCollection(Of BacnetIPNotificationRecipient)(CType(e.RootEvent.OldValue, [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPNotificationRecipient)))
         Me.AttachRecipientCollection(Of BacnetIPNotificationRecipient)(CType(e.RootEvent.NewValue, [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPNotificationRecipient)))
      End If
      ' The same swap rule applied to the email recipient collection.
      If e.RootEvent.Property Is Me.EmailRecipients AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
         Me.DetachRecipientCollection(Of BacnetIPEmailRecipient)(CType(e.RootEvent.OldValue, [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPEmailRecipient)))
         Me.AttachRecipientCollection(Of BacnetIPEmailRecipient)(CType(e.RootEvent.NewValue, [Shared].Properties.ObjectPropertyContainerCollection(Of BacnetIPEmailRecipient)))
      End If
   End Sub

   ''' <summary>
   ''' Attaches all recipients of the specified collection to this resource.
   ''' </summary>
   Private Sub AttachRecipientCollection(Of T As IPResourceOwnedComponent)(ByVal collection As [Shared].Properties.ObjectPropertyContainerCollection(Of T))
      ' A Nothing collection is ignored, which covers a property change from or to Nothing.
      If collection Is Nothing Then Return

      ' These handlers are generic methods closed over T; RemoveHandler later builds an equal
      ' delegate from the same AddressOf expression, so the pair unsubscribes cleanly.
      AddHandler collection.Inserted, AddressOf Me.OnRecipientAdded(Of T)
      AddHandler collection.Removed, AddressOf Me.OnRecipientRemoved(Of T)
      ' Elements already in the collection are attached here, because Inserted is raised only for
      ' later insertions.
      For Each recipient As T In collection
         Me.AttachRecipient(recipient)
      Next
   End Sub
   ''' <summary>
   ''' Attaches the specified recipient to this resource.
   ''' </summary>
   Private Sub AttachRecipient(ByVal recipient As IPResourceOwnedComponent)
      ' A recipient already owned here is left alone; one owned by another resource is taken over.
      If recipient.Resource IsNot Me Then
         recipient.SetResource(Me)
      End If
   End Sub

   ''' <summary>
   ''' Detaches all recipients of the specified collection from this resource.
   ''' </summary>
   Private Sub DetachRecipientCollection(Of T As IPResourceOwnedComponent)(ByVal collection As [Shared].Properties.ObjectPropertyContainerCollection(Of T))
      ' Same Nothing guard as attaching.
      If collection Is Nothing Then Return

      RemoveHandler collection.Inserted, AddressOf Me.OnRecipientAdded(Of T)
      RemoveHandler collection.Removed, AddressOf Me.OnRecipientRemoved(Of T)
      ' Handlers are removed before recipients are released, so no Removed callback runs during
      ' this loop.
      For Each recipient As T In collection
         Me.DetachRecipient(recipient)
      Next
   End Sub
   ''' <summary>
   ''' Detaches the specified recipient from this resource.
   ''' </summary>
   Private Sub DetachRecipient(ByVal recipient As IPResourceOwnedComponent)
      ' Ownership is cleared only if it still points here, so a recipient already moved to another
      ' resource keeps that owner.
      If recipient.Resource Is Me Then
         recipient.SetResource(Nothing)
      End If
   End Sub

   ''' <summary>
   ''' Inserted handler: the new element is owned by this resource first, then named if it has no
   ''' name.
   ''' </summary>
   Private Sub OnRecipientAdded(Of T As IPResourceOwnedComponent)(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of T))
      Me.AttachRecipient(e.Element)
      If String.IsNullOrEmpty(e.Element.Name.Value) Then
         ' The number is the sender list's Count when the event is raised: with three elements in
         ' the list at that moment, the name is "Recipient 3".
         e.Element.Name.Value = "Recipient " & CType(sender, [Shared].Collections.PowerList(Of T)).Count
         ' Only the Name property is saved, not the whole recipient.
         e.Element.Name.Save()
      End If
   End Sub
   Private Sub OnRecipientRemoved(Of T As IPResourceOwnedComponent)(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of T))
      ' Removed handler: clears ownership only when this resource is the recipient's owner.
      Me.DetachRecipient(e.Element)
   End Sub

   Public Overrides Function GetImage() As System.Drawing.Image
      ' Fetches the "NotificationClass" bitmap from the BlockImages resource store.
      Dim image As System.Drawing.Bitmap = DirectCast([Shared].Runtime.ResourceObjectStore.GetResourceObject("NotificationClass", "BlockImages", My.Resources.BlockImages.ResourceManager), System.Drawing.Bitmap)
      ' With no image found, Nothing is returned instead of converting.
      If image Is Nothing Then Return Nothing
      ' Recolours the bitmap with the colour scheme chosen for this resource type.
      Return ResourceUsageInfo.ConvertImageToResourceColorScheme(image, Me.GetType)
   End Function


#End Region

End Class
End Namespace
