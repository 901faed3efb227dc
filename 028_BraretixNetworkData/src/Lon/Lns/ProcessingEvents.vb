Imports System.Xml.Serialization
Namespace Lon.Lns
''' <summary>
''' Operation processing events. An event is reported to a session via a call event handler with the session ID. Events occur for a specific processing session.
''' </summary>
''' <remarks></remarks>
<Flags()>
Public Enum ProcessingEvents
    ''' <summary>
    ''' A call to the event handler just before the first sub session begins.
    ''' </summary>
    BeginSession = 0
    ''' <summary>
    ''' A call before the start of each method within the session.
    ''' </summary>
    BeginSubsession = 1
    ''' <summary>
    ''' A call at a convenient point within a long-duration processing method.
    ''' </summary>
    ProcessingMethod = 2
    ''' <summary>
    ''' A call to report a message to the session.
    ''' </summary>
    Message = 4
    ''' <summary>
    ''' A call whenever a significant error is encountered
    ''' </summary>
    [Error] = 8
    ''' <summary>
    ''' A call at the end of each subsession
    ''' </summary>
    EndSubsession = 16
    ''' <summary>
    ''' A call at the beginning of each subsession in a multi-item session
    ''' </summary>
    SessionNext = 32
    ''' <summary>
    ''' A call just before the end of each session.
    ''' </summary>
    EndSession = 64
    ''' <summary>
    ''' A call to report a message to the specific session.
    ''' </summary>
    SessionMessage = 128
    ''' <summary>
    ''' A call when the processing of a device type has started.
    ''' </summary>
    StartedDeviceType = 256
    ''' <summary>
    ''' A call when a device is processed.
    ''' </summary>
    ProcessingDevice = 512
    ''' <summary>
    ''' A call when the processing of a network starts.
    ''' </summary>
    StartNetwork = 1024
    ''' <summary>
    ''' Added to an event when the session was cancelled.
    ''' </summary>
    Cancel = 4096
End Enum
End Namespace
