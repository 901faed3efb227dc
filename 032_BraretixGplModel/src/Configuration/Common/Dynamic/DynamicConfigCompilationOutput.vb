' Collects the result of compiling a dynamic configuration for one platform: the compiled data of
' each assembly, a stream of resource bytes, and the errors found. The holder's Compile fills this
' object and then checks TotalLength against the platform's memory limit. GetConfigurationData
' then packs everything into one image, using the platform's endianness. The image has a 6-byte
' prefix holding the length and a CRC32, then a header with an offset table, then the assembly and
' resource bytes, then zero padding. Dispose releases each assembly output and the resource
' stream, so the image must be built before disposing.
Namespace Configuration.Common.Dynamic
	<Serializable()> _
	Public Class DynamicConfigCompilationOutput
		Implements IDisposable


		Private m_Platform As Platforms.Platform
		Private m_AssemblyOutputs As [Shared].Collections.PowerList(Of AssemblyCompilationOutput)
		Private m_Data As System.IO.MemoryStream
		Private m_Errors As List(Of DynamicConfigCompilationError)

		Public ReadOnly Property Platform() As Platforms.Platform
			Get
				Return Me.m_Platform
			End Get
		End Property

		Public ReadOnly Property AssemblyOutputs() As [Shared].Collections.PowerList(Of AssemblyCompilationOutput)
			Get
				Return Me.m_AssemblyOutputs
			End Get
		End Property

		Public ReadOnly Property Data() As IO.MemoryStream
			Get
				Return Me.m_Data
			End Get
		End Property

		Public ReadOnly Property Errors() As List(Of DynamicConfigCompilationError)
			Get
				Return Me.m_Errors
			End Get
		End Property

		''' <summary>
		''' The length of the resource stream in bytes; CInt throws OverflowException above
		''' Int32.MaxValue.
		''' </summary>
		Public ReadOnly Property DataLength() As Integer
			Get
				Return CInt(Me.Data.Length)
			End Get
		End Property

		Public ReadOnly Property AssemblyDefinitionLength() As Integer
			Get
				Dim length As Integer = 0
				For Each assemblyOutput As AssemblyCompilationOutput In Me.AssemblyOutputs
					length += assemblyOutput.AssemblyData.Length
				Next

				Return length
			End Get
		End Property

		''' <summary>
		''' Counts only the assembly and resource payload; the header, the offset table, the padding
		''' and the 6-byte prefix added by GetConfigurationData are not included.
		''' </summary>
		Public ReadOnly Property TotalLength() As Integer
			Get
				Return Me.AssemblyDefinitionLength + Me.DataLength
			End Get
		End Property

		Public Sub New(ByVal platform As Platforms.Platform)
			Me.m_AssemblyOutputs = New [Shared].Collections.PowerList(Of AssemblyCompilationOutput)
			Me.m_Data = New IO.MemoryStream
			Me.m_Errors = New List(Of DynamicConfigCompilationError)

			Me.m_Platform = platform
		End Sub

		Public Function GetConfigurationData() As Byte()
			Dim resourceData() As Byte = Me.Data.ToArray() 'Contains binary data of all resources that must be saved.

			Dim asmData() As Byte = Nothing
			Using asmStream As New IO.MemoryStream()
				For Each assemblyOutput As AssemblyCompilationOutput In Me.AssemblyOutputs
					assemblyOutput.AssemblyData.WriteTo(asmStream)
				Next

				asmData = asmStream.ToArray()
			End Using

			Dim fixedData() As Byte = Nothing
			Dim total_fixedLength As Int32
			Using dynConfigStream As New IO.MemoryStream()
				dynConfigStream.Write([Shared].Tools.BinaryConverter.GetBytes(CShort(Me.AssemblyOutputs.Count), Me.Platform.DefaultEndianness), 0, 2)
				' The total length counts the payload plus 10 + 2n bytes, where n is the assembly
				' count. For 2 assemblies of 100 and 50 bytes it is 150 + 14 = 164. CShort throws
				' OverflowException if the value exceeds 32767.
				dynConfigStream.Write([Shared].Tools.BinaryConverter.GetBytes(CShort(asmData.Length + 10 + (2 * Me.AssemblyOutputs.Count)), Me.Platform.DefaultEndianness), 0, 2) 'Total length

				' Offsets are measured from the start of the final image: the 6-byte prefix plus
				' the 4-byte header plus 2 bytes per offset. With the example above, the offsets
				' are 14 and 114.
				Dim index As Integer = 10 + (2 * Me.AssemblyOutputs.Count)
				For Each asmInfo As AssemblyCompilationOutput In Me.AssemblyOutputs
					dynConfigStream.Write([Shared].Tools.BinaryConverter.GetBytes(CShort(index), Me.Platform.DefaultEndianness), 0, 2)
					index += CInt(asmInfo.AssemblyData.Length)
				Next
				dynConfigStream.Write(asmData, 0, asmData.Length)
				dynConfigStream.Write(resourceData, 0, resourceData.Length)
				' Appends 4 - (length Mod 4) zero bytes. A 158-byte stream gets 2 bytes and ends
				' at 160; an already aligned stream gets 4.
				For i As Integer = 0 To CInt(3 - (dynConfigStream.Length Mod 4))
					dynConfigStream.WriteByte(&H0)
				Next

				Dim computer As New [Shared].Encryption.CRC32
				computer.OutputEndianness = Me.Platform.DefaultEndianness

				' This is the upper bound of a VB array, so the array holds the stream length plus
				' 6 bytes; the stream is copied in at offset 6.
				total_fixedLength = CInt(dynConfigStream.Length) + 6 - 1
				fixedData = New Byte(total_fixedLength) {}
				Dim binData() As Byte = dynConfigStream.ToArray()
				Array.Copy(binData, 0, fixedData, 6, binData.Length)
				' Array.Copy with a count of 2 fills bytes 0-1 with the stream length; bytes 2-5
				' then receive the CRC32 of the stream contents.
				Array.Copy([Shared].Tools.BinaryConverter.GetBytes(CULng(dynConfigStream.Length), 2, Me.Platform.DefaultEndianness), fixedData, 2)
				Array.Copy(computer.ComputeHash(binData), 0, fixedData, 2, 4)
			End Using

			Return fixedData
		End Function

		Public Sub Dispose() Implements IDisposable.Dispose
			For Each asm As AssemblyCompilationOutput In Me.AssemblyOutputs
				asm.Dispose()
			Next

			Me.m_Data.Dispose()
		End Sub

		''' <summary>
		''' Find returns the first Critical error or Nothing, so any single Critical entry makes
		''' this True.
		''' </summary>
		Public Function HasCriticalErrors() As Boolean
			Return Me.m_Errors.Find(Function(err As DynamicConfigCompilationError) err.Severity = Compilation.ErrorSeverity.Critical) IsNot Nothing
		End Function
	End Class
End Namespace
