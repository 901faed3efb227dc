Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' JSON writer for a ControlElementSynchronizationOptions object
  ''' </summary>
  <ObjectAttributeProvider(GetType(ControlElementSynchronizationOptionsJsonAttributeProvider))>
  Public Class ControlElementSynchronizationOptionsJsonWriter

    Inherits Braretix.Shared.Properties.ComponentJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As ControlElementSynchronizationOptions
      Get
        ' CType throws InvalidCastException if the base holds an object that is not an options
        ' object.
        Return CType(MyBase.ObjectToWrite, ControlElementSynchronizationOptions)
      End Get
      Set(value As ControlElementSynchronizationOptions)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Checks if writer is able to write object type
    ''' </summary>
    ''' <param name="objectType">Object type</param>
    ''' <returns>True if writer can store object type and derived ones</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Also claims subclasses. The JSON names come from the options attribute provider.
      Return GetType(ControlElementSynchronizationOptions).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
