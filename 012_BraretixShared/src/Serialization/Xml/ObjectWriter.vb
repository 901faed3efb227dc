' Holds the state of one serialization: the XmlDocument being built, the table of class objects
' keyed by id, the namespace table and the optional list of outer entries. The constructor
' registers the root graph and builds it, which fills ClassObjects through the factory. Write then
' emits every class object under one Root element, with the namespaces collected along the way.
' CreateNameSpace and MakeUniqueOuterEntryName are the services that the write-info classes call
' while they write.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Soap


Namespace Serialization.Xml

    Public Class ObjectWriter
        Private m_Binder As SerializationBinder

        Private m_Context As StreamingContext
        Private m_SurrogateSelector As ISurrogateSelector
        Private m_IdGenerator As New ObjectIDGenerator
        Private m_Converter As New FormatterConverter

        Private m_Document As New XmlDocument
        ''' <summary>
        ''' Keyed by "namespace, assembly name". Each value is a NamespaceN element whose index
        ''' attribute is what "ns", "gns" and other type attributes refer to.
        ''' </summary>
        Private m_NamespaceNodes As New Dictionary(Of String, XmlNode)
        Private m_RootNode As XmlElement

        Private m_RootObject As ClassObjectWriteInfo

        Private m_ClassObjects As New Dictionary(Of String, ClassObjectWriteInfo)

        Public Property Binder As SerializationBinder
            Get
                Return Me.m_Binder
            End Get
            Set(value As SerializationBinder)
                Me.m_Binder = value
            End Set
        End Property

        Public Property Context As StreamingContext
            Get
                Return m_Context
            End Get
            Set(value As StreamingContext)
                m_Context = value
            End Set
        End Property

        Public Property SurrogateSelector As ISurrogateSelector
            Get
                Return Me.m_SurrogateSelector
            End Get
            Set(value As ISurrogateSelector)
                ' Any ISurrogateSelector implementation is accepted.
                Me.m_SurrogateSelector = value
            End Set
        End Property

        Public ReadOnly Property IdGenerator As ObjectIDGenerator
            Get
                Return m_IdGenerator
            End Get
        End Property

        Public ReadOnly Property Document As XmlDocument
            Get
                Return m_Document
            End Get
        End Property

        Public ReadOnly Property NamespaceNodes As Dictionary(Of String, XmlNode)
            Get
                Return m_NamespaceNodes
            End Get
        End Property

        Public ReadOnly Property RootNode As XmlElement
            Get
                Return m_RootNode
            End Get
        End Property

        Public ReadOnly Property Converter As FormatterConverter
            Get
                Return m_Converter
            End Get
        End Property

        Public ReadOnly Property ClassObjects As Dictionary(Of String, ClassObjectWriteInfo)
            Get
                Return Me.m_ClassObjects
            End Get
        End Property

        Public Property OuterEntries As List(Of Tools.ZipEntry)

        ''' <summary>
        ''' A Nothing list turns outer entries off, so outerable values are written inline in the
        ''' XML.
        ''' </summary>
        Public ReadOnly Property SupportOuterEntries As Boolean
            Get
                Return OuterEntries IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The root is added to ClassObjects before Build, so a field that points back to the graph
        ''' resolves to this same entry.
        ''' </summary>
        Public Sub New(graph As Object)
            'get graph unique id
            Dim graphId As Int32 = CInt(m_IdGenerator.GetId(graph, False))
            m_RootObject = New ClassObjectWriteInfo(graph.GetType().Name, graph.GetType(), graph, graphId)
            m_ClassObjects.Add(CStr(graphId), m_RootObject)
            m_RootObject.Build(Me)
        End Sub

        Public Sub Write(serializationStream As Stream)
            Dim settings As New XmlWriterSettings
            settings.Indent = True
            settings.CloseOutput = False
            ' Lets text that holds characters invalid in XML be saved without the XmlWriter
            ' throwing; CloseOutput False leaves the caller's stream open after Close.
            settings.CheckCharacters = False

            Dim writer As XmlWriter = XmlWriter.Create(serializationStream, settings)

            'create root nodes 
            m_RootNode = m_Document.CreateElement("Root")
            m_Document.AppendChild(m_RootNode)

            ' Appended before the class elements so it comes first in the document. It stays empty
            ' until the loop below, because namespaces are only registered while the classes write
            ' their type attributes.
            Dim nsNode As XmlElement = m_Document.CreateElement("Namespaces")
            m_RootNode.AppendChild(nsNode)

            ' Each class object becomes a direct child of Root, and is given no array context.
            For Each ut As ClassObjectWriteInfo In ClassObjects.Values
                ut.Write(Me, m_RootNode, Nothing) ' Writes the class elements, e.g. <0 t="class" et="SaveData" ns="1"> ... </0>
            Next

            'add namespaces
            For Each ns In m_NamespaceNodes
                nsNode.AppendChild(ns.Value)
            Next

            m_Document.Save(writer)
            writer.Flush()
            writer.Close()
        End Sub

        ''' <summary>
        ''' Returns the shared element for the type's namespace and assembly, creating it on first
        ''' use. For example, the first type seen in namespace "A.B" of assembly "Lib" gets key
        ''' "A.B, Lib" and element Namespace0 with index "0", and the next distinct pair gets index
        ''' "1".
        ''' </summary>
        Public Function CreateNameSpace(type As Type) As XmlElement
            Dim typeAssembly As String = type.Namespace
            Dim ns As XmlElement = Nothing
            Dim assemblyName As String = $"{typeAssembly}, {type.Assembly.GetName().Name}"
            If Not Me.NamespaceNodes.TryGetValue(assemblyName, ns) Then
                ' The current count is used as the new index, so indexes run 0, 1, 2 in order of
                ' first use.
                ns = Document.CreateElement("Namespace" & NamespaceNodes.Count)
                ns.SetAttribute("index", CStr(NamespaceNodes.Count))
                ns.SetAttribute("value", typeAssembly)
                ns.SetAttribute("asm", type.Assembly.GetName().Name)
                NamespaceNodes.Add(assemblyName, ns)
            End If

            Return ns
        End Function

        ''' <summary>
        ''' Needs OuterEntries to be set, since the existence check searches that list; Outerable
        ''' writing only calls it when SupportOuterEntries is True.
        ''' </summary>
        Public Function MakeUniqueOuterEntryName(name As String) As String
            Dim baseName As String = name
            ' The suffix is always added to the original name, so suffixes do not pile up. For
            ' example, "img.png" already present becomes "img_1.png", then "img_2.png", and an
            ' empty directory part leaves no prefix.
            If IO.Path.HasExtension(name) Then
                Dim ext As String = IO.Path.GetExtension(name)
                Dim idx As Int32
                While XmlSerializationTools.ExistsOuterEntry(name, OuterEntries)
                    idx += 1
                    name = IO.Path.Combine(IO.Path.GetDirectoryName(baseName), IO.Path.GetFileNameWithoutExtension(baseName) & "_" & idx & ext)
                End While
            Else
                ' A name without an extension gets a plain suffix: "blob" becomes "blob_1", then
                ' "blob_2".
                Dim idx As Int32
                While XmlSerializationTools.ExistsOuterEntry(name, OuterEntries)
                    idx += 1
                    name = baseName & "_" & idx
                End While
            End If
            Return name
        End Function

    End Class
End Namespace
