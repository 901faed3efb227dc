Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' JSON writer for a BindingSynchronization object
  ''' </summary>
  <ObjectAttributeProvider(GetType(BindingSynchronizationJsonAttributeProvider))>
  Public Class BindingSynchronizationJsonWriter

    Inherits Braretix.Shared.Properties.ComponentJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As BindingSynchronization
      Get
        ' CType throws InvalidCastException if the base holds an object that is not a
        ' synchronization.
        Return CType(MyBase.ObjectToWrite, BindingSynchronization)
      End Get
      Set(value As BindingSynchronization)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Checks if writer is able to write object type
    ''' </summary>
    ''' <param name="objectType">Object type</param>
    ''' <returns>True if writer can store object type and derived ones</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Serves every synchronization kind. The ControlElement and Property writers extend it.
      Return GetType(BindingSynchronization).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
