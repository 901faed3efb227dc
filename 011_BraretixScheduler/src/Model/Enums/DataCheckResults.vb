Imports System

Namespace Model.Enums

    ''' <summary>
    ''' Specify the result produced by the datacheck process.
    ''' </summary>
    <Flags()> _
    Public Enum DataCheckResults
        ''' <summary>
        ''' Nothing changed.
        ''' </summary>
        NothingChanged = 0
        ''' <summary>
        ''' Binary data has been changed.
        ''' </summary>
        BinaryChanged = 1
        ''' <summary>
        ''' Xml Data has been changed.
        ''' </summary>
        XmlChanged = 2
        ''' <summary>
        ''' Device's flash has been modified.
        ''' </summary>
        DeviceFlashChanged = 4

        ''' <summary>
        ''' Own bit, so it can be combined with the change flags above and tested separately.
        ''' </summary>
        QuitQuering = 8
        ''' <summary>
        ''' The data was edited without a device; DatabaseChanged marks a change held in the database.
        ''' </summary>
        OfflineWorking = 16
        DatabaseChanged = 32
    End Enum

End Namespace
