Namespace Properties

    ''' <summary>
    ''' Attribute used to determine if a change of the property could take some time.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class TimeConsumingValueChangeAttribute : Inherits Attribute : Implements IBooleanAttribute

#Region " Private Members "

        ''' <summary>
        ''' TimeConsuming flag.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_TimeConsuming As Boolean

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the serializable flag.
        ''' </summary>
        Public ReadOnly Property TimeConsuming() As Boolean
            Get
                Return Me.m_TimeConsuming
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the TimeConsumingValueChangeAttribute class.
        ''' </summary>
        ''' <param name="timeConsuming">The TimeConsuming flag.</param>
        Public Sub New(ByVal timeConsuming As Boolean)
            ' No parameterless constructor, so every use states True or False; the flag is fixed
            ' once constructed.
            Me.m_TimeConsuming = timeConsuming
        End Sub

        ''' <summary>
        ''' Gets the TimeConsuming flag.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                ' Exposes the flag through IBooleanAttribute so it can be read without knowing
                ' this concrete attribute type.
                Return Me.TimeConsuming
            End Get
        End Property

#End Region 'Public Methods

    End Class 'TimeConsumingValueChangeAttribute

End Namespace 'Braretix.Shared.Properties
