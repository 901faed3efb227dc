Namespace Properties

    ''' <summary>
    ''' Attribute used to indicate if a property must be included int the shallow copy.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class ShallowCopyAttribute : Inherits Attribute : Implements IBooleanAttribute

#Region " Private Members "

        ''' <summary>
        ''' ShallowCopy flag.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_ShallowCopy As Boolean

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the ShallowCopy flag.
        ''' </summary>
        Public ReadOnly Property ShallowCopy() As Boolean
            Get
                Return Me.m_ShallowCopy
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the MapAttribute class.
        ''' </summary>
        ''' <param name="shallowCopy">The ShallowCopy flag.</param>
        Public Sub New(ByVal shallowCopy As Boolean)
            ' No parameterless constructor, so every use states True or False; the flag cannot
            ' change afterwards.
            Me.m_ShallowCopy = shallowCopy
        End Sub

        ''' <summary>
        ''' Gets the ShallowCopy flag.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                ' Exposes the flag through IBooleanAttribute so it reads the same way as the other
                ' flag attributes.
                Return Me.ShallowCopy
            End Get
        End Property

#End Region 'Public Methods

    End Class 'ShallowCopyAttribute

End Namespace 'Braretix.Shared.Properties
