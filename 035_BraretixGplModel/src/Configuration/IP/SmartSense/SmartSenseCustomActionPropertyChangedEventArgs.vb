' Event data for a property change on a SmartSense custom action. It carries the action that
' changed, together with the property, old value and new value kept by the base class. The second
' constructor also forwards a source event, so a change raised as the result of another change can
' be linked to that event.
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Property changed event args for <see cref="SmartSenseCustomAction"/>.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseCustomActionPropertyChangedEventArgs
        Inherits PropertyValueChangedEventArgs

#Region "Properties"
        Private m_CustomAction As SmartSenseCustomAction
        Public ReadOnly Property CustomAction As SmartSenseCustomAction
            Get
                Return m_CustomAction
            End Get
        End Property
#End Region ' Properties

#Region "Methods"
        Public Sub New(customAction As SmartSenseCustomAction, prop As ObjectProperty, oldValue As Object, newValue As Object)
            MyBase.New(prop, oldValue, newValue)
            ' The action is stored as given; neither constructor checks it for Nothing.
            m_CustomAction = customAction
        End Sub

        Public Sub New(customAction As SmartSenseCustomAction, prop As ObjectProperty, sourceEvent As PropertyValueChangedEventArgs, oldValue As Object, newValue As Object)
            ' sourceEvent goes to the base class together with the values, so the action is the
            ' only extra state.
            MyBase.New(prop, sourceEvent, oldValue, newValue)
            m_CustomAction = customAction
        End Sub
#End Region ' Methods
    End Class
End Namespace
