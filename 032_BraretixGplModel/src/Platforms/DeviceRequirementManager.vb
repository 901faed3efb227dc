' Abstract base that ties requirement handling to a platform. The constructor subscribes to the
' platform's DeviceConnectionStateChanged so that every connection change runs the subclass's
' ResetRequirements, and Dispose removes that handler. Validation suspension is a nesting counter,
' so each Suspend call needs a matching Resume before IsDeviceRequirementValidationSuspended turns
' false again.
Imports Braretix.Gpl.Model.Configuration

Namespace Platforms
    Public MustInherit Class DeviceRequirementManager
        Implements IDisposable

        Private m_Platform As Platform
        ''' <summary>
        ''' Never goes below zero: two suspends followed by three resumes leaves 0 rather than -1.
        ''' </summary>
        Private m_DeviceRequirementValidationSuspended As Integer

        Public ReadOnly Property Platform As Platform
            Get
                Return Me.m_Platform
            End Get
        End Property

        Public ReadOnly Property IsDeviceRequirementValidationSuspended As Boolean
            Get
                Return Me.m_DeviceRequirementValidationSuspended > 0
            End Get
        End Property

        Public Sub New(platform As Platform)
            Me.m_Platform = platform
            ' The platform is dereferenced here, so passing Nothing fails at construction.
            AddHandler Me.m_Platform.DeviceConnectionStateChanged, AddressOf OnDeviceConnectionStateChanged
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            If Me.m_Platform IsNot Nothing Then
                RemoveHandler Me.m_Platform.DeviceConnectionStateChanged, AddressOf OnDeviceConnectionStateChanged
            End If
        End Sub

        Private Sub OnDeviceConnectionStateChanged(sender As Object, e As EventArgs)
            Me.ResetRequirements()
        End Sub

        Public Sub SuspendDeviceRequirementValidation()
            ' Nested calls accumulate: two suspends need two resumes before validation counts as
            ' active again.
            Me.m_DeviceRequirementValidationSuspended += 1
        End Sub

        Public Sub ResumeDeviceRequirementValidation()
            If Me.m_DeviceRequirementValidationSuspended > 0 Then
                Me.m_DeviceRequirementValidationSuspended -= 1
            End If
        End Sub

        Public MustOverride Sub ValidateRequirements(ByVal resource As AdvancedConfigurableResource)
        Public MustOverride Sub ResetRequirements()
    End Class
End Namespace
