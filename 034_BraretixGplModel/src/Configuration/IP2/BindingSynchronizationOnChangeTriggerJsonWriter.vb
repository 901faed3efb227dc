Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' JSON Writer for OnChange trigger
  ''' </summary>
  <ObjectAttributeProvider(GetType(BindingSynchronizationOnChangeTriggerJsonAttributeProvider))>
  Public Class BindingSynchronizationOnChangeTriggerJsonWriter
    Inherits BindingSynchronizationTriggerJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As BindingSynchronizationOnChangeTrigger
      Get
        ' CType throws InvalidCastException if the base holds an object that is not an OnChange
        ' trigger.
        Return CType(MyBase.ObjectToWrite, BindingSynchronizationOnChangeTrigger)
      End Get
      Set(value As BindingSynchronizationOnChangeTrigger)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Checks if writer is able to write object type
    ''' </summary>
    ''' <param name="objectType">Object type</param>
    ''' <returns>True if writer can store object type and derived ones</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BindingSynchronizationOnChangeTrigger).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' The base call runs first, so inherited virtual properties are written before the "type"
    ''' field.
    ''' </summary>
    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
      MyBase.WriteVirtualPropertiesToJObject(rootNode)
      ' "OnChange" is the value the device JSON carries as the trigger kind under "type".
      JsonTools.WriteElementValueFromPath(rootNode, "type", "OnChange")
    End Sub

  End Class
End Namespace
