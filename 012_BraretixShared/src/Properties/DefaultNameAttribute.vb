Namespace Properties

	''' <summary>
	''' Allows to specify a simple string that will identify, by default, any object created from 
	''' the type to which the property is attached.
	''' </summary>
	<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
	Public NotInheritable Class DefaultNameAttribute
		Inherits Attribute

		''' <summary>
		''' Class-level marker, one per class. The name is stored as given, with no check for
		''' Nothing or empty.
		''' </summary>
		Private m_DefaultName As String
		''' <summary>
		''' The associated default name.
		''' </summary>
		Public ReadOnly Property DefaultName As String
            Get
                Return m_DefaultName
            End Get
        End Property

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		Public Sub New(ByVal defaultName As String)
            m_DefaultName = defaultName
		End Sub

	End Class

End Namespace
