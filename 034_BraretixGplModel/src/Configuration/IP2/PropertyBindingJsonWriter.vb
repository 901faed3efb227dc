' Writes a PropertyBinding to JSON by reusing BindingJsonWriter, including its init-direction and
' sync handling, and adds a type value of Property. Key names come from
' PropertyBindingJsonAttributeProvider.
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Provides the PropertyBinding definition through JSON conversion
  ''' </summary>
  <ObjectAttributeProvider(GetType(PropertyBindingJsonAttributeProvider))>
  Public Class PropertyBindingJsonWriter
    Inherits BindingJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As PropertyBinding
      Get
        ' CType throws an InvalidCastException if the stored object is not a PropertyBinding.
        Return CType(MyBase.ObjectToWrite, PropertyBinding)
      End Get
      Set(value As PropertyBinding)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(PropertyBinding).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
      MyBase.WriteVirtualPropertiesToJObject(rootNode)
      ' Written after the base virtual properties. ControlElementBindingJsonWriter writes
      ' ControlElement here instead, so this value tells the binding kinds apart.
      JsonTools.WriteElementValueFromPath(rootNode, "type", "Property")
    End Sub
  End Class
End Namespace
