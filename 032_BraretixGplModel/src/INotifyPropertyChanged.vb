Imports System.ComponentModel

''' <summary>
''' Notifies that the associated PropertyName property
''' has changed
''' </summary>
Public Interface INotifyPropertyChanged

    ''' <summary>
    ''' The PropertyChanged event handler
    ''' </summary>
    ''' <param name="sender">The object which send the notification</param>
    ''' <param name="e">Contains the name of the property which
    ''' as changed</param>
    Delegate Sub PropertyChangedEventHandler(
        ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

    ''' <summary>
    ''' Raised when a property of the object has changed
    ''' </summary>
    Event PropertyChanged As PropertyChangedEventHandler
End Interface
