' Links a scene-manager register to a BACnet object, stored as a numeric object identifier,
' together with a write priority, and resolves that link to a BACnet IP object resource in a
' project. Instances are built empty, from explicit values, or from a Binding XML element, and
' IsBoundToBacnetObject gates both resource lookups.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  Public Class SmartVueBindingInfo
    ''' <summary>
    ''' All bits set marks a binding with no BACnet object; it is the default for new instances and
    ''' for XML that has no numericObjectId attribute.
    ''' </summary>
    Public Const NotLinked As UInteger = &HFFFFFFFFUI

    Public ReadOnly Property Register As New GenericProperty(Of SmartVueRegister)(Me, "Register")
    Public ReadOnly Property NumericObjectIdentifier As New GenericProperty(Of UInteger)(Me, "NumericObjectIdentifier", NotLinked)

    Public ReadOnly Property ObjectIdentifier As ObjectIdentifier
      Get
        ' Rebuilt from the numeric value on every read, so it always matches the current
        ' NumericObjectIdentifier.
        Return New ObjectIdentifier(NumericObjectIdentifier.Value)
      End Get
    End Property
    Public ReadOnly Property WritePriority As New GenericProperty(Of Integer)(Me, "WritePriority", 16)

    Public Sub New()

    End Sub

    Public Sub New(ByVal register As SmartVueRegister, ByVal numericObjectIdentifier As UInteger, ByVal writePriority As Integer)
      Me.Register.Value = register
      Me.NumericObjectIdentifier.Value = numericObjectIdentifier
      Me.WritePriority.Value = writePriority
    End Sub

    Public Sub New(ByVal node As XmlNode, ByVal manager As SmartVueSceneManager)
      ' Missing attributes fall back to standard registers and index -1; with index -1 no lookup
      ' is made and Register stays unset.
      Dim registerSection As SmartVueRegisterSection = XmlTools.GetAttributeValue("registerSection", node, SmartVueRegisterSection.StandardRegisters)
      Dim registerIndex As Integer = XmlTools.GetAttributeValue("registerIndex", node, -1)
      If registerIndex > -1 Then
        Me.Register.Value = manager.GetRegister(registerSection, registerIndex)
      End If
      Me.NumericObjectIdentifier.Value = XmlTools.GetAttributeValue("numericObjectId", node, NotLinked)
      Me.WritePriority.Value = XmlTools.GetAttributeValue("writePriority", node, 16)
    End Sub

    ''' <summary>
    ''' True only when a register is set, it is not a default register, it belongs to a scene
    ''' manager, and an identifier other than NotLinked is stored.
    ''' </summary>
    Public Function IsBoundToBacnetObject() As Boolean
      If Register.Value Is Nothing Then
        Return False
      End If
      If Register.Value.IsDefaultRegister Then
        'Bound to default register: shortcut for call control point scene
        Return False
      End If
      If Register.Value.SceneManager Is Nothing Then
        'Not assigned to smartvue object
        Return False
      End If
      Return Not Me.NumericObjectIdentifier.Value = NotLinked
    End Function

    Public Function GetResourceFromObjectIdentifier(ByVal resourceManager As ResourceManager) As BacnetIPObjectResource
      If Not IsBoundToBacnetObject() Then
        Return Nothing
      End If

      If resourceManager.Project.DevicePlatform Is Nothing Then
        Return Nothing
      End If
      ' The project's platform must be an IPPlatform, otherwise DirectCast throws; Nothing is
      ' returned when the binding is unbound or no platform is set.
      Return DirectCast(resourceManager.Project.DevicePlatform, Platforms.IP.IPPlatform).GetResourceFromObjectIdentifier(resourceManager, Me.ObjectIdentifier, False)
    End Function

    Public Function GetResourceNameFromObjectIdentifier(ByVal resourceManager As ResourceManager) As String
      If Not IsBoundToBacnetObject() Then
        Return String.Empty
      End If

      ' An empty string is returned for an unbound binding or when no resource matches the
      ' identifier.
      Dim resource As BacnetIPObjectResource = GetResourceFromObjectIdentifier(resourceManager)
      If resource IsNot Nothing Then
        Return resource.Name
      Else
        Return String.Empty
      End If
    End Function

  End Class
End Namespace
