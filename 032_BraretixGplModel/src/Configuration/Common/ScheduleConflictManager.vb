' Compares the schedule and calendar files stored in the device database with the schedule and
' calendar resources of the project, and reconciles them. DetectConflicts must run first: it
' rebuilds both file dictionaries, keyed by file names such as "Schedule3", and sorts every name
' into a conflict (present on both sides with different content), a database orphan or a project
' orphan. The resolve methods then work through the conflict list one entry at a time via
' ScheduleConflictInfo.Resolve. CopyOrphans copies each orphan to the side that lacks it. While
' resolving, ScheduleConflictInfo reads the resource manager, platform and resource types back
' from this object.
Imports System.Text.RegularExpressions

Namespace Configuration.Common
	''' <summary>
	''' Defines a schedule manager
	''' </summary>
	Public Class ScheduleConflictManager

		#Region "Members"
		''' <summary>
		''' Only exact, case-sensitive names qualify: "Calendar12" matches, while "calendar12" or
		''' "Schedule" without digits do not. Other database files are ignored.
		''' </summary>
		Private Const SchedulerFileRegex As String = "^(Schedule|Calendar)(?<index>\d{1,})$"
		#End Region

		#Region "Properties"
		Dim m_ResourceManager As ResourceManager

		Public ReadOnly Property ResourceManager() As ResourceManager
			Get
				Return Me.m_ResourceManager
			End Get
		End Property

		Dim m_Platform As Platforms.Platform

		Public ReadOnly Property Platform() As Platforms.Platform
			Get
				Return Me.m_Platform
			End Get
		End Property

		Private m_DatabaseFiles As New Dictionary(Of String, ScheduleFileInfo)

		Public ReadOnly Property DatabaseFiles() As Dictionary(Of String, ScheduleFileInfo)
			Get
				Return Me.m_DatabaseFiles
			End Get
		End Property

		Private m_ProjectFiles As New Dictionary(Of String, ScheduleFileInfo)

		Public ReadOnly Property ProjectFiles() As Dictionary(Of String, ScheduleFileInfo)
			Get
				Return Me.m_ProjectFiles
			End Get
		End Property

		Private m_Conflicts As New List(Of ScheduleConflictInfo)

		Public ReadOnly Property Conflicts() As List(Of ScheduleConflictInfo)
			Get
				Return Me.m_Conflicts
			End Get
		End Property

		Private m_DatabaseOrphans As New List(Of ScheduleFileInfo)

		Public ReadOnly Property DatabaseOrphans() As List(Of ScheduleFileInfo)
			Get
				Return Me.m_DatabaseOrphans
			End Get
		End Property

		Private m_ProjectOrphans As New List(Of ScheduleFileInfo)

		Public ReadOnly Property ProjectOrphans() As List(Of ScheduleFileInfo)
			Get
				Return Me.m_ProjectOrphans
			End Get
		End Property
		#End Region

		Private m_ScheduleResourceType As Type
		Public ReadOnly Property ScheduleResourceType() As Type
			Get
				Return Me.m_ScheduleResourceType
			End Get
		End Property
		Private m_CalendarResourceType As Type
		Public ReadOnly Property CalendarResourceType() As Type
			Get
				Return Me.m_CalendarResourceType
			End Get
		End Property

		''' <summary>
		''' The two types choose which resource kind is created or looked up for schedules and for
		''' calendars; they are passed to the resource manager and to the platform's per-type limit.
		''' </summary>
		Public Sub New(ByVal resourceManager As ResourceManager, ByVal platform As Platforms.Platform, ByVal scheduleResourceType As Type, ByVal calendarResourceType As Type)
			Me.m_ResourceManager = resourceManager
			Me.m_Platform = platform
			Me.m_ScheduleResourceType = scheduleResourceType
			Me.m_CalendarResourceType = calendarResourceType
		End Sub

		''' <summary>
		''' Detects if file conflicts
		''' </summary>
		Public Sub DetectConflicts()
			' The orphan lists are cleared inside the two read methods, so every detection starts
			' from empty results.
			Me.m_Conflicts.Clear()
			Me.ReadDatabaseFiles()
			Me.ReadProjectFiles()
			For Each databaseFile As KeyValuePair(Of String, ScheduleFileInfo) In Me.DatabaseFiles
				If Me.ProjectFiles.ContainsKey(databaseFile.Key) Then
					' Equal type, equal index and XML that matches ignoring case mean the pair is
					' in sync, and it is left alone.
					If (Not databaseFile.Value.Equals(Me.ProjectFiles(databaseFile.Key))) Then
						Me.Conflicts.Add(New ScheduleConflictInfo(Me.ProjectFiles(databaseFile.Key), databaseFile.Value))
					End If
				Else
					Me.DatabaseOrphans.Add(databaseFile.Value)
				End If
			Next
			For Each ProjectFile As KeyValuePair(Of String, ScheduleFileInfo) In Me.ProjectFiles
				If Me.DatabaseFiles.ContainsKey(ProjectFile.Key) Then
					' Any pair already recorded by the first loop is skipped here, so a
					' conflicting pair appears only once in the list.
					If Not IsConflictExists(ProjectFile.Value.ObjectType, ProjectFile.Value.ObjectIndex) AndAlso Not ProjectFile.Value.Equals(Me.DatabaseFiles(ProjectFile.Key)) Then
						Me.Conflicts.Add(New ScheduleConflictInfo(ProjectFile.Value, Me.DatabaseFiles(ProjectFile.Key)))
					End If
				Else
					Me.ProjectOrphans.Add(ProjectFile.Value)
				End If
			Next
		End Sub

		''' <summary>
		''' Looks for a recorded conflict by the project file's type and index, which together
		''' determine the file name.
		''' </summary>
		Private Function IsConflictExists(objectType As ScheduleObjectType, index As Integer)
			For Each conflict As ScheduleConflictInfo In Me.Conflicts
				If conflict.ProjectFile.ObjectType = objectType AndAlso conflict.ProjectFile.ObjectIndex = index Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Reads the database files
		''' </summary>
		Private Sub ReadDatabaseFiles()
			Me.m_DatabaseFiles.Clear()
			Me.m_DatabaseOrphans.Clear()
			Dim databaseService As Network.Data.Services.IDatabaseFileService = Me.Platform.Device.GetService(Of Network.Data.Services.IDatabaseFileService)()
			For Each databaseFileName As String In databaseService.ListFiles(Me.Platform.Device)
				' Each matching file is read at once and decoded as UTF-8 by ScheduleFileInfo; the
				' file name is the dictionary key.
				If System.Text.RegularExpressions.Regex.IsMatch(databaseFileName, SchedulerFileRegex) Then
					Me.DatabaseFiles.Add(databaseFileName, New ScheduleFileInfo(databaseFileName, databaseService.ReadFile(Me.Platform.Device, databaseFileName)))
				End If
			Next
		End Sub

		''' <summary>
		''' Reads the project files
		''' </summary>
		Private Sub ReadProjectFiles()
			Me.m_ProjectFiles.Clear()
			Me.m_ProjectOrphans.Clear()
			Dim scheduleObjects As List(Of Common.IScheduleResource) = Me.ResourceManager.GetResources(Of Common.IScheduleResource)()
			For Each scheduleObject As Common.IScheduleResource In scheduleObjects
				' Resources with no XML configuration have no file counterpart and are not
				' compared at all. Dictionary.Add throws if two resources produce the same file
				' name.
				If (Not String.IsNullOrEmpty(scheduleObject.XmlConfiguration.Value)) Then
					Dim projectFile As New ScheduleFileInfo(scheduleObject)
					Me.ProjectFiles.Add(projectFile.FileName, projectFile)
				End If
			Next
			Dim calendarObjects As List(Of Common.ICalendarResource) = Me.ResourceManager.GetResources(Of Common.ICalendarResource)()
			For Each calendarObject As Common.ICalendarResource In calendarObjects
				If (Not String.IsNullOrEmpty(calendarObject.XmlConfiguration.Value)) Then
					Dim projectFile As New ScheduleFileInfo(calendarObject)
					Me.ProjectFiles.Add(projectFile.FileName, projectFile)
				End If
			Next
		End Sub

		''' <summary>
		''' Copy all the orphans
		''' </summary>
		Public Sub CopyOrphans()
			For Each orphan As ScheduleFileInfo In Me.DatabaseOrphans
				If orphan.ObjectType = ScheduleObjectType.Schedule Then
					' An orphan is imported only when its index is below the platform's maximum
					' count for that resource type; with a maximum of 8, for example, index 8 is
					' skipped. Skipped orphans are still dropped when the lists are cleared below.
					If Me.Platform.GetMaximumNumberOfResource(Me.ScheduleResourceType) > orphan.ObjectIndex Then
						DirectCast(Me.ResourceManager.CreateInactiveResource(Me.ScheduleResourceType, orphan.ObjectIndex), Common.IScheduleResource).ConfigureFromScheduleInfo(orphan)
					End If
				Else
					If Me.Platform.GetMaximumNumberOfResource(Me.CalendarResourceType) > orphan.ObjectIndex Then
						DirectCast(Me.ResourceManager.CreateInactiveResource(Me.CalendarResourceType, orphan.ObjectIndex), Common.ICalendarResource).ConfigureFromCalendarInfo(orphan)
					End If
				End If
			Next
			Dim databaseService As Network.Data.Services.IDatabaseFileService = Me.Platform.Device.GetService(Of Network.Data.Services.IDatabaseFileService)()
			For Each orphan As ScheduleFileInfo In Me.ProjectOrphans
				' Project-only files are written to the device as UTF-8 text under their computed
				' names.
				databaseService.WriteFile(Me.Platform.Device, orphan.FileName, System.Text.Encoding.UTF8.GetBytes(orphan.XmlConfiguration))
			Next
			' Clearing both lists means a second call does nothing until DetectConflicts runs
			' again.
			Me.DatabaseOrphans.Clear()
			Me.ProjectOrphans.Clear()
		End Sub

		''' <summary>
		''' Resolves the next conflict
		''' </summary>
		''' <param name="Source">Defines the conflict resolution</param>
		Public Sub ResolveNextConflict(ByVal source As ScheduleObjectSource)
			' Always takes the first entry; the list is empty until DetectConflicts has run.
			If Me.Conflicts.Count <> 0 Then
				Me.ResolveConflict(Me.Conflicts(0), source)
			End If
		End Sub

		''' <summary>
		''' Resolves a given conflict
		''' </summary>
		''' <param name="conflict">Defines the conflict to resolve</param>
		''' <param name="source">Defines the conflict resolution</param>
		Public Sub ResolveConflict(ByVal conflict As ScheduleConflictInfo, ByVal source As ScheduleObjectSource)
			conflict.Resolve(source, Me)
			' List.Remove uses ScheduleConflictInfo.Equals, so the first entry with the same file
			' names is removed; this is what lets ResolveAllConflicts finish.
			Me.Conflicts.Remove(conflict)
		End Sub

		''' <summary>
		''' Resolves all conflicts
		''' </summary>
		''' <param name="Source">Defines the conflict resolution</param>
		Public Sub ResolveAllConflicts(ByVal source As ScheduleObjectSource)
			' Each pass resolves and removes the head of the list, so the loop runs once per
			' conflict.
			While Me.m_Conflicts.Count > 0
				Me.ResolveNextConflict(source)
			End While
			Me.CopyOrphans()
			' Names are copied only when the database is the chosen source, after conflicts and
			' orphans have been transferred.
			If source = ScheduleObjectSource.Database Then
				Me.CopyDatabaseObjectNamesToResources()
			End If
		End Sub
		''' <summary>
		''' This function should be called after database file were copied to resources
		''' </summary>
		Public Sub CopyDatabaseObjectNamesToResources()
			' Walks every database file read by the last detection, not only the conflicting ones,
			' and sets the matching resource's name from the name attribute in its XML. The same
			' index limit as in CopyOrphans applies.
			For Each f In Me.m_DatabaseFiles
				If f.Value.ObjectType = ScheduleObjectType.Schedule Then
					If Me.Platform.GetMaximumNumberOfResource(Me.ScheduleResourceType) > f.Value.ObjectIndex Then
						CType(Me.ResourceManager.CreateInactiveResource(Me.ScheduleResourceType, f.Value.ObjectIndex), Common.IScheduleResource).Name = f.Value.ObjectName
					End If
				Else
					If Me.Platform.GetMaximumNumberOfResource(Me.CalendarResourceType) > f.Value.ObjectIndex Then
						CType(Me.ResourceManager.CreateInactiveResource(Me.CalendarResourceType, f.Value.ObjectIndex), Common.ICalendarResource).Name = f.Value.ObjectName
					End If
				End If
			Next
		End Sub

	End Class
End Namespace
