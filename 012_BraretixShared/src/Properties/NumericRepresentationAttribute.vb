Namespace Properties

	''' <summary>
	''' Allows to indicate how a numeric value should be represented.
	''' </summary>
	<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
	Public NotInheritable Class NumericRepresentationAttribute
		Inherits Attribute

        ''' <summary>
        ''' The enum value is stored as given and not checked.
        ''' </summary>
        Private m_Representation As NumericRepresentation
        Public ReadOnly Property Representation() As NumericRepresentation
            Get
                Return m_Representation
            End Get
        End Property

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="representation">How the value should be presented.</param>
		Public Sub New(ByVal representation As NumericRepresentation)
            m_Representation = representation
		End Sub

	End Class

End Namespace
