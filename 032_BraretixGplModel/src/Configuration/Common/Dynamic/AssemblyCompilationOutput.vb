Imports System.IO

Namespace Configuration.Common.Dynamic

	''' <summary>
	''' Represents the output of a pre-compilation of an <see cref="Assembly"/>.
	''' </summary>
	<Serializable>
    Public Class AssemblyCompilationOutput
        Implements IDisposable

#Region "Private Attributes"

		'parent output
		Private m_MainOutput As DynamicConfigCompilationOutput

		'data associated with the assembly
		Private m_AssemblyData As MemoryStream

		'commands associated with the function
		Private m_DeviceCommandsToCompile As List(Of DynamicConfigCommand)

#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets the main output.
		''' </summary>
		Public ReadOnly Property MainOutput As DynamicConfigCompilationOutput
			Get
				Return Me.m_MainOutput
			End Get
		End Property

		''' <summary>
        ''' Gets the assembly data.
        ''' </summary>
        Public ReadOnly Property AssemblyData As MemoryStream
            Get
                Return Me.m_AssemblyData
            End Get
        End Property

        ''' <summary>
        ''' gets the data.
        ''' </summary>
        Public ReadOnly Property Data As MemoryStream
            Get
                ' Every assembly output of one main output writes into this same stream, so source
                ' offsets recorded by commands point into the shared data.
                Return Me.MainOutput.Data
            End Get
        End Property

		''' <summary>
        ''' Gets the commands to compile.
        ''' </summary>
        Public ReadOnly Property DeviceCommandsToCompile As List(Of DynamicConfigCommand)
            Get
                ' Order here is compile order; Assembly.Compile writes its count as a single byte.
                Return Me.m_DeviceCommandsToCompile
            End Get
        End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Creates a new instance of <see cref="AssemblyCompilationOutput"/>.
		''' </summary>
		Public Sub New(mainOutput As DynamicConfigCompilationOutput)
            ' Each output owns its AssemblyData stream and command list; the Data stream stays
            ' with the main output.
            Me.m_AssemblyData = New MemoryStream()
			Me.m_DeviceCommandsToCompile = New List(Of DynamicConfigCommand)
			Me.m_MainOutput = mainOutput
		End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Releases the assembly data.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only AssemblyData is disposed; the shared Data stream belongs to the main output.
            Me.m_AssemblyData.Dispose()
        End Sub

#End Region

    End Class
End Namespace
