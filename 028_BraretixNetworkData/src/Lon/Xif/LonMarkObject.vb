' Models one object in an XIF file: its indexes and names, and the lists of network variables and
' configuration properties that belong to it. Assigning TypeIndex searches the DRF profile files
' for the object type's principal network variable. It tries the file's own program ID first, then
' the generic profiles. AddNetworkVariable numbers each added variable and compares it with that
' principal. On a match it flags the variable and makes it the Parent of the object's
' configuration properties, so TypeIndex must be set before variables are added.
Imports Braretix.Network.Data.Lon.Drf
Namespace Lon.Xif
Public Class LonMarkObject

    Public ReadOnly Property File As XifFile
        Get
            Return m_File
        End Get
    End Property

    Private m_Index As Integer
    Private m_TypeIndex As Integer
    Private m_ProgrammaticName As String
    Private m_Name As String
    ''' <summary>
    ''' Both lists are handed out by reference through read-only properties, so callers can add to
    ''' them directly; only AddNetworkVariable also assigns the member index and checks for the
    ''' principal variable.
    ''' </summary>
    Private m_ConfigurationProperties As New List(Of ConfigurationProperty)
    Private m_NetworkVariables As New List(Of NetworkVariable)

    Private m_File As XifFile
    Private m_PrincipalNetworkVariable As ProfileNetworkVariable
    ''' <summary>
    ''' True only when the principal variable came from the profiles for the file's own program ID;
    ''' a match found through the generic fallback leaves it False, and a variable is flagged
    ''' principal only if its ManufacturerAssigned equals this value.
    ''' </summary>
    Private m_ManufacturerAssigned As Boolean = False
    Private m_Dimension As Integer = 1
    Private m_ArrayNumber As Integer = 0

    Private m_SortValue As String
    Private m_SortKey As String = "0"
    Private m_FptChecked As Integer

    Public Property FptChecked As Integer
        Get
            Return m_FptChecked
        End Get
        Set(ByVal value As Integer)
            m_FptChecked = value
        End Set
    End Property

    Friend Property SortKey As String
        Get
            Return Me.m_SortKey
        End Get
        Set(ByVal value As String)
            Me.m_SortKey = value
        End Set
    End Property

    Friend Property SortValue As String
        Get
            Return Me.m_SortValue
        End Get
        Set(ByVal value As String)
            Me.m_SortValue = value
        End Set
    End Property

    Friend Property Dimension As Integer
        Get
            Return m_Dimension
        End Get
        Set(ByVal value As Integer)
            m_Dimension = value
        End Set
    End Property

    Friend Property ArrayNumber As Integer
        Get
            Return m_ArrayNumber
        End Get
        Set(ByVal value As Integer)
            m_ArrayNumber = value
        End Set
    End Property

    Friend Property PrincipalNetworkVariable As ProfileNetworkVariable
        Get
            Return m_PrincipalNetworkVariable
        End Get
        Set(value As ProfileNetworkVariable)
            m_PrincipalNetworkVariable = value
        End Set
    End Property

    Public ReadOnly Property NetworkVariables As List(Of NetworkVariable)
        Get
            Return m_NetworkVariables
        End Get
    End Property

    Public ReadOnly Property ConfigurationProperties As List(Of ConfigurationProperty)
        Get
            Return m_ConfigurationProperties
        End Get
    End Property

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property ProgrammaticName As String
        Get
            Return m_ProgrammaticName
        End Get
        Set(value As String)
            m_ProgrammaticName = value
        End Set
    End Property

    Public Property Index As Integer
        Get
            Return m_Index
        End Get
        Friend Set(value As Integer)
            ' The new number is copied into LonMarkObjectNumber of the variables already in the
            ' list; AddNetworkVariable does not set that field on variables added afterwards.
            m_Index = value

            'Update child elements
            UpdateNvLonMarkMemberIndex()
        End Set
    End Property

    Public Property TypeIndex As Integer
        Get
            Return m_TypeIndex
        End Get
        Set(value As Integer)
            m_TypeIndex = value
            ' Only this setter runs the profile lookup; the constructor writes m_TypeIndex
            ' directly, so PrincipalNetworkVariable stays Nothing until TypeIndex is assigned
            ' again.
            SetPrincipalNetworkVariable(value)
        End Set
    End Property

    Public Sub New(file As XifFile, index As Integer, typeIndex As Integer)
        m_File = file
        m_Index = index
        m_TypeIndex = typeIndex
    End Sub

    Private Sub SetPrincipalNetworkVariable(value As Integer)
        ' A negative type index returns without a lookup and leaves any earlier principal variable
        ' and flag unchanged; any exception during lookup is swallowed below.
        If value < 0 Then Return

        Try
            PrincipalNetworkVariable = GetPrincipalNetworkVariable(File.ProgramId, value)
            m_ManufacturerAssigned = PrincipalNetworkVariable IsNot Nothing

            ' The generic profiles are searched only when the file's own profiles gave nothing and
            ' the type index is not a manufacturer one; a hit here still leaves
            ' m_ManufacturerAssigned False.
            If (Not m_ManufacturerAssigned) AndAlso (Not ProfileLonMarkObject.IsManufacturerTypeIndex(Me.TypeIndex)) Then
                PrincipalNetworkVariable = GetPrincipalNetworkVariable(ProgramIdInfo.Empty, value)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SetPrincipalNetworkVariable(nv As NetworkVariable)
        If PrincipalNetworkVariable Is Nothing Then Return

        ' Both the LonMark member number and the manufacturer-assigned flag must agree, so a
        ' standard variable and a manufacturer variable with the same member number are not
        ' confused.
        If PrincipalNetworkVariable.MemberNumber = nv.LonMarkMemberNumber AndAlso m_ManufacturerAssigned = nv.ManufacturerAssigned Then
            nv.Principal = True
            UpdateInheritedConfigurationProperties(nv)
        End If
    End Sub

    Public Function GetPrincipalNetworkVariable(programId As ProgramIdInfo, typeIndex As Integer) As ProfileNetworkVariable
        ' The first profile file that yields a positive principal index decides the result; files
        ' that throw, for example when they have no entry for this type index, are skipped.
        Dim profileFiles = DrfManager.GetAllFiles(Of ProfileFile)(programId, True)

        For Each profileFile In profileFiles
            Try
                Dim profileLonMarkObject = profileFile.LonMarkObjects(typeIndex)
                Dim index = profileLonMarkObject.PrincipalNetworkVariableIndex

                ' An index of 0 or below counts as no principal variable, and the search moves on
                ' to the next file.
                If index > 0 Then
                    Return profileLonMarkObject.GetEntityFromQuery(String.Format("NetworkVariables:Index={0}", index))
                End If
            Catch ex As Exception

            End Try
        Next

        Return Nothing
    End Function

    Friend Sub AddNetworkVariable(nv As NetworkVariable)
        ' The member index is the list count before the add, so the first variable gets 0, the
        ' second 1, and so on.
        nv.LonMarkMemberIndex = Me.NetworkVariables.Count
        Me.NetworkVariables.Add(nv)

        'Set principal network variable
        SetPrincipalNetworkVariable(nv)
    End Sub

    Private Sub UpdateInheritedConfigurationProperties(nv As NetworkVariable)
        For Each config In ConfigurationProperties
            ' Only configuration properties already in the list get this Parent; ones added after
            ' the principal variable keep whatever Parent they had.
            config.Parent = nv
        Next
    End Sub

    Private Sub UpdateNvLonMarkMemberIndex()
        For Each nv In NetworkVariables
            nv.LonMarkObjectNumber = Index
        Next
    End Sub

    Public Overrides Function ToString() As String
        ' For a programmatic name "nodeObject", type index 0 and index 2 this gives
        ' "ProgrammaticName:nodeObject-TypeIndex:0-Index:2".
        Return String.Format("ProgrammaticName:{0}-TypeIndex:{1}-Index:{2}", ProgrammaticName, TypeIndex.ToString, Index.ToString)
    End Function
End Class
End Namespace
