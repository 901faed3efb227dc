Imports System.Runtime.InteropServices
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports NLog

Namespace Compilation.NeuronChip.Tasks
	''' <summary>
	''' Runs after the code has been sent. It writes per-index usage and unit flags for hardware
	''' inputs and outputs into device files.
	''' </summary>
	Public Class HardwareIONvLinksSendTask
		Inherits PostSendTask

		''' <summary>
		''' Creates a new instance of the class.
		''' </summary>
		''' <param name="platform"></param>
		''' <remarks></remarks>
		Public Sub New(ByVal platform As Platform)
			MyBase.New(platform)
		End Sub

		''' <summary>
		''' Runs the current task.
		''' </summary>
		''' <param name="output">The current output.</param>
		''' <param name="project">Project that is being compiled.</param>
		''' <remarks></remarks>
		Public Overrides Sub Run(ByVal output As CompilationOutput, ByVal project As Project)
			' Each call writes its own file. The two calls do not share a buffer.
			SetupInputs(project)
			SetupOutputs(project)
		End Sub

		''' <summary>
		''' Set NVT_nhrd file according project settings
		''' </summary>
		''' <remarks></remarks>
		Private Sub SetupInputs(ByVal project As Project)
			'NVT_nhrd (hardware inputs) NVs
			Dim bytes As New List(Of Byte)()

			LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.HardwareIONvLinksSendTask_SetupInputs_HardwareInputs)

			'Analog inputs
			Dim nvs As List(Of Shape) = project.GetShapesOfType(GetType(NetworkVariableOutput))
			' In this first block of 16 bytes, 0 means a network variable output occupies the
			' index and 1 means it is free.
			Dim used As Byte
			For i As Integer = 0 To 15
				used = 1
				For Each nv As NetworkVariableOutput In nvs
					If nv.Index = i Then
						used = 0
						Exit For
					End If
				Next
				bytes.Add(CByte(used))
			Next i

			'local outputs
			nvs = project.GetShapesOfType(GetType(HardwareInput))
			' In the second block of 16 bytes, 1 is set only when the first hardware input found
			' at the index has its override output physically connected.
			For i As Integer = 0 To 15
				used = 0
				For Each nv As HardwareInput In nvs
					If nv.Index = i Then
						If nv.OverrideOutput.IsConnectedPhysically() Then
							used = 1
						End If

						Exit For
					End If
				Next
				bytes.Add(CByte(used))
			Next i

			' The third block of 16 bytes is the unit flag. It is 1 only for a resource with raw
			' signal type 0 and interpretation 5 in a metric project, and 0 otherwise or when no
			' resource exists.
			For i As Integer = 0 To 15
				' Now based on the object actual usage
				Dim config As ResourceUsageInfo = project.ResourceManager.GetResourceInfo(GetType(NeuronChipHardwareInput), i)
				If config IsNot Nothing Then
					' Check that resource is in voltage mode.
					If CType(CType(config, NeuronChipHardwareInput).SignalType, ConfigurationProperty).RawValue(0) = 0 And CType(CType(config, NeuronChipHardwareInput).SignalInterpretation, ConfigurationProperty).RawValue(0) = 5 Then
						' When using metric mode as the unit is defined by the project 
						' we use the project unit for this output and not the "as used" unit."
						bytes.Add(CByte(IIf(project.MeasurementSystem = MeasurementSystem.Metric, 1, 0)))
					Else
						bytes.Add(0)
					End If
				Else
					bytes.Add(0)
				End If
			Next

			' The three 16-byte blocks total 48 bytes, written from offset 1824 of file 3. Their
			' order must match that layout.
			Dim ft As New FileTransfer() With {
				.Data = bytes.ToArray(),
				.FileIndex = 3,
				.StartPosition = 1824
			}

			CType(Me.Platform.Device, LonDevice).WriteFtpFile(ft)
		End Sub

		''' <summary>
		''' Set NVT_nhrdout file according project settings
		''' </summary>
		''' <remarks></remarks>
		Private Sub SetupOutputs(ByVal project As Project)
			'NVT_nhrdout (hardware outputs) NVs
			Dim bytes As New List(Of Byte)()

			LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.HardwareIONvLinksSendTask_SetupOutputs_HardwareOuputs)

			Dim nvs As List(Of Shape) = project.GetShapesOfType(GetType(NetworkVariableInput))

			bytes.Clear()

			' Writes one flag per hardware output the platform supports, so the length written
			' depends on the platform.
			For i As Integer = 0 To Me.Platform.GetMaximumNumberOfResource(GetType(NeuronChipHardwareOutput)) - 1
				' 1 means free. The flag is cleared when a network variable input has this index,
				' or when the resource manager reports the index as used.
				Dim flag As Byte = 1

				For Each nv As NetworkVariableInput In nvs
					If nv.Index = i Then
						flag = 0
						Exit For
					End If
				Next

				' Only display as used when used on a block or also set as override on any enabled schedules
				If flag = 1 AndAlso project.ResourceManager.IsResourceIndexUsed(GetType(NeuronChipHardwareOutput), i) Then
					flag = 0
				End If

				bytes.Add(flag)
			Next i

			' Written to file 6 starting at offset 96.
			Dim ft As New FileTransfer() With {
				.Data = bytes.ToArray(),
				.FileIndex = 6,
				.StartPosition = 96
			}

			CType(Me.Platform.Device, LonDevice).WriteFtpFile(ft)
		End Sub
	End Class
End Namespace
