Imports System.ComponentModel

''' <summary> Class that can be synchronized with an ISynchronizeInvoke object must implement this interface. </summary>
''' <remarks> This can be necessary to ensure the events raised by this object are synchronized with the UI thread, for example.</remarks>
Public Interface IEventSynchronizable

  ''' <summary> Gets or sets the object used to synchronize the events raised by this object. </summary>
  Property Synchronizer As ISynchronizeInvoke

End Interface
