Namespace Properties

    ''' <summary>
    ''' Execute a groups of tasks affecting the attributes of <see cref="ObjectProperty">properties</see>.
    ''' </summary>
    ''' <remarks>
    ''' This allows to group the changes and apply them in a single batch, without the need for each change to fire a change events.
    ''' For a more proper and easy to use interface, please see the <see cref="PropertyAttributeBatchUpdateScope">PropertyAttributeBatchUpdateScope</see>
    ''' that relies on the use of using blocks to create a scope in which the changes are queued.
    ''' </remarks>
    Public Class PropertyAttributeBatchUpdater

        ''' <summary>
        ''' Collection holding the queued changes pending application
        ''' </summary>
        Private m_QueuedChanges As Dictionary(Of ObjectProperty, AttributeChangeCollection)

        ''' <summary>
        ''' Initializes a new instance of the <see cref="PropertyAttributeBatchUpdater">class</see>.
        ''' </summary>
        Sub New()
            ' Holds one entry per property with all of that property's queued changes. Keys use
            ' the equality of ObjectProperty.
            m_QueuedChanges = New Dictionary(Of ObjectProperty, AttributeChangeCollection)
        End Sub


        ''' <summary>
        ''' Queues a property attribute addition to occur in the next batch application of changes.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">property</see> whose attribute will be added.
        ''' </param>
        ''' <param name="attrib">
        ''' The <see cref="Attribute"></see> to add to the property.
        ''' </param>
        ''' <remarks>
        ''' If the property already possess an attribute of the same type than the one being added, the existing attribute will be replaced.
        ''' It is therefore best to take a look at the 
        ''' <see cref="QueuePropertyAttributeAddition(ObjectProperty, Attribute, Boolean)">overloaded method</see> to ensure attributes won't be replaced if it is not desired.
        ''' </remarks>
        Public Sub QueuePropertyAttributeAddition(ByVal prop As ObjectProperty, ByVal attrib As Attribute)
            ' Overwriting an existing attribute of the same type is the default for this overload.
            QueuePropertyAttributeAddition(prop, attrib, True)
        End Sub

        ''' <summary>
        ''' Queues a property attribute addition to occur in the next batch application of changes.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">property</see> whose attribute will be added.
        ''' </param>
        ''' <param name="attrib">
        ''' The <see cref="Attribute"></see> to add to the property.
        ''' </param>
        ''' <param name="allowAttributeOverrite">
        ''' Indicates whether the attribute should replace an existing one of the same type if the property already possess an attribute of this type.
        ''' </param>
        ''' <remarks>
        ''' If the property already possess an attribute of the same type than the one being added and the <paramref name="allowAttributeOverrite"></paramref> 
        ''' is set to true, the existing attribute will be replaced. Conversly, if it is set to False and the property already owns an attribute of the same type, 
        ''' then the new value is ignored.
        ''' </remarks>
        Public Sub QueuePropertyAttributeAddition(ByVal prop As ObjectProperty, ByVal attrib As Attribute, ByVal allowAttributeOverrite As Boolean)
            ' A Nothing attribute is ignored rather than queued, so the bulk overloads can pass
            ' collections that contain Nothing items.
            If attrib Is Nothing Then Exit Sub
            ' The per-property list is created on first use. Later calls for the same property
            ' append to it, so additions and removals for one property are handed over together.
            If Not m_QueuedChanges.ContainsKey(prop) Then
                m_QueuedChanges.Add(prop, New AttributeChangeCollection)
            End If
            ' Nothing is applied yet; the change is only recorded until ApplyQueuedChanges runs.
            m_QueuedChanges(prop).Add(New AttributeAdditionChangeInfo(attrib, allowAttributeOverrite))
        End Sub

        ''' <summary>
        ''' Queues a collection of property attribute addition to occur in the next batch application of changes.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">property</see> whose attribute will be added.
        ''' </param>
        ''' <param name="attributes">
        ''' The <see cref="IEnumerable(Of Attribute)">collection</see> of Attribute to add to the property.
        ''' </param>
        ''' <remarks>
        ''' If the property already possess an attribute of the same type than the one being added, the existing attribute will be replaced.
        ''' It is therefore best to take a look at the 
        ''' <see cref="QueuePropertyAttributesAddition(ObjectProperty, IEnumerable(Of Attribute), Boolean)">overloaded method</see> 
        ''' to ensure attributes won't be replaced if it is not desired.
        ''' </remarks>
        Public Sub QueuePropertyAttributesAddition(ByVal prop As ObjectProperty, ByVal attributes As IEnumerable(Of Attribute))
            QueuePropertyAttributesAddition(prop, attributes, True)
        End Sub

        ''' <summary>
        ''' Queues a collection of property attribute addition to occur in the next batch application of changes.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">property</see> whose attribute will be added.
        ''' </param>
        ''' <param name="attributes">
        ''' The <see cref="IEnumerable(Of Attribute)">collection</see> of Attribute to add to the property.
        ''' </param>
        ''' <param name="allowAttributeOverrite">
        ''' Indicates wether the attribute should replace an existing one of the same type if the property already possess an attribute of this type.
        ''' </param>
        Public Sub QueuePropertyAttributesAddition(ByVal prop As ObjectProperty, ByVal attributes As IEnumerable(Of Attribute), ByVal allowAttributeOverrite As Boolean)
            ' attributes itself must not be Nothing, because For Each over Nothing throws.
            For Each attrib As Attribute In attributes
                Me.QueuePropertyAttributeAddition(prop, attrib, allowAttributeOverrite)
            Next
        End Sub

        ''' <summary>
        ''' Queues a property attribute removal to occur in the next batch application of changes.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">property</see> whose attribute will be removed.
        ''' </param>
        ''' <param name="attrib">
        ''' The <see cref="Attribute"></see> to remove from the property.
        ''' </param>
        Public Sub QueuePropertyAttributeRemoval(ByVal prop As ObjectProperty, ByVal attrib As Attribute)
            If attrib Is Nothing Then Exit Sub
            If Not m_QueuedChanges.ContainsKey(prop) Then
                m_QueuedChanges.Add(prop, New AttributeChangeCollection)
            End If
            m_QueuedChanges(prop).Add(New AttributeRemovalChangeInfo(attrib))
        End Sub

        ''' <summary>
        ''' Queues a collection of property attribute removal to occur in the next batch application of changes.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">property</see> whose attribute will be added.
        ''' </param>
        ''' <param name="attributes">
        ''' The <see cref="IEnumerable(Of Attribute)">collection</see> of Attribute to remove from the property.
        ''' </param>
        Public Sub QueuePropertyAttributesRemoval(ByVal prop As ObjectProperty, ByVal attributes As IEnumerable(Of Attribute))
            For Each attrib As Attribute In attributes
                Me.QueuePropertyAttributeRemoval(prop, attrib)
            Next
        End Sub


        ''' <summary>
        ''' Apply the queued changes to the attributes in a batch update on every properties.
        ''' </summary>
        ''' <remarks>
        ''' After the application of the changes, the queue will be emptied.
        ''' </remarks>
        Public Sub ApplyQueuedChanges()
            ' Each property gets a single ChangeAttributes call carrying all its queued changes.
            ' The order across properties follows Dictionary enumeration, which is not guaranteed.
            ' Changes must not depend on another property having been updated first.
            For Each change As KeyValuePair(Of ObjectProperty, AttributeChangeCollection) In m_QueuedChanges
                change.Key.ChangeAttributes(change.Value)
            Next
            ' If a ChangeAttributes call throws, this line is not reached. Every entry, including
            ' those already applied, then stays queued for the next call.
            m_QueuedChanges.Clear()
        End Sub

    End Class

End Namespace
