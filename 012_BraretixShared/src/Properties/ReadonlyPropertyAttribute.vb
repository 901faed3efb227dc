Namespace Properties

    ''' <summary>
    ''' Read/Write attribute.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class ReadOnlyPropertyAttribute : Inherits Attribute : Implements IBooleanAttribute

#Region "Private Members "
        ''' <summary>
        ''' ReadOnly flag.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_ReadOnly As Boolean
#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the ReadOnly flag.
        ''' </summary>
        Public ReadOnly Property [ReadOnly]() As Boolean
            Get
                Return Me.m_ReadOnly
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "
        ''' <summary>
        ''' Initializes a new instance of the ReadOnlyPropertyAttribute class.
        ''' </summary>
        ''' <param name="readOnly">The ReadOnly flag.</param>
        Public Sub New(Optional ByVal [readOnly] As Boolean = True)
            ' The flag is fixed at construction; there is no parameterless form, so every use
            ' states True or False.
            Me.m_ReadOnly = [readOnly]
        End Sub

        ''' <summary>
        ''' Gets the ReadOnly flag.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                ' Exposes the flag through IBooleanAttribute so it can be read without knowing
                ' this concrete attribute type.
                Return Me.ReadOnly
            End Get
        End Property
#End Region 'Public Methods

    End Class 'ReadOnlyPropertyAttribute

End Namespace 'Braretix.Shared.Properties
