Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' JSON writer for a ControlElementSynchronization object
  ''' </summary>
  <ObjectAttributeProvider(GetType(ControlElementSynchronizationJsonAttributeProvider))>
  Public Class ControlElementSynchronizationJsonWriter
    Inherits BindingSynchronizationJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As ControlElementSynchronization
      Get
        ' CType throws InvalidCastException if the base holds another synchronization type.
        Return CType(MyBase.ObjectToWrite, ControlElementSynchronization)
      End Get
      Set(value As ControlElementSynchronization)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Checks if writer is able to write object type
    ''' </summary>
    ''' <param name="objectType">Object type</param>
    ''' <returns>True if writer can store object type and derived ones</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Also true for subclasses. Unlike the binding and trigger writers, this writer adds no
      ' "type" field.
      Return GetType(ControlElementSynchronization).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
