Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' JSON writer for a ControlElementBinding object
  ''' </summary>
  <ObjectAttributeProvider(GetType(ControlElementBindingJsonAttributeProvider))>
  Public Class ControlElementBindingJsonWriter
    Inherits BindingJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As ControlElementBinding
      Get
        ' CType throws InvalidCastException if the base holds another binding type.
        Return CType(MyBase.ObjectToWrite, ControlElementBinding)
      End Get
      Set(value As ControlElementBinding)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Checks if writer is able to write object type
    ''' </summary>
    ''' <param name="objectType">Object type</param>
    ''' <returns>True if writer can store object type and derived ones</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Also true for subclasses.
      Return GetType(ControlElementBinding).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' The base call runs first, so inherited virtual properties are written before "type".
    ''' </summary>
    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
      MyBase.WriteVirtualPropertiesToJObject(rootNode)
      ' "ControlElement" is the binding kind the device JSON carries under "type".
      JsonTools.WriteElementValueFromPath(rootNode, "type", "ControlElement")
    End Sub

  End Class
End Namespace
