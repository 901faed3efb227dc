' Loads a block whose type is unavailable, so the rest of a project can still be opened and saved.
' The deserialization constructor keeps the SerializationInfo it was given and takes the next
' MissingReferenceInfo from a shared queue. GetObjectData later writes the missing type's name,
' assembly and stored entries back out, so the block is saved under that type. Whatever fills the
' queue must enqueue entries in the same order in which these blocks are deserialized.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing

Namespace Shapes.Blocks
''' <summary>
''' This class represents a Block that is not available. It is used to read projects that were designed using blocks
''' that we no longer support or are missing from the current program.
''' </summary>
<Serializable()> _
Public Class UnknownBlock
    Inherits Block

#Region " Properties and fields "



    ''' <summary>
    ''' Name and Description are hidden from the property grid; their behaviour is unchanged.
    ''' </summary>
    <Browsable(False)>
    Public Overrides Property Name As String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property

    <Browsable(False)>
    Public Overrides Property Description As String
        Get
            Return MyBase.Description
        End Get
        Set(ByVal value As String)
            MyBase.Description = value
        End Set
    End Property

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Unknown"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage("Unknown")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Custom
        End Get
    End Property

    <NonSerialized()> Private m_ReferenceInfo As MissingReferenceInfo
    <NonSerialized()> Public m_OriginalSerializationInfo As SerializationInfo

    ' Holds a list of missing references that can be processed one by one as blocks are deserialized.
    <NonSerialized()> Public Shared _MissingRerences As New Queue(Of MissingReferenceInfo)

    ''' <summary>
    ''' Set only by the deserialization constructor. It stays Nothing for blocks built with the
    ''' default constructor or loaded while the queue was empty.
    ''' </summary>
    Friend ReadOnly Property ReferenceInfo() As MissingReferenceInfo
        Get
            Return m_ReferenceInfo

        End Get
    End Property

    Public Overrides ReadOnly Property RequiresAtLeastOneConnection As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Color As Color
        Get
            Return Drawing.Color.Red
        End Get
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' Creates a new instance of the UnknownBlock class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        m_OriginalSerializationInfo = info
        If UnknownBlock._MissingRerences.Count > 0 Then
            m_ReferenceInfo = UnknownBlock._MissingRerences.Dequeue()
        End If
    End Sub

    ''' <summary>
    ''' Throws instead of copying, so callers that duplicate shapes must expect
    ''' InvalidOperationException.
    ''' </summary>
    Public Overrides Function Clone() As Shape
        Throw New InvalidOperationException("This block cannot be copied since the source is unknown.")
    End Function

    ''' <summary>
    ''' Needs ReferenceInfo to be set, since the type's assembly and name come from it. The current
    ''' bounds are written first as "Left,Top,Right,Bottom", for example "10,20,106,60". The stored
    ''' "Bds" entry is skipped while all other stored entries are copied, so a moved block keeps its
    ''' new position and the name is not added twice, which SerializationInfo rejects.
    ''' </summary>
    Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        ' Re-generate the original serialization info.
        info.AssemblyName = m_ReferenceInfo.AssemblyName
        info.FullTypeName = m_ReferenceInfo.TypeName
        info.AddValue("Bds", String.Format("{0},{1},{2},{3}", Me.Bounds.Left, Me.Bounds.Top, Me.Bounds.Right, Me.Bounds.Bottom))

        If Not m_OriginalSerializationInfo Is Nothing Then
            Dim enumerator As SerializationInfoEnumerator = m_OriginalSerializationInfo.GetEnumerator
            While enumerator.MoveNext
                Dim entry As SerializationEntry = enumerator.Current
                If Not String.Equals(entry.Name, "Bds") Then
                    info.AddValue(entry.Name, entry.Value, entry.ObjectType)
                End If
            End While
        End If
    End Sub

#End Region

End Class
End Namespace
