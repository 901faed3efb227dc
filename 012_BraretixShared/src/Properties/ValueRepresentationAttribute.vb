Namespace Properties

    ''' <summary>
    ''' Attribute used to define the value representation.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class ValueRepresentationAttribute : Inherits Attribute

#Region " Private Members "

        ''' <summary>
        ''' The value representation.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Representation As ValueRepresentation

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the value representation.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Representation() As ValueRepresentation
            Get
                Return Me.m_Representation
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the ValueRepresentationAttribute class.
        ''' </summary>
        ''' <param name="representation">The value representation.</param>
        Public Sub New(Optional ByVal representation As ValueRepresentation = ValueRepresentation.AsNumeric)
            ' The value is stored as given and fixed afterwards; it is not checked to be a named
            ' member of ValueRepresentation.
            Me.m_Representation = representation
        End Sub 'New

#End Region 'Public Methods

    End Class 'ValueRepresentationAttribute

End Namespace 'Braretix.Shared.Properties
