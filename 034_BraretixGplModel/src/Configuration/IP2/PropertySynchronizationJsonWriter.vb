Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Provides the PropertySynchronization definition through JSON conversion
  ''' </summary>
  <ObjectAttributeProvider(GetType(PropertySynchronizationJsonAttributeProvider))>
  Public Class PropertySynchronizationJsonWriter
    Inherits BindingSynchronizationJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As PropertySynchronization
      Get
        ' CType throws InvalidCastException if the base holds another synchronization type.
        Return CType(MyBase.ObjectToWrite, PropertySynchronization)
      End Get
      Set(value As PropertySynchronization)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Also true for subclasses. Names come from the PropertySynchronization provider.
      Return GetType(PropertySynchronization).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
