' Pairs a ValueChanged event with a method for announcing a change.
Namespace Configuration
Public Interface IValueHolder
    Event ValueChanged(sender As Object, e As EventArgs)
    Sub NotifyValueChanged()
End Interface
End Namespace
