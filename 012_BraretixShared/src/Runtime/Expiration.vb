Option Explicit On

Namespace Runtime

	''' <summary>
	''' Expiration manager.
	''' </summary>
	Public Class Expiration

		''' <summary>
		''' Expiration date.
		''' </summary>
		Private m_ExpirationDate As DateTime = DateTime.MinValue

		''' <summary>
		''' True, if the expiration date has been set; False otherwise.
		''' </summary>	
		Public ReadOnly Property Initialized As Boolean
			Get
				' DateTime.MinValue marks "not set", and Reset relies on it.
				Return Me.m_ExpirationDate <> DateTime.MinValue
			End Get
		End Property

		''' <summary>
		''' Gets the expiration date.
		''' </summary>	
		Public ReadOnly Property ExpirationDate As Date
			Get
				Return Me.m_ExpirationDate
			End Get
		End Property

		''' <summary>
		''' True, if the expiration has been set and has not expired; False otherwise.
		''' </summary>
		Public ReadOnly Property IsActive As Boolean
			Get
				Return Me.Initialized AndAlso Not Me.HasExpired
			End Get
		End Property

		''' <summary>
		''' True, if the expiration has expired; False otherwise.
		''' </summary>
		Public ReadOnly Property HasExpired As Boolean
			Get
				' Uses local time. Reaching the exact expiration instant already counts as
				' expired.
				Return Me.Initialized AndAlso DateTime.Now >= Me.ExpirationDate
			End Get
		End Property

		''' <summary>
		''' Initializes a new instance of the Expiration class.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Initializes a new instance of the Expiration class.
		''' </summary>
		Public Sub New(expirationDate As DateTime)
			Me.SetExpiration(expirationDate)
		End Sub

		''' <summary>
		''' Initializes a new instance of the Expiration class.
		''' </summary>
		Public Sub New(expirationDelay As TimeSpan)
			Me.SetExpiration(expirationDelay)
		End Sub

		''' <summary>
		''' Resets the expiration.
		''' </summary>
		Public Overridable Sub Reset()
			Me.SetExpiration(DateTime.MinValue)
		End Sub

		''' <summary>
		''' Sets the expiration date.
		''' </summary>
		Public Sub SetExpiration(expirationDate As DateTime)
			Me.m_ExpirationDate = expirationDate
		End Sub

		''' <summary>
		''' Sets the expiration delay.
		''' </summary>
		Public Sub SetExpiration(expirationDelay As TimeSpan)
			' Relative to now: at 10:00 a 5-minute delay gives 10:05. A zero or negative delay is
			' expired at once, and a delay that overflows DateTime throws.
			Me.SetExpiration(DateTime.Now + expirationDelay)
		End Sub

		''' <summary>
		''' Pushes the expiration delay.
		''' </summary>
		Public Sub PushExpiration(expirationDelay As TimeSpan)
			' Pushing from MinValue would yield a set but long-past date.
			If Not Me.Initialized Then Throw New InvalidOperationException("Cannot push an uninitialized expiration.")
			' Extends from the stored date, not from now. A date of 10:05 pushed by 5 minutes
			' becomes 10:10, even if called at 10:07.
			Me.SetExpiration(Me.ExpirationDate + expirationDelay)
		End Sub

	End Class

End Namespace
