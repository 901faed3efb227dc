Namespace Properties

    ''' <summary>
    ''' Collection class containing properties.
    ''' </summary>
    ''' <typeparam name="T">
    ''' Type of the elements in the collection. It must be a class implementing <see cref="IObjectPropertyContainer"></see>.
    ''' </typeparam>
    <Serializable()>
    Public Class ObjectPropertyContainerCollection(Of T As IObjectPropertyContainer)
        Inherits Braretix.Shared.Collections.PowerList(Of T)
        Implements INotifyItemChangedCollection
        Implements ICancellableState


#Region "Public properties"

        ''' <summary>
        ''' This field is not serialized. A deserialized collection therefore starts with
        ''' EnsureNamesUnique False and accepts duplicate names until the flag is set again.
        ''' </summary>
        <NonSerialized()>
        Private m_EnsureNamesUnique As Boolean
        ''' <summary>
        ''' Indicates if the adding and renaming of an item in the collection will trigger the uniqueness 
        ''' of the <see cref="ObjectPropertyContainer.Name">Name</see> property in the collection.
        ''' If name are not unique in the collection and it is set to true, then named are automatically renamed. Otherwise, an exception is thrown.
        ''' </summary>
        Public Property EnsureNamesUnique() As Boolean
            Get
                Return m_EnsureNamesUnique
            End Get
            Set(ByVal value As Boolean)
                m_EnsureNamesUnique = value
            End Set
        End Property

        ''' <summary>
        ''' The text put between a name and the number added to make it unique ("Layer 2" with the
        ''' default space, "Layer2" with an empty separator).
        ''' </summary>
        Public Property UniqueNameNumberSeparator As String = " "

        <NonSerialized()>
        Private m_Owner As Object
        ''' <summary>
        ''' Gets the object that holds this collection; the items are given it as their owner.
        ''' </summary>
        Public ReadOnly Property Owner As Object
            Get
                Return m_Owner
            End Get
        End Property

        ''' <summary>
        ''' The element of the given name (the first one; Nothing when none has it), as the BLE profile's
        ''' services, characteristics and elements are looked up by the names they were added under.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                Return Me.FirstOrDefault(Function(element) element.Name = name)
            End Get
        End Property

        Public Sub SetOwner(ByVal owner As Object)
            m_Owner = owner
            For Each item As Component In Me.OfType(Of Component)()
                item.SetOwner(owner)
            Next
        End Sub

#End Region


#Region "Events"

        ''' <summary>
        ''' Raised when a property of any of the items in the collection is about to change it's <see cref="ObjectProperty.Value">Value</see>.
        ''' </summary>
        ''' <param name="sender">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that raised the event.
        ''' </param>
        ''' <param name="e">
        ''' A ItemPropertyValueChangingEventArgs that contains the event data.
        ''' </param>
        ''' <remarks>
        ''' The change of value of the property can still be cancelled.
        ''' </remarks>
        Public Event ItemPropertyValueChanging As INotifyItemChangedCollection.ItemPropertyValueChangingEventHandler Implements INotifyItemChangedCollection.ItemPropertyValueChanging
        ''' <summary>
        ''' Raised when a property of any of the items in the collection has successfully changed it's Value.
        ''' </summary>
        ''' <param name="sender">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that raised the event.
        ''' </param>
        ''' <param name="e">
        ''' A ItemPropertyValueChangedEventArgs that contains the event data.
        ''' </param>
        Public Event ItemPropertyChanged As INotifyItemChangedCollection.ItemPropertyChangedEventHandler Implements INotifyItemChangedCollection.ItemPropertyChanged
        ''' <summary>
        ''' Raised when a property of any of the items in the collection had it's Value change cancelled.
        ''' </summary>
        ''' <param name="sender">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that raised the event.
        ''' </param>
        ''' <param name="e">
        ''' A ItemPropertyValueChangeCancelledEventArgs that contains the event data.
        ''' </param>
        Public Event ItemPropertyChangeCancelled As INotifyItemChangedCollection.ItemPropertyChangeCancelledEventHandler Implements INotifyItemChangedCollection.ItemPropertyChangeCancelled

#End Region


#Region "New (Constructor)"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ObjectPropertyContainerCollection(Of T)">collection</see>.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ObjectPropertyContainerCollection(Of T)">collection</see> from serialized data.
        ''' </summary>
        ''' <param name="info">
        ''' A <see cref="System.Runtime.Serialization.SerializationInfo"></see> object that holds the serialized object data.
        ''' </param>
        ''' <param name="context">
        ''' The <see cref="System.Runtime.Serialization.StreamingContext"></see> that contains contextual information about the source or destination.
        ''' </param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region


#Region "Overrides"

        ''' <summary>
        ''' Inserts an item in the collection at the specified index.
        ''' </summary>
        ''' <param name="index">
        ''' The zero-based index at which item element should be inserted.
        ''' </param>
        ''' <param name="value">
        ''' The element to insert.
        ''' </param>
        Protected Overrides Function OnInserting(ByVal index As Integer, ByVal value As T) As Boolean

            ' Skipped during deserialization so names come back exactly as stored, even if they
            ' collide.
            If EnsureNamesUnique AndAlso Not Deserializing Then
                ' A missing or empty name, or one already present ignoring case, is replaced. The
                ' incoming item's Name is changed in place before the item enters the list.
                If String.IsNullOrEmpty(value.Name) OrElse Me.Any(Function(element) String.Equals(element.Name, value.Name, StringComparison.InvariantCultureIgnoreCase)) Then
                    ' Item handlers are attached only in OnInserted. This rename therefore does
                    ' not pass through OnItemPropertyValueChanging and its duplicate check.
                    value.Name = GetUniqueNameForNewElement(value.Name)
                End If
            End If

            Return MyBase.OnInserting(index, value)
        End Function

        ''' <summary>
        ''' Inserts an item in the collection at the specified index.
        ''' </summary>
        ''' <param name="index">
        ''' The zero-based index at which value should be inserted.
        ''' </param>
        ''' <param name="value">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> to insert in the list.
        ''' </param>
        Protected Overrides Sub OnInserted(ByVal index As Integer, ByVal value As T)
            ' Each insertion subscribes once, so an item present twice raises each event twice.
            ' These three calls must stay paired with the RemoveHandler calls in OnRemoved.
            AddHandler value.PropertyValueChanging, AddressOf OnItemPropertyValueChanging
            AddHandler value.PropertyChanged, AddressOf OnItemPropertyChanged
            AddHandler value.PropertyChangeCancelled, AddressOf OnItemPropertyChangeCancelled
            If m_Owner IsNot Nothing AndAlso TypeOf value Is Component Then CType(CObj(value), Component).SetOwner(m_Owner)

            MyBase.OnInserted(index, value)
        End Sub

        ''' <summary>
        ''' Removes the element at the specified index of the collection.
        ''' </summary>
        ''' <param name="index">
        ''' The zero-based index at which value is removed.
        ''' </param>
        ''' <param name="value">
        ''' The element to remove.
        ''' </param>
        Protected Overrides Sub OnRemoved(ByVal index As Integer, ByVal value As T)
            ' Without these calls, a removed item would keep forwarding its events through this
            ' collection and keep the collection reachable from the item.
            RemoveHandler value.PropertyValueChanging, AddressOf OnItemPropertyValueChanging
            RemoveHandler value.PropertyChanged, AddressOf OnItemPropertyChanged
            RemoveHandler value.PropertyChangeCancelled, AddressOf OnItemPropertyChangeCancelled

            MyBase.OnRemoved(index, value)
        End Sub

#End Region


#Region "Helpers"

        ''' <summary>
        ''' Called when a <see cref="ObjectProperty">ObjectProperty</see> of an item in the collection's <see cref="ObjectProperty.Value">Value</see> property is about to change.
        ''' </summary>
        ''' <param name="sender">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that raised the event.
        ''' </param>
        ''' <param name="e">
        ''' A ItemPropertyValueChangingEventArgs that contains the event data.
        ''' </param>
        ''' <remarks>
        ''' The change of value of the property can still be cancelled.
        ''' </remarks>
        Protected Overridable Sub OnItemPropertyValueChanging(ByVal sender As Object, ByVal e As PropertyValueChangingEventArgs)
            If EnsureNamesUnique AndAlso Not Deserializing Then
                ' Only a change to the property named "Name" is checked. The sender is left out of
                ' the scan, so it may take its own current name in any case. Unlike insertion, a
                ' clash here is rejected rather than renamed.
                If e.Property.Name = "Name" AndAlso Me.Any(Function(element) Not Object.ReferenceEquals(element, sender) AndAlso String.Equals(element.Name, CStr(e.NewValue), StringComparison.InvariantCultureIgnoreCase)) Then
                    ' The exception reaches the code that assigned the new name before the
                    ' collection's own ItemPropertyValueChanging is raised.
                    Throw New ArgumentException($"The name '{e.NewValue}' already exist in the collection.")
                End If
            End If

            ' The collection becomes the sender. The item's index comes from IndexOf, which gives
            ' -1 if the item is no longer in the list. The item's own event args travel along as
            ' the source event.
            RaiseEvent ItemPropertyValueChanging(Me, New ItemPropertyValueChangingEventArgs(e.Property, e, e.CurrentValue, e.NewValue, IndexOf(CType(sender, T))))
        End Sub

        ''' <summary>
        ''' Called when a <see cref="ObjectProperty">ObjectProperty</see> of an item in the collection's <see cref="ObjectProperty.Value">Value</see> property has changed.
        ''' </summary>
        ''' <param name="sender">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that raised the event.
        ''' </param>
        ''' <param name="e">
        ''' A ItemPropertyValueChangedEventArgs that contains the event data.
        ''' </param>
        Protected Overridable Sub OnItemPropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            ' Forwarded the same way as ValueChanging. No name check is made here, since the
            ' change has already happened.
            RaiseEvent ItemPropertyChanged(Me, New ItemPropertyValueChangedEventArgs(e.Property, e, e.OldValue, e.NewValue, IndexOf(CType(sender, T))))

        End Sub

        ''' <summary>
        ''' Called when a <see cref="ObjectProperty">ObjectProperty</see> of an item in the collection's <see cref="ObjectProperty.Value">Value</see> property has changed cancelled.
        ''' </summary>
        ''' <param name="sender">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that raised the event.
        ''' </param>
        ''' <param name="e">
        ''' A ItemPropertyValueChangeCancelledEventArgs that contains the event data.
        ''' </param>
        Protected Overridable Sub OnItemPropertyChangeCancelled(ByVal sender As Object, ByVal e As PropertyValueChangeCancelledEventArgs)
            ' CurrentValue and CancelledValue are passed on in the same order they were received.
            RaiseEvent ItemPropertyChangeCancelled(Me, New ItemPropertyValueChangeCancelledEventArgs(e.Property, e, e.CurrentValue, e.CancelledValue, IndexOf(CType(sender, T))))

        End Sub


        ''' <summary>
        ''' Persist the current value of the property within their source.
        ''' </summary>
        ''' <remarks>
        ''' The modification becomes a part of the property's <see cref="AppliedValue"></see>.
        ''' </remarks>
        Public Sub Save() Implements ICancellableState.Save
            ' Save, Cancel and HasChanged delegate to each container. On an empty collection Save
            ' and Cancel do nothing and HasChanged returns False.
            For Each container As IObjectPropertyContainer In Me
                container.Save()
            Next
        End Sub
        ''' <summary>
        ''' Cancel any modifications done on the current value of the property, so that it once again equals the <see cref="AppliedValue"></see>.
        ''' </summary>
        Public Sub Cancel() Implements ICancellableState.Cancel
            For Each container As IObjectPropertyContainer In Me
                container.Cancel()
            Next
        End Sub
        ''' <summary>
        ''' Indicates if a property has any modifications that haven't been saved or cancelled.
        ''' </summary>
        ''' <returns>
        ''' True if the <see cref="CurrentValue">CurrentValue</see> is different than the 
        ''' <see cref="AppliedValue">AppliedValue</see>, false if they are identical.
        ''' </returns>
        Public Function HasChanged() As Boolean Implements ICancellableState.HasChanged
            For Each container As IObjectPropertyContainer In Me
                ' Stops at the first changed container; the remaining containers are not queried.
                If container.HasChanged Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' The base name is chosen in this order: the item's current name, then
        ''' DefaultNameAttribute on T, then DisplayNameAttribute on T, then a friendly form of T's
        ''' name. Attributes are read from the type argument T, not from the runtime type of the
        ''' item.
        ''' </summary>
        Public Function GetUniqueNameForNewElement(ByVal currentName As String) As String
            Dim baseName As String
            If Not String.IsNullOrEmpty(currentName) Then
                baseName = currentName
            ElseIf GetType(T).IsDefined(GetType(DefaultNameAttribute), True) Then
                ' Index 0 exists because IsDefined has just confirmed at least one instance. When
                ' there are several, the first one returned is used.
                Dim attr As DefaultNameAttribute = CType(GetType(T).GetCustomAttributes(GetType(DefaultNameAttribute), True)(0), DefaultNameAttribute)
                baseName = attr.DefaultName
            ElseIf GetType(T).IsDefined(GetType(System.ComponentModel.DisplayNameAttribute), True) Then
                Dim attr As System.ComponentModel.DisplayNameAttribute = CType(GetType(T).GetCustomAttributes(GetType(System.ComponentModel.DisplayNameAttribute), True)(0), System.ComponentModel.DisplayNameAttribute)
                baseName = attr.DisplayName
            Else
                baseName = Tools.TextTools.ToUserFriendlyText(GetType(T).Name, True)
            End If

            Dim finalName As String = baseName
            Dim suffix As Integer = 1
            Dim nameAlreadyExist As Boolean
            ' The base name is tried first, then "base 1", "base 2" and so on, all compared
            ' ignoring case. Example: with "Layer" and "Layer 1" present, a new "Layer" becomes
            ' "Layer 2".
            Do
                nameAlreadyExist = Me.Any(Function(element) String.Equals(element.Name, finalName, StringComparison.InvariantCultureIgnoreCase))
                If nameAlreadyExist Then
                    finalName = $"{baseName}{UniqueNameNumberSeparator}{suffix}"
                    suffix += 1
                End If
            Loop While nameAlreadyExist
            Return finalName
        End Function

#End Region

    End Class
End Namespace
