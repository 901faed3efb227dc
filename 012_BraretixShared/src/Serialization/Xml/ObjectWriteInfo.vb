Imports System.Runtime.Serialization
Imports System.Xml


Namespace Serialization.Xml

    ''' <summary>
    ''' Base for every node writer. Name is the XML element name, ObjectType and Value describe what
    ''' gets written, and Write emits the node under a parent.
    ''' </summary>
    Public MustInherit Class ObjectWriteInfo

#Region "Members"

        ''' <summary>
        ''' Type of the entry
        ''' </summary>
        Private m_EntryObjectType As Type

        ''' <summary>
        ''' Value of the entry
        ''' </summary>
        Private m_EntryValue As Object

#End Region


#Region "Properties"

        ''' <summary>
        ''' Name of the entry
        ''' </summary>
        Public Property Name As String


        ''' <summary>
        ''' Gets the serialization entry
        ''' </summary>
        Protected Property Entry As SerializationEntry

        ''' <summary>
        ''' Type of the entry
        ''' </summary>
        Public ReadOnly Property ObjectType As Type
            Get
                Return m_EntryObjectType
            End Get
        End Property

        ''' <summary>
        ''' Value of the entry
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                Return m_EntryValue
            End Get
        End Property

#End Region


#Region "Constructors"

        ''' <summary>
        ''' Initialize a new instance of type <see cref="ObjectWriteInfo"/>.
        ''' </summary>
        ''' <param name="name"> Name of the entry. </param>
        ''' <param name="objectType"> Type of value. </param>
        ''' <param name="value"> Raw value. </param>
        Protected Sub New(name As String, objectType As Type, value As Object)
            Me.Name = name
            Me.m_EntryObjectType = objectType
            Me.m_EntryValue = value
        End Sub

        ''' <summary>
        ''' Initialize a new instance of type <see cref="ObjectWriteInfo"/>.
        ''' </summary>
        ''' <param name="entry"> Contains information about entry. </param>
        Protected Sub New(entry As SerializationEntry)
            ' ObjectType comes from the entry's declared type. The factory's other path passes the
            ' runtime type through the three-argument constructor instead.
            Me.New(entry.Name, entry.ObjectType, entry.Value)
            Me.Entry = entry
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' Writes the current object.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Current parent node. </param>
        ''' <param name="context"> Context information about the current element. </param>
        Public MustOverride Sub Write(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)

        ''' <summary>
        ''' Writes a "T" attribute with <paramref name="t"/> content.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Current parent node. </param>
        ''' <param name="t"> Type of value. </param>
        Protected Overridable Sub WriteType(writer As ObjectWriter, currentNode As XmlNode, t As String)
            ' The "t" attribute tags the node kind, for example "Enum" or "Struct", so the reader
            ' knows how to rebuild it.
            Dim xmlAttribute As XmlAttribute = writer.Document.CreateAttribute("t")
            xmlAttribute.Value = t
            currentNode.Attributes.Append(xmlAttribute)
        End Sub

        ''' <summary>
        ''' Writes element type with "et" "asm" "ns" attributes.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Current parent node. </param>
        ''' <param name="elementType"> Type of element. </param>
        Protected Overridable Sub WriteElementType(writer As ObjectWriter, currentNode As XmlNode, elementType As Type)

            'Create element attributes
            Dim ns As XmlElement = writer.CreateNameSpace(elementType)
            ' "ns" holds only the index of a shared element in the Namespaces section, not the
            ' namespace text itself, so repeated types cost one small attribute each.
            Dim nsIndex As XmlAttribute = writer.Document.CreateAttribute("ns")
            nsIndex.Value = ns.GetAttribute("index")
            currentNode.Attributes.Append(nsIndex)

            ' "et" is the type name without namespace. The reader needs both "et" and "ns" to
            ' resolve the type.
            Dim etValue As XmlAttribute = writer.Document.CreateAttribute("et")
            etValue.Value = XmlSerializationTools.ExtractTypeName(elementType)
            currentNode.Attributes.Append(etValue)

            ' Write generic type
            WriteGenericType(writer, currentNode, elementType)
        End Sub

        ''' <summary>
        '''     Write generic attributes.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Current parent node. </param>
        ''' <param name="elementType"> Type of element. </param>
        Protected Overridable Sub WriteGenericType(writer As ObjectWriter, currentNode As XmlNode, elementType As Type)
            If Not elementType.IsGenericType Then
                Return
            End If
            ' Generic arguments go into "gns" and "gt" as two comma-separated lists that must stay
            ' aligned by position.
            Dim genericArgs = elementType.GetGenericArguments()
            If genericArgs.Length = 0 Then
                Throw New SerializationException("Generic types with no generic arguments are not supported")
            End If

            Dim genericNsAttr As XmlAttribute = writer.Document.CreateAttribute("gns")
            Dim genericNs As XmlElement
            Dim genericTypeAttr As XmlAttribute = writer.Document.CreateAttribute("gt")
            ' Every item is prefixed with a comma. The loop runs at least once (length zero throws
            ' above), so Substring(1) below always has a leading comma to drop. Example: two
            ' arguments in namespaces 2 and 0 give gns "2,0".
            For i = 0 To genericArgs.Length - 1
                genericNs = writer.CreateNameSpace(genericArgs(i))
                genericNsAttr.Value &= "," & genericNs.GetAttribute("index")
                genericTypeAttr.Value &= "," & XmlSerializationTools.ExtractTypeName(genericArgs(i))
            Next

            genericNsAttr.Value = genericNsAttr.Value.Substring(1)
            genericTypeAttr.Value = genericTypeAttr.Value.Substring(1)
            currentNode.Attributes.Append(genericNsAttr)
            currentNode.Attributes.Append(genericTypeAttr)
        End Sub

#End Region


    End Class

End Namespace
