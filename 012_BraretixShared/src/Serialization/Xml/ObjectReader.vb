Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Xml

Namespace Serialization.Xml
    ''' <summary>
    ''' Reads back what <see cref="ObjectWriter"/> wrote: the Namespaces table, then one element
    ''' per class instance. Every instance is created first, then filled, so references and cycles
    ''' resolve to the same objects; ISerializable objects and surrogates are completed by the
    ''' ObjectManager.
    ''' </summary>
    Public Class ObjectReader

        Private m_Converter As New FormatterConverter
        Private m_Manager As ObjectManager
        Private m_Document As New XmlDocument
        Private m_Namespaces As New Dictionary(Of Integer, XmlElement)
        Private m_ClassObjects As New Dictionary(Of Long, ClassObjectReadInfo)
        Private m_EmptyElement As XmlElement

        Public Property Binder As SerializationBinder

        Public Property Context As StreamingContext

        Public Property SurrogateSelector As ISurrogateSelector

        ''' <summary>
        ''' The entries "include" attributes refer to; Nothing when values were written inline.
        ''' </summary>
        Public Property OuterEntries As List(Of Tools.ZipEntry)

        Public ReadOnly Property Converter As FormatterConverter
            Get
                Return m_Converter
            End Get
        End Property

        Public ReadOnly Property Manager As ObjectManager
            Get
                Return m_Manager
            End Get
        End Property

        ''' <summary>
        ''' An element without attributes or content, read as Nothing.
        ''' </summary>
        Public ReadOnly Property EmptyElement As XmlElement
            Get
                Return m_EmptyElement
            End Get
        End Property

        Public Function Read(serializationStream As Stream) As Object
            Dim settings As New XmlReaderSettings With {.CheckCharacters = False}
            Using reader As XmlReader = XmlReader.Create(serializationStream, settings)
                m_Document.Load(reader)
            End Using
            m_EmptyElement = m_Document.CreateElement("r")
            m_Manager = New ObjectManager(Me.SurrogateSelector, Me.Context)

            Dim classInfos As New List(Of ClassObjectReadInfo)
            For Each node As XmlNode In m_Document.DocumentElement.ChildNodes
                Dim element As XmlElement = TryCast(node, XmlElement)
                If element Is Nothing Then Continue For
                If element.Name = "Namespaces" Then
                    For Each ns As XmlNode In element.ChildNodes
                        If TypeOf ns Is XmlElement Then m_Namespaces(CInt(DirectCast(ns, XmlElement).GetAttribute("index"))) = DirectCast(ns, XmlElement)
                    Next
                Else
                    Dim classInfo As New ClassObjectReadInfo(Me, element)
                    m_ClassObjects(classInfo.ReferenceId) = classInfo
                    classInfos.Add(classInfo)
                End If
            Next

            If classInfos.Count = 0 Then Return Nothing

            ' Instances exist before any is filled, so a reference always finds its object.
            For Each classInfo In classInfos
                classInfo.Read(Me)
            Next
            For Each classInfo In classInfos
                classInfo.Register(Me)
            Next

            m_Manager.DoFixups()
            m_Manager.RaiseDeserializationEvent()

            Return m_Manager.GetObject(classInfos(0).ReferenceId)
        End Function

        ''' <summary>
        ''' The instance of the class element with the given id, created but maybe not yet filled.
        ''' </summary>
        Public Function GetClassObject(id As Long) As Object
            Return m_ClassObjects(id).Instance
        End Function

        ''' <summary>
        ''' The type named by the node's ns and et attributes, without its generic arguments.
        ''' </summary>
        Public Function GetObjectTypeForNode(node As XmlElement) As Type
            Return GetObjectType(CInt(node.GetAttribute("ns")), node.GetAttribute("et"))
        End Function

        ''' <summary>
        ''' The type named by the node, with the generic arguments of its gns and gt attributes.
        ''' </summary>
        Public Function GetFullObjectTypeForNode(node As XmlElement) As Type
            Dim objectType As Type = GetObjectTypeForNode(node)
            If node.HasAttribute("gns") AndAlso node.HasAttribute("gt") Then
                Dim namespaces() As String = node.GetAttribute("gns").Split(","c)
                Dim generics() As String = node.GetAttribute("gt").Split(","c)
                Dim genericTypes As New List(Of Type)
                For i As Integer = 0 To namespaces.Length - 1
                    genericTypes.Add(GetObjectType(CInt(namespaces(i)), generics(i)))
                Next
                objectType = objectType.MakeGenericType(genericTypes.ToArray)
            End If
            Return objectType
        End Function

        Public Function GetObjectType(namespaceIndex As Integer, typeName As String) As Type
            Dim ns As XmlElement = m_Namespaces(namespaceIndex)
            Dim fullName As String = If(String.IsNullOrEmpty(ns.GetAttribute("value")), typeName, ns.GetAttribute("value") & "." & typeName)
            Dim assemblyName As String = ns.GetAttribute("asm")
            Dim result As Type = Nothing

            If Me.Binder IsNot Nothing Then result = Me.Binder.BindToType(assemblyName, fullName)
            If result Is Nothing Then result = Type.GetType(fullName & ", " & assemblyName, False)
            If result Is Nothing Then
                ' Assemblies loaded from a plug-in folder are not found by Type.GetType.
                For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    result = asm.GetType(fullName, False)
                    If result IsNot Nothing Then Exit For
                Next
            End If
            If result Is Nothing Then Throw New SerializationException(String.Format("Cannot find type '{0}' in assembly '{1}'.", fullName, assemblyName))
            Return result
        End Function

        ''' <summary>
        ''' The bytes of the outer entry the node's include attribute names.
        ''' </summary>
        Public Function ReadOuterEntry(entryName As String) As Byte()
            Dim entry As Tools.ZipEntry = XmlSerializationTools.FindOuterEntry(entryName, OuterEntries)
            Using buffer As New MemoryStream()
                If entry.Stream.CanSeek Then entry.Stream.Position = 0
                entry.Stream.CopyTo(buffer)
                Return buffer.ToArray()
            End Using
        End Function

    End Class
End Namespace
