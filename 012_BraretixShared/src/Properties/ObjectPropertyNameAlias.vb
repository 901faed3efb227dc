Imports Braretix.Shared.Properties

Namespace Properties
	''' <summary>
	''' Holds information about property name alias.
	''' </summary>
	Public Class ObjectPropertyNameAlias
		''' <summary>
		''' Both values are set only by the constructor and stored as given. Neither is checked
		''' against a resolvable property.
		''' </summary>
		Private m_PropertyQuery As String
		Private m_PropertyNameAlias As String

		''' <summary>
		''' Gets the query of the property.
		''' </summary>
		Public ReadOnly Property PropertyQuery() As String
			Get
				Return m_PropertyQuery
			End Get
		End Property

		''' <summary>
		''' Gets the name alias of the resolved property in the systemConfiguration.
		''' </summary>
		Public ReadOnly Property PropertyNameAlias() As String
			Get
				Return m_PropertyNameAlias
			End Get
		End Property

		''' <summary>
		''' Creates a new instance of the <see cref="ObjectPropertyNameAlias"/> class, with the specified query and alias.
		''' </summary>
		''' <param name="propertyQuery">The query to resolve the property.</param>
		''' <param name="propertyNameAlias">The name alias of the specified property.</param>
		Public Sub New(propertyQuery As String, propertyNameAlias As String)
			m_PropertyQuery = propertyQuery
			m_PropertyNameAlias = propertyNameAlias
		End Sub
	End Class
End Namespace
