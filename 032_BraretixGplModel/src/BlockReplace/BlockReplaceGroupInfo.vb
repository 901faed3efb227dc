Namespace BlockReplace
    ''' <summary>
    ''' This object stores the data of a group
    ''' </summary>
    Public Class BlockReplaceGroupInfo
        ''' <summary>
        ''' Exposed directly. The manager sorts it and removes unsupported elements in place.
        ''' </summary>
        Private m_Elements As New List(Of BlockReplaceElementInfo)

        ''' <summary>
        ''' Duplicates are kept. Each pair is symmetric once expanded by the manager.
        ''' </summary>
        Private m_EquivalentPortNamesPairs As New List(Of KeyValuePair(Of String, String))

        Private m_Name As String

        ''' <summary>
        ''' Gets the element list
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Elements As List(Of BlockReplaceElementInfo)
            Get
                Return m_Elements
            End Get
        End Property

        ''' <summary>
        ''' Gets the equivalent port names
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property EquivalentPortNamesPairs As List(Of KeyValuePair(Of String, String))
            Get
                Return m_EquivalentPortNamesPairs
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the group name
        ''' </summary>
        ''' <returns></returns>
        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance
        ''' </summary>
        ''' <param name="name"></param>
        Public Sub New(name As String)
            ' Stored with its casing. The manager keys groups by the lowercased name.
            m_Name = name
        End Sub

        ''' <summary>
        ''' Retrieve the element with the given type
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        Public Function GetElement(value As Type) As BlockReplaceElementInfo
            ' Exact type match only, so derived types do not match. Returns the first hit, or
            ' Nothing.
            For Each item In Elements
                If item.Type Is value Then
                    Return item
                End If
            Next
            Return Nothing
        End Function
    End Class
End Namespace
