' Provides a single, read-only, process-wide source of enumerations loaded from an XML file in a
' configuration folder. The first access to Instance runs the private constructor, which builds
' empty collections and loads the file once. Every enumeration or group inserted into those
' collections is stamped with this manager through the Inserted handlers, and groups pass it on to
' their own contents. Lookups search top-level enumerations first and then the groups. The state
' members report no changes, and BackupState, RestoreState and SaveState do nothing.
Imports System.IO
Imports System.Xml
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.FileIO

Namespace CustomEnumerations

    Public Class GeneralEnumerationManager

        Implements IEnumerationManager

#Region " CONSTANTS AND FIELDS "

        Const GeneralEnumFolderName As String = "Config"
        Const GeneralEnumFileName As String = "GeneralEnumerations.xml"

        ''' <summary>
        ''' Stored in each EnumFormat that GetEnumerationFormat creates, and returned as ManagerKey.
        ''' </summary>
        Public Const Key = "GE"

        Private Shared _InstanceLock As Object = New Object()

        Private Shared _GeneralEnumerationBaseDirectory As String

#End Region

#Region " PROPERTIES "

        ''' <summary>
        ''' An unset or empty value falls back to a "Config" folder under the application directory.
        ''' Loading happens only once, in the constructor, so a custom directory must be set before
        ''' the first access to Instance.
        ''' </summary>
        Public Shared Property GeneralEnumerationBaseDirectory As String
            Get
                If String.IsNullOrEmpty(_GeneralEnumerationBaseDirectory) = False Then
                    Return _GeneralEnumerationBaseDirectory
                Else
                    Return Path.Combine(My.Application.Info.DirectoryPath, GeneralEnumFolderName)
                End If
            End Get
            Set(ByVal value As String)
                _GeneralEnumerationBaseDirectory = value
            End Set
        End Property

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
        ''' Lazily creates the singleton under a shared lock, so concurrent first calls build only
        ''' one instance.
        ''' </summary>
        Public Shared ReadOnly Property Instance As GeneralEnumerationManager

            Get
                Dim _myLock = _InstanceLock
                SyncLock (_myLock)
                    If _Instance Is Nothing Then
                        _Instance = New GeneralEnumerationManager()
                    End If

                    Return _Instance
                End SyncLock
            End Get

        End Property
        Private Shared _Instance As GeneralEnumerationManager

#End Region

#Region " INTERFACE PROPERTIES "

#Region " INTERNAL OPTIONS PROPERTIES "

        ''' <summary>
        ''' These options describe a read-only manager that supports groups and range members.
        ''' </summary>
        Public ReadOnly Property IsReadOnly As Boolean Implements IEnumerationManager.IsReadOnly
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ManagerName As String Implements IEnumerationManager.ManagerName
            Get
                Return "General Enumerations"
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

        Public ReadOnly Property SupportsRangeMembers As Boolean Implements IEnumerationManager.SupportsRangeMembers
            Get
                Return True
            End Get
        End Property

#End Region

#Region " CREATION RESTRICTION PROPERTIES "

        ''' <summary>
        ''' The full Double range is allowed, so member values are not limited here.
        ''' </summary>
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
        ''' Private, so this value can be reached only through the IEnumerationManager interface.
        ''' </summary>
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
        ''' The collections must exist before LoadEnumsFromDisk runs, because loading adds to them
        ''' and the WithEvents handlers attach to these instances.
        ''' </summary>
        Private Sub New()
            Me.m_Enumerations = New EnumerationCollection()
            Me.m_Groups = New EnumerationGroupCollection()
            Me.LoadEnumsFromDisk()
        End Sub

#End Region

#Region " LOADING "

        ''' <summary>
        ''' When the file is missing nothing is loaded and the manager stays empty, without any
        ''' error being logged.
        ''' </summary>
        Private Sub LoadEnumsFromDisk()
            Me.Enumerations.Clear()
            Dim enumsFile As String = Path.Combine(GeneralEnumerationBaseDirectory, GeneralEnumFileName)
            If File.Exists(enumsFile) = True Then
                LoadEnumFile(enumsFile)
            End If

        End Sub

        ''' <summary>
        ''' Reads top-level Enumeration and Group elements under the GeneralEnumerations root. Items
        ''' are added one by one, so those added before a failure stay loaded. The returned value is
        ''' always Nothing.
        ''' </summary>
        Private Function LoadEnumFile(ByVal fileName As String) As Enumeration

            Dim result As Enumeration = Nothing

            Try

                Dim doc As New XmlDocument()
                doc.Load(fileName)

                For Each childNode As XmlNode In doc.SelectNodes("/GeneralEnumerations/Enumeration")
                    Me.m_Enumerations.Add(New Enumeration(childNode))
                Next

                For Each groupNode As XmlNode In doc.SelectNodes("/GeneralEnumerations/Group")
                    Me.m_Groups.Add(New EnumerationGroup(groupNode))
                Next

            Catch ex As Exception
                ' The exception is logged and swallowed, so a malformed file leaves the manager
                ' partly loaded or empty instead of stopping construction.
                ErrorManager.LogError(ex, "Unable to load general enumeration file """ & fileName & """. The error was: ")
            End Try

            Return result


        End Function

#End Region

#Region " PUBLIC FUNCTIONS "

        ''' <summary>
        ''' Always throws, which matches GeneratesEnumerationKeys returning False.
        ''' </summary>
        Public Function GenerateEnumerationKey() As String Implements IEnumerationManager.GenerateEnumerationKey

            Throw New Exception("Key generation is not applicable to general enmumeration manager")

        End Function

        ''' <summary>
        ''' Top-level enumerations are searched before the groups; each group searches its own
        ''' enumerations before its subgroups. It returns Nothing when there is no match.
        ''' </summary>
        Public Function GetEnumerationFromKey(ByVal key As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromKey

            Dim result As Enumeration = Me.m_Enumerations(key)
            If result IsNot Nothing Then Return result

            Return Me.m_Groups.GetEnumerationFromKey(key)

        End Function

        Public Function GetEnumerationFromName(ByVal name As String) As Enumeration Implements IEnumerationManager.GetEnumerationFromName

            Dim result As Enumeration = Me.m_Enumerations.GetEnumerationFromName(name)
            If result IsNot Nothing Then Return result

            Return Me.m_Groups.GetEnumerationFromName(name)

        End Function

        Public Function GetEnumerationFromMembers(ByVal members As List(Of EnumMemberLookupInfo), ByVal exactMembers As Boolean) As Enumeration Implements IEnumerationManager.GetEnumerationFromMembers

            Dim result As Enumeration = Me.m_Enumerations.GetEnumerationFromMembers(members, exactMembers)
            If result IsNot Nothing Then Return result

            Return Me.m_Groups.GetEnumerationFromMembers(members, exactMembers)

        End Function

        ''' <summary>
        ''' Returns Nothing for an unknown key. Otherwise it pairs this manager's key "GE" with the
        ''' found enumeration's Key.
        ''' </summary>
        Public Function GetEnumerationFormat(ByVal enumKey As String) As Shapes.Blocks.EnumFormat

            Dim enumeration As Enumeration = Me.GetEnumerationFromKey(enumKey)
            If enumeration Is Nothing Then Return Nothing

            Return New Shapes.Blocks.EnumFormat(GeneralEnumerationManager.Key, enumeration.Key)

        End Function

#End Region

#Region " INTERFACE SUBROUTINES "

#Region " INTERNAL OPTIONS SUBROUTINES "

        ''' <summary>
        ''' Left empty, which fits a read-only manager that never reports changes.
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
        ''' Points each inserted enumeration or group at this manager; a group's SetManager then
        ''' passes it on to everything the group already contains.
        ''' </summary>
        Private Sub OnEnumerationInserted(ByVal sender As Object, ByVal e As  _
            Braretix.Shared.Collections.PowerListEventArgs(Of Enumeration)) Handles m_Enumerations.Inserted

            e.Element.SetManager(Me)

        End Sub

        Private Sub OnEnumerationGroupInserted(ByVal sender As Object, ByVal e As  _
           Braretix.Shared.Collections.PowerListEventArgs(Of EnumerationGroup)) Handles m_Groups.Inserted

            e.Element.SetManager(Me)

        End Sub

#End Region

    End Class

End Namespace
