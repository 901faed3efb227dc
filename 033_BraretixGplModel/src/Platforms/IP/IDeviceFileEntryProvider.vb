' Supplies the list of device file entries an implementer wants written.
Namespace Platforms.IP

    Public Interface IDeviceFileEntryProvider

        Function ProvideDeviceFileEntriesToWrite() As List(Of IDeviceFileEntry)

    End Interface


End Namespace
