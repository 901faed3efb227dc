' Carries what is learned about one device found by discovery. The network number, MAC address,
' instance, APDU limit, segmentation type and vendor come from its I-Am message. The name, model
' and object count come from a follow-up property read. Every setter is Friend except
' MaxApduLengthAccepted's, so outside code can only read these values, apart from
' MaxApduLengthAccepted.
Imports System
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus

Public Class DeviceDiscoveredEventArgs
    Inherits EventArgs
    Private m_NetworkNumber As Integer
    ''' <summary>
    ''' The setter stores the given array reference itself, so changes to that array show through
    ''' this property.
    ''' </summary>
    Private m_MacAddress As [Byte]()
    Private m_DeviceObjectInstance As Integer
    Private m_MaxApduLengthAccepted As Integer
    Private m_SegmentationSupported As SegmentationType
    Private m_VendorIdentifier As VendorIdentifier
    ''' <summary>
    ''' Left as Nothing when the device name read fails or returns an error.
    ''' </summary>
    Private m_DeviceName As String
    Private m_ModelName As String
    ''' <summary>
    ''' Taken from element 0 of the device's object list, which holds the list length. It stays 0
    ''' when that read fails.
    ''' </summary>
    Private m_ObjectsCount As Integer

    Public Property NetworkNumber() As Integer
        Get
            Return m_NetworkNumber
        End Get
        Friend Set(ByVal value As Integer)
            m_NetworkNumber = value
        End Set
    End Property

    Public Property MacAddress() As [Byte]()
        Get
            Return m_MacAddress
        End Get
        Friend Set(ByVal value As [Byte]())
            m_MacAddress = value
        End Set
    End Property

    Public Property DeviceObjectInstance() As Integer
        Get
            Return m_DeviceObjectInstance
        End Get
        Friend Set(ByVal value As Integer)
            m_DeviceObjectInstance = value
        End Set
    End Property

    Public Property MaxApduLengthAccepted() As Integer
        Get
            Return m_MaxApduLengthAccepted
        End Get
        Set(ByVal value As Integer)
            m_MaxApduLengthAccepted = value
        End Set
    End Property

    Public Property SegmentationSupported() As SegmentationType
        Get
            Return m_SegmentationSupported
        End Get
        Friend Set(ByVal value As SegmentationType)
            m_SegmentationSupported = value
        End Set
    End Property

    Public Property VendorIdentifier() As VendorIdentifier
        Get
            Return m_VendorIdentifier
        End Get
        Friend Set(ByVal value As VendorIdentifier)
            m_VendorIdentifier = value
        End Set
    End Property

    Public Property DeviceName() As String
        Get
            Return m_DeviceName
        End Get
        Friend Set(ByVal value As String)
            m_DeviceName = value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return m_ModelName
        End Get
        Friend Set(ByVal value As String)
            m_ModelName = value
        End Set
    End Property

    Public Property ObjectsCount() As Integer
        Get
            Return m_ObjectsCount
        End Get
        Friend Set(ByVal value As Integer)
            m_ObjectsCount = value
        End Set
    End Property

End Class
