' Defines the abstract base for a named property of an owner object, with its value reached
' through GetValue and SetValue and its behaviour tuned by attributes on the member and on the
' owner's type. Changing, changed and cancelled notifications travel upward: each property
' forwards them to an owner that is a property container, wrapping events that started lower down,
' and it subscribes to a value that is itself a container or an item-notifying collection so
' nested changes bubble through it. XML reading and writing follow one dispatch order: a container
' value handles itself, then child properties, then list items, then the node's own text.
' Attributes choose element or attribute form and element paths. The class also copies values and
' lists, fills SerializationInfo, and runs validator attributes recursively.
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Text
Imports System.Xml

Namespace Properties
  ''' <summary>
  ''' Links this class to reader and writer types for XML and JSON through the ObjectRead and
  ''' ObjectWrite attributes.
  ''' </summary>
  <ObjectRead.Xml.ObjectXmlReader(GetType(ObjectPropertyXmlReader)), ObjectWrite.Xml.ObjectXmlWriter(GetType(ObjectPropertyXmlWriter)), ObjectRead.Json.ObjectJsonReader(GetType(ObjectPropertyJsonReader)), ObjectWrite.Json.ObjectJsonWriter(GetType(ObjectPropertyJsonWriter))>
  Public MustInherit Class ObjectProperty
    Inherits ObjectMember
    Implements IObjectPropertyContainer, Braretix.Shared.ObjectRead.IReadableObject, Braretix.Shared.ObjectWrite.IWritableObject

#Region " Private Fields "

    Private m_KeepDefaultOnClone As Boolean
    ''' <summary>
    ''' Checked by OnValueChanging, OnValueChanged and OnValueChangeCancelled. While it is True they
    ''' neither forward to the owner nor raise events, but OnValueChanged still moves its
    ''' subscriptions from the old value to the new one.
    ''' </summary>
    Private m_EventsSuspended As Boolean

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Implements IObjectPropertyContainer.Name from the member Name. The setter discards its
    ''' value, so renaming goes through ChangeName.
    ''' </summary>
    Private Property ContainerName() As String Implements IObjectPropertyContainer.Name
      Get
        Return Me.Name
      End Get
      Set(ByVal value As String)
      End Set
    End Property

    ''' <summary>
    ''' Tag used for the element, or in lowered-first-letter form for the attribute, when reading
    ''' and writing XML. XmlElementNameAttribute replaces the default, which is Name.
    ''' </summary>
    Public Overridable ReadOnly Property XmlElementName() As String
      Get
        Dim nameAttr As XmlElementNameAttribute = CType(Me.GetAttribute(GetType(XmlElementNameAttribute)), XmlElementNameAttribute)

        If (nameAttr Is Nothing) Then
          Return Me.Name
        Else
          Return nameAttr.Name
        End If
      End Get
    End Property

    ''' <summary>
    ''' Both directions go through the abstract pair. Assigning here calls SetValue, not
    ''' FastSetValue.
    ''' </summary>
    Public Overridable Property Value() As Object
      Get
        Return Me.GetValue()
      End Get
      Set(ByVal value As Object)
        Me.SetValue(value)
      End Set
    End Property

    Public Property KeepDefaultOnClone() As Boolean
      Get
        Return m_KeepDefaultOnClone
      End Get
      Set(ByVal value As Boolean)
        m_KeepDefaultOnClone = value
      End Set
    End Property

    ''' <summary>
    ''' Drives the conversion in AdvancedSetValue, enum handling in serialization and XML, and list
    ''' detection in CopyTo and CopyListTo.
    ''' </summary>
    Public MustOverride ReadOnly Property ValueType() As Type

    ''' <summary>
    ''' Precedence runs as follows: a true ReadOnlyPropertyAttribute, then a true ComponentModel
    ''' ReadOnlyAttribute, then either one present but false, then the owner type's
    ''' DefaultPropertyAccessAttribute, else False. Example: ReadOnlyPropertyAttribute(False) on the
    ''' member returns False even when the owner's default says read-only.
    ''' </summary>
    Public Overridable ReadOnly Property IsReadOnly() As Boolean
      Get
        Dim readOnlyAttr As ReadOnlyPropertyAttribute = CType(Me.GetAttribute(GetType(ReadOnlyPropertyAttribute), True), ReadOnlyPropertyAttribute)

        If (readOnlyAttr IsNot Nothing AndAlso readOnlyAttr.ReadOnly) Then
          Return True
        End If


        Dim readOnlyAttr2 As System.ComponentModel.ReadOnlyAttribute = CType(Me.GetAttribute(GetType(System.ComponentModel.ReadOnlyAttribute), True), System.ComponentModel.ReadOnlyAttribute)

        If (readOnlyAttr2 IsNot Nothing AndAlso readOnlyAttr2.IsReadOnly) Then
          Return True
        End If

        ' Nope, we have a specific read only attribute which is false or a read w/ value attrib which is false
        If (readOnlyAttr IsNot Nothing OrElse readOnlyAttr2 IsNot Nothing) Then
          Return False
        End If

        ' The class can also define its default.
        If (Me.Owner IsNot Nothing AndAlso Me.Owner.GetType().IsDefined(GetType(DefaultPropertyAccessAttribute), True)) Then
          ' IsDefined has already confirmed a match, so index 0 exists. Only the first attribute
          ' found is used.
          Dim defaultAttr As DefaultPropertyAccessAttribute = DirectCast(Me.Owner.GetType().GetCustomAttributes(GetType(DefaultPropertyAccessAttribute), True)(0), DefaultPropertyAccessAttribute)

          Return defaultAttr.ReadOnly
        End If

        Return False
      End Get
    End Property

    ''' <summary>
    ''' A container value supplies its own collection. Otherwise every call returns a new empty
    ''' collection, so items added to the result are not kept.
    ''' </summary>
    Public Overridable ReadOnly Property Properties() As ObjectPropertyCollection(Of ObjectProperty) Implements IObjectPropertyContainer.Properties
      Get
        If (TypeOf Me.Value Is IObjectPropertyContainer) Then
          Return DirectCast(Me.Value, IObjectPropertyContainer).Properties
        Else
          Return New ObjectPropertyCollection(Of ObjectProperty)()
        End If
      End Get
    End Property

    ''' <summary>
    ''' Comes from ComponentModel.DefaultValueAttribute. A missing attribute and a declared default
    ''' of Nothing both yield Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultValue() As Object
      Get
        Dim defaultAttr As System.ComponentModel.DefaultValueAttribute = CType(Me.GetAttribute(GetType(System.ComponentModel.DefaultValueAttribute), True), System.ComponentModel.DefaultValueAttribute)

        If (defaultAttr IsNot Nothing) Then
          Return defaultAttr.Value
        Else
          Return Nothing
        End If
      End Get
    End Property

    ''' <summary>
    ''' Resolver used by the parameterless ReadFromXml and ToXml. It is Nothing here, and subclasses
    ''' override it to supply one.
    ''' </summary>
    Protected Overridable ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Returns the suspension flag boxed as Object.
    ''' </summary>
    Public Overridable ReadOnly Property EventsSuspended() As Object
      Get
        Return m_EventsSuspended
      End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The flag is not counted: one ResumeEvents clears it however many times SuspendEvents was
    ''' called.
    ''' </summary>
    Public Sub SuspendEvents()
      m_EventsSuspended = True
    End Sub

    Public Sub ResumeEvents()
      m_EventsSuspended = False
    End Sub

#End Region

#Region " MustImplement Methods "

    Protected MustOverride Function GetValue() As Object
    Protected MustOverride Sub SetValue(ByVal value As Object)

    ''' <summary>
    ''' Used by the constructor, Deserialize and SetStringValueFromXml. The last two call Save
    ''' straight after it.
    ''' </summary>
    Public MustOverride Sub FastSetValue(ByVal value As Object)
    Public MustOverride Sub Save(ByVal force As Boolean)
    Public MustOverride Sub Cancel() Implements ICancellableState.Cancel

    Public MustOverride Function HasChanged() As Boolean Implements ICancellableState.HasChanged

#End Region

#Region " Events "

    Public Event ValueChanging As IObjectPropertyContainer.PropertyValueChangingEventHandler Implements IObjectPropertyContainer.PropertyValueChanging
    Public Event ValueChanged As IObjectPropertyContainer.PropertyChangedEventHandler Implements IObjectPropertyContainer.PropertyChanged
    Public Event ValueChangeCancelled As IObjectPropertyContainer.PropertyChangeCancelledEventHandler Implements IObjectPropertyContainer.PropertyChangeCancelled

#End Region

#Region " Construction "

    ''' <summary>
    ''' The base constructor calls the overridable DefaultValue and FastSetValue. These run before
    ''' the derived constructor body, so overrides must not rely on state that body sets.
    ''' </summary>
    Protected Sub New(ByVal owner As Object, ByVal name As String)
      MyBase.New(owner, name)

      Dim defValue As Object = Me.DefaultValue

      ' Only a non-Nothing default is applied. Otherwise the value is left as the subclass holds
      ' it.
      If (defValue IsNot Nothing) Then
        FastSetValue(defValue)
      End If
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' With conversion, the value is cloned first unless ShallowCopyAttribute is present, then
    ''' converted to ValueType through IConvertible with the invariant culture. Example: a string
    ''' "42" for an Integer property is cloned, then ToType gives 42. For an enum property "3"
    ''' becomes the Integer 3. Nothing and non-IConvertible values pass through unconverted. An
    ''' unconvertible string makes ToType throw before SetValue is reached.
    ''' </summary>
    Public Overridable Sub AdvancedSetValue(ByVal newValue As Object, ByVal allowConversion As Boolean)
      If (allowConversion) Then
        ' If the object supports ICloneable, then we clone it.
        ' Unless we specify the shallow copy attribute that tell us the value

        Dim doShallow As Boolean = Me.HasAttribute(Of ShallowCopyAttribute)(True, True)

        If (Not doShallow AndAlso (TypeOf newValue Is ICloneable)) Then
          newValue = DirectCast(newValue, ICloneable).Clone()
        End If

        ' Runs after cloning, so a converted value comes from the clone.
        If (TypeOf newValue Is IConvertible) Then
          If (Me.ValueType.IsEnum) Then
            ' We try to convert to Integer, will be converted to correct enum type later.
            newValue = DirectCast(newValue, IConvertible).ToInt32(Globalization.CultureInfo.InvariantCulture)
          Else
            newValue = DirectCast(newValue, IConvertible).ToType(Me.ValueType, Globalization.CultureInfo.InvariantCulture)
          End If
        End If
      End If

      Me.SetValue(newValue)
    End Sub

    ''' <summary>
    ''' Hook for subclasses that reload their value. It does nothing here.
    ''' </summary>
    Public Overridable Sub RefreshValue()
      ' Do nothing.
    End Sub

    ''' <summary>
    ''' Uses SetValue, so the reset takes the normal set path. Without a DefaultValueAttribute the
    ''' value is left untouched.
    ''' </summary>
    Public Sub ResetToDefault()
      If (Me.HasAttribute(GetType(System.ComponentModel.DefaultValueAttribute), True)) Then
        ' We set the default value as defined by the explorer.
        Me.SetValue(Me.DefaultValue)
      End If
    End Sub

    ''' <summary>
    ''' ICancellableState form; it saves without forcing.
    ''' </summary>
    Public Sub Save() Implements ICancellableState.Save
      Me.Save(False)
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' The owner is notified before this property's own ValueChanging handlers run, so a cancel set
    ''' by the owner is already on e when those handlers see it. Suspension skips both steps.
    ''' </summary>
    Public Overridable Sub OnValueChanging(ByVal e As PropertyValueChangingEventArgs)
      If (m_EventsSuspended) Then Return

      If (TypeOf Me.Owner Is IObjectPropertyContainer) Then
        If (e.Property IsNot Me) Then
          ' The owner did not directly create the event, we create a new event and send it.
          Dim subEvent As New PropertyValueChangingEventArgs(Me, e, Me.Value, Me.Value)

          ' Notice that we Cancel the entire stack if the Cancel comes from the owner.
          subEvent.Cancel = e.Cancel
          ' The wrapped event keeps e as its inner event and uses the current value as both old
          ' and new, because this property's own value is not the thing changing.
          DirectCast(Me.Owner, IObjectPropertyContainer).NotifyPropertyValueChanging(Me, subEvent)

          ' We pass the cancel back.
          e.Cancel = subEvent.Cancel
        Else
          ' The owner created the event, pass it along.
          DirectCast(Me.Owner, IObjectPropertyContainer).NotifyPropertyValueChanging(Me, e)
        End If
      End If

      ' Local handlers get the original arguments, not the wrapper.
      RaiseEvent ValueChanging(Me, e)
    End Sub

    ''' <summary>
    ''' Notification order is the owner's IObjectPropertyValueHandler, then the owner container,
    ''' then local ValueChanged handlers. The subscription step below runs even while events are
    ''' suspended, so a value assigned during suspension is still watched.
    ''' </summary>
    Protected Overridable Sub OnValueChanged(ByVal e As PropertyValueChangedEventArgs)
      If (Not m_EventsSuspended) Then
        ' An owner can implement both interfaces; it then gets both the handler call and the
        ' container call.
        If (TypeOf Me.Owner Is IObjectPropertyValueHandler) Then
          DirectCast(Me.Owner, IObjectPropertyValueHandler).NotifyValueChanged(Me, e)
        End If

        If (TypeOf Me.Owner Is IObjectPropertyContainer) Then
          If (e.Property IsNot Me) Then
            ' The owner did not directly create the event, we create a new event and send it.
            DirectCast(Me.Owner, IObjectPropertyContainer).NotifyPropertyValueChanged(Me, New PropertyValueChangedEventArgs(Me, e, Me.Value, Me.Value))
          Else
            ' The owner created the event, pass it along.
            DirectCast(Me.Owner, IObjectPropertyContainer).NotifyPropertyValueChanged(Me, e)
          End If
        End If

        RaiseEvent ValueChanged(Me, e)
      End If

      ' Only a change of this property's own value rewires subscriptions. Changes bubbled up from
      ' a nested property have a different root. This relies on OldValue naming the previous
      ' value; otherwise the old handlers stay attached.
      If (e.RootEvent.Property Is Me) Then
        ' Unsubscribe from old property container events.
        If (TypeOf e.OldValue Is IObjectPropertyContainer) Then
          ' Handlers leave the old value first so one object is never subscribed twice. When a
          ' value is both a container and a notifying collection, only the container events are
          ' used.
          RemoveHandler DirectCast(e.OldValue, IObjectPropertyContainer).PropertyValueChanging, AddressOf OnPropertyContainerPropertyValueChanging
          RemoveHandler DirectCast(e.OldValue, IObjectPropertyContainer).PropertyChanged, AddressOf OnPropertyContainerPropertyChanged
          RemoveHandler DirectCast(e.OldValue, IObjectPropertyContainer).PropertyChangeCancelled, AddressOf OnPropertyContainerPropertyChangeCancelled
        ElseIf (TypeOf e.OldValue Is INotifyItemChangedCollection) Then
          RemoveHandler DirectCast(e.OldValue, INotifyItemChangedCollection).ItemPropertyValueChanging, AddressOf OnPropertyContainerItemPropertyValueChanging
          RemoveHandler DirectCast(e.OldValue, INotifyItemChangedCollection).ItemPropertyChanged, AddressOf OnPropertyContainerItemPropertyChanged
          RemoveHandler DirectCast(e.OldValue, INotifyItemChangedCollection).ItemPropertyChangeCancelled, AddressOf OnPropertyContainerItemPropertyChangeCancelled
        End If

        ' Subscribe to new property container events.
        If (TypeOf e.NewValue Is IObjectPropertyContainer) Then
          AddHandler DirectCast(e.NewValue, IObjectPropertyContainer).PropertyValueChanging, AddressOf OnPropertyContainerPropertyValueChanging
          AddHandler DirectCast(e.NewValue, IObjectPropertyContainer).PropertyChanged, AddressOf OnPropertyContainerPropertyChanged
          AddHandler DirectCast(e.NewValue, IObjectPropertyContainer).PropertyChangeCancelled, AddressOf OnPropertyContainerPropertyChangeCancelled
        ElseIf (TypeOf e.NewValue Is INotifyItemChangedCollection) Then
          AddHandler DirectCast(e.NewValue, INotifyItemChangedCollection).ItemPropertyValueChanging, AddressOf OnPropertyContainerItemPropertyValueChanging
          AddHandler DirectCast(e.NewValue, INotifyItemChangedCollection).ItemPropertyChanged, AddressOf OnPropertyContainerItemPropertyChanged
          AddHandler DirectCast(e.NewValue, INotifyItemChangedCollection).ItemPropertyChangeCancelled, AddressOf OnPropertyContainerItemPropertyChangeCancelled
        End If
      End If
    End Sub

    ''' <summary>
    ''' Same forwarding pattern as OnValueChanging, with no cancel flag to carry back.
    ''' </summary>
    Protected Overridable Sub OnValueChangeCancelled(ByVal e As PropertyValueChangeCancelledEventArgs)
      If (m_EventsSuspended) Then Exit Sub

      If (TypeOf Me.Owner Is IObjectPropertyContainer) Then
        If (e.Property IsNot Me) Then
          ' The owner did not directly create the event, we create a new event and send it.
          DirectCast(Me.Owner, IObjectPropertyContainer).NotifyPropertyValueChangeCancelled(Me, New PropertyValueChangeCancelledEventArgs(Me, e, Me.Value, Me.Value))
        Else
          ' The owner created the event, pass it along.
          DirectCast(Me.Owner, IObjectPropertyContainer).NotifyPropertyValueChangeCancelled(Me, e)
        End If
      End If

      RaiseEvent ValueChangeCancelled(Me, e)
    End Sub

    ''' <summary>
    ''' Turns a nested container's changing event into one about this property, with old and new
    ''' both equal to the current value. The cancel flag is copied in and back out, so a cancel
    ''' anywhere up the owner chain reaches the original sender.
    ''' </summary>
    Private Sub OnPropertyContainerPropertyValueChanging(ByVal sender As Object, ByVal e As PropertyValueChangingEventArgs)
      Dim subEvent As New PropertyValueChangingEventArgs(Me, e, Me.Value, Me.Value)

      ' Notice that we Cancel the entire stack if the Cancel comes from the owner.
      subEvent.Cancel = e.Cancel
      Me.OnValueChanging(subEvent)

      ' We pass the cancel back.
      e.Cancel = subEvent.Cancel
    End Sub

    ''' <summary>
    ''' Nested change re-raised as a change of this property. Its RootEvent keeps pointing at the
    ''' nested one, so OnValueChanged does not rewire subscriptions.
    ''' </summary>
    Private Sub OnPropertyContainerPropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
      Me.OnValueChanged(New PropertyValueChangedEventArgs(Me, e, Me.Value, Me.Value))
    End Sub

    Private Sub OnPropertyContainerPropertyChangeCancelled(ByVal sender As Object, ByVal e As PropertyValueChangeCancelledEventArgs)
      Me.OnValueChangeCancelled(New PropertyValueChangeCancelledEventArgs(Me, e, Me.Value, Me.Value))
    End Sub

    ''' <summary>
    ''' Collection item events are translated into this property's changing event, with the same
    ''' two-way cancel copy as for containers.
    ''' </summary>
    Private Sub OnPropertyContainerItemPropertyValueChanging(ByVal sender As Object, ByVal e As ItemPropertyValueChangingEventArgs)
      Dim subEvent As New PropertyValueChangingEventArgs(Me, e, Me.Value, Me.Value)

      ' Notice that we Cancel the entire stack if the Cancel comes from the owner.
      subEvent.Cancel = e.Cancel

      Me.OnValueChanging(subEvent)

      ' We pass the cancel back.
      e.Cancel = subEvent.Cancel
    End Sub

    Private Sub OnPropertyContainerItemPropertyChanged(ByVal sender As Object, ByVal e As ItemPropertyValueChangedEventArgs)
      Me.OnValueChanged(New PropertyValueChangedEventArgs(Me, e, Me.Value, Me.Value))
    End Sub

    Private Sub OnPropertyContainerItemPropertyChangeCancelled(ByVal sender As Object, ByVal e As ItemPropertyValueChangeCancelledEventArgs)
      Me.OnValueChangeCancelled(New PropertyValueChangeCancelledEventArgs(Me, e, Me.Value, Me.Value))
    End Sub

    ''' <summary>
    ''' Resolves a dotted path one segment at a time, matching names case-insensitively through
    ''' GetPropertyName. Example: "Size.Width" finds the child whose name equals "size" ignoring
    ''' case, then asks it for "Width". A container value resolves the whole path itself.
    ''' </summary>
    Public Overridable Function GetPropertyFromPath(ByVal path As String) As ObjectProperty Implements IObjectPropertyContainer.GetPropertyFromPath
      If (TypeOf Me.Value Is IObjectPropertyContainer) Then
        Return DirectCast(Me.Value, IObjectPropertyContainer).GetPropertyFromPath(path)
      Else
        If (TypeOf Me Is IObjectPropertyContainer) Then
          ' RemoveEmptyEntries turns "A..B" into A and B, and an empty path into no segments,
          ' which returns Nothing.
          Dim propNames() As String = path.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)

          If (Not Me.HasChildren OrElse propNames.Length = 0) Then Return Nothing

          ' The first name match decides. If its deeper lookup returns Nothing, later children
          ' with the same name are not tried.
          For Each subProp As ObjectProperty In Me.Properties
            If (String.Equals(Me.GetPropertyName(subProp), propNames(0), StringComparison.InvariantCultureIgnoreCase) = False) Then
              Continue For
            ElseIf (propNames.Length = 1) Then
              Return subProp
            Else
              Return subProp.GetPropertyFromPath(String.Join(".", propNames, 1, propNames.Length - 1))
            End If
          Next
        End If

        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' A container value decides how its properties are named. Otherwise the property's own Name is
    ''' used.
    ''' </summary>
    Public Overridable Function GetPropertyName(ByVal prop As ObjectProperty) As String Implements IObjectPropertyContainer.GetPropertyName
      If (TypeOf Me.Value Is IObjectPropertyContainer) Then
        Return DirectCast(Me.Value, IObjectPropertyContainer).GetPropertyName(prop)
      Else
        Return prop.Name
      End If
    End Function

    ''' <summary>
    ''' Without a container value this uses Properties, which in this class is then a new empty
    ''' collection. It is therefore False unless a subclass overrides Properties.
    ''' </summary>
    Public Overridable ReadOnly Property HasChildren() As Boolean Implements IObjectPropertyContainer.HasChildren
      Get
        If (TypeOf Me.Value Is IObjectPropertyContainer) Then
          Return DirectCast(Me.Value, IObjectPropertyContainer).HasChildren
        End If

        Return (Me.Properties.Count > 0)
      End Get
    End Property

    ''' <summary>
    ''' With no event supplied, one is built with the property's current value as both old and new.
    ''' Only that self-built event is followed by OnValueChangeCancelled when it ends up cancelled.
    ''' A caller who passes its own event handles the cancel itself.
    ''' </summary>
    Protected Overridable Sub NotifyValueChanging(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangingEventArgs)
      Dim evt As PropertyValueChangingEventArgs = Nothing
      If (changeEvent Is Nothing) Then
        evt = New PropertyValueChangingEventArgs(prop, prop.Value, prop.Value)
        changeEvent = evt
      End If

      Me.OnValueChanging(changeEvent)

      If (evt IsNot Nothing AndAlso evt.Cancel) Then
        Me.OnValueChangeCancelled(New PropertyValueChangeCancelledEventArgs(prop, prop.Value, prop.Value))
      End If
    End Sub

    ''' <summary>
    ''' Explicit interface entry point; it routes to the overridable protected method.
    ''' </summary>
    Private Sub NotifyPropertyValueChanging(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangingEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChanging
      Me.NotifyValueChanging(prop, changeEvent)
    End Sub

    ''' <summary>
    ''' Twin of NotifyValueChanging; Public as other classes call it on a property they hold.
    ''' </summary>
    Public Overridable Sub NotifyValueChanged(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangedEventArgs)
      Me.NotifyPropertyValueChanged(prop, changeEvent)
    End Sub

    ''' <summary>
    ''' A missing event is replaced by one that reports the property's current value as both old and
    ''' new.
    ''' </summary>
    Public Overridable Sub NotifyPropertyValueChanged(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangedEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChanged
      If (changeEvent Is Nothing) Then
        changeEvent = New PropertyValueChangedEventArgs(prop, prop.Value, prop.Value)
      End If

      Me.OnValueChanged(changeEvent)
    End Sub

    Public Overridable Sub NotifyPropertyValueChangeCancelled(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangeCancelledEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChangeCancelled
      If (changeEvent Is Nothing) Then
        changeEvent = New PropertyValueChangeCancelledEventArgs(prop, prop.Value, prop.Value)
      End If

      Me.OnValueChangeCancelled(changeEvent)
    End Sub

    ''' <summary>
    ''' An attribute change is reported upward as a value change with an unchanged value, so
    ''' listeners refresh.
    ''' </summary>
    Protected Overrides Sub OnAttributesChanged(ByVal e As MemberAttributesChangedEventArgs)
      MyBase.OnAttributesChanged(e)

      ' Send the event upward.
      Me.NotifyPropertyValueChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' List-typed values copy item by item. Anything else goes through AdvancedSetValue with
    ''' conversion, so the target clones and converts to its own ValueType.
    ''' </summary>
    Public Overridable Sub CopyTo(ByVal target As ObjectProperty)
      If (GetType(IList).IsAssignableFrom(Me.ValueType)) Then
        Me.CopyListTo(target)
      Else
        target.AdvancedSetValue(Me.Value, True)
      End If
    End Sub

    ''' <summary>
    ''' Stops if the source is Nothing or the target type is not a list. A missing target list is
    ''' created with Activator from the source's ValueType, which needs a public parameterless
    ''' constructor. Here ShallowCopyAttribute is read from the source, whereas AdvancedSetValue
    ''' reads it from the target.
    ''' </summary>
    Public Overridable Sub CopyListTo(ByVal target As ObjectProperty)
      If (Me.Value Is Nothing) Then Exit Sub
      If (Not GetType(IList).IsAssignableFrom(target.ValueType)) Then Exit Sub

      Dim shallowCopy As Boolean = Me.HasAttribute(Of ShallowCopyAttribute)(True, True)

      If (target.Value Is Nothing) Then
        target.Value = Activator.CreateInstance(Me.ValueType)
      End If

      ' Clearing before the loop makes the target end up with exactly the source items, in order.
      DirectCast(target.Value, IList).Clear()

      For Each item As Object In DirectCast(Me.Value, IList)
        If (shallowCopy = False AndAlso TypeOf item Is ICloneable) Then
          DirectCast(target.Value, IList).Add(DirectCast(item, ICloneable).Clone())
        Else
          DirectCast(target.Value, IList).Add(item)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Stored under Name. Nothing is written as an empty string and enums as their Int32 value; for
    ''' example an enum member valued 2 is stored as 2.
    ''' </summary>
    Public Overridable Sub Serialize(ByVal info As System.Runtime.Serialization.SerializationInfo)
      If (Me.Value Is Nothing) Then
        info.AddValue(Me.Name, String.Empty)
      ElseIf (Me.ValueType.IsEnum) Then
        info.AddValue(Me.Name, CInt(Me.Value))
      Else
        info.AddValue(Me.Name, Me.Value)
      End If
    End Sub

    ''' <summary>
    ''' Does nothing if Name is absent. A found value is applied with FastSetValue and committed
    ''' with Save. A value written as Nothing by Serialize comes back as the empty string.
    ''' </summary>
    Public Overridable Sub Deserialize(ByVal info As System.Runtime.Serialization.SerializationInfo)
      Dim value As Object = Nothing

      If (Serialization.SerializationTools.TryGetElementInSerializationInfo(info, Me.Name, value)) Then
        Me.FastSetValue(value)
        Me.Save()
      End If
    End Sub

    Public Sub ChangeName(ByVal newName As String)
      Me.SetName(newName)
    End Sub

#End Region

#Region " Value <-> String Methods "

#Region " XML Export "

#Region " Read Methods "

    ''' <summary>
    ''' Parses with the class's default resolver.
    ''' </summary>
    Public Sub ReadFromXml(ByVal xmlText As String) Implements IObjectPropertyContainer.ReadFromXml
      Me.ReadFromXml(xmlText, Me.DefaultXmlTypeNameResolver)
    End Sub

    ''' <summary>
    ''' The resolver is set before LoadXml so it is in place while the text is parsed.
    ''' </summary>
    Public Sub ReadFromXml(ByVal xmlText As String, ByVal nameResolver As XmlTypeNameResolver) Implements IObjectPropertyContainer.ReadFromXml
      Dim xmlDoc As New NameResolutionXmlDocument()
      xmlDoc.NameResolver = nameResolver
      xmlDoc.LoadXml(xmlText)

      ' "child::*" picks the document's root element, which is then passed as the parent node in
      ' which this property looks for its own node.
      Me.ReadFromXmlNode(xmlDoc.SelectSingleNode("child::*"), False)
    End Sub

    Public Overridable Sub ReadFromXmlNode(ByVal parentNode As XmlNode) Implements IObjectPropertyContainer.ReadFromXmlNode
      Me.ReadFromXmlNode(parentNode, False)
    End Sub

    ''' <summary>
    ''' If this property's node is absent, the value is left unchanged. inContainerNode is not
    ''' consulted here.
    ''' </summary>
    Public Overridable Sub ReadFromXmlNode(ByVal parentNode As XmlNode, ByVal inContainerNode As Boolean) Implements IObjectPropertyContainer.ReadFromXmlNode
      Dim selfNode As XmlNode = Me.GetNodeForReading(parentNode)

      If (selfNode IsNot Nothing) Then
        If (TypeOf Me.Value Is IObjectPropertyContainer) Then
          ' If the value is a container, then we let it decide and it gets back to us.
          DirectCast(Me.Value, IObjectPropertyContainer).ReadFromXmlNode(selfNode, False)
        ElseIf (Me.HasChildren) Then
          Me.ReadChildProperties(selfNode)
        ElseIf (TypeOf Me.Value Is IList) Then
          Me.ReadCollection(selfNode)
        Else
          ' Otherwise, we fetch the current element's value.
          Me.SetStringValueFromXml(selfNode.InnerText)
        End If
      End If
    End Sub

    ''' <summary>
    ''' XmlRepresentation.AsAttribute reads from an attribute of the parent. Any other
    ''' representation, or none, reads from an element.
    ''' </summary>
    Private Function GetNodeForReading(ByVal parentNode As XmlNode) As XmlNode
      Dim repr As XmlRepresentationAttribute = CType(Me.GetAttribute(GetType(XmlRepresentationAttribute)), XmlRepresentationAttribute)

      If (repr IsNot Nothing AndAlso repr.Representation = XmlRepresentation.AsAttribute) Then
        Return Me.GetAttributeNodeForReading(parentNode)
      Else
        Return Me.GetElementNodeForReading(parentNode)
      End If
    End Function

    Private Function GetAttributeNodeForReading(ByVal parentNode As XmlNode) As XmlNode
      Dim attrName As String = Me.XmlElementName

      If (attrName.Length > 0) Then
        attrName = Char.ToLower(attrName(0)) & attrName.Substring(1)
      End If

      Return parentNode.SelectSingleNode("@" & attrName)
    End Function

    Private Function GetElementNodeForReading(ByVal parentNode As XmlNode) As XmlNode
      If (Me.Owner IsNot Nothing AndAlso Me.Owner.GetType().IsDefined(GetType(DefaultXmlElementPathAttribute), True)) Then
        Dim pathAttr As DefaultXmlElementPathAttribute = DirectCast(Me.Owner.GetType().GetCustomAttributes(GetType(DefaultXmlElementPathAttribute), True)(0), DefaultXmlElementPathAttribute)

        ' Backslash paths from the attribute become XPath steps. If the owner's default path is
        ' missing from the document, nothing is read.
        parentNode = parentNode.SelectSingleNode(pathAttr.Path.Replace("\", "/"))

        If (parentNode Is Nothing) Then Return Nothing
      End If

      Dim elemPathAttr As XmlElementPathAttribute = CType(Me.GetAttribute(GetType(XmlElementPathAttribute)), XmlElementPathAttribute)

      ' MergeInParentAttribute makes the property read from the parent node itself. Otherwise
      ' XmlElementPath is added in front of the element name. Example: path "Window" and name
      ' "Size" select "Window/Size".
      If (Me.HasAttribute(Of MergeInParentAttribute)(True, True)) Then
        Return parentNode
      ElseIf (elemPathAttr IsNot Nothing) Then
        Return parentNode.SelectSingleNode(elemPathAttr.Path.Replace("\", "/") & "/" & Me.XmlElementName)
      Else
        Return parentNode.SelectSingleNode(Me.XmlElementName)
      End If
    End Function

    ''' <summary>
    ''' A child with XmlVisibleAttribute set to False is skipped. No attribute counts as visible.
    ''' </summary>
    Private Sub ReadChildProperties(ByVal parentNode As XmlNode)
      For Each childProp As ObjectProperty In Me.Properties
        Dim xmlVisible As XmlVisibleAttribute = CType(childProp.GetAttribute(GetType(XmlVisibleAttribute)), XmlVisibleAttribute)

        If (xmlVisible IsNot Nothing AndAlso Not xmlVisible.Visible) Then
          Continue For
        End If

        childProp.ReadFromXmlNode(parentNode, False)
      Next
    End Sub

    ''' <summary>
    ''' The existing items are cleared first, then each child node is offered to the resolver, which
    ''' decides which nodes become items.
    ''' </summary>
    Private Sub ReadCollection(ByVal parentNode As XmlNode)
      DirectCast(Me.Value, IList).Clear()

      For Each childElement As XmlNode In parentNode.ChildNodes
        Me.ReadCollectionElement(childElement)
      Next
    End Sub

    Private Sub ReadCollectionElement(ByVal elementNode As XmlNode)
      Dim element As Object = Nothing

      ' Nodes the resolver cannot turn into an object are skipped. A container item is added to
      ' the list before it is filled from its node.
      If (XmlTypeNameResolver.CreateObjectFromElement(elementNode, element)) Then
        DirectCast(Me.Value, IList).Add(element)

        If (TypeOf element Is IObjectPropertyContainer) Then
          DirectCast(element, IObjectPropertyContainer).ReadFromXmlNode(elementNode)
        End If
      End If
    End Sub

#End Region

#Region " Write Methods "

    ''' <summary>
    ''' Writes with the class's default resolver.
    ''' </summary>
    Public Function ToXml() As String Implements IObjectPropertyContainer.ToXml
      Return Me.ToXml(Me.DefaultXmlTypeNameResolver)
    End Function

    ''' <summary>
    ''' This property becomes the document's root node. The document is then written with
    ''' indentation to a memory stream and decoded as UTF-8.
    ''' </summary>
    Public Function ToXml(ByVal nameResolver As XmlTypeNameResolver) As String Implements IObjectPropertyContainer.ToXml
      Dim xmlDoc As New NameResolutionXmlDocument()

      xmlDoc.NameResolver = nameResolver
      Dim selfNode As XmlNode = Me.WriteToXmlNode(xmlDoc)

      Dim settings As New XmlWriterSettings()
      Dim stream As New System.IO.MemoryStream()
      Using writer As New System.IO.StreamWriter(stream)
        settings.Indent = True
        settings.Encoding = Encoding.UTF8

        Dim xmlWriter As XmlWriter = XmlWriter.Create(writer, settings)

        xmlDoc.WriteTo(xmlWriter)
        xmlWriter.Flush()

        Return Encoding.UTF8.GetString(stream.ToArray())
      End Using
    End Function

    ''' <summary>
    ''' The default callback lets each IXmlWritableAttribute on the member write itself onto the
    ''' element.
    ''' </summary>
    Public Overridable Function WriteToXmlNode(ByVal parentNode As XmlNode) As XmlNode Implements IObjectPropertyContainer.WriteToXmlNode
      Return Me.WriteToXmlNode(parentNode, AddressOf Me.OnDefaultWriteXmlAttributes)
    End Function

    ''' <summary>
    ''' Interface form; it uses the same default callback, and createContainerNode plays no part.
    ''' </summary>
    Private Function WriteToXmlNode(ByVal parentNode As XmlNode, ByVal createContainerNode As Boolean) As XmlNode Implements IObjectPropertyContainer.WriteToXmlNode
      Return Me.WriteToXmlNode(parentNode, AddressOf Me.OnDefaultWriteXmlAttributes)
    End Function

    ''' <summary>
    ''' Dispatch mirrors ReadFromXmlNode. Text is written only into a node that has no child nodes
    ''' yet, so content already in a reused element is kept.
    ''' </summary>
    Public Overridable Function WriteToXmlNode(ByVal parentNode As XmlNode, ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode)) As XmlNode
      Dim selfNode As XmlNode = Me.GetNodeForWriting(parentNode, customAttributesWriterCallback)

      If (TypeOf Me.Value Is IObjectPropertyContainer) Then
        ' If the value is a container, then we let it decide and it gets back to us.
        DirectCast(Me.Value, IObjectPropertyContainer).WriteToXmlNode(selfNode, False)
      ElseIf (Me.HasChildren) Then
        Me.WriteChildProperties(selfNode, customAttributesWriterCallback)
      ElseIf (TypeOf Me.Value Is IList) Then
        Me.WriteCollection(selfNode, customAttributesWriterCallback)
      ElseIf (selfNode.HasChildNodes = False) Then
        ' Otherwise, we fetch the current element's value.
        selfNode.InnerText = Me.GetStringValueForXml()
      End If

      Return selfNode
    End Function

    ''' <summary>
    ''' The attribute form does not run the attribute callback; only the element form does.
    ''' </summary>
    Private Function GetNodeForWriting(ByVal parentNode As XmlNode, ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode)) As XmlNode
      Dim repr As XmlRepresentationAttribute = CType(Me.GetAttribute(GetType(XmlRepresentationAttribute)), XmlRepresentationAttribute)

      If (repr IsNot Nothing AndAlso repr.Representation = XmlRepresentation.AsAttribute) Then
        Return Me.CreateAttributeNodeForWriting(parentNode)
      Else
        Return Me.CreateElementNodeForWriting(parentNode, customAttributesWriterCallback)
      End If
    End Function

    ''' <summary>
    ''' Uses the same lowered first letter as reading. parentNode must be an element, because an
    ''' XmlDocument has no Attributes collection.
    ''' </summary>
    Private Function CreateAttributeNodeForWriting(ByVal parentNode As XmlNode) As XmlNode
      Dim attrName As String = Me.XmlElementName

      If (attrName.Length > 0) Then
        attrName = Char.ToLower(attrName(0)) & attrName.Substring(1)
      End If

      Dim attrNode As XmlAttribute = parentNode.OwnerDocument.CreateAttribute(attrName)

      parentNode.Attributes.Append(attrNode)
      Return attrNode
    End Function

    ''' <summary>
    ''' Returns a backslash-separated path. XmlElementPath takes precedence over the owner's
    ''' DefaultXmlElementPathAttribute, and only one of them is used. Example: "Window" and "Size"
    ''' give "Window\Size".
    ''' </summary>
    Public Function GetElementNameForWriting() As String
      Dim elemPathAttr As XmlElementPathAttribute = CType(Me.GetAttribute(GetType(XmlElementPathAttribute)), XmlElementPathAttribute)

      If (elemPathAttr IsNot Nothing) Then
        Return elemPathAttr.Path & "\" & Me.XmlElementName
      ElseIf (Me.Owner IsNot Nothing AndAlso Me.Owner.GetType().IsDefined(GetType(DefaultXmlElementPathAttribute), True)) Then
        Dim pathAttr As DefaultXmlElementPathAttribute = DirectCast(Me.Owner.GetType().GetCustomAttributes(GetType(DefaultXmlElementPathAttribute), True)(0), DefaultXmlElementPathAttribute)

        Return pathAttr.Path & "\" & Me.XmlElementName
      Else
        Return Me.XmlElementName
      End If
    End Function

    ''' <summary>
    ''' The element is created along the backslash path, then the callback sees every attribute on
    ''' this member together with the new element.
    ''' </summary>
    Private Function CreateElementNodeForWriting(ByVal parentNode As XmlNode, ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode)) As XmlNode
      Dim selfNode As XmlNode = Xml.XmlTools.CreateXmlElementFromPath(parentNode, Me.GetElementNameForWriting)

      If (customAttributesWriterCallback IsNot Nothing) Then
        For Each attr As Attribute In Me.Attributes
          customAttributesWriterCallback(Me, attr, selfNode)
        Next
      End If

      Return selfNode
    End Function

    ''' <summary>
    ''' Same visibility rule as ReadChildProperties. Each visible child writes under this property's
    ''' node.
    ''' </summary>
    Private Sub WriteChildProperties(ByVal parentNode As XmlNode, ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode))
      For Each childProp As ObjectProperty In Me.Properties
        Dim xmlVisible As XmlVisibleAttribute = CType(childProp.GetAttribute(GetType(XmlVisibleAttribute)), XmlVisibleAttribute)

        If (xmlVisible IsNot Nothing AndAlso Not xmlVisible.Visible) Then
          Continue For
        End If

        childProp.WriteToXmlNode(parentNode, customAttributesWriterCallback)
      Next
    End Sub

    Private Sub WriteCollection(ByVal parentNode As XmlNode, ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode))
      For Each element As Object In DirectCast(Me.Value, IList)
        Me.WriteCollectionElement(parentNode, customAttributesWriterCallback, element)
      Next
    End Sub

    ''' <summary>
    ''' The resolver creates an element for every item, including Nothing, which stays empty.
    ''' Containers write into it, IConvertible values use invariant text, and anything else uses
    ''' ToString.
    ''' </summary>
    Private Sub WriteCollectionElement(ByVal parentNode As XmlNode, ByVal customAttributesWriterCallback As Action(Of ObjectProperty, Attribute, XmlNode), ByVal element As Object)
      Dim elementNode As XmlNode = XmlTypeNameResolver.CreateElementForObject(parentNode, element)

      If (element Is Nothing) Then
        ' Do nothing
      ElseIf (TypeOf element Is IObjectPropertyContainer) Then
        DirectCast(element, IObjectPropertyContainer).WriteToXmlNode(elementNode, False)
      ElseIf (TypeOf element Is IConvertible) Then
        elementNode.InnerText = Convert.ToString(element, Globalization.CultureInfo.InvariantCulture)
      ElseIf (element IsNot Nothing) Then
        elementNode.InnerText = element.ToString()
      End If
    End Sub

    ''' <summary>
    ''' Attributes that do not implement IXmlWritableAttribute are ignored.
    ''' </summary>
    Private Sub OnDefaultWriteXmlAttributes(ByVal prop As ObjectProperty, ByVal attr As Attribute, ByVal node As XmlNode)
      If (TypeOf attr Is IXmlWritableAttribute) Then
        DirectCast(attr, IXmlWritableAttribute).WriteToXml(node)
      End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' By default enums are written as their integer, or by name with ValueRepresentation.AsString.
    ''' For example a member valued 2 named Blue gives "2" or "Blue". AsNumeric on another
    ''' IConvertible writes ToInt32, so True gives "1". Other IConvertible values use the invariant
    ''' culture, so 1.5 gives "1.5" in any locale.
    ''' </summary>
    Protected Overridable Function GetStringValueForXml() As String
      If (Me.ValueType.IsEnum) Then
        Dim attr As ValueRepresentationAttribute = CType(Me.GetAttribute(GetType(ValueRepresentationAttribute)), ValueRepresentationAttribute)

        If (attr IsNot Nothing AndAlso attr.Representation = ValueRepresentation.AsString) Then
          Return Me.Value.ToString()
        Else
          Return CStr(Convert.ToInt32(Me.Value))
        End If
      ElseIf (Me.Value Is Nothing) Then
        Return String.Empty
      ElseIf (TypeOf Me.Value Is IConvertible) Then
        Dim attr As ValueRepresentationAttribute = CType(Me.GetAttribute(GetType(ValueRepresentationAttribute)), ValueRepresentationAttribute)

        If (attr IsNot Nothing AndAlso attr.Representation = ValueRepresentation.AsNumeric) Then
          Return CStr(DirectCast(Me.Value, IConvertible).ToInt32(Globalization.CultureInfo.InvariantCulture))
        Else
          Return DirectCast(Me.Value, IConvertible).ToString(Globalization.CultureInfo.InvariantCulture)
        End If
      Else
        Return Me.Value.ToString()
      End If
    End Function

    ''' <summary>
    ''' Enum parsing ignores case and accepts a name or a number, so "blue" and "2" both work.
    ''' IConvertible types convert with the invariant culture, and other types receive the raw
    ''' string. A bad value throws before Save runs. Save then makes what was read the committed
    ''' state.
    ''' </summary>
    Protected Overridable Sub SetStringValueFromXml(ByVal value As String)
      If (Me.ValueType.IsEnum) Then
        Me.FastSetValue([Enum].Parse(Me.ValueType, value, True))
      ElseIf (GetType(IConvertible).IsAssignableFrom(Me.ValueType)) Then
        Me.FastSetValue(Convert.ChangeType(value, Me.ValueType, Globalization.CultureInfo.InvariantCulture))
      Else
        Me.FastSetValue(value)
      End If
      Me.Save()
    End Sub

#End Region

#Region " Validation "

    ''' <summary>
    ''' Each child goes through ValidateProperty so a container can override how a single child is
    ''' checked.
    ''' </summary>
    Public Overridable Sub ValidateProperties() Implements IObjectPropertyContainer.ValidateProperties
      For Each childProp As ObjectProperty In Me.Properties
        Me.ValidateProperty(childProp)
      Next
    End Sub

    Public Overridable Sub ValidateProperty(ByVal prop As ObjectProperty)
      ' Since we just call validate on the property, as opposed to cal "ValidateProperty", this can be
      ' overriden (or not) even for non-container properties.
      prop.Validate()
    End Sub

    ''' <summary>
    ''' Validators are chained: each receives the previous one's output. The result is assigned
    ''' through Value only when Object.Equals shows it differs, which avoids a change notification
    ''' when nothing changed. A container value is then validated recursively.
    ''' </summary>
    Public Overridable Sub Validate()
      Dim validators As List(Of ValidatorAttribute) = Me.GetAttributes(Of ValidatorAttribute)(True)
      Dim value As Object = Me.Value

      For Each validator As ValidatorAttribute In validators
        value = validator.Validate(Me, value)
      Next

      If Not Object.Equals(Me.Value, value) Then
        Me.Value = value
      End If

      If (TypeOf Me.Value Is IObjectPropertyContainer) Then
        ' Now we validate the container.
        DirectCast(Me.Value, IObjectPropertyContainer).ValidateProperties()
      End If
    End Sub

#End Region

  End Class
End Namespace
