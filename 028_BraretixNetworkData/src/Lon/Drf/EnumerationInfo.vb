' Describes an enumeration by its index within a type file, together with its members, and defines
' the member entry type. Members are loaded from the TypeFile on first access and cached, so
' building an EnumerationInfo performs no lookup. Member entries carry their enumeration's index
' and name. LocalizedName uses them to build a resource key and falls back to the raw member name
' when no translation exists.
Namespace Lon.Drf

    Public Class EnumerationInfo


#Region "Attributes"
        Private m_TypeFile As TypeFile
        Private m_EnumIndex As Integer
        Private m_EnumName As String = String.Empty
        ''' <summary>
        ''' Stays Nothing until Members is first read. The parameterless constructor sets it to an
        ''' empty dictionary, so that instance never consults a type file.
        ''' </summary>
        Private m_Members As Dictionary(Of Integer, EnumMemberInfo)

#End Region


#Region "Accessors"
        Public ReadOnly Property EnumIndex As Integer
            Get
                Return m_EnumIndex
            End Get
        End Property

        Public Overloads ReadOnly Property EnumName As String
            Get
                Return m_EnumName
            End Get
        End Property

        ''' <summary>
        ''' Loaded once and then cached. With the two-argument constructor, the lookup receives an
        ''' empty enumeration name.
        ''' </summary>
        Public ReadOnly Property Members As Dictionary(Of Integer, EnumMemberInfo)
            Get
                If m_Members Is Nothing Then
                    m_Members = m_TypeFile.GetEnumerationMembersByIndex(m_EnumIndex, m_EnumName)
                End If
                Return m_Members
            End Get
        End Property

        Public ReadOnly Property TypeFile As TypeFile
            Get
                Return m_TypeFile
            End Get
        End Property


#End Region

#Region "Constructors"

        Public Sub New(typeFile As TypeFile, enumIndex As Integer)
            m_EnumIndex = enumIndex
            m_TypeFile = typeFile
        End Sub
        Public Sub New(typeFile As TypeFile, enumIndex As Integer, enumName As String)
            m_TypeFile = typeFile
            m_EnumName = enumName
            m_EnumIndex = enumIndex
        End Sub

        Public Sub New()
            m_Members = New Dictionary(Of Integer, EnumMemberInfo)
            m_EnumName = String.Empty
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Scans the members linearly by key, which triggers loading if needed. Returns an empty
        ''' string when no member has that index.
        ''' </summary>
        Public Function GetMemberNameFromIndex(index As Integer) As String
            Dim count As Integer = 0
            For Each member In Members
                If member.Key = index Then Return member.Value.MemberName
                count += 1
            Next
            Return String.Empty
        End Function

        Public Overrides Function ToString() As String
            Return EnumName
        End Function
#End Region

    End Class

    Public Class EnumMemberInfo
#Region "Attributes"
        Private m_MemberIndex As Integer
        Private m_MemberName As String = String.Empty
        ''' <summary>
        ''' Nothing means no friendly name was set, in which case FriendlyMemberName falls back to
        ''' MemberName.
        ''' </summary>
        Private m_FriendlyMemberName As String
        Private m_EnumIndex As Integer
        Private m_EnumName As String = String.Empty
#End Region

#Region "Accessors"
        Public ReadOnly Property MemberIndex As Integer
            Get
                Return m_MemberIndex
            End Get
        End Property


        Public ReadOnly Property MemberName As String
            Get
                Return m_MemberName
            End Get
        End Property

        Public ReadOnly Property FriendlyMemberName As String
            Get
                If m_FriendlyMemberName Is Nothing Then
                    Return m_MemberName
                End If
                Return m_FriendlyMemberName
            End Get
        End Property

        ''' <summary>
        ''' The resource key is the lowercased enumeration name, three underscores, then the
        ''' lowercased member name, for example "color___red". A missing or empty resource falls
        ''' back to MemberName. ToString returns this value.
        ''' </summary>
        Public ReadOnly Property LocalizedName As String
            Get
                Dim value As String = My.Resources.DrfNames.ResourceManager.GetString(m_EnumName.ToLower & "___" & m_MemberName.ToLower())
                If String.IsNullOrEmpty(value) Then Return Me.MemberName
                Return value
            End Get
        End Property

        ''' <summary>
        ''' The setter is Friend, so only code in this assembly can reassign the member to another
        ''' enumeration.
        ''' </summary>
        Public Property EnumIndex As Integer
            Get
                Return m_EnumIndex
            End Get
            Friend Set(value As Integer)
                m_EnumIndex = value
            End Set
        End Property
        Public Property EnumName As String
            Get
                Return m_EnumName
            End Get
            Friend Set(value As String)
                m_EnumName = value
            End Set
        End Property

#End Region

#Region "Constructors"
        Public Sub New()

        End Sub
        Public Sub New(memberIndex As Integer, memberName As String)
            MyBase.New()
            m_MemberIndex = memberIndex
            m_MemberName = memberName
        End Sub


        Friend Sub New(enumIndex As Integer, enumName As String, memberIndex As Integer, memberName As String)
            MyBase.New()
            m_EnumIndex = enumIndex
            m_EnumName = enumName
            m_MemberIndex = memberIndex
            m_MemberName = memberName
        End Sub


#End Region

#Region "Methods"
        Public Overrides Function ToString() As String
            Return LocalizedName
        End Function

        ''' <summary>
        ''' Passing Nothing restores the fallback to MemberName.
        ''' </summary>
        Friend Sub SetFriendlyMemberName(name As String)
            m_FriendlyMemberName = name
        End Sub
#End Region

    End Class

End Namespace
