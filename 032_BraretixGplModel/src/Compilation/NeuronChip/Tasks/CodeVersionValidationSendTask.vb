' Checks the device runtime version before code is sent. Run sends an invoke explicit message with
' a two-byte payload and reads the reply as a version number. A version below 5 stops the send
' with DeviceRuntimeVersionMismatchException.
Imports Braretix.Gpl.Model.Compilation.NeuronChip
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Tools
Imports NLog

Namespace Compilation.NeuronChip.Tasks
    Public Class CodeVersionValidationSendTask
        Inherits SendTask

        Private Const DebugMessageCode As Integer = 44

        Private m_Compiler As IProjectCompiler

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
            Dim message As ExplicitMessage = New ExplicitMessage(ExplicitMessageType.Invoke, CType(DebugMessageCode, ExplicitMessageCode), New Byte(1) {})
            Dim returnedMessage As ExplicitMessage
            Dim version As Integer
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.CodeVersionValidationSendTask_Run_Validating)

            returnedMessage = CType(Me.Platform.Device, LonDevice).SendMessage(message)

            ' An empty reply skips the check, so the task passes without any version being read.
            If returnedMessage.Data.Length <> 0 Then
                ' The first two reply bytes are read big-endian: 00 04 gives version 4 and throws,
                ' while 00 05 passes.
                version = BinaryConverter.ToInt16(returnedMessage.Data, 0, Endianness.BigEndian)
                If version < 5 Then
                    Throw New DeviceRuntimeVersionMismatchException(My.Resources.Model_Strings.CodeVersionValidationSendTask_CompileProject_DeviceRuntimeVersionMismatch, version, 5)
                End If
            End If
        End Sub
    End Class
End Namespace
