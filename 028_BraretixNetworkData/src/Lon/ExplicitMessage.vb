Namespace Lon
''' <summary>
''' Exposes all parameters required for sending an explicit message on a LON network.
''' </summary>
Public Class ExplicitMessage

	Public Sub New()

    End Sub

	Public Sub New(ByVal type As ExplicitMessageType)
		Me.m_Type = type
		End Sub

	Public Sub New(ByVal type As ExplicitMessageType, ByVal code As ExplicitMessageCode)
		Me.m_Type = type
		Me.m_Code = code
	End Sub

	''' <summary>
	''' The array is stored by reference, not copied. Later changes by the caller show in the
	''' message.
	''' </summary>
	Public Sub New(ByVal type As ExplicitMessageType, ByVal code As ExplicitMessageCode, ByVal data() As Byte)
		Me.m_Type = type
		Me.m_Code = code
		Me.m_Data = data
	End Sub

	''' <summary>
	''' Defaults to request/response when not set.
	''' </summary>
	Public Property ServiceType() As Lon.ExplicitMessageServiceType = ExplicitMessageServiceType.RequestResponse

    ''' <summary>
    ''' Command code property for the message.
    ''' Codes should be known to the device being polled.
    ''' </summary>
    Private m_Code As ExplicitMessageCode

	Public Property Code() As ExplicitMessageCode
		Set(ByVal Value As ExplicitMessageCode)
			Me.m_Code = Value
		End Set
		Get
			Return Me.m_Code
		End Get
	End Property

	Public ReadOnly Property DataLength() As Integer
		Get
			' A message without data reports length 0 rather than failing.
			If Me.m_Data Is Nothing Then
				Return 0
			Else
				Return m_Data.Length
			End If
		End Get
	End Property

	Private m_Data() As Byte
	Public Property Data() As Byte()
		Set(ByVal Value() As Byte)
			Me.m_Data = Value
		End Set
		Get
			Return Me.m_Data
		End Get
	End Property

	Private m_Type As ExplicitMessageType
	Public Property Type() As Lon.ExplicitMessageType
		Set(ByVal Value As Lon.ExplicitMessageType)
			Me.m_Type = Value
		End Set
		Get
			Return Me.m_Type
		End Get
	End Property
End Class
End Namespace
