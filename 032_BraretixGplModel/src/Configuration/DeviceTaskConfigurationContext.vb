Option Strict On
Option Explicit On


Namespace Configuration
    ''' <summary>
    ''' Describes a context configuration within the scope of a <see cref="ConfigureDeviceTask"/> execution.
    ''' </summary>
    Public Class DeviceTaskConfigurationContext
        Inherits DeviceConfigurationContext

        ''' <summary>
        ''' Get the <see cref="ConfigureDeviceTask"/> that is requesting the resource configuration.
        ''' </summary>
        Public ReadOnly Property Task As ConfigureDeviceTask

        ''' <summary>
        ''' The task is not checked for Nothing. It cannot be changed after construction.
        ''' </summary>
        Public Sub New(task As ConfigureDeviceTask)
            Me.Task = task
        End Sub

    End Class
End Namespace
