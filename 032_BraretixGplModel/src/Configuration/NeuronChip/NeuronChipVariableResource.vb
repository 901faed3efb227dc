' Abstract base that gives variable resources value-change notification on top of
' ConfigurableResource, through IValueHolder.
Imports System.Runtime.Serialization

Namespace Configuration.NeuronChip

    <Serializable()>
    <IncludeInStatistics(True)>
    Public MustInherit Class NeuronChipVariableResource
        Inherits ConfigurableResource
        Implements IValueHolder

        Protected Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Event ValueChanged As IValueHolder.ValueChangedEventHandler Implements IValueHolder.ValueChanged

        ''' <summary>
        ''' Raises ValueChanged first and then a property change named "Value", so event listeners
        ''' and property binders both hear each change.
        ''' </summary>
        Public Sub NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            OnValueChanged(EventArgs.Empty)
            OnPropertyChanged(New PropertyChangedEventArgs(Me, "Value"))
        End Sub

        ''' <summary>
        ''' Subclasses may override this; an override that skips the base call stops ValueChanged
        ''' from being raised.
        ''' </summary>
        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class

End Namespace
