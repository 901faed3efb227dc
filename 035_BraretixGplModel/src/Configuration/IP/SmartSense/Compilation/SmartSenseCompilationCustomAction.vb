' Defines a custom action for SmartSense compilation configuration and the XML handling around it.
' The action keeps its settings as named properties in the component's property table, created in
' InitializeProperties and read back by name through typed getters. Attributes on each getter
' control the XML attribute name, default and value form. The typed writer leaves out the register
' and value attributes when no register is set. A collection class holds the actions without nulls
' or repeats, and a generic writer serialises it as a CustomActions element.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense.Compilation

''' <summary>
''' Each property getter looks up its entry by the same string key that InitializeProperties
''' registers, so renaming a key in only one place breaks the lookup with a failed cast or missing
''' entry.
''' </summary>
<XmlElementName("CustomAction")>
<ObjectXmlWriter(GetType(SmartSenseCompilationCustomActionXmlWriter))>
Public Class SmartSenseCompilationCustomAction
    Inherits Component

#Region "Public Properties"

    ''' <summary>
    ''' Written as an XML attribute named after the property, with a default of 0.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    <ComponentModel.DefaultValue(0)>
    Public ReadOnly Property Index As GenericProperty(Of Integer)
        Get
            Return CType(Properties("Index"), GenericProperty(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' The key stays "ActionId" in code but the XML attribute is named "Id".
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    <XmlElementName("Id")>
    <ComponentModel.DefaultValue(0)>
    Public ReadOnly Property ActionId As GenericProperty(Of Integer)
        Get
            Return CType(Properties("ActionId"), GenericProperty(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Overridden only to mark the inherited name as an XML attribute; the value still comes from
    ''' the base component.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    ''' <summary>
    ''' Stored as "RegisterIndex" in XML. The default -1 also acts as the marker the writer checks
    ''' to omit both this attribute and ActionValue.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    <XmlElementName("RegisterIndex")>
    <ComponentModel.DefaultValue(-1)>
    Public ReadOnly Property ActionRegister As GenericProperty(Of Integer)
        Get
            Return CType(Properties("ActionRegister"), GenericProperty(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Stored as "Value" in XML, with a default of 1.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    <XmlElementName("Value")>
    <ComponentModel.DefaultValue(1)>
    Public ReadOnly Property ActionValue As GenericProperty(Of Integer)
        Get
            Return CType(Properties("ActionValue"), GenericProperty(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Written by its enum member name instead of its number. The default 2 refers to the
    ''' underlying numeric value of SmartSenseCustomActionType.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    <ValueRepresentation(ValueRepresentation.Name)>
    <ComponentModel.DefaultValue(2)>
    Public ReadOnly Property ActionType As GenericProperty(Of SmartSenseCustomActionType)
        Get
            Return CType(Properties("ActionType"), GenericProperty(Of SmartSenseCustomActionType))
        End Get
    End Property
#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Deserialisation constructor; the base class restores state from the serialization info.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Initializes the component properties.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        ' The base properties are created first so the two inserts below can place Index and
        ' ActionId at positions 0 and 1, ahead of them.
        MyBase.InitializeProperties()

        MyBase.InsertProperty(0, New GenericProperty(Of Integer)(Me, "Index"))
        MyBase.InsertProperty(1, New GenericProperty(Of Integer)(Me, "ActionId"))

        ' The remaining properties are appended after the base ones, in the order they are listed
        ' here.
        AddProperty(New GenericProperty(Of Integer)(Me, "ActionRegister"))
        AddProperty(New GenericProperty(Of Integer)(Me, "ActionValue"))
        AddProperty(New GenericProperty(Of SmartSenseCustomActionType)(Me, "ActionType"))

        Me.Save()
    End Sub

End Class

''' <summary>
''' Holds custom actions in insertion order, backed by a private list.
''' </summary>
<XmlElementName("CustomActions")>
<ObjectXmlWriter(GetType(SmartSenseCompilationCustomActionCollectionXmlWriter))>
Public Class SmartSenseCompilationCustomActionCollection
    Implements ICollection(Of SmartSenseCompilationCustomAction), Braretix.Shared.ObjectWrite.IWritableObject

#Region "Fields"
    Private m_Elements As New List(Of SmartSenseCompilationCustomAction)
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Rejects Nothing with an ArgumentNullException.
    ''' </summary>
    Public Sub Add(ByVal element As SmartSenseCompilationCustomAction) Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationCustomAction).Add

        If element Is Nothing Then
            Throw New ArgumentNullException("element", "Collection element cannot be null")
        End If

        ' An element already in the list, judged by the list's Equals check, is ignored without
        ' error, so adding the same action twice leaves one entry.
        If Not Me.Contains(element) Then
            Me.m_Elements.Add(element)
        End If
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationCustomAction).Clear
        Me.m_Elements.Clear()
    End Sub

    Public Function Remove(ByVal element As SmartSenseCompilationCustomAction) As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationCustomAction).Remove
        Return Me.m_Elements.Remove(element)
    End Function

    Public Function Contains(ByVal element As SmartSenseCompilationCustomAction) As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationCustomAction).Contains
        Return Me.m_Elements.Contains(element)
    End Function

    Public Sub CopyTo(ByVal array() As SmartSenseCompilationCustomAction, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationCustomAction).CopyTo
        Me.m_Elements.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of SmartSenseCompilationCustomAction) Implements System.Collections.Generic.IEnumerable(Of SmartSenseCompilationCustomAction).GetEnumerator
        Return Me.m_Elements.GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.m_Elements.GetEnumerator()
    End Function
#End Region

#Region "Public Properties"
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationCustomAction).Count
        Get
            Return Me.m_Elements.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationCustomAction).IsReadOnly
        Get
            Return False
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Uses the shared generic collection writer with no changes of its own.
''' </summary>
Public Class SmartSenseCompilationCustomActionCollectionXmlWriter
    Inherits Braretix.Shared.ObjectWrite.Xml.GenericCollectionXmlWriter(Of SmartSenseCompilationCustomAction)
End Class

''' <summary>
''' Writes one action through the component writer but filters some properties.
''' </summary>
Public Class SmartSenseCompilationCustomActionXmlWriter
    Inherits Braretix.Shared.Properties.ComponentXmlWriter

    ''' <summary>
    ''' Shadows the base property with a typed view, so the filter below can reach ActionRegister
    ''' and ActionValue without casting each time.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As SmartSenseCompilationCustomAction
        Get
            Return CType(MyBase.ObjectToWrite, SmartSenseCompilationCustomAction)
        End Get
        Set(ByVal value As SmartSenseCompilationCustomAction)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts SmartSenseCompilationCustomAction and any type derived from it.
    ''' </summary>
    Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
        Return GetType(SmartSenseCompilationCustomAction).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Drops ActionRegister and ActionValue together when the register is -1; every other property
    ''' goes to the base writer. For example, a register of -1 with a value of 5 writes neither
    ''' attribute, while a register of 0 writes both.
    ''' </summary>
    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
        If Not ((prop Is Me.ObjectToWrite.ActionRegister OrElse prop Is Me.ObjectToWrite.ActionValue) AndAlso
                Me.ObjectToWrite.ActionRegister.Value = -1) Then

            MyBase.WritePropertyToXmlNode(prop, node)
        End If

    End Sub

End Class
End Namespace
