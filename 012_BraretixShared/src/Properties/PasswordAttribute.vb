Namespace Properties

    ''' <summary>
    ''' Marks the string property as a password.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class PasswordAttribute
        Inherits Attribute
        Implements IBooleanAttribute

        ''' <summary>
        ''' Fixed at construction; there is no setter.
        ''' </summary>
        Private m_IsPassword As Boolean
        Public ReadOnly Property IsPassword() As Boolean
            Get
                Return m_IsPassword
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="isPassword">Indicates if the string represents a password.</param>
        Public Sub New(ByVal isPassword As Boolean)
            m_IsPassword = isPassword
        End Sub

#Region "IBooleanAttribute Implementation"

        ''' <summary>
        ''' Lets code working through IBooleanAttribute read IsPassword without knowing this type.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                Return IsPassword
            End Get
        End Property

#End Region


    End Class

End Namespace
