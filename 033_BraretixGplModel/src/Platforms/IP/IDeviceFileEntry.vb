' Describes one file to write to a device: its owning resource, path, stream, update-file flag and
' raw bytes.
Namespace Platforms.IP

    Public Interface IDeviceFileEntry

        ReadOnly Property Resource As Configuration.AdvancedConfigurableResource
        ReadOnly Property FilePath As String
        ReadOnly Property Stream As IO.Stream
        ReadOnly Property UseUpdateFile As Boolean

        Function GetData() As Byte()

    End Interface


End Namespace
