' Event arguments that carry one Enumeration, fixed when constructed and read-only to handlers
' afterwards.
Namespace CustomEnumerations
    Public Class EnumerationEventArgs
        Inherits EventArgs

        Public Sub New(ByVal enumeration As Enumeration)
            m_Enumeration = enumeration

        End Sub

#Region "Fields"

		''' <summary>
		''' Assigned only in the constructor, with no null check, so it may hold Nothing.
		''' </summary>
		Private m_Enumeration As Enumeration

#End Region

		''' <summary>
		''' Gets the enumeration.
		''' </summary>
		Public ReadOnly Property Enumeration() As Enumeration
			Get
				Return m_Enumeration
			End Get
		End Property
    End Class
End Namespace
