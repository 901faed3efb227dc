' Holds the model's user-defined enumerations in an event-watched collection and exposes them
' through the IEnumerationManager contract, reporting a fixed set of capabilities such as range
' members and unbounded values. Handlers on the collection give newly created enumerations
' "CE"-prefixed keys, attach each inserted item to the manager, and relay additions, property
' changes and removals as this manager's own events. Callers edit inside a backup cycle:
' BackupState snapshots the collection, HasChanges compares serialized XML against that snapshot,
' and RestoreState or SaveState then drops it. Shared helpers locate and load ".enum" XML files
' under the user's documents folder without needing an instance.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports Braretix.Shared
Imports Braretix.Shared.Runtime

Namespace CustomEnumerations

    Public Class CustomEnumerationManager

        Implements IEnumerationManager
        Implements Properties.IBatchUpdatable
        Implements INotifyEnumerationsChanged


#Region " Constant "

        ''' <summary>
        ''' Last path segment appended by GetCustomEnumDirectoryPath.
        ''' </summary>
        Private Const CustomEnumFolderName As String = "Enumerations"

        ''' <summary>
        ''' Prefix of the keys assigned in OnEnumerationsInserting and FixEnumerationKeys, followed
        ''' directly by a number such as "CE5"; it is also returned as ManagerKey.
        ''' </summary>
        Public Const Key As String = "CE"


#End Region


#Region " Private member declarations "

        ''' <summary>
        ''' Snapshot taken by BackupState; Nothing means no edit session is open, and HasChanges
        ''' then reports False.
        ''' </summary>
        Private m_BackupEnumerations As EnumerationCollection
        ''' <summary>
        ''' Filled only when SupportsGroups is True, which it never is here, so it stays Nothing.
        ''' </summary>
        Private m_BackupGroups As EnumerationGroupCollection

        ''' <summary>
        ''' Declared WithEvents so the handlers in the Collection Events region follow whichever
        ''' collection is assigned here, including the one put back by RestoreState.
        ''' </summary>
        Private WithEvents m_Enumerations As EnumerationCollection
        Private m_Groups As New EnumerationGroupCollection

        ''' <summary>
        ''' This is a single flag, not a counter: nested BeginUpdate calls are ignored and the first
        ''' EndUpdate ends the batch.
        ''' </summary>
        Private m_InUpdate As Boolean

#End Region


#Region " Properties "

        Public ReadOnly Property Enumerations As EnumerationCollection Implements IEnumerationManager.Enumerations
            Get
                Return m_Enumerations
            End Get
        End Property
        Public ReadOnly Property Groups As EnumerationGroupCollection Implements IEnumerationManager.Groups
            Get
                Return m_Groups
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IEnumerationManager.IsReadOnly
            Get
                Return False
            End Get
        End Property


        Public ReadOnly Property ManagerName As String Implements IEnumerationManager.ManagerName
            Get
                Return "Custom Enumerations"
            End Get
        End Property
        Public ReadOnly Property ManagerKey As String Implements IEnumerationManager.ManagerKey
            Get
                Return CustomEnumerationManager.Key
            End Get
        End Property

        Public ReadOnly Property SupportsGroups As Boolean Implements IEnumerationManager.SupportsGroups
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property SupportsRangeMembers As Boolean Implements IEnumerationManager.SupportsRangeMembers
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property MinValue As Double Implements IEnumerationManager.MinValue
            Get
                Return Double.MinValue
            End Get
        End Property
        Public ReadOnly Property MaxValue As Double Implements IEnumerationManager.MaxValue
            Get
                Return Double.MaxValue
            End Get
        End Property

        ''' <summary>
        ''' The property is private but still reachable through the IEnumerationManager interface;
        ''' Integer.MaxValue means names have no length limit.
        ''' </summary>
        Private ReadOnly Property MaximumMemberNameLength As Integer _
            Implements IEnumerationManager.MaximumMemberNameLength
            Get
                Return Integer.MaxValue
            End Get
        End Property

        Public ReadOnly Property MemberValuesMustBeConsecutive As Boolean Implements IEnumerationManager.MemberValuesMustBeConsecutive
            Get
                Return False
            End Get
        End Property


        Public ReadOnly Property GeneratesEnumerationKeys As Boolean Implements IEnumerationManager.GeneratesEnumerationKeys
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property InUpdate As Boolean Implements Properties.IBatchUpdatable.InUpdate
            Get
                Return m_InUpdate
            End Get
        End Property

        Public ReadOnly Property HasChanges As Boolean Implements IEnumerationManager.HasChanges
            Get
                If m_BackupEnumerations Is Nothing Then
                    Return False
                Else
                    ' Each state is reduced to one string by joining every enumeration's
                    ' serialization XML in order, so reordering, adding or removing an enumeration
                    ' counts as a change, not only edits to content.
                    Dim backupState As String = String.Concat(m_BackupEnumerations.Select(Function(en As Enumeration) en.GetSerializationXml()))
                    Dim currentState As String = String.Concat(m_Enumerations.Select(Function(en As Enumeration) en.GetSerializationXml()))
                    Return currentState <> backupState
                End If
            End Get
        End Property


#End Region


#Region " Events "

        Public Event BatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs) Implements Properties.IBatchUpdatable.BatchUpdateStarted
        Public Event BatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs) Implements Properties.IBatchUpdatable.BatchUpdateFinished

        Public Event EnumerationAdded(ByVal sender As Object, ByVal e As EnumerationEventArgs) Implements INotifyEnumerationsChanged.EnumerationAdded
        Public Event EnumerationChanged(ByVal sender As Object, ByVal e As EnumerationEventArgs) Implements INotifyEnumerationsChanged.EnumerationChanged
        Public Event EnumerationRemoved(ByVal sender As Object, ByVal e As EnumerationEventArgs) Implements INotifyEnumerationsChanged.EnumerationRemoved

#End Region


#Region " Constructors "

        Public Sub New()
            m_Enumerations = New EnumerationCollection
        End Sub
        ''' <summary>
        ''' A Nothing argument fails the TypeOf test and is replaced by an empty collection, and the
        ''' collection is then pointed at this manager.
        ''' </summary>
        Public Sub New(ByVal enums As EnumerationCollection)
            m_Enumerations = enums
            If TypeOf (m_Enumerations) Is EnumerationCollection = False Then m_Enumerations = New EnumerationCollection
            m_Enumerations.SetManager(Me)
        End Sub

#End Region


#Region " Methods "

#Region " File system methods "


        ''' <summary>
        ''' Gets the path where custom enumeration files are saved.
        ''' </summary>
        ''' <returns>The directory path of custom enumeration files.</returns>
        Public Shared Function GetCustomEnumDirectoryPath() As String
            ' Builds <Personal folder>\<CompanyName>\<ApplicationName>\Enumerations; the directory
            ' is not created here.
            Return Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ApplicationInformation.CompanyName), ApplicationInformation.ApplicationName), CustomEnumFolderName)
        End Function

        ''' <summary>
        ''' Checks if a file exists at the path the custom enumeration SHOULD be located at (it doesn't assure you that custom enum will be successfully loaded.
        ''' </summary>
        ''' <param name="customEnum">The custom enum to check.</param>
        ''' <returns><c>True</c> if the file exists; <c>False</c> otherwise.</returns>
        Public Shared Function IsEnumFileExists(ByVal customEnum As Enumeration) As Boolean
            Return IsEnumFileExists(customEnum.Name)
        End Function

        ''' <summary>
        ''' Checks if a file exists at the path the custom enumeration SHOULD be located at (it doesn't assure you that custom enum will be successfully loaded).
        ''' </summary>
        ''' <param name="customEnumName">The custom enum to check.</param>
        ''' <returns><c>True</c> if the file exists; <c>False</c> otherwise.</returns>
        Public Shared Function IsEnumFileExists(ByVal customEnumName As String) As Boolean
            ' The file name is the enumeration name plus ".enum", so "Pumps" maps to "Pumps.enum"
            ' in that directory.
            Return File.Exists(Path.Combine(GetCustomEnumDirectoryPath(), String.Concat(customEnumName, ".enum")))
        End Function

        ''' <summary>
        ''' Parses the root Enumeration element of the given XML file. Any exception raised while
        ''' reading or building it is logged and Nothing is returned, so callers must check the
        ''' result.
        ''' </summary>
        Public Shared Function LoadEnumFile(ByVal fileName As String) As Enumeration

            Dim newEnum As Enumeration = Nothing

            Try
                Dim enumDoc As New XmlDocument()
                enumDoc.Load(fileName)

                Dim enumerationNode As XmlNode = enumDoc.SelectSingleNode("/Enumeration")
                newEnum = New Enumeration(enumerationNode)

                ' Set enum name from file name if not specified in enum
                If String.IsNullOrEmpty(newEnum.Name) Then
                    ' A file such as "...\Pumps.enum" with no name inside yields the name "Pumps".
                    newEnum.Name = Path.GetFileNameWithoutExtension(fileName)
                End If

            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to load custom enumeration file """ & fileName & """. The error was: ")
            End Try

            Return newEnum

        End Function


#End Region


#Region " Enumeration name "

        Public Function GenerateEnumerationName() As String
            Return GenerateEnumerationName("Enumeration")
        End Function
        Public Function GenerateEnumerationName(ByVal prefix As String) As String
            ' Numbering starts after the current count. With three enumerations the first
            ' candidate is "Enumeration 4", and the loop counts up until the name is not in use.
            Dim i As Integer = Enumerations.Count + 1
            Dim newName = FormatEnumerationName(prefix, i)

            Dim tmpName As String = newName

            While EnumerationNameExists(tmpName)
                i += 1
                tmpName = FormatEnumerationName(prefix, i)
            End While

            Return tmpName
        End Function

        Private Function FormatEnumerationName(ByVal prefix As String, ByVal suffix As Integer) As String
            Return prefix & " " & suffix
        End Function

        Public Function EnumerationNameExists(ByVal name As String) As Boolean
            ' The comparison is StringComparison.InvariantCulture, which is case-sensitive, so
            ' "pumps" and "Pumps" count as different names.
            Return Enumerations.GetEnumerationFromName(name, StringComparison.InvariantCulture) IsNot Nothing
        End Function

#End Region


#Region " Enumeration Key "

        Public Function GenerateEnumerationKey() As String Implements IEnumerationManager.GenerateEnumerationKey
            Dim prefix As String = "Enumeration"
            ' Unlike names, keys start at the current count: with two enumerations the first
            ' candidate is "Enumeration 2".
            Dim i As Integer = m_Enumerations.Count
            Dim newKey = FormatEnumerationKey(prefix, i)

            While EnumerationKeyExists(newKey)
                i += 1
                newKey = FormatEnumerationKey(prefix, i)
            End While

            Return newKey
        End Function

        Private Function FormatEnumerationKey(ByVal prefix As String, ByVal suffix As Integer) As String
            Return prefix & " " & suffix
        End Function
        Private Function EnumerationKeyExists(ByVal key As String) As Boolean
            ' Linear scan using the default, ordinal and case-sensitive String.Equals.
            For Each [enum] As Enumeration In m_Enumerations
                If [enum].Key.Equals(key) Then Return True
            Next

            Return False
        End Function

#End Region


#Region " Enumeration Retrieval "


        Public Function GetEnumerationFromKey(ByVal key As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromKey
            Return m_Enumerations(key)
        End Function
        Public Function GetEnumerationFromName(ByVal name As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromName
            Return m_Enumerations.GetEnumerationFromName(name)
        End Function
        Public Function GetEnumerationFromMembers(ByVal members As List(Of EnumMemberLookupInfo), ByVal exactMembers As Boolean) As Enumeration Implements IEnumerationManager.GetEnumerationFromMembers
            Return m_Enumerations.GetEnumerationFromMembers(members, exactMembers)
        End Function
#End Region


        ''' <summary>
        ''' Makes a shallow backup of the manager's current state.
        ''' </summary>
        Public Sub BackupState() Implements IEnumerationManager.BackupState
            ' Replaces any earlier snapshot, so a second call moves HasChanges' comparison point
            ' to the present.
            m_BackupEnumerations = m_Enumerations.Clone()
            If SupportsGroups Then
                m_BackupGroups = m_Groups.Clone()
            End If
        End Sub

        ''' <summary>
        ''' Restores the manager to the previously backup state.
        ''' </summary>
        Public Sub RestoreState() Implements IEnumerationManager.RestoreState
            If m_BackupEnumerations IsNot Nothing Then
                ' The snapshot object itself becomes the live collection and is released, so a
                ' later RestoreState without a new BackupState leaves the enumerations alone.
                m_Enumerations = m_BackupEnumerations
                m_BackupEnumerations = Nothing
            End If
            If m_BackupGroups IsNot Nothing Then
                m_Groups = m_BackupGroups
                m_Groups = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Clears the backups made with <see cref="BackupState" />.
        ''' </summary>
        Public Sub SaveState() Implements IEnumerationManager.SaveState
            ' Keeps the current edits and ends the session; HasChanges returns False afterwards.
            m_BackupEnumerations = Nothing
            m_BackupGroups = Nothing
        End Sub


        Public Overridable Sub BeginUpdate() Implements Properties.IBatchUpdatable.BeginUpdate
            ' Further calls during an update raise no second BatchUpdateStarted.
            If m_InUpdate = True Then Return

            m_InUpdate = True

            RaiseEvent BatchUpdateStarted(Me, EventArgs.Empty)
        End Sub

        Public Overridable Sub EndUpdate() Implements Properties.IBatchUpdatable.EndUpdate
            ' Calls made outside an update are ignored, so BatchUpdateFinished fires once per
            ' started batch.
            If m_InUpdate = False Then Return

            m_InUpdate = False

            RaiseEvent BatchUpdateFinished(Me, EventArgs.Empty)
        End Sub


#Region " Event raising methods "

        Protected Overridable Sub OnEnumerationAdded(ByVal e As EnumerationEventArgs)
            RaiseEvent EnumerationAdded(Me, e)
        End Sub
        Protected Overridable Sub OnEnumerationChanged(ByVal e As EnumerationEventArgs)
            RaiseEvent EnumerationChanged(Me, e)
        End Sub
        Protected Overridable Sub OnEnumerationRemoved(ByVal e As EnumerationEventArgs)
            RaiseEvent EnumerationRemoved(Me, e)
        End Sub

#End Region


#Region " Collection Events "

        Private Sub OnEnumerationsInserting(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Inserting
            ' Enumerations read from XML keep their stored key. New ones get the prefix plus one
            ' more than the highest numeric id, so existing "CE3" and "CE7" give "CE8". The
            ' addition binds tighter than &, so the number is computed before concatenation.
            If Not e.Element.Deserialized Then
                e.Element.Key = Key & GetMaxEnumerationId() + 1
            End If
        End Sub
        Private Sub OnEnumerationInserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Inserted
            ' Each inserted enumeration is attached to this manager before listeners hear of it.
            e.Element.SetManager(Me)

            OnEnumerationAdded(New EnumerationEventArgs(e.Element))
        End Sub
        Private Sub OnEnumerationItemPropertyChanged(ByVal sender As Object, ByVal e As ItemPropertyChangedEventArgs) Handles m_Enumerations.ItemPropertyChanged
            ' A property change on any item in the collection surfaces as EnumerationChanged
            ' carrying that enumeration.
            OnEnumerationChanged(New EnumerationEventArgs(CType(e.ModifiedObject, Enumeration)))
        End Sub

        Private Sub OnEnumerationRemoved(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Removed
            OnEnumerationRemoved(New EnumerationEventArgs(e.Element))
        End Sub

#End Region


        ''' <summary>
        ''' The first occurrence of a key keeps it, and each later duplicate gets a key above the
        ''' current highest id. For example, keys CE1, CE4, CE1 turn the third one into CE5.
        ''' </summary>
        Friend Sub FixEnumerationKeys()
            Dim existingKeys As New List(Of String)
            Dim duplicatesList As New List(Of Enumeration)

            ' Find duplicates and put aside for later use
            For Each [enum] As Enumeration In Enumerations
                If existingKeys.Contains([enum].Key) Then
                    duplicatesList.Add([enum])
                Else
                    existingKeys.Add([enum].Key)
                End If
            Next

            ' Get the current highest ID
            Dim highestId As Integer = GetMaxEnumerationId()

            ' Assign new ID to duplicates
            For Each [enum] As Enumeration In duplicatesList
                ' Incrementing before each assignment gives every duplicate a distinct number.
                highestId += 1
                [enum].Key = Key & highestId
            Next

        End Sub

        ''' <summary>
        ''' Gets the current highest Id of the custom enumerations
        ''' </summary>
        ''' <returns>The highes Id.</returns>
        Private Function GetMaxEnumerationId() As Integer
            ' Starts at 0, so an empty collection or keys without digits give 0 and the next
            ' generated key is "CE1".
            Dim maxId As Integer
            For i As Integer = 0 To m_Enumerations.Count - 1
                ' The pattern needs at least one non-digit before the first digit run. "CE12"
                ' yields 12 and "Enumeration 3" yields 3, while a key made only of digits does not
                ' match and is skipped.
                Dim idMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(m_Enumerations(i).Key, "[^\d]+(?<Id>\d+)")
                If idMatch.Groups("Id").Success Then
                    Dim id As Integer = Integer.Parse(idMatch.Groups("Id").Value)
                    If id > maxId Then maxId = id
                End If
            Next

            Return maxId
        End Function

#End Region

    End Class

End Namespace
