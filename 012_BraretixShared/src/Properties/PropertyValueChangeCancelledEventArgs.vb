Namespace Properties

    ''' <summary>
    ''' Provides data for events that involve a <see cref="ObjectProperty">ObjectProperty</see> whose change has been previously cancelled.
    ''' </summary>
    ''' <remarks>
    ''' Changes in the Value of an <see cref="ObjectProperty">ObjectProperty</see> can be cancelled, as discussed further in the <see cref="E:ObjectProperty.ValueChanging">PropertyValueChanging</see> event. This event is typically triggered by the <see cref="ObjectProperty.Cancel">Cancel</see> method being called, or when an exception is being thrown during the setting of the Value.
    ''' </remarks>
    Public Class PropertyValueChangeCancelledEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that triggered the event.
        ''' </summary>
        Private m_Property As ObjectProperty
        ''' <summary>
        ''' Gets the <see cref="ObjectProperty">ObjectProperty</see> that triggered the event.
        ''' </summary>
        Public ReadOnly Property [Property]() As ObjectProperty
            Get
                Return m_Property
            End Get
        End Property

        ''' <summary>
        ''' The value of the property that was cancelled.
        ''' </summary>
        Private m_CurrentValue As Object
        ''' <summary>
        ''' Gets the <see cref="ObjectProperty">property</see> <see cref="ObjectProperty.Value">Value</see> that was cancelled.
        ''' </summary>
        Public ReadOnly Property CurrentValue() As Object
            Get
                Return m_CurrentValue
            End Get
        End Property
        ''' <summary>
        ''' The value to which the property reverted.
        ''' </summary>
        Private m_CancelledValue As Object
        ''' <summary>
        ''' Gets the value to which the <see cref="ObjectProperty">property</see> reverted.
        ''' </summary>
        ''' <remarks>
        ''' This is the value of the <see cref="ObjectProperty.AppliedValue">AppliedValue</see> property of the <see cref="ObjectProperty">property</see> just before the property change gets cancelled.
        ''' </remarks>
        Public ReadOnly Property CancelledValue() As Object
            Get
                Return m_CancelledValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the orginal <see cref="ObjectProperty">ObjectProperty</see>'s <see cref="ObjectProperty.ValueChanging">ValueChanging</see> event that triggered this event (if any).
        ''' </summary>
        ''' <remarks>
        ''' When a property that raised the ValueChanging event is for a <see cref="ObjectPropertyContainer">source</see>  which aggregates multiple properties into a single container (which is also a property itself), changes happens at multiple levels.
        ''' In that case, this property is usefull to get back the event raised on the container level, StatePropertyContainer.
        ''' </remarks>
        Public ReadOnly Property SourceEvent() As PropertyValueChangeCancelledEventArgs
            Get
                Return m_SourceEvent
            End Get
        End Property
        ''' <summary>
        ''' The event in which the event-related action was initiated, probably through the <see cref="ObjectProperty.CurrentValue">CurrentValue</see> property.
        ''' It is the root event that caused the chain of event in the hierarchy.
        ''' </summary>
        Private m_SourceEvent As PropertyValueChangeCancelledEventArgs
        ''' <summary>
        ''' Gets the original <see cref="ObjectProperty"> ObjectProperty</see>'s <see cref="ObjectProperty.ValueChangeCancelled">ValueChangeCancelled</see> event
        ''' that triggered this event.
        ''' </summary>
        ''' <remarks>
        ''' When a property that raised the ValueChangeCancelled event is for a <see cref="ObjectPropertyContainer">source</see>  which aggregates multiple properties into a container, changes happens at multiple levels.
        ''' In that case, this property is usefull to get back the event raised on the original property that triggered the cancellation.
        ''' </remarks>
        Public ReadOnly Property RootEvent() As PropertyValueChangeCancelledEventArgs
            Get
                ' Walks the SourceEvent chain recursively down to the event that has no source. An
                ' event without a source is its own root. The chain must end, since each level
                ' adds one recursive call.
                If m_SourceEvent Is Nothing Then
                    Return Me
                End If
                Return m_SourceEvent.RootEvent
            End Get
        End Property


        ''' <summary>
        ''' Constructs a new instance of the object.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">ObjectProperty</see> that triggered the event.
        ''' </param>
        ''' <param name="currentValue">
        ''' The value of the property that was cancelled.
        ''' </param>
        ''' <param name="cancelledValue">
        ''' The value to which  property reverted.
        ''' </param>
        Public Sub New(ByVal prop As ObjectProperty, ByVal currentValue As Object, ByVal cancelledValue As Object)
            ' This overload leaves SourceEvent Nothing, so the instance is its own RootEvent.
            MyBase.New()
            m_Property = prop
            m_CurrentValue = currentValue
            m_CancelledValue = cancelledValue
        End Sub
        ''' <summary>
        ''' Constructs a new instance of the object.
        ''' </summary>
        ''' <param name="prop">
        ''' The <see cref="ObjectProperty">property</see> that triggered the event.
        ''' </param>
        ''' <param name="sourceEvent">
        ''' The original <see cref="ObjectProperty">ObjectProperty</see>'s <see cref="ObjectProperty.ValueChangeCancelled">ValueChangeCancelled</see> event event.
        ''' </param>
        ''' <param name="currentValue">
        ''' The value that was cancelled  property.
        ''' </param>
        ''' <param name="cancelledValue">
        ''' The value to which  property reverted.
        ''' </param>
        Public Sub New(ByVal prop As ObjectProperty, ByVal sourceEvent As PropertyValueChangeCancelledEventArgs, ByVal currentValue As Object, ByVal cancelledValue As Object)
            MyBase.New()
            m_Property = prop
            ' Set only here. SourceEvent is read-only, so the chain cannot change after
            ' construction.
            m_SourceEvent = sourceEvent
            ' CurrentValue holds the value being discarded and CancelledValue the value restored.
            ' Callers pass the current value first, then the cancelled one.
            m_CurrentValue = currentValue
            m_CancelledValue = cancelledValue
        End Sub
    End Class

End Namespace
