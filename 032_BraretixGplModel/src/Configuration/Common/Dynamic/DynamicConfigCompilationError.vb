' An immutable record of one problem found while compiling a dynamic configuration: its message,
' the object that caused it (which may be Nothing), and its severity.
Namespace Configuration.Common.Dynamic
	Public Class DynamicConfigCompilationError
		Private m_Description As String
		Private m_Source As DynamicConfigObject
		Private m_Severity As Compilation.ErrorSeverity

		Public ReadOnly Property Description() As String
			Get
				Return Me.m_Description
			End Get
		End Property

		Public ReadOnly Property Source() As DynamicConfigObject
			Get
				Return Me.m_Source
			End Get
		End Property

		Public ReadOnly Property Severity() As Compilation.ErrorSeverity
			Get
				Return Me.m_Severity
			End Get
		End Property

		''' <summary>
		''' A description-only error has no source object and is Critical, so HasCriticalErrors on
		''' the compilation output counts it.
		''' </summary>
		Public Sub New(ByVal description As String)
			Me.New(description, Nothing, Compilation.ErrorSeverity.Critical)
		End Sub

		Public Sub New(ByVal description As String, ByVal source As DynamicConfigObject, ByVal severity As Compilation.ErrorSeverity)
			Me.m_Description = description
			Me.m_Source = source
			Me.m_Severity = severity
		End Sub
	End Class
End Namespace
