' Exposes the enumerations defined in DRF type files as a read-only set of groups, one group per
' type file. On first access to Instance, the constructor asks DrfManager for every TypeFile and
' builds an Enumeration for each enumeration in each file, with fixed-value members and a key made
' from the file name and enumeration name. Each Enumeration keeps its source EnumerationInfo as
' its Tag, so callers can map back from a key to the DRF data. The GetEnumeration and
' GetEnumerationFormat overloads resolve DRF info through DrfManager, rebuild the same key and
' look it up in the loaded set. Enumerations and groups are stamped with this manager when they
' are inserted.
Imports System.IO
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Shapes.Blocks.Basic.Text.Specialized
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.FileIO

Namespace CustomEnumerations.Lon

    Public Class DrfEnumerationManager

        Implements IEnumerationManager

#Region " CONSTANTS AND FIELDS "

        ''' <summary>
        ''' Stored with the enumeration key in each EnumFormat that the GetEnumerationFormat
        ''' overloads return.
        ''' </summary>
        Public Const Key = "DE"

#End Region

#Region " PROPERTIES "

        Public ReadOnly Property Enumerations As EnumerationCollection Implements IEnumerationContainer.Enumerations
            Get
                Return Me.m_Enumerations
            End Get
        End Property
        Private WithEvents m_Enumerations As EnumerationCollection

        Public ReadOnly Property Groups As EnumerationGroupCollection Implements IEnumerationContainer.Groups
            Get
                Return Me.m_Groups
            End Get
        End Property
        Private WithEvents m_Groups As EnumerationGroupCollection

#End Region

#Region " SHARED PROPERTIES "

        ''' <summary>
        ''' Created on first access; the constructor loads all type files at that point, and nothing
        ''' reloads them later.
        ''' </summary>
        Public Shared ReadOnly Property Instance As DrfEnumerationManager

            Get
                If _Instance Is Nothing Then
                    _Instance = New DrfEnumerationManager()
                End If
                Return _Instance
            End Get

        End Property
        Private Shared _Instance As DrfEnumerationManager

#End Region

#Region " INTERFACE PROPERTIES "

#Region " INTERNAL OPTIONS PROPERTIES "

        Public ReadOnly Property IsReadOnly As Boolean Implements IEnumerationManager.IsReadOnly
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ManagerName As String Implements IEnumerationManager.ManagerName
            Get
                Return "LonMark Drf Enumerations"
            End Get
        End Property

        Public ReadOnly Property ManagerKey As String Implements IEnumerationManager.ManagerKey
            Get
                Return Key
            End Get
        End Property

        Public ReadOnly Property SupportsGroups As Boolean Implements IEnumerationManager.SupportsGroups
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' False because loading creates only FixedValueEnumerationMember instances.
        ''' </summary>
        Public ReadOnly Property SupportsRangeMembers As Boolean Implements IEnumerationManager.SupportsRangeMembers
            Get
                Return False
            End Get
        End Property

#End Region

#Region " CREATION RESTRICTION PROPERTIES "

        ''' <summary>
        ''' Member values are limited to the Short range, -32768 to 32767.
        ''' </summary>
        Public ReadOnly Property MinValue As Double Implements IEnumerationManager.MinValue
            Get
                Return Short.MinValue
            End Get
        End Property

        Public ReadOnly Property MaxValue As Double Implements IEnumerationManager.MaxValue
            Get
                Return Short.MaxValue
            End Get
        End Property

        Private ReadOnly Property MaximumMemberNameLength As Integer Implements IEnumerationManager.MaximumMemberNameLength
            Get
                Return Int32.MaxValue
            End Get
        End Property

        Public ReadOnly Property MemberValuesMustBeConsecutive As Boolean Implements IEnumerationManager.MemberValuesMustBeConsecutive

            Get
                Return False
            End Get

        End Property

#End Region

#Region " CREATION OPTIONS PROPERTIES "

        Public ReadOnly Property GeneratesEnumerationKeys As Boolean Implements IEnumerationManager.GeneratesEnumerationKeys
            Get
                Return False
            End Get
        End Property

#End Region

#Region " STATE PROPERTIES "

        Public ReadOnly Property HasChanges As Boolean Implements IEnumerationManager.HasChanges
            Get
                Return False
            End Get
        End Property

#End Region

#End Region

#Region " CONSTUCTOR "

        ''' <summary>
        ''' The collections are created before LoadEnumerations so that the WithEvents Inserted
        ''' handlers attach to the instances being filled.
        ''' </summary>
        Private Sub New()
            Me.m_Enumerations = New EnumerationCollection()
            Me.m_Groups = New EnumerationGroupCollection()
            Me.LoadEnumerations()
        End Sub

#End Region

#Region " LOADING "

        ''' <summary>
        ''' Clears both collections and then builds one group per type file, so after loading the
        ''' top-level Enumerations list stays empty and every enumeration sits inside a group.
        ''' </summary>
        Private Sub LoadEnumerations()

            Me.Enumerations.Clear()
            Me.Groups.Clear()


            For Each drfTypeFile As TypeFile In DrfManager.GetAllFiles(Of TypeFile)(False)

                ' The group name is the file name without its directory.
                Dim fileGroup As New EnumerationGroup(Path.GetFileName(drfTypeFile.Name))
                For Each pair As KeyValuePair(Of Integer, EnumerationInfo) In drfTypeFile.GetAllEnumerations()
                    Dim enumInfo As EnumerationInfo = pair.Value
                    Dim enumeration As New Enumeration(enumInfo.EnumName)
                    ' The source EnumerationInfo is kept as the Tag, which GetEnumerationInfo
                    ' later casts back.
                    enumeration.SetTag(enumInfo)
                    ' Dots in the file name become underscores, so the first dot in the key
                    ' separates file from enumeration; for example, file "types.typ" with
                    ' enumeration "mode_t" gives "types_typ.mode_t". Files with the same name in
                    ' different folders give the same key, and a lookup returns the first one
                    ' loaded.
                    enumeration.Key = (Path.GetFileName(drfTypeFile.Name).Replace(".", "_") & "." & enumInfo.EnumName)
                    For Each memberPair As KeyValuePair(Of Integer, EnumMemberInfo) In enumInfo.Members
                        ' Each member's display name is the friendly name and its value is the
                        ' member index.
                        enumeration.Members.Add(New FixedValueEnumerationMember(memberPair.Value.FriendlyMemberName, memberPair.Value.MemberIndex))
                    Next
                    fileGroup.Enumerations.Add(enumeration)
                Next


                ' The group is added only after it is filled, so the m_Groups Inserted handler
                ' calls SetManager(Me), which also stamps the enumerations added while the group
                ' had no manager.
                Me.m_Groups.Add(fileGroup)


            Next

        End Sub

#End Region

#Region " PUBLIC FUNCTIONS "

        ''' <summary>
        ''' Always throws, which matches GeneratesEnumerationKeys returning False.
        ''' </summary>
        Public Function GenerateEnumerationKey() As String Implements IEnumerationManager.GenerateEnumerationKey

            Throw New Exception("Key generation is not applicable to Drf enmumeration manager")

        End Function
        ''' <summary>
        ''' The top-level list is searched first, but LoadEnumerations leaves it empty, so keys are
        ''' normally found through the group search.
        ''' </summary>
        Public Function GetEnumerationFromKey(ByVal key As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromKey

            Dim enumeration As Enumeration = Me.m_Enumerations(key)
            If enumeration IsNot Nothing Then Return enumeration

            Return Me.m_Groups.GetEnumerationFromKey(key)

        End Function

        Public Function GetEnumerationFromName(ByVal name As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromName

            Dim enumeration As Enumeration = Me.m_Enumerations.GetEnumerationFromName(name)
            If enumeration IsNot Nothing Then Return enumeration

            Return Me.m_Groups.GetEnumerationFromName(name)

        End Function

        Public Function GetEnumerationFromMembers(ByVal members As List(Of EnumMemberLookupInfo), ByVal exactMembers As Boolean) As Enumeration Implements IEnumerationManager.GetEnumerationFromMembers

            Dim enumeration As Enumeration = Me.m_Enumerations.GetEnumerationFromMembers(members, exactMembers)
            If enumeration IsNot Nothing Then Return enumeration

            Return Me.m_Groups.GetEnumerationFromMembers(members, exactMembers)

        End Function

        ''' <summary>
        ''' Returns Nothing when DrfManager has no info for the scope, program ID and index, or when
        ''' the rebuilt key is not among the enumerations loaded at construction.
        ''' </summary>
        Public Function GetEnumeration(ByVal scope As FileScope, ByVal programId As Braretix.Network.Data.Lon.ProgramIdInfo, ByVal enumIndex As Integer) As Enumeration

            Dim drfEnumInfo As EnumerationInfo = DrfManager.GetEnumerationInfo(scope, programId, enumIndex)
            If drfEnumInfo Is Nothing Then Return Nothing

            Dim enumKey As String = Path.GetFileName(drfEnumInfo.TypeFile.Name).Replace(".", "_")
            enumKey &= "." & drfEnumInfo.EnumName
            Return Me.GetEnumerationFromKey(enumKey)
        End Function

        ''' <summary>
        ''' Rebuilds the key the same way LoadEnumerations did, so any EnumerationInfo from a loaded
        ''' type file maps back to its Enumeration.
        ''' </summary>
        Public Function GetEnumeration(ByVal enumInfo As EnumerationInfo) As Enumeration
            Dim enumKey As String = Path.GetFileName(enumInfo.TypeFile.Name).Replace(".", "_")
            enumKey &= "." & enumInfo.EnumName
            Return Me.GetEnumerationFromKey(enumKey)
        End Function

        ''' <summary>
        ''' Depends on every enumeration built by LoadEnumerations carrying its EnumerationInfo as
        ''' Tag. An unknown key gives Nothing.
        ''' </summary>
        Public Function GetEnumerationInfo(ByVal enumKey As String) As EnumerationInfo

            Dim enumeration As Enumeration = Me.GetEnumerationFromKey(enumKey)
            If enumeration Is Nothing Then Return Nothing

            Return DirectCast(enumeration.Tag, EnumerationInfo)

        End Function


        ''' <summary>
        ''' Returns an EnumFormat only when the DRF info exists and its rebuilt key matches a loaded
        ''' enumeration; otherwise it returns Nothing.
        ''' </summary>
        Public Function GetEnumerationFormat(ByVal scope As FileScope, ByVal programId As Braretix.Network.Data.Lon.ProgramIdInfo, ByVal enumIndex As Integer) As EnumFormat

            Dim drfEnumInfo As EnumerationInfo = DrfManager.GetEnumerationInfo(scope, programId, enumIndex)
            If drfEnumInfo Is Nothing Then Return Nothing

            'created enumeration key from enumInfo
            Dim enumKey As String = Path.GetFileName(drfEnumInfo.TypeFile.Name).Replace(".", "_")
            enumKey &= "." & drfEnumInfo.EnumName

            Dim enumeration As Enumeration = Me.GetEnumerationFromKey(enumKey)
            If enumeration Is Nothing Then Return Nothing

            Return New EnumFormat(Me.ManagerKey, enumKey)

        End Function

        ''' <summary>
        ''' Same as the index-based overload, except that the DRF enumeration is found by name.
        ''' </summary>
        Public Function GetEnumerationFormat(scope As FileScope, programId As ProgramIdInfo, enumName As String) As EnumFormat

            Dim drfEnumInfo As EnumerationInfo = DrfManager.GetEnumerationInfo(scope, programId, enumName)
            If drfEnumInfo Is Nothing Then Return Nothing

            'created enumeration key from enumInfo
            Dim enumKey As String = Path.GetFileName(drfEnumInfo.TypeFile.Name).Replace(".", "_")
            enumKey &= "." & drfEnumInfo.EnumName

            Dim enumeration As Enumeration = Me.GetEnumerationFromKey(enumKey)
            If enumeration Is Nothing Then Return Nothing

            Return New EnumFormat(Me.ManagerKey, enumKey)

        End Function

#End Region

#Region " INTERFACE SUBROUTINES "

#Region " INTERNAL OPTIONS SUBROUTINES "

        ''' <summary>
        ''' Left empty, consistent with IsReadOnly returning True and HasChanges returning False.
        ''' </summary>
        Public Sub BackupState() Implements IEnumerationManager.BackupState


        End Sub

        Public Sub RestoreState() Implements IEnumerationManager.RestoreState


        End Sub

        Public Sub SaveState() Implements IEnumerationManager.SaveState


        End Sub

#End Region


#End Region

#Region " EVENT HANDLERS "

        ''' <summary>
        ''' Gives each inserted enumeration or group this manager; groups then pass it on to their
        ''' contents through SetManager.
        ''' </summary>
        Private Sub OnEnumerationInserted(ByVal sender As Object, ByVal e As  _
            PowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Inserted

            e.Element.SetManager(Me)

        End Sub

        Private Sub OnEnumerationGroupInserted(ByVal sender As Object, ByVal e As  _
            PowerListEventArgs(Of EnumerationGroup)) Handles m_Groups.Inserted

            e.Element.SetManager(Me)

        End Sub

#End Region

    End Class

End Namespace
