' Reads one class-instance node. The constructor takes the reference id from the id attribute and
' resolves the type, closing generic types from the gns and gt attributes. Member data is either
' copied straight into the instance or, for ISerializable types and types with a surrogate, kept
' so the reader's manager can complete the object. Register hands the object and its id to that
' manager once, registering SOAP-embedded class children first.
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Runtime.Remoting.Metadata
Imports Braretix.Shared.Serialization

Namespace Serialization.Xml

  Public Class ClassObjectReadInfo
    Inherits ComplexObjectReadInfo

    Private m_ReferenceId As Long
    Private m_SoapTypeEmbedded As Boolean
    Private m_IsRegistered As Boolean

    Private Property Info As SerializationInfo
    Private Property IsRegistered As Boolean

    Public ReadOnly Property ReferenceId As Long
      Get
        Return m_ReferenceId
      End Get
    End Property

    Public ReadOnly Property SoapTypeEmbedded As Boolean
      Get
        Return m_SoapTypeEmbedded
      End Get
    End Property

    Public Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement)
      MyBase.New(reader, node)

      m_ReferenceId = CLng(node.Attributes("id").Value)
      m_Type = reader.GetObjectTypeForNode(node)

      ' generic type check
      CheckGenericType(reader, node)
    End Sub

    Protected Overrides Sub ReadFromSerializationInfo(ByVal reader As ObjectReader, ByVal info As SerializationInfo)
      ' For objects the manager must rebuild itself, the info is only kept here. Register passes
      ' it along later, and a non-null Info is what selects that RegisterObject overload.
      If IsSpecialObject(reader) Then
        Me.Info = info
      Else
        SerializableObject.DeserializeObject(InternalObject, info)
      End If

      ' SoapTypeAttribute already set?
      SetSoapAttribute()
    End Sub

    Private Function IsSpecialObject(ByVal reader As ObjectReader) As Boolean
      Dim surrogate As ISerializationSurrogate
      Dim parentSurrogate As ISurrogateSelector = Nothing

      If TypeOf InternalObject Is ISerializable Then
        Return True
      ElseIf reader.SurrogateSelector Is Nothing Then
        Return False
      End If


      ' Only whether a surrogate exists matters; the selector it came from is ignored.
      surrogate = reader.SurrogateSelector.GetSurrogate(Me.Type, reader.Context, parentSurrogate)

      Return surrogate IsNot Nothing
    End Function

    Public Sub Register(ByVal reader As ObjectReader)
      ' Makes repeated calls harmless: the object and its embedded children are handed to the
      ' manager only once.
      If Me.IsRegistered Then
        ' nothing more to do, already registred
        Exit Sub
      End If

      For Each child As KeyValuePair(Of String, ObjectReadInfo) In Children
        If TypeOf child.Value Is ClassObjectReadInfo Then
          If CType(child.Value, ClassObjectReadInfo).SoapTypeEmbedded Then
            CType(child.Value, ClassObjectReadInfo).Register(reader)
          End If
        End If
      Next

      If Me.Info IsNot Nothing Then
        reader.Manager.RegisterObject(InternalObject, ReferenceId, Info)
      Else
        reader.Manager.RegisterObject(InternalObject, ReferenceId)
      End If

      Me.IsRegistered = True
    End Sub

    Private Sub SetSoapAttribute()
      Dim attributes() As Object

      ' Only attributes declared on the runtime type itself count, and a single one with Embedded
      ' set marks this object as embedded.
      attributes = InternalObject.GetType.GetCustomAttributes(GetType(SoapTypeAttribute), False)

      For i As Integer = 0 To attributes.Length - 1
        Dim attribute As SoapTypeAttribute

        attribute = CType(attributes(i), SoapTypeAttribute)
        If attribute.Embedded Then
          Me.m_SoapTypeEmbedded = True
          Return
        End If
      Next
    End Sub

    Private Sub CheckGenericType(ByVal reader As ObjectReader, ByVal node As XmlElement)
      ' generic support
      If node.HasAttribute("gns") And node.HasAttribute("gt") Then
        ' gns and gt are parallel comma-separated lists with one entry per generic argument. Each
        ' pair, an integer and a type name, is resolved through reader.GetObjectType, so gns "0,1"
        ' with gt "A,B" closes the type over two arguments.
        Dim namespaces() As String
        Dim generics() As String
        Dim generictypes As List(Of Type)

        ' retrieve various info
        namespaces = node.Attributes("gns").Value.Split(","c)
        generics = node.Attributes("gt").Value.Split(","c)
        generictypes = New List(Of Type)

        'build type
        For i As Integer = 0 To namespaces.Length - 1
          generictypes.Add(reader.GetObjectType(CInt(namespaces(i)), generics(i)))
        Next

        m_Type = m_Type.MakeGenericType(generictypes.ToArray)
      End If
    End Sub

  End Class

End Namespace
