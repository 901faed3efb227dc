' Holds one device model's description and its component list, filled by DecodeDeviceTemplate from
' a DeviceTemplate XML node. Element-name-to-type mappings must be registered with
' RegisterComponentForName before decoding. Each child of the Components element is created
' through that map, or else through the manager's generic type. Attributes are read through the
' owning DeviceTemplateManager, which resolves brace keywords. Lookups by type or name return the
' first matching component, and MergeWith adds another template's components whose names are not
' yet present.
Namespace Platforms.Common.DeviceTemplates
''' <summary>
''' A DeviceTemplate is a container object for device configuration descriptors. Each device template instance describes
''' a specific device model (ex: the Regio-4 controller) and its set of configuration components (resources, views, commands, etc...).
''' </summary>
Public Class DeviceTemplate
    Private m_ModelType As String = String.Empty
    Private m_ModelName As String
    Private m_Generation As Integer

    Private m_Components As New List(Of DeviceTemplateComponent)
    Private m_Type As DeviceTemplateType = DeviceTemplateType.Device
    Private m_TemplateManager As DeviceTemplateManager
    ''' <summary>
    ''' Keys are lowercased element names: RegisterComponentForName lowercases on write and the
    ''' lookup lowercases the node name, so matching ignores case.
    ''' </summary>
    Private m_ComponentsShortName As New Dictionary(Of String, Type)
    Private m_Obsolete As Boolean

#Region "Public interface"

    ''' <summary>
    ''' Gets the string defining the device model which this template is representing. This string
    ''' must match the modelType string stored in the CCO of the corresponding device model.
    ''' </summary>
    Public ReadOnly Property ModelType As String
        Get
            Return m_ModelType
        End Get
    End Property

    Public ReadOnly Property ModelName As String
        Get
            Return m_ModelName
        End Get
    End Property

    Public ReadOnly Property Generation As Integer
        Get
            Return m_Generation
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of DeviceTemplateComponent which are part of this template.
    ''' </summary>
    Public ReadOnly Property Components As List(Of DeviceTemplateComponent)
        Get
            Return m_Components
        End Get
    End Property

    Public ReadOnly Property IsDefault As Boolean
        Get
            Return String.Equals(ModelType, "Default", StringComparison.InvariantCultureIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property Type As DeviceTemplateType
        Get
            Return m_Type
        End Get
    End Property

    Public ReadOnly Property TemplateManager As DeviceTemplateManager
        Get
            Return m_TemplateManager
        End Get
    End Property

    Public ReadOnly Property Obsolete As Boolean
        Get
            Return m_Obsolete
        End Get
    End Property

    Public Sub New(manager As DeviceTemplateManager)
        m_TemplateManager = manager
    End Sub

    Public Sub DecodeDeviceTemplate(node As System.Xml.XmlNode)
        ' Missing attributes give an empty model type and name, and generation 1. Components are
        ' appended to the existing list, so decoding again adds them after those already present.
        m_ModelType = m_TemplateManager.GetAttributeValue("modelType", node, String.Empty)
        m_ModelName = m_TemplateManager.GetAttributeValue("modelName", node, String.Empty)
        m_Generation = m_TemplateManager.GetAttributeValue("generation", node, 1)
        ' Obsolete is set only when the text equals "true" ignoring case; values such as "1" or
        ' "yes" give False.
        m_Obsolete = CBool(IIf(m_TemplateManager.GetAttributeValue("obsolete", node, "false").ToLower = "true", True, False))

        Dim typeString As String = m_TemplateManager.GetAttributeValue("type", node, "Device")
        ' Enum.Parse is called without ignoring case, so the attribute must spell a
        ' DeviceTemplateType member exactly; an unknown name throws.
        m_Type = CType([Enum].Parse(GetType(DeviceTemplateType), typeString), DeviceTemplateType)

        ' Each element child of Components becomes one component, in document order, which is the
        ' order every lookup searches.
        Dim componentNodes As System.Xml.XmlNodeList = node.SelectNodes("child::Components/*")
        Dim component As DeviceTemplateComponent
        For Each componentNode As System.Xml.XmlNode In componentNodes
            component = GetComponentForComponentNode(componentNode)
            If (component IsNot Nothing) Then
                m_Components.Add(component)
            End If
        Next
    End Sub

    Private Function GetComponentForComponentNode(componentNode As System.Xml.XmlNode) As DeviceTemplateComponent
        If (m_ComponentsShortName.ContainsKey(componentNode.Name.ToLower)) Then
            ' The mapped type is created with the node and this template as arguments, so every
            ' registered type needs a constructor taking an XmlNode and a DeviceTemplate.
            Return DirectCast(Activator.CreateInstance(m_ComponentsShortName(componentNode.Name.ToLower), componentNode, Me), DeviceTemplateComponent)
        End If
        ' Unregistered element names fall back to the type the manager returns for the node,
        ' DeviceTemplateComponent unless overridden.
        Return DirectCast(Activator.CreateInstance(m_TemplateManager.GetGenericTypeForUnknownComponentNode(componentNode), componentNode, Me), DeviceTemplateComponent)
    End Function

    Public Function GetComponent(type As Type) As DeviceTemplateComponent
        For Each comp As DeviceTemplateComponent In m_Components
            ' Interfaces and abstract types match any component assignable to them. A concrete
            ' type matches only that exact runtime type, so asking for DeviceTemplateComponent
            ' skips subclasses such as ScheduleComponent.
            If (type.IsInterface OrElse type.IsAbstract) Then
                If (type.IsAssignableFrom(comp.GetType)) Then
                    Return comp
                End If
            Else
                If (comp.GetType Is type) Then
                    Return comp
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the first component of type T, matched as GetComponent(GetType(T)) does.
    ''' </summary>
    Public Function GetComponent(Of T)() As T
        ' Converting through Object lets the result cast to any T; no match yields Nothing.
        Return CType(CObj(GetComponent(GetType(T))), T)
    End Function

    Public Function GetComponent(name As String) As DeviceTemplateComponent
        For Each comp As DeviceTemplateComponent In m_Components
            ' Component names come from their XML element names and are compared ignoring case.
            If (String.Equals(comp.Name, name, StringComparison.InvariantCultureIgnoreCase)) Then
                Return comp
            End If
        Next
        Return Nothing
    End Function

    Public Function GetComponentMaximumQuantity(type As Type) As Integer
        For Each comp As DeviceTemplateComponent In m_Components
            ' Unlike GetComponent, only the exact type matches here, so an interface type gives 0;
            ' an unlimited component reports Integer.MaxValue.
            If (comp.GetType Is type) Then
                Return comp.MaximumQuantity
            End If
        Next
        Return 0
    End Function

    Public Function GetComponentMaximumQuantity(name As String) As Integer
        For Each comp As DeviceTemplateComponent In m_Components
            If (String.Equals(comp.Name, name, StringComparison.InvariantCultureIgnoreCase)) Then
                Return comp.MaximumQuantity
            End If
        Next
        Return 0
    End Function

    Public Function IsComponentSupported(type As Type) As Boolean
        Return (GetComponent(type) IsNot Nothing)
    End Function

    Public Function IsComponentSupported(name As String) As Boolean
        Return (GetComponent(name) IsNot Nothing)
    End Function

    Public Overrides Function ToString() As String
        Return ModelName
    End Function

    Public Sub RegisterComponentForName(componentShortName As String, componentType As Type)
        componentShortName = componentShortName.ToLower
        If (m_ComponentsShortName.ContainsKey(componentShortName)) Then
            ' A later registration for the same name replaces the earlier type.
            m_ComponentsShortName(componentShortName) = componentType
        Else
            m_ComponentsShortName.Add(componentShortName, componentType)
        End If
    End Sub

    Public Sub MergeWith(template As DeviceTemplate)
        For Each comp As DeviceTemplateComponent In template.Components
            ' Existing components win: a name already present, including one just added from the
            ' other template, is skipped. Added components are the other template's own instances,
            ' not copies.
            If (Not IsComponentSupported(comp.Name)) Then
                Components.Add(comp)
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
