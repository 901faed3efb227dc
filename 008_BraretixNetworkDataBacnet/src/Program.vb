' Models a program object, holding its properties in wrappers like the other object types here,
' and adds a way to ask the owning device to change the program's state. SendProgramChangeRequest
' looks up the device's IBacnetService and passes it this object's instance number, the request
' and the polling limits. The short overload supplies fixed defaults.
' GetTargetStateForProgramRequest is a shared lookup from a request to a program state and needs
' no instance. Field wrappers are created in InitializeProperties, which calls the base version
' first.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' The Program object type defines an object that provides an operator interface to local programming, monitoring, and control of remote devices.
''' </summary>
<Serializable(), AsnSequence()>
Public Class Program
    Inherits StandardBacnetObject

    ''' <summary>
    ''' Forwards to the three-argument overload with a poll interval of 250 and a timeout of 30000.
    ''' Callers needing other limits call that overload directly.
    ''' </summary>
    Public Sub SendProgramChangeRequest(request As ProgramRequest)
        Me.SendProgramChangeRequest(request, 250, 30000)
    End Sub

    ''' <summary>
    ''' The service is fetched from Device again on every call. Only ObjectIdentifier.InstanceId is
    ''' passed, so the service receives the instance number without the object type. Polling and
    ''' timeout handling belong to the service.
    ''' </summary>
    Public Sub SendProgramChangeRequest(request As ProgramRequest, pollInterval As Integer, timeOut As Integer)
        Dim service = Device.GetService(Of Services.IBacnetService)()
        service.SendProgramChangeRequest(ObjectIdentifier.InstanceId, request, pollInterval, timeOut)
    End Sub

    ''' <summary>
    ''' Load, Ready, Restart and Run all map to Running, Halt maps to Halted, and Unload maps to
    ''' Idle. For example, passing ProgramRequest.Unload returns ProgramState.Idle.
    ''' </summary>
    Public Shared Function GetTargetStateForProgramRequest(request As ProgramRequest) As ProgramState
        Select Case request
            Case ProgramRequest.Halt : Return ProgramState.Halted
            Case ProgramRequest.Load : Return ProgramState.Running
            Case ProgramRequest.Ready : Return ProgramState.Running
            Case ProgramRequest.Restart : Return ProgramState.Running
            Case ProgramRequest.Run : Return ProgramState.Running
            Case ProgramRequest.Unload : Return ProgramState.Idle
            ' Any other request, including a number outside the enumeration, yields the
            ' ProgramState whose numeric value is 0 rather than raising an exception.
            Case Else : Return CType(0, ProgramState)
        End Select
    End Function

#Region "Property Fields"

    ''' <summary>
    ''' Tag 92 is the BACnet program-state identifier and tag 90 is program-change. ProgramChange,
    ''' Description and OutOfService are the only fields here marked ReadOnlyProperty(False).
    ''' </summary>
    <AsnTagNumber(92), PropertyIdentifier(PropertyIdentifier.ProgramState)> Private m_ProgramState As GenericBacnetProperty(Of ProgramState)
    <AsnTagNumber(90), PropertyIdentifier(PropertyIdentifier.ProgramChange), ReadOnlyProperty(False)> Private m_ProgramChange As GenericBacnetProperty(Of ProgramRequest)
    <AsnOptional(), AsnTagNumber(100), PropertyIdentifier(PropertyIdentifier.ReasonForHalt)> Private m_ReasonForHalt As GenericBacnetProperty(Of ProgramError)
    <AsnOptional(), AsnTagNumber(29), PropertyIdentifier(PropertyIdentifier.DescriptionOfHalt)> Private m_DescriptionOfHalt As GenericBacnetProperty(Of String)
    <AsnOptional(), AsnTagNumber(91), PropertyIdentifier(PropertyIdentifier.ProgramLocation)> Private m_ProgramLocation As GenericBacnetProperty(Of String)
    <AsnOptional(), AsnTagNumber(28), PropertyIdentifier(PropertyIdentifier.Description), ReadOnlyProperty(False)> Private m_Description As GenericBacnetProperty(Of String)
    <AsnOptional(), AsnTagNumber(48), PropertyIdentifier(PropertyIdentifier.InstanceOf)> Private m_InstanceOf As GenericBacnetProperty(Of String)
    <AsnTagNumber(111), PropertyIdentifier(PropertyIdentifier.StatusFlags)> Private m_StatusFlags As GenericBacnetProperty(Of BitString(Of StatusFlags))
    <AsnOptional(), AsnTagNumber(103), PropertyIdentifier(PropertyIdentifier.Reliability)> Private m_Reliability As GenericBacnetProperty(Of Reliability)
    <AsnTagNumber(81), PropertyIdentifier(PropertyIdentifier.OutOfService), ReadOnlyProperty(False)> Private m_OutOfService As GenericBacnetProperty(Of Boolean)
    ''' <summary>
    ''' Unlike the other fields, ProfileName is given AsnMemberOrder(13) instead of an AsnTagNumber.
    ''' It is the only field here marked ReadOnce.
    ''' </summary>
    <AsnMemberOrder(13), AsnOptional(), PropertyIdentifier(PropertyIdentifier.ProfileName), ReadOnce()> Private m_ProfileName As GenericBacnetProperty(Of String)

#End Region

#Region "Properties"
    ''' <summary>
    ''' Each ...Property getter returns the wrapper instance assigned in InitializeProperties, not
    ''' its value.
    ''' </summary>
    Public ReadOnly Property ProgramStateProperty As GenericBacnetProperty(Of ProgramState)
        Get
            Return m_ProgramState
        End Get
    End Property
    Public ReadOnly Property ProgramChangeProperty As GenericBacnetProperty(Of ProgramRequest)
        Get
            Return m_ProgramChange
        End Get
    End Property
    Public ReadOnly Property ReasonForHaltProperty As GenericBacnetProperty(Of ProgramError)
        Get
            Return m_ReasonForHalt
        End Get
    End Property
    Public ReadOnly Property DescriptionOfHaltProperty As GenericBacnetProperty(Of String)
        Get
            Return m_DescriptionOfHalt
        End Get
    End Property
    Public ReadOnly Property ProgramLocationProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ProgramLocation
        End Get
    End Property
    Public ReadOnly Property DescriptionProperty As GenericBacnetProperty(Of String)
        Get
            Return m_Description
        End Get
    End Property
    Public ReadOnly Property InstanceOfProperty As GenericBacnetProperty(Of String)
        Get
            Return m_InstanceOf
        End Get
    End Property
    Public ReadOnly Property StatusFlagsProperty As GenericBacnetProperty(Of BitString(Of StatusFlags))
        Get
            Return m_StatusFlags
        End Get
    End Property
    Public ReadOnly Property ReliabilityProperty As GenericBacnetProperty(Of Reliability)
        Get
            Return m_Reliability
        End Get
    End Property
    Public ReadOnly Property OutOfServiceProperty As GenericBacnetProperty(Of Boolean)
        Get
            Return m_OutOfService
        End Get
    End Property
    Public ReadOnly Property ProfileNameProperty As GenericBacnetProperty(Of String)
        Get
            Return m_ProfileName
        End Get
    End Property
    Public Property ProgramState As ProgramState
        Get
            Return m_ProgramState.Value
        End Get
        Set(value As ProgramState)
            m_ProgramState.Value = value
        End Set
    End Property

    ''' <summary>
    ''' This setter writes the wrapper's Value. SendProgramChangeRequest is the separate path that
    ''' goes through the device's IBacnetService.
    ''' </summary>
    Public Property ProgramChange As ProgramRequest
        Get
            Return m_ProgramChange.Value
        End Get
        Set(value As ProgramRequest)
            m_ProgramChange.Value = value
        End Set
    End Property

    Public Property ReasonForHalt As ProgramError
        Get
            Return m_ReasonForHalt.Value
        End Get
        Set(value As ProgramError)
            m_ReasonForHalt.Value = value
        End Set
    End Property

    Public Property DescriptionOfHalt As String
        Get
            Return m_DescriptionOfHalt.Value
        End Get
        Set(value As String)
            m_DescriptionOfHalt.Value = value
        End Set
    End Property

    Public Property ProgramLocation As String
        Get
            Return m_ProgramLocation.Value
        End Get
        Set(value As String)
            m_ProgramLocation.Value = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_Description.Value
        End Get
        Set(value As String)
            m_Description.Value = value
        End Set
    End Property

    Public Property InstanceOf As String
        Get
            Return m_InstanceOf.Value
        End Get
        Set(value As String)
            m_InstanceOf.Value = value
        End Set
    End Property

    Public Property StatusFlags As BitString(Of StatusFlags)
        Get
            Return m_StatusFlags.Value
        End Get
        Set(value As BitString(Of StatusFlags))
            m_StatusFlags.Value = value
        End Set
    End Property

    Public Property Reliability As Reliability
        Get
            Return m_Reliability.Value
        End Get
        Set(value As Reliability)
            m_Reliability.Value = value
        End Set
    End Property

    Public Property OutOfService As Boolean
        Get
            Return m_OutOfService.Value
        End Get
        Set(value As Boolean)
            m_OutOfService.Value = value
        End Set
    End Property

    Public Property ProfileName As String
        Get
            Return m_ProfileName.Value
        End Get
        Set(value As String)
            m_ProfileName.Value = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Passes the owning device and identifier to the base class. The fields are created by
    ''' InitializeProperties, not here.
    ''' </summary>
    Public Sub New(owner As IDevice, identifier As ObjectIdentifier)
        MyBase.New(owner, identifier)
    End Sub

    ''' <summary>
    ''' Deserialization constructor in the standard ISerializable shape, leaving all restoration to
    ''' the base class.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Runs the base version first, then creates one wrapper per field with this object as owner.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()
        ' Each name string equals its field's own name, so a renamed field needs its string
        ' changed to match.
        m_ProgramState = New GenericBacnetProperty(Of ProgramState)(Me, "m_ProgramState")
        m_ProgramChange = New GenericBacnetProperty(Of ProgramRequest)(Me, "m_ProgramChange")
        m_ReasonForHalt = New GenericBacnetProperty(Of ProgramError)(Me, "m_ReasonForHalt")
        m_DescriptionOfHalt = New GenericBacnetProperty(Of String)(Me, "m_DescriptionOfHalt")
        m_ProgramLocation = New GenericBacnetProperty(Of String)(Me, "m_ProgramLocation")
        m_Description = New GenericBacnetProperty(Of String)(Me, "m_Description")
        m_InstanceOf = New GenericBacnetProperty(Of String)(Me, "m_InstanceOf")
        m_StatusFlags = New GenericBacnetProperty(Of BitString(Of StatusFlags))(Me, "m_StatusFlags")
        m_Reliability = New GenericBacnetProperty(Of Reliability)(Me, "m_Reliability")
        m_OutOfService = New GenericBacnetProperty(Of Boolean)(Me, "m_OutOfService")
        m_ProfileName = New GenericBacnetProperty(Of String)(Me, "m_ProfileName")
    End Sub

End Class
