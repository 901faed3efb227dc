Namespace Runtime

	''' <summary>
	''' Expirable stored value based on periodic inactivity.
	''' </summary>
	Public Class ExpirableInactiveValue(Of T)

		''' <summary>
		''' The stored value.
		''' </summary>
		Private m_Value As T

		''' <summary>
		''' The expiration timer.
		''' </summary>
		Private m_Expiration As New Expiration

		''' <summary>
		''' Gets the expriration delay to apply from now on each time the value is accessed.
		''' </summary>
		Public ReadOnly Property InactivityExpirationDelay As TimeSpan

		''' <summary>
		''' Gets or sets the value. Each time the value is accessed, the expiration is pushed of the specified InactivityExpirationDelay.
		''' </summary>
		Public Property Value As T
			Get
				' Reads extend the window only while it is still active. A value that has expired,
				' or was never set, is not revived by reading it. The stored value is returned
				' either way, so callers check IsActive or HasExpired.
				If Me.m_Expiration.IsActive Then
					Me.m_Expiration.SetExpiration(Me.InactivityExpirationDelay)
				End If

				Return Me.m_Value
			End Get
			Set(value As T)
				' Each set restarts the window. With a delay of 5 minutes, a set at 10:00 expires
				' at 10:05, and a read at 10:03 moves it to 10:08.
				Me.m_Expiration.SetExpiration(Me.InactivityExpirationDelay)
				Me.m_Value = value
			End Set
		End Property

		''' <summary>
		''' True, if the value expiration has been initialized; False otherwise.
		''' </summary>
		Public ReadOnly Property Initialized As Boolean
			Get
				Return Me.m_Expiration.Initialized
			End Get
		End Property

		''' <summary>
		''' True, if the value expiration has been initialized and if the expiration date has not yet expired; False otherwise.
		''' </summary>
		Public ReadOnly Property IsActive As Boolean
			Get
				Return Me.m_Expiration.IsActive
			End Get
		End Property

		''' <summary>
		''' True, if the expiration has expired; False otherwise.
		''' </summary>
		Public ReadOnly Property HasExpired As Boolean
			Get
				Return Me.m_Expiration.HasExpired
			End Get
		End Property

		''' <summary>
		''' Initializes a new instance of the ExpirableInactiveValue class.
		''' </summary>
		Public Sub New(inactivityExpirationDelay As TimeSpan)
			Me.InactivityExpirationDelay = inactivityExpirationDelay
		End Sub

		''' <summary>
		''' Resets the value.
		''' </summary>
		Public Sub Reset()
			' Only the expiration is cleared; the stored value stays until the next set.
			Me.m_Expiration.Reset()
		End Sub

	End Class

End Namespace
