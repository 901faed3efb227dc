Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP2
  ''' <summary>
  ''' JSON writer for a Binding object
  ''' </summary>
  <ObjectAttributeProvider(GetType(BindingJsonAttributeProvider))>
  Public Class BindingJsonWriter

    Inherits Braretix.Shared.Properties.ComponentJsonWriter

    ''' <summary>
    ''' Get or set object to write
    ''' </summary>
    Public Overloads Property ObjectToWrite As Binding
      Get
        ' CType throws InvalidCastException if the base holds an object that is not a Binding.
        Return CType(MyBase.ObjectToWrite, Binding)
      End Get
      Set(value As Binding)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Checks if writer is able to write object type
    ''' </summary>
    ''' <param name="objectType">Object type</param>
    ''' <returns>True if writer can store object type and derived ones</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Also true for ControlElementBinding and PropertyBinding, whose writers each add their own
      ' "type" value.
      Return GetType(Binding).IsAssignableFrom(objectType)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)

      ' Matches by reference identity against this binding's own property objects. InitDirection
      ' gets special text, the sync blocks get special handling for Nothing, and everything else
      ' goes to the base writer.
      If prop Is ObjectToWrite.InitDirection Then
        Me.WriteBindingInitDirectionToJObject(prop, node)
      ElseIf prop Is ObjectToWrite.SyncBToA OrElse prop Is ObjectToWrite.SyncAToB Then
        Me.WriteBindingSynchronizationToJObject(prop, node)
      Else
        MyBase.WritePropertyToJObject(prop, node)
      End If
    End Sub

    ''' <summary>
    ''' Write the init direction to json
    ''' </summary>
    ''' <param name="prop">Property descriptor</param>
    ''' <param name="node">Json node</param>
    Private Sub WriteBindingInitDirectionToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
      ' The enum member's description is written, not its name or number, so editing a description
      ' changes the device JSON.
      Dim initDirectionDescription As String = EnumTools.GetEnumMemberDescription(prop.ValueType, CType(prop.Value, [Enum]))
      ' The name comes from the attribute provider, which maps it to "initialize".
      JsonTools.WriteElementValueFromPath(node, Me.AttributeResolver.GetJsonPropertyName(prop), initDirectionDescription)
    End Sub

    ''' <summary>
    ''' Write the sync block to json
    ''' </summary>
    ''' <param name="prop">Property descriptor</param>
    ''' <param name="node">Json node</param>
    Private Sub WriteBindingSynchronizationToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)

      ' A missing synchronization is written as an empty object, for example "sync-b-to-a": {}, so
      ' the key is still present.
      If prop.Value Is Nothing Then
        JsonTools.AppendProperty(node, Me.AttributeResolver.GetJsonPropertyName(prop)).Value = New Newtonsoft.Json.Linq.JObject
      Else
        ' A non-null synchronization is written by the base writer through its own writer and
        ' provider.
        MyBase.WritePropertyToJObject(prop, node)
      End If
    End Sub

  End Class
End Namespace
