' Pairs a name with an index, and each one is a QueryIdentifierInfo with its own value and
' representation mode. These are the values that QueryFormatingHelper.FormatIdentifier and
' FormatIndexer take. The name and the index can use different modes, for example a strong name
' with a weak, quoted index.
Namespace Queries

    Public Class QueryIndexedElementInfo
        Implements IQueryIndexedElementInfo

        Private m_Name As QueryIdentifierInfo
        Private m_Index As QueryIdentifierInfo

        ''' <summary>
        ''' Builds both identifiers from raw strings and their modes.
        ''' </summary>
        Public Sub New(name As String, nameRepresentation As QueryRepresentation, index As String, indexRepresentation As QueryRepresentation)
            m_Name = New QueryIdentifierInfo(name, nameRepresentation)
            m_Index = New QueryIdentifierInfo(index, indexRepresentation)
        End Sub

        ''' <summary>
        ''' Stores the given identifiers as they are, without copying or checking them.
        ''' </summary>
        Public Sub New(name As QueryIdentifierInfo, index As QueryIdentifierInfo)
            m_Name = name
            m_Index = index
        End Sub

        Public ReadOnly Property Name() As QueryIdentifierInfo Implements IQueryElementInfo.Name
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property Index() As QueryIdentifierInfo Implements IQueryIndexedElementInfo.Index
            Get
                Return m_Index
            End Get
        End Property

    End Class

End Namespace
