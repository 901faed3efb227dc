' Represents one schedule or calendar file that comes either from the project, built from a
' schedule or calendar resource, or from the device database, built from a file name and raw
' bytes. Type and index identify the file and produce its name. The XML text is kept as a string
' and parsed only on first access to a derived property such as Version, ObjectName, DateModified,
' IsEmpty or IsReferred. Equality compares type, index and XML content, and
' ScheduleConflictManager uses it to decide whether the two sides differ.
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace Configuration.Common
	''' <summary>
	''' Holds all infos for a schedule file
	''' </summary>
	Public Class ScheduleFileInfo

		#Region "Properties"
		Private m_ObjectSource As ScheduleObjectSource

		Public ReadOnly Property ObjectSource() As ScheduleObjectSource
			Get
				Return Me.m_ObjectSource
			End Get
		End Property

		Private m_ObjectType As ScheduleObjectType

		Public ReadOnly Property ObjectType() As ScheduleObjectType
			Get
				Return Me.m_ObjectType
			End Get
		End Property

		''' <summary>
		''' Built from the enum name and the index; for example, Calendar with index 4 gives
		''' "Calendar4", which matches the database naming.
		''' </summary>
		Public ReadOnly Property FileName() As String
			Get
				Return Me.ObjectType.ToString() & Me.ObjectIndex
			End Get
		End Property

		Private m_ObjectIndex As Integer

		Public ReadOnly Property ObjectIndex() As Integer
			Get
				Return Me.m_ObjectIndex
			End Get
		End Property

		Private m_XmlConfiguration As String

		Public ReadOnly Property XmlConfiguration() As String
			Get
				Return Me.m_XmlConfiguration
			End Get
		End Property

		Private m_Document As XmlDocument

		Private m_Version As String

		Public ReadOnly Property Version() As String
			Get
				DecodeConfiguration()
				Return m_Version
			End Get
		End Property

		Private m_DateModified As Date

		Public ReadOnly Property DateModified() As Date
			Get
				DecodeConfiguration()
				Return m_DateModified
			End Get
		End Property

		Public ReadOnly Property FormattedDateModified() As String
			Get
				DecodeConfiguration()
				Return Me.DateModified.ToShortDateString() & " " & Me.DateModified.ToLongTimeString()
			End Get
		End Property

		''' <summary>
		''' Counts the characters of the XML string, not encoded bytes, so non-ASCII text makes it
		''' differ from the stored file size.
		''' </summary>
		Public ReadOnly Property FileSize() As Integer
			Get
				Return Me.m_XmlConfiguration.Length
			End Get
		End Property

		Public ReadOnly Property FormattedFileSize() As String
			Get
				' Shows at most one decimal place: 1536 characters give "1.5 kB" and 1024 give "1
				' kB".
				Return String.Format("{0:0.#} kB", Me.FileSize / 1024)
			End Get
		End Property

		Private m_ObjectName As String

		Public ReadOnly Property ObjectName() As String
			Get
				DecodeConfiguration()
				Return m_ObjectName
			End Get

		End Property

		Private m_IsEmpty As Boolean
		Public ReadOnly Property IsEmpty() As Boolean
			Get
				DecodeConfiguration()
				Return m_IsEmpty
			End Get
		End Property

		Private m_IsReferred As Boolean
		Public ReadOnly Property IsReferred() As Boolean
			Get
				DecodeConfiguration()
				Return m_IsReferred
			End Get
		End Property


		#End Region

		#Region "Constructors"
		Public Sub New(ByVal scheduleResource As Common.IScheduleResource)
			Me.m_ObjectSource = ScheduleObjectSource.Project
			Me.m_ObjectType = ScheduleObjectType.Schedule
			' The resource must also be an AdvancedConfigurableResource, or the cast fails.
			Me.m_ObjectIndex = CType(scheduleResource, AdvancedConfigurableResource).Index
			Me.m_XmlConfiguration = scheduleResource.XmlConfiguration.Value
		End Sub

		Public Sub New(ByVal calendarResource As Common.ICalendarResource)
			Me.m_ObjectSource = ScheduleObjectSource.Project
			Me.m_ObjectType = ScheduleObjectType.Calendar
			Me.m_ObjectIndex = CType(calendarResource, AdvancedConfigurableResource).Index
			Me.m_XmlConfiguration = calendarResource.XmlConfiguration.Value
		End Sub

		Public Sub New(ByVal filename As String, ByVal fileData As Byte())
			Me.m_ObjectSource = ScheduleObjectSource.Database
			' The match ignores case and is not anchored; if the name has no type followed by
			' digits, the Index group is empty and CInt throws.
			Dim match As Match = Regex.Match(filename, "(?<Type>(Schedule)|(Calendar))(?<Index>\d+)", RegexOptions.IgnoreCase)
			If String.Equals(match.Groups("Type").Value, "Schedule", StringComparison.InvariantCultureIgnoreCase) Then
				Me.m_ObjectType = ScheduleObjectType.Schedule
			Else
				Me.m_ObjectType = ScheduleObjectType.Calendar
			End If
			Me.m_ObjectIndex = CInt(match.Groups("Index").Value)
			Me.m_XmlConfiguration = System.Text.Encoding.UTF8.GetString(fileData)
		End Sub
		#End Region

		#Region "Methods"
		''' <summary>
		''' Decode the configuration
		''' </summary>
		Private Sub DecodeConfiguration()
			' The parsed document also serves as the already-decoded flag. For empty XML it stays
			' Nothing, so the empty branch runs again on each access, and Version, ObjectName and
			' the date keep their defaults.
			If Me.m_Document Is Nothing Then

				If String.IsNullOrEmpty( m_XmlConfiguration ) Then 
					m_IsEmpty = True
					m_IsReferred = False
				Else

					Me.m_Document = New XmlDocument()

					' Malformed XML makes LoadXml throw, and the exception comes out of whichever
					' property getter started the decoding.
					Me.m_Document.LoadXml(Me.m_XmlConfiguration)

					Dim node As String
					If Me.ObjectType = ScheduleObjectType.Schedule Then
						node = "/Schedule"
					Else
						node = "/Calendar"
					End If

					Me.m_Version = [Shared].Xml.XmlTools.GetAttributeValue("version", Me.m_Document.SelectSingleNode( node ) )
					Me.m_ObjectName = [Shared].Xml.XmlTools.GetAttributeValue("name", Me.m_Document.SelectSingleNode( node ) )
					' "true" in any letter case counts; a missing attribute means not empty.
					Me.m_IsEmpty = [Shared].Xml.XmlTools.GetAttributeValue( "isEmpty", Me.m_Document.SelectSingleNode( node ), "false" ).ToLower.Equals( "true" )
					Me.m_IsReferred = [Shared].Xml.XmlTools.GetAttributeValue("ReferredBy", Me.m_Document.SelectSingleNode(node), "").Length > 0

					' The date must match the exact invariant pattern or ParseExact throws; the
					' stored value is treated as UTC and returned in local time.
					Dim modifiedDate As Date = Date.ParseExact([Shared].Xml.XmlTools.GetAttributeValue("date", Me.m_Document.SelectSingleNode(node)), "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
					Dim isModifiedDateUTC As Date = New Date(modifiedDate.Ticks, DateTimeKind.Utc)
					Me.m_DateModified = isModifiedDateUTC.ToLocalTime()
				End If
			End If
		End Sub

		''' <summary>
		''' Checks if an object is equal
		''' </summary>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			If (TypeOf obj Is ScheduleFileInfo) Then
				Dim target As ScheduleFileInfo = DirectCast(obj, ScheduleFileInfo)
				' The XML is compared ignoring case, so content that differs only in letter case
				' counts as equal and raises no conflict.
				If (target.ObjectType = Me.ObjectType AndAlso target.ObjectIndex = Me.ObjectIndex AndAlso String.Equals(target.XmlConfiguration, Me.XmlConfiguration, StringComparison.InvariantCultureIgnoreCase)) Then
					Return True
				End If
			End If
			Return False
		End Function
		#End Region
	End Class
End Namespace
