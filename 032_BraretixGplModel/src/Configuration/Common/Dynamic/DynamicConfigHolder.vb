' Holds the assemblies and object files of a dynamic configuration and keeps each element's
' back-reference to this holder current. It also compiles the assemblies into one output. The
' collections are created lazily. They are excluded from default serialization and instead written
' in GetObjectData and read back in SetObjectData. SetObjectData also reattaches each element,
' because the element's holder reference is not serialized. Compile runs in two passes: first
' every assembly pre-compiles into the shared output, then each compiles against its own
' pre-compile result. Finally the total size is checked against the DynamicConfig memory map
' entry.
Namespace Configuration.Common.Dynamic
	<Serializable()> _
	Public Class DynamicConfigHolder
		Inherits [Shared].Serialization.SerializableObject

		''' <summary>
		''' Assigning a WithEvents field wires the Handles clauses below. Lists created lazily or
		''' restored on deserialization therefore both route Inserted to the handlers that set the
		''' holder.
		''' </summary>
		<NonSerialized()> Private WithEvents m_Assemblies As [Shared].Collections.PowerList(Of Assembly)
		<NonSerialized()> Private WithEvents m_Files As [Shared].Collections.PowerList(Of DynamicObjectsFile)

		''' <summary>
		''' Not serialized, so it is Nothing after deserialization until SetOwner is called again.
		''' </summary>
		<NonSerialized()> Private m_Owner As IDynamicConfigurationContainerResource

		Public ReadOnly Property Assemblies() As [Shared].Collections.PowerList(Of Assembly)
			Get
				If Me.m_Assemblies Is Nothing Then
					Me.m_Assemblies = New [Shared].Collections.PowerList(Of Assembly)()
				End If

				Return Me.m_Assemblies
			End Get
		End Property

		Public ReadOnly Property Files() As [Shared].Collections.PowerList(Of DynamicObjectsFile)
			Get
				If Me.m_Files Is Nothing Then
					Me.m_Files = New [Shared].Collections.PowerList(Of DynamicObjectsFile)()
				End If
				Return Me.m_Files
			End Get
		End Property

		Public ReadOnly Property Owner() As IDynamicConfigurationContainerResource
			Get
				Return Me.m_Owner
			End Get
		End Property

		Public Sub New()
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Public Function Compile(ByVal platform As Platforms.Platform) As DynamicConfigCompilationOutput
			Dim output As New DynamicConfigCompilationOutput(platform)
			Dim outputs As New Dictionary(Of Assembly, AssemblyCompilationOutput)

			' Every assembly must pre-compile before any assembly compiles. Dictionary.Add throws
			' ArgumentException if the same assembly appears twice in the list.
			For Each asm As Assembly In Me.Assemblies
				outputs.Add(asm, asm.PreCompile(output))
			Next

			For Each asm As Assembly In Me.Assemblies
				asm.Compile(outputs(asm))
			Next

			' The platform must implement ISupportsDeviceTemplate and have a DynamicConfig memory
			' map entry, otherwise the casts or the lookup fail.
			Dim entry As Platforms.Common.DeviceTemplates.MemoryMapEntry = CType(CType(platform, Platforms.Common.DeviceTemplates.ISupportsDeviceTemplate).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent).GetEntry("DynamicConfig")
			' An oversize result is reported as a Critical error instead of thrown, so callers
			' must check HasCriticalErrors before using the output.
			If output.TotalLength > entry.ElementLength Then
				output.Errors.Add(New DynamicConfigCompilationError(String.Format("Configuration too big for the target platform. Current: {0}, maximum: {1}", output.TotalLength, entry.ElementLength), Nothing, Compilation.ErrorSeverity.Critical))
			End If
			Return output
		End Function

		Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.GetObjectData(info, context)
			' The fields are stored directly, so a collection that was never accessed is saved as
			' Nothing; SetObjectData guards for that case.
			info.AddValue("Assemblies", Me.m_Assemblies)
			info.AddValue("Files", Me.m_Files)
		End Sub

		Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
			MyBase.SetObjectData(info)
			Me.m_Assemblies = CType(info.GetValue("Assemblies", GetType([Shared].Collections.PowerList(Of Assembly))), [Shared].Collections.PowerList(Of Assembly))
			Me.m_Files = CType(info.GetValue("Files", GetType([Shared].Collections.PowerList(Of DynamicObjectsFile))), [Shared].Collections.PowerList(Of DynamicObjectsFile))
			If Me.m_Assemblies IsNot Nothing Then
				For Each asm As Assembly In Me.m_Assemblies
					asm.SetHolder(Me)
				Next
			End If
			If Me.m_Files IsNot Nothing Then
				For Each file As DynamicObjectsFile In Me.m_Files
					file.SetHolder(Me)
				Next
			End If
		End Sub

		Private Sub OnAssembliesInserted(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of Assembly)) Handles m_Assemblies.Inserted
			e.Element.SetHolder(Me)
		End Sub

		Private Sub OnFilesInserted(ByVal sender As Object, ByVal e As [Shared].Collections.PowerListEventArgs(Of DynamicObjectsFile)) Handles m_Files.Inserted
			e.Element.SetHolder(Me)
		End Sub

		Public Sub SetOwner(ByVal owner As IDynamicConfigurationContainerResource)
			Me.m_Owner = owner
		End Sub

		''' <summary>
		''' Matches names case-insensitively with the invariant culture and returns the first match,
		''' or Nothing when no file has that name.
		''' </summary>
		Public Function GetFile(ByVal name As String) As DynamicObjectsFile
			For Each file As DynamicObjectsFile In Me.Files
				If String.Equals(file.Name.Value, name, StringComparison.InvariantCultureIgnoreCase) Then
					Return file
				End If
			Next

			Return Nothing
		End Function
	End Class
End Namespace
