Namespace Properties

    ''' <summary>
    ''' Attribute used to indicate if a property can be serialized.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class SerializablePropertyAttribute : Inherits Attribute : Implements IBooleanAttribute

#Region " Private Members "

        ''' <summary>
        ''' Serializable flag.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Serializable As Boolean

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the serializable flag.
        ''' </summary>
        Public ReadOnly Property Serializable() As Boolean
            Get
                ' Not tied to System.SerializableAttribute, which marks types rather than members.
                Return Me.m_Serializable
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the SerializableAttribute class.
        ''' </summary>
        ''' <param name="serializable">The serializable value.</param>
        Public Sub New(ByVal serializable As Boolean)
            ' No parameterless constructor, so every use states True or False; the flag cannot
            ' change afterwards.
            Me.m_Serializable = serializable
        End Sub

        ''' <summary>
        ''' Gets the Serializable flag.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                ' Exposes the flag through IBooleanAttribute so it can be read without knowing
                ' this concrete attribute type.
                Return Me.Serializable
            End Get
        End Property

#End Region 'Public Methods

    End Class 'SerializablePropertyAttribute

End Namespace 'Braretix.Shared.Properties
