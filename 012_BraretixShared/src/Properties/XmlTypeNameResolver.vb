' Maps CLR class types to XML element names and back, so objects can be written to XML and rebuilt
' from it. A resolver instance holds XmlTypeNameMatch pairs gathered from assemblies by their
' XmlElementNameAttribute. The two shared methods use that resolver only when the XML document is
' a NameResolutionXmlDocument. CreateElementForObject writes an element named after the object's
' type, adding a "type" attribute when no resolver match exists. CreateObjectFromElement reads
' that name or attribute back and builds a value or a new instance.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Collections

Namespace Properties

''' <summary>
''' Immutable pair of an XML element name and the class it stands for.
''' </summary>
Public Class XmlTypeNameMatch

    Private m_XmlElementName As String
    Private m_ObjectType As System.Type

    Public ReadOnly Property XmlElementName As String
        Get
            Return m_XmlElementName
        End Get
    End Property

    Public ReadOnly Property ObjectType As System.Type
        Get
            Return m_ObjectType
        End Get
    End Property

    Public Sub New(xmlElementName As String, objectType As Type)
        MyBase.New()
        m_XmlElementName = xmlElementName
        m_ObjectType = objectType
    End Sub

End Class

Public Class XmlTypeNameResolver

    ''' <summary>
    ''' Searched in order by both lookups, so when two entries share a type or a name, the first one
    ''' added wins.
    ''' </summary>
    Private m_TypeMatches As List(Of XmlTypeNameMatch)

    Public ReadOnly Property TypeMatches As List(Of XmlTypeNameMatch)
        Get
            Return m_TypeMatches
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_TypeMatches = New List(Of XmlTypeNameMatch)
    End Sub

    Public Sub New(asm As Assembly)
        MyBase.New()
        m_TypeMatches = New List(Of XmlTypeNameMatch)
        ReadFromAssembly(asm)
    End Sub

    Public Sub New(asm As Assembly, namespaceFilter As String)
        MyBase.New()
        m_TypeMatches = New List(Of XmlTypeNameMatch)
        ReadFromAssembly(asm, namespaceFilter)
    End Sub

    Public Sub ReadFromAssembly(asm As Assembly)
        ReadFromAssembly(asm, "*")
    End Sub

    Public Sub ReadFromAssembly(asm As Assembly, namespaceFilter As String)
        For Each tp As Type In asm.GetTypes
            ' namespaceFilter is a VB Like pattern on the full type name: "*" accepts every type,
            ' and "Braretix.Shared.Rules.*" would accept only types under that namespace.
            If Not tp.FullName Like namespaceFilter Then
                Continue For
            End If
            If Not tp.IsClass Then
                Continue For
            End If
            ' Types already registered are skipped, so reading the same assembly twice adds no
            ' duplicates.
            If GetMatchFromType(tp) IsNot Nothing Then
                Continue For
            End If
            ' The attribute lookup includes inherited attributes, so a subclass of a marked class
            ' is registered under the base class's element name unless it has its own.
            If tp.IsDefined(GetType(XmlElementNameAttribute), True) Then
                Dim atr As XmlElementNameAttribute = tp.GetCustomAttributes(GetType(XmlElementNameAttribute), True)(0)
                TypeMatches.Add(New XmlTypeNameMatch(atr.Name, tp))
            End If
        Next
    End Sub

    Public Function GetMatchFromType(objectType As Type) As XmlTypeNameMatch
        For Each nm As XmlTypeNameMatch In TypeMatches
            If nm.ObjectType Is objectType Then
                Return nm
            End If
        Next
        Return Nothing
    End Function

    Public Function GetMatchFromXmlName(xmlElementName As String) As XmlTypeNameMatch
        For Each nm As XmlTypeNameMatch In TypeMatches
            ' The name comparison ignores case, so "Group" and "group" resolve to the same entry.
            If String.Equals(nm.XmlElementName, xmlElementName, StringComparison.InvariantCultureIgnoreCase) Then
                Return nm
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function CreateElementForObject(parentNode As XmlNode, obj As Object) As XmlNode
        If obj Is Nothing Then
            ' A null object becomes a bare "Null" element, which CreateObjectFromElement reads
            ' back as Nothing.
            Return XmlTools.AppendElement(parentNode, "Null")
        End If
        Dim objType As Type = obj.GetType
        If objType.IsPrimitive OrElse objType Is GetType(String) Then
            ' Primitives and strings get an element named by the short type name, such as "Int32"
            ' or "String", with no type attribute. The reader later prefixes these names with
            ' "System.". The value text is not written here.
            Return XmlTools.AppendElement(parentNode, obj.GetType.Name)
        End If
        'Is the element name resolvable from the type?
        Dim namematch As XmlTypeNameMatch = Nothing
        If TypeOf parentNode.OwnerDocument Is NameResolutionXmlDocument Then
            namematch = CType(parentNode.OwnerDocument, NameResolutionXmlDocument).NameResolver.GetMatchFromType(objType)
        End If
        If namematch Is Nothing Then
            Dim element As XmlNode
            If objType.IsDefined(GetType(XmlElementNameAttribute), True) Then
                Dim atr As XmlElementNameAttribute = objType.GetCustomAttributes(GetType(XmlElementNameAttribute), True)(0)
                element = XmlTools.AppendElement(parentNode, atr.Name)
            Else
                element = XmlTools.AppendElement(parentNode, objType.Name)
            End If
            ' Without a resolver match, the element carries its full type name plus assembly name,
            ' such as "A.B.Widget, A" for type A.B.Widget in assembly A. This lets the reader find
            ' the type even when the element name is an alias.
            Dim typeatr As XmlAttribute = element.OwnerDocument.CreateAttribute("type")
            typeatr.InnerText = String.Format("{0}, {1}", objType.FullName, objType.Assembly.GetName.Name)
            element.Attributes.Append(typeatr)
            Return element
        Else
            Return XmlTools.AppendElement(parentNode, namematch.XmlElementName)
        End If
    End Function

    Public Shared Function CreateObjectFromElement(elementNode As XmlNode, ByRef result As Object) As Boolean
        If Not TypeOf elementNode Is XmlElement Then
            result = Nothing
            Return False
        End If
        ' The "type" attribute takes priority, and the element's own name is the fallback, so
        ' resolver-named and primitive elements need no attribute.
        Dim typestr As String = XmlTools.GetAttributeValue("type", elementNode, elementNode.Name)
        ' Only an empty "Null" element means Nothing; the check ignores case.
        If typestr.ToLower = "null" AndAlso String.IsNullOrEmpty(elementNode.InnerText) Then
            result = Nothing
            Return True
        End If
        Dim objType As Type = Nothing
        If TypeOf elementNode.OwnerDocument Is NameResolutionXmlDocument Then
            Dim namematch As XmlTypeNameMatch = CType(elementNode.OwnerDocument, NameResolutionXmlDocument).NameResolver.GetMatchFromXmlName(typestr)
            objType = If(namematch Is Nothing, Nothing, namematch.ObjectType)
        End If
        If objType Is Nothing Then
            ' A dotless name is taken as a System type, so "Int32" becomes "System.Int32". Names
            ' that already contain a dot, including "FullName, Assembly" strings, are passed to
            ' Type.GetType unchanged.
            typestr = If(typestr.Contains("."), typestr, "System." & typestr)
            objType = Type.GetType(typestr)
        End If
        If objType Is Nothing Then
            result = Nothing
        Else
            ' Enums are parsed from the element text. IConvertible types such as Double or String
            ' are converted from the text with invariant culture, so "1.5" gives 1.5. Any other
            ' type is created with its parameterless constructor and its contents are left to the
            ' caller.
            If objType.IsEnum Then
                result = [Enum].Parse(objType, elementNode.InnerText)
            ElseIf GetType(IConvertible).IsAssignableFrom(objType) Then
                result = Convert.ChangeType(elementNode.InnerText, objType, System.Globalization.CultureInfo.InvariantCulture)
            Else
                result = Activator.CreateInstance(objType)
            End If
        End If
        ' True means a non-null object was produced; an unknown type yields False with result set
        ' to Nothing.
        Return result IsNot Nothing
    End Function

End Class

End Namespace
