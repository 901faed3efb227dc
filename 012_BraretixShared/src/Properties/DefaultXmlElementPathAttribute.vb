Namespace Properties

	''' <summary>
	''' Allows to specify the default XML element path of the type to which the attribute is attached.
	''' </summary>
	<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
	Public NotInheritable Class DefaultXmlElementPathAttribute
		Inherits Attribute
		Implements IXmlAttribute

		''' <summary>
		''' Stored unchanged, with no check that the path is non-empty or well formed.
		''' </summary>
		Private m_Path As String
		''' <summary>
		''' The associated default path.
		''' </summary>
		Public ReadOnly Property Path As String
            Get
                Return m_Path
            End Get
        End Property

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="path">The default XML element path.</param>
		Public Sub New(ByVal path As String)
            m_Path = path
		End Sub

	End Class

End Namespace
