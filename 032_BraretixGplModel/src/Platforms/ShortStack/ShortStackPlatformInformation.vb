Namespace Platforms.ShortStack
	Public Class ShortStackPlatformInformation

		''' <summary>Little-endian number of seconds. At an interval greater than this value, the mininum send time timer expires and allows net variable updates to occur. This allows the time between outgoing transmissions to be controlled.</summary>
		Public Const SCPTminSendTimeTypeIndex As Integer = 52

		''' <summary>Maximum duration in seconds that can occur between net variable updates. At the end of this interval, the net variable is updated even if the value has not changed or has not met the heartbeat filter. The maximum send time value must be greater than the minimum send time value, with the exception of zero, which may be used for either minimum send time value or maximum send time value to disable the timer. When maximum send time is zero, this value is disabled.</summary>
		Public Const SCPTmaxSendTimeTypeIndex As Integer = 49

		''' <summary>Little-endian number of seconds. Represents the minimum amount of time that a device waits for a host acknowledgement or for the network variable update response to be transmitted before resending the update (in unacknowledged transaction mode).</summary>
		Public Const SCPTmaxRcvTimeTypeIndex As Integer = 48

		Public Const SCPTnomAirFlowTypeIndex As Integer = 57

		''' <summary>Location of the device</summary>
		Public Const SCPTlocationTypeIndex As Integer = 17

		Private m_Ecl600Pid As String = "8000830501840423"

		Private m_ProgramLonMarkObjectTypeIndex As Integer = 410

		Private m_GenericLonMarkObjectTypeIndex As Integer = 0


		''' <summary>
		''' Gets or sets the Pid of the Ecl6x0 device
		''' </summary>
		Public Property Ecl600Pid() As String
			Get
				Return m_Ecl600Pid
			End Get
			Set(ByVal value As String)
				m_Ecl600Pid = value
			End Set
		End Property


		''' <summary>
		''' Gets or sets the Lon mark object type index
		''' </summary>
		Public Property ProgramLonMarkObjectTypeIndex() As Integer
			Get
				Return m_ProgramLonMarkObjectTypeIndex
			End Get
			Set(ByVal value As Integer)
				m_ProgramLonMarkObjectTypeIndex = value
			End Set
		End Property

		Public Property GenericLonMarkObjectMainTypeIndex() As Integer
			Get
				Return m_GenericLonMarkObjectTypeIndex
			End Get
			Set(ByVal value As Integer)
				m_GenericLonMarkObjectTypeIndex = value
			End Set
		End Property

		''' <summary>
		''' Get the list of supported platform Pids
		''' </summary>
		Public Function GetPidList() As List(Of String)
			Dim pidList As New List(Of String)

			AddPidToList(m_Ecl600Pid, pidList)

			Return pidList
		End Function


		Private Sub AddPidToList(ByVal pid As String, ByVal list As List(Of String))
			If (Not String.IsNullOrEmpty(pid)) Then
				list.Add(pid)
			End If
		End Sub
	End Class
End Namespace
