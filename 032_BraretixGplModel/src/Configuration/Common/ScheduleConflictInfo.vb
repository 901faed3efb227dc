' Pairs the project copy and the device-database copy of one schedule or calendar file whose
' contents differ. It applies the chosen resolution through the ScheduleConflictManager, which
' supplies the resource manager, platform and resource types. Equality is by file names, and this
' is what lets the manager remove a resolved conflict from its list.
Namespace Configuration.Common
	''' <summary>
	''' Defines a schedule conflict object
	''' </summary>
	Public Class ScheduleConflictInfo

		#Region "Properties"
		Private m_ProjectFile As ScheduleFileInfo

		Public ReadOnly Property ProjectFile() As ScheduleFileInfo
			Get
				Return m_ProjectFile
			End Get
		End Property

		Private m_DatabaseFile As ScheduleFileInfo

		Public ReadOnly Property DatabaseFile() As ScheduleFileInfo
			Get
				Return m_DatabaseFile
			End Get
		End Property
		#End Region

		#Region "Constructor"
		Public Sub New(ByVal projectFile As ScheduleFileInfo, ByVal databaseFile As ScheduleFileInfo)
			Me.m_ProjectFile = projectFile
			Me.m_DatabaseFile = databaseFile
		End Sub
		#End Region

		#Region "Methods"
		''' <summary>
		''' Resolves the current conflict
		''' </summary>
		''' <param name="Source">Defines the conflict resolution</param>
		Public Sub Resolve(ByVal source As ScheduleObjectSource, ByVal manager As ScheduleConflictManager)
			' The resource is located by the project file's type and index; because both files
			' share the same file name, the database file has the same type and index.
			Dim scheduleObject As AdvancedConfigurableResource
			If Me.m_ProjectFile.ObjectType = ScheduleObjectType.Schedule Then
				scheduleObject = manager.ResourceManager.GetResourceInfo(manager.ScheduleResourceType, Me.m_ProjectFile.ObjectIndex)
			Else
				scheduleObject = manager.ResourceManager.GetResourceInfo(manager.CalendarResourceType, Me.m_ProjectFile.ObjectIndex)
			End If
			' When the database wins, the project resource is reconfigured from the database file.
			' Otherwise the project's XML is written to the device as UTF-8 under the database
			' file's name, replacing that file.
			If source = ScheduleObjectSource.Database Then
				If Me.m_DatabaseFile.ObjectType = ScheduleObjectType.Schedule Then
					DirectCast(scheduleObject, Common.IScheduleResource).ConfigureFromScheduleInfo(Me.m_DatabaseFile)
				Else
					DirectCast(scheduleObject, Common.ICalendarResource).ConfigureFromCalendarInfo(Me.m_DatabaseFile)
				End If
			Else
				manager.Platform.Device.GetService(Of Network.Data.Services.IDatabaseFileService)().WriteFile(manager.Platform.Device, Me.m_DatabaseFile.FileName, System.Text.Encoding.UTF8.GetBytes(Me.m_ProjectFile.XmlConfiguration))
			End If
		End Sub

		''' <summary>
		''' Checks if an object is equal
		''' </summary>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			' Only the two file names are compared, not the contents, so two conflicts for the
			' same pair of names are equal.
			If (TypeOf obj Is ScheduleConflictInfo) Then
				Dim target As ScheduleConflictInfo = DirectCast(obj, ScheduleConflictInfo)
				If (target.ProjectFile.FileName = Me.ProjectFile.FileName AndAlso target.DatabaseFile.FileName = Me.DatabaseFile.FileName) Then
					Return True
				End If
			End If
			Return False
		End Function
		#End Region
	End Class
End Namespace
