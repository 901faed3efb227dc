' Lists the status values a BACnet external point can hold, and gives each one a readable label
' through DescriptionAttribute that code can read by reflection from the enum field.
Imports System.ComponentModel

Namespace Configuration.Bacnet
''' <summary>
''' The underlying type is Integer by default, so -2 and 255 both fit; casting an integer that has
''' no listed member still compiles and gives a value with no name or description.
''' </summary>
Public Enum ExternalPointStatus

    ''' <summary>
    ''' Negative values are states set before any result arrives: the request was not sent or no
    ''' reply was received.
    ''' </summary>
    <Description("Not received")>   NotReceived               = -2
    ''' <summary>
    ''' At -1 this sits just below NoError, so a test such as status &lt; NoError catches both
    ''' pre-result states, while status &gt; NoError catches codes 1 to 22 and also 255.
    ''' </summary>
    <Description("Not sent")>       NotSent                   = -1
    ''' <summary>
    ''' Zero means success.
    ''' </summary>
    <Description("No error")>       NoError                   = 0
    ''' <summary>
    ''' Error codes run from 1 to 22 without gaps. New codes belong after 22 and below 255.
    ''' </summary>
    <Description("Service request denied")>
                                    ServiceRequestDenied      = 1
    <Description("Missing required parameter")>
                                    MissingRequiredParameter  = 2
    ''' <summary>
    ''' A lookup through DescriptionAttribute returns the label, not the member name: 3 gives "Other
    ''' error".
    ''' </summary>
    <Description("Other error")>    OtherError                = 3
    <Description("Unknown property")>
                                    UnknownProperty           = 4
    <Description("Property is not an array")>
                                    PropertyIsNotAnArray      = 5
    <Description("Write access denied")>
                                    WriteAccessDenied         = 6
    <Description("Invalid array index")>
                                    InvalidArrayIndex         = 7
    <Description("Invalid data type")>
                                    InvalidDataType           = 8
    <Description("Value out of range")>
                                    ValueOutOfRange           = 9
    ''' <summary>
    ''' Codes 10 and 11 split timeouts by direction: 10 is labelled as a response timeout and 11 as
    ''' a request timeout.
    ''' </summary>
    <Description("Response timed out")>
                                    ReponseTimedOut           = 10
    <Description("Request Timed out")>
                                    RequestTimedOut           = 11
    <Description("Request queue full")>
                                    RequestQueueFull          = 12
    <Description("Response queue full")>
                                    ResponseQueueFull         = 13
    <Description("Update failed")>  UpdateFailed              = 14
    <Description("Unknown object")>
                                    UnknownObject             = 15
    <Description("Unsupported object type")>
                                    UnsupportetObjectType     = 16
    <Description("Read access denied")>
                                    ReadAccessDenied          = 17
    <Description("Unknown message type")>
                                    UnknownMessageType        = 18
    <Description("Transmission buffer overflow")>
                                    TxBufferOverflow          = 19
    <Description("Transmission disable")>
                                    TxDisable                 = 20
    <Description("Address binding list is full")>
                                    AddressBindingListFull    = 21
    ''' <summary>
    ''' At 22 this closes the error range, so a new code at 23 raises the upper bound of any test
    ''' over these errors.
    ''' </summary>
    <Description("Unknown error")>  UnknownError              = 22
    ''' <summary>
    ''' 255 marks the status as not applicable and lies outside the error range.
    ''' </summary>
    <Description("N/A")>
                                    NotAvailable              = 255

End Enum
End Namespace
