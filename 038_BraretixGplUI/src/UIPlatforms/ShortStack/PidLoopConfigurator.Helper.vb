' Connects a ShortStack PID resource to the PID control interface, reading and overriding the
' loop's live values through private transfer messages. The constructor stores the application and
' the resource and creates a new PidLoopConfigurator as the control. Each request puts the
' resource's index in the first byte of the payload and goes through the application's
' DevicePlatform, which must be a ShortStackPlatform or the cast throws. A write carries one
' big-endian single after the index, and a read expects three big-endian singles back.
Imports System
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Tools
Imports System.Windows.Forms
Imports Braretix.Network.Data.Lon
Namespace UIPlatforms.ShortStack
    Public Class PidLoopControlHelper
        Implements IPidControlHelper

        Private m_Application As GplApplication
        Private m_Control As PidLoopConfigurator
        Private m_PidResource As ShortStackPidResource
        Private m_Block As PidLoop

        Public Sub New(ByVal owner As GplApplication, ByVal value As ShortStackPidResource)
            m_Application = owner
            m_Control = New PidLoopConfigurator()
            m_PidResource = value
        End Sub

        Public ReadOnly Property Application() As Braretix.Gpl.UI.GplApplication Implements Braretix.Gpl.UI.UIPlatforms.IPidControlHelper.Application
            Get
                Return m_Application
            End Get
        End Property

        Public ReadOnly Property Control() As System.Windows.Forms.Control Implements Braretix.Gpl.UI.UIPlatforms.IPidControlHelper.Control
            Get
                Return m_Control
            End Get
        End Property

        Public ReadOnly Property PidResource() As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource Implements Braretix.Gpl.UI.UIPlatforms.IPidControlHelper.PidResource
            Get
                Return m_PidResource
            End Get
        End Property

        Public Sub OverrideSetpoint(ByVal value As Single) Implements Braretix.Gpl.UI.UIPlatforms.IPidControlHelper.OverrideSetpoint
            ' Dim data(4) gives five bytes: the index at 0 and the four bytes of the single at 1
            ' through 4.
            Dim data(4) As Byte
            ' CByte throws OverflowException when the index is above 255.
            data(0) = CByte(DirectCast(PidResource, ResourceUsageInfo).Index)
            Braretix.Shared.Tools.BinaryConverter.PutBytes(value, data, 1, Endianness.BigEndian)
            DirectCast(Application.DevicePlatform, ShortStackPlatform).SendPrivateTransferMessage(ExplicitMessageType.Write, PrivateTransferService.ReadWritePidData, data)
        End Sub

        Public Sub ReturnSetpointToAuto() Implements Braretix.Gpl.UI.UIPlatforms.IPidControlHelper.ReturnSetpointToAuto
            ' Sends the same five-byte write as an override, with the bytes of NaN in place of a
            ' setpoint.
            OverrideSetpoint(Single.NaN)
        End Sub

        Public Function ReadData() As PidData Implements Braretix.Gpl.UI.UIPlatforms.IPidControlHelper.ReadData
            ' The read request is only the one index byte.
            Dim data(0) As Byte
            Dim operate() As Byte
            ' Values stay NaN when the device gives no reply or only an error code.
            Dim pid As New PidData(Single.NaN, Single.NaN, Single.NaN)
            data(0) = CByte(DirectCast(PidResource, ResourceUsageInfo).Index)
            operate = DirectCast(Application.DevicePlatform, ShortStackPlatform).SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.ReadWritePidData, data)
            ' Twelve bytes hold three 4-byte singles: input at 0 to 3, setpoint at 4 to 7, output
            ' at 8 to 11. Any bytes after these are ignored.
            If operate IsNot Nothing AndAlso operate.Length >= 12 Then
                pid.Input = BinaryConverter.ToSingle(operate, 0, Endianness.BigEndian)
                pid.Setpoint = BinaryConverter.ToSingle(operate, 4, Endianness.BigEndian)
                pid.Output = BinaryConverter.ToSingle(operate, 8, Endianness.BigEndian)
            End If
            Return pid
        End Function
    End Class
End Namespace
