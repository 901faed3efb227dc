Namespace Properties

    ''' <summary>
    ''' Indicates if the properties of the associated value should be grouped.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
	Public NotInheritable Class GroupPropertiesAttribute
		Inherits Attribute
		Implements IBooleanAttribute

        ''' <summary>
        ''' Fixed at construction; there is no setter.
        ''' </summary>
        Private m_GroupProperties As Boolean

        Public ReadOnly Property GroupProperties As Boolean
            Get
                Return m_GroupProperties
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="groupProperties">Indicates if properties should be grouped</param>
        Public Sub New(Optional ByVal groupProperties As Boolean = True)
            Me.m_GroupProperties = groupProperties
        End Sub

#Region "IBooleanAttribute Implementation"

        ''' <summary>
        ''' Lets code working through IBooleanAttribute read GroupProperties without knowing this
        ''' type.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
            Get
                Return Me.GroupProperties
            End Get
        End Property

#End Region

    End Class

End Namespace
