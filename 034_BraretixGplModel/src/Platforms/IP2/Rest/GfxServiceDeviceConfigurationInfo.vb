Namespace Platforms.IP2.Rest
    ''' <summary>
    ''' Represents the info of a GFX Device Configuration resource.
    ''' </summary>
    Public Class GfxServiceDeviceConfigurationInfo

        ''' <summary>
        ''' Gets the Id of this resource.
        ''' </summary>
        Public ReadOnly Property Id As String

        ''' <summary>
        ''' Gets the data of this resource.
        ''' </summary>
        Public ReadOnly Property Data As String

        ''' <summary>
        ''' Creates a new <see cref="GfxServiceDeviceConfigurationInfo"/> instance.
        ''' </summary>
        ''' <param name="id">The device configuration Id.</param>
        ''' <param name="data">The data of the device configuration.</param>
        Public Sub New(id As String, data As String)
            ' Neither value is checked; Nothing is stored as is.
            Me.Id = id
            Me.Data = data
        End Sub

    End Class
End Namespace
