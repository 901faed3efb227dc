' Holds one named property with an arbitrary value for serialization through SerializableObject;
' the name is fixed by the constructors, while Value stays writable afterwards.
Imports Braretix.Shared.Serialization

<Serializable()> _
Public Class CustomPropertyInfo
    Inherits SerializableObject

    <XmlElementName("Name")> _
    Private m_Name As String
    Public ReadOnly Property Name() As String
        Get
            Return Me.m_Name
        End Get
    End Property

    <XmlElementName("Value")> _
    Private m_Value As Object
    Public Property Value() As Object
        Get
            Return Me.m_Value
        End Get
        Set(ByVal value As Object)
            Me.m_Value = value
        End Set
    End Property

    Protected Overrides ReadOnly Property DeserializeAtConstruction() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The value starts as Nothing.
    ''' </summary>
    Public Sub New(ByVal name As String)
        Me.New(name, Nothing)
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Object)
        Me.m_Name = name
        Me.m_Value = value
    End Sub

    ''' <summary>
    ''' Deserialization constructor; all restoring of state is left to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
