Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Xml

Namespace Serialization.Xml
    ''' <summary>
    ''' Base of the readers of one XML node; Type is the type the node names (for arrays, the
    ''' element type), or Nothing when the node carries none.
    ''' </summary>
    Public MustInherit Class ObjectReadInfo

        Protected m_Type As Type

        Public ReadOnly Property Type As Type
            Get
                Return m_Type
            End Get
        End Property

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement)
            If node.HasAttribute("ns") AndAlso node.HasAttribute("et") Then
                m_Type = reader.GetFullObjectTypeForNode(node)
            End If
        End Sub

        Public MustOverride Function Read(ByVal reader As ObjectReader) As Object

    End Class

    ''' <summary>
    ''' A null value.
    ''' </summary>
    Public Class NullReferenceObjectReadInfo
        Inherits ObjectReadInfo

        Public Overrides Function Read(ByVal reader As ObjectReader) As Object
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' A reference to a class element by its id.
    ''' </summary>
    Public Class ReferenceObjectReadInfo
        Inherits ObjectReadInfo

        Private m_ReferenceId As Long

        Public Sub New(ByVal referenceId As Long)
            m_ReferenceId = referenceId
        End Sub

        Public Overrides Function Read(ByVal reader As ObjectReader) As Object
            Return reader.GetClassObject(m_ReferenceId)
        End Function

    End Class

    ''' <summary>
    ''' A simple value written as invariant text, inline or in an outer entry. Without a known type
    ''' the text itself is returned and the SerializationInfo converter turns it into the type the
    ''' object asks for.
    ''' </summary>
    Public Class PrimitiveObjectReadInfo
        Inherits ObjectReadInfo

        Private m_Text As String

        Public Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement, ByVal context As ArrayContext)
            MyBase.New(reader, node)
            If m_Type Is Nothing AndAlso context IsNot Nothing AndAlso context.IsArrayTyped Then m_Type = context.ArrayType

            If node.HasAttribute("include") Then
                ' Written by a StreamWriter in UTF-8 with a byte-order mark.
                Using sr As New StreamReader(New MemoryStream(reader.ReadOuterEntry(node.GetAttribute("include"))), Encoding.UTF8, True)
                    m_Text = sr.ReadToEnd()
                End Using
            Else
                m_Text = node.InnerText
            End If
        End Sub

        Public Overrides Function Read(ByVal reader As ObjectReader) As Object
            If m_Type Is Nothing OrElse m_Type Is GetType(String) OrElse m_Type Is GetType(Object) Then Return m_Text
            If m_Type.IsEnum Then Return [Enum].ToObject(m_Type, Convert.ChangeType(m_Text, [Enum].GetUnderlyingType(m_Type), CultureInfo.InvariantCulture))
            If m_Type Is GetType(Date) Then Return Date.Parse(m_Text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
            If m_Type Is GetType(TimeSpan) Then Return TimeSpan.Parse(m_Text, CultureInfo.InvariantCulture)
            If m_Type Is GetType(Guid) Then Return New Guid(m_Text)
            Return Convert.ChangeType(m_Text, m_Type, CultureInfo.InvariantCulture)
        End Function

    End Class

    ''' <summary>
    ''' An enumeration value written as its integer.
    ''' </summary>
    Public Class EnumObjectReadInfo
        Inherits ObjectReadInfo

        Private m_Text As String

        Public Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement)
            MyBase.New(reader, node)
            m_Text = node.InnerText
        End Sub

        Public Overrides Function Read(ByVal reader As ObjectReader) As Object
            Return [Enum].ToObject(m_Type, Convert.ChangeType(m_Text, [Enum].GetUnderlyingType(m_Type), CultureInfo.InvariantCulture))
        End Function

    End Class

    ''' <summary>
    ''' A byte array, base64 text or the bytes of an outer entry (as="bin").
    ''' </summary>
    Public Class StreamObjectReadInfo
        Inherits ObjectReadInfo

        Private m_Node As XmlElement

        Public Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement)
            MyBase.New(reader, node)
            m_Node = node
        End Sub

        Public Overrides Function Read(ByVal reader As ObjectReader) As Object
            If m_Node.GetAttribute("as") = "bin" Then Return reader.ReadOuterEntry(m_Node.GetAttribute("include"))
            Return Convert.FromBase64String(m_Node.InnerText)
        End Function

    End Class
End Namespace
