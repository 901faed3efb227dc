' Enumerations describing BACnet/IP configuration choices, from output signals and network values
' to timers, recipients and trend logging. Description attributes carry display text apart from
' member names, and most members are numbered implicitly from 0, so reordering them changes their
' underlying values.
Imports System.ComponentModel

Namespace Configuration.IP

    ''' <summary>
    ''' Members are numbered implicitly from 0 to 8, so Unassigned is the value an unset field of
    ''' this type holds.
    ''' </summary>
    Public Enum BacnetIPOutputSignalType
        <Description("Unassigned")> Unassigned
        <Description("Digital")> Digital
        <Description("PWM")> PulseWidthModulation
        <Description("Analog 0 - 10 V")> Analog0To10Volts
        <Description("Analog 0 - 20 mA")> Analog0To20Milliamps
        <Description("Floating")> Floating
        <Description("Toggle On/Off Impulse")> ToggleOnOffImpulse
        <Description("Not Available")> NotAvailable
        <Description("AM")> AM
    End Enum

    ''' <summary>
    ''' ReadRemoteProperty through MonitorProperty take implicit values 0 to 14.
    ''' </summary>
    Public Enum BacnetIPNetworkValueOperation
        <Description("Read Remote Property")> ReadRemoteProperty
        <Description("Write Remote Property")> WriteRemoteProperty
        <Description("Read Local Property")> ReadLocalProperty
        <Description("Write Local Property")> WriteLocalProperty
        <Description("Remote Object")> RemoteObject
        <Description("Read Write Remote Property")> ReadWriteRemoteProperty
        <Description("Read Write Local Property")> ReadWriteLocalProperty
        <Description("From Remote Device")> FromRemoteDevice
        <Description("To Remote Object")> ToRemoteObject
        <Description("From Local Object")> FromLocalObject
        <Description("Use Current Priority 1 And Flags 1")> UseCurrentPriority1AndFlags1
        <Description("Use Current Priority N+1 And Flags 1")> UseCurrentPriorityN1AndFlags1
        <Description("Use Current Flags 1")> UseCurrentFlags1
        <Description("Respect Origin Priority And Flags")> RespectOriginPriorityAndFlags
        <Description("Monitor Property")> MonitorProperty
        ' A network value that reads or writes a remote object's property (as the remote objects added from a discovery).
        <Description("Read")> Read = ReadRemoteProperty
        <Description("Write")> Write = WriteRemoteProperty
        ''' <summary>
        ''' Numbering jumps to 17, leaving 15 and 16 without a member, and the following members
        ''' continue at 18, 19 and 20.
        ''' </summary>
        <Description("Change Of Value")> ChangeOfValue = 17
        <Description("Change Of State")> ChangeOfState
        <Description("Change Of String")> ChangeOfString
        <Description("Change Of Bit String")> ChangeOfBitString
    End Enum

    ''' <summary>
    ''' Implicit values run from 0 to 3, with Poll as the default.
    ''' </summary>
    Public Enum BacnetIPNetworkValueReadMethod
        <Description("Poll")> Poll
        <Description("Subscribe COV")> SubscribeCOV
        <Description("Receive Broadcast")> ReceiveBroadcast
        <Description("Secure Session COV Subscription")> SecureSessionCovSubscription
    End Enum

    ''' <summary>
    ''' Explicit values run from 0 to 4, and these members use DCDescription rather than
    ''' Description.
    ''' </summary>
    Public Enum BacnetIPTimerBaseTime
        <DCDescription("Seconds")> Seconds = 0
        <DCDescription("Minutes")> Minutes = 1
        <DCDescription("Hours")> Hours = 2
        <DCDescription("Days")> Days = 3
        ''' <summary>
        ''' Milliseconds has no description attribute, unlike the other members.
        ''' </summary>
        Milliseconds = 4
    End Enum

    ''' <summary>
    ''' CountUp is 0 and CountDown is 1, with display text Up and Down.
    ''' </summary>
    Public Enum BacnetIPTimerDirection
        <DCDescription("Up")> CountUp = 0
        <DCDescription("Down")> CountDown = 1
    End Enum

    ''' <summary>
    ''' Implicit values run from 0 to 4, with Device as the default.
    ''' </summary>
    Public Enum BacnetIPRecipientType
        <Description("Device")> Device
        <Description("Address")> Address
        <Description("Local Broadcast")> LocalBroadcast
        <Description("Global Broadcast")> GlobalBroadcast
        <Description("Remote Broadcast")> RemoteBroadcast

    End Enum

    ''' <summary>
    ''' MSTP is 0 and IP is 1, and neither carries a description attribute.
    ''' </summary>
    Public Enum BacnetIPRecipientAddressType
        MSTP
        IP
    End Enum

    ''' <summary>
    ''' NotReceived (-2) and NotSent (-1) sit below zero, NoError is 0, and 1 to 22 enumerate error
    ''' causes, so a sign test separates the two groups.
    ''' </summary>
    Public Enum BacnetIPNetworkValueStatus
        <Description("Not Received")> NotReceived = -2
        <Description("Not Sent")> NotSent = -1
        <Description("No Error")> NoError = 0
        <Description("Service Request Denied")> ServiceRequestDenied = 1
        <Description("Missing Required Parameter")> MissingRequiredParameter = 2
        <Description("Other Error")> OtherError = 3
        <Description("Unknown Property")> UnknownProperty = 4
        <Description("Property Is Not An Array")> PropertyIsNotAnArray = 5
        <Description("Write Access Denied")> WriteAccessDenied = 6
        <Description("Invalid Array Index")> InvalidArrayIndex = 7
        <Description("Invalid Data Type")> InvalidDataType = 8
        <Description("Value Out Of Range")> ValueOutOfRange = 9
        <Description("Response Timed Out")> ResponseTimedOut = 10
        <Description("Request Timed Out")> RequestTimedOut = 11
        <Description("Request Queue Full")> RequestQueueFull = 12
        <Description("Response Queue Full")> ResponseQueueFull = 13
        <Description("Update Failed")> UpdateFailed = 14
        <Description("Unknown Object")> UnknownObject = 15
        <Description("Unsupported Object Type")> UnsupportedObjectType = 16
        <Description("Read Access Denied")> ReadAccessDenied = 17
        <Description("Unknown Message Type")> UnknownMessageType = 18
        <Description("Transmission Buffer Overflow")> TransmissionBufferOverflow = 19
        <Description("Transmission Disabled")> TransmissionDisable = 20
        <Description("Address Binding List Is Full")> AddressBindingListIsFull = 21
        <Description("Unknown Error")> UnknownError = 22
    End Enum

    ''' <summary>
    ''' Polled is 0, Cov is 1 and Triggered is 2, and none has display text.
    ''' </summary>
    Public Enum BacnetIPTrendLoggingType
        Polled
        Cov
        Triggered
    End Enum

    ''' <summary>
    ''' Confirmed is 0, so it is the default notification type.
    ''' </summary>
    Public Enum BacnetIPNotificationType
        Confirmed
        Unconfirmed
    End Enum

    ''' <summary>
    ''' Translation is 0 and Rotation is 1.
    ''' </summary>
    Public Enum BacnetIPSunblindOutputObjectType
        <Description("Translation")> Translation
        <Description("Rotation")> Rotation
    End Enum

End Namespace
