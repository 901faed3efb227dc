Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Provides the PropertySynchronization definition through JSON
  ''' </summary>
  <ObjectAttributeProvider(GetType(PropertySynchronizationJsonAttributeProvider))>
  Public Class PropertySynchronizationJsonReader
    Inherits BindingSynchronizationJsonReader

    ''' <summary>
    ''' Gets or sets the related object
    ''' </summary>
    Public Overloads Property ObjectToRead As PropertySynchronization
      Get
        ' CType throws InvalidCastException if the base holds another synchronization type.
        Return CType(MyBase.ObjectToRead, PropertySynchronization)
      End Get
      Set(value As PropertySynchronization)
        MyBase.ObjectToRead = value
      End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides Function CanRead(objectType As Type) As Boolean
      ' Uses the same attribute provider as the writer, so the JSON names it reads match those
      ' written.
      Return GetType(PropertySynchronization).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
