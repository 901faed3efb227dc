Imports System.Xml

Imports Braretix.Shared.Properties

Namespace ObjectRead.Xml

  Public MustInherit Class GenericXmlReader(Of T)
    Inherits ObjectXmlReader

    Public Shadows Property ObjectToRead As T
      Get
        ' Throws if the base object cannot be converted to T.
        Return CType(MyBase.ObjectToRead, T)
      End Get
      Set(ByVal value As T)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      ' Accepts T and any type derived from it.
      Return GetType(T).IsAssignableFrom(objectType)
    End Function

  End Class

  Public MustInherit Class ObjectXmlReader
    Inherits ObjectReader

    Protected MustOverride Sub InternalReadFromXmlNode(ByVal node As XmlNode, ByVal inContainerNode As Boolean)

#Region " Code Generator Regions "
#Region " Reading API "

    ''' <summary>
    ''' Nothing unless a subclass supplies a resolver.
    ''' </summary>
    Protected Overridable ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        Return Nothing
      End Get
    End Property

    Public Overloads Sub ReadFromXml(ByVal xml As String)
      Me.ReadFromXml(xml, Me.DefaultXmlTypeNameResolver)
    End Sub

    Public Overloads Sub ReadFromXml(ByVal xml As String, ByVal nameResolver As XmlTypeNameResolver)
      Dim document As New NameResolutionXmlDocument()
      ' The resolver is assigned before LoadXml, so the document already has it while loading.
      document.NameResolver = nameResolver
      document.LoadXml(xml)
      Me.ReadFromXmlDocument(document)
    End Sub

    Public Overloads Sub ReadFromXmlDocument(ByVal document As XmlDocument)
      ' Selects the root element, skipping the declaration and comments; Nothing when there is no
      ' element.
      Me.ReadFromXmlNode(document.SelectSingleNode("child::*"), False)
    End Sub

    Public Overloads Sub ReadFromXmlNode(ByVal node As XmlNode)
      Me.ReadFromXmlNode(node, False)
    End Sub

    Public Overloads Sub ReadFromXmlNode(ByVal node As XmlNode, ByVal inContainerNode As Boolean)
      ' ObjectToRead must be assigned before any read.
      If Me.ObjectToRead Is Nothing Then Throw New InvalidOperationException("Missing object to read into.")
      Me.InvokeRead(Sub() Me.InternalReadFromXmlNode(node, inContainerNode))
    End Sub

#End Region
#End Region

  End Class

  ''' <summary>
  ''' Identifies an <see cref="Xml.ObjectXmlReader"/> to use with a specified object type.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
  Public Class ObjectXmlReaderAttribute
    Inherits ObjectReaderAttribute

    ''' <summary>
    ''' Creates a <see cref="ObjectXmlReaderAttribute"/> associated to a specified type.
    ''' </summary>
    ''' <param name="readerType">
    ''' A <see cref="Xml.ObjectXmlReader"/>.
    ''' The type of reader to use to read an instance of the associated type from XML.
    ''' Can be set to null if no reader should be associated to the object type.
    ''' </param>
    Public Sub New(ByVal readerType As Type)
      MyBase.New(readerType)
      ' Nothing is allowed and means the object type has no XML reader.
      If readerType IsNot Nothing AndAlso Not GetType(ObjectXmlReader).IsAssignableFrom(readerType) Then Throw New ArgumentException(String.Format("{0} does not inherit from {1}", readerType.FullName, "ObjectXmlReader"), NameOf(readerType))
    End Sub

  End Class

End Namespace
