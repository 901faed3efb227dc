Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' JSON writer for a BindingSynchronizationTrigger object
  ''' </summary>
  <ObjectAttributeProvider(GetType(BindingSynchronizationTriggerJsonAttributeProvider))>
  Public Class BindingSynchronizationTriggerJsonWriter

    Inherits Braretix.Shared.Properties.ComponentJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As BindingSynchronizationTrigger
      Get
        ' CType throws InvalidCastException if the base holds an object that is not a trigger.
        Return CType(MyBase.ObjectToWrite, BindingSynchronizationTrigger)
      End Get
      Set(value As BindingSynchronizationTrigger)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Checks if writer is able to write object type
    ''' </summary>
    ''' <param name="objectType">Object type</param>
    ''' <returns>True if writer can store object type and derived ones</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' True for any trigger subclass, including OnChange, whose own writer narrows this check.
      Return GetType(BindingSynchronizationTrigger).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
