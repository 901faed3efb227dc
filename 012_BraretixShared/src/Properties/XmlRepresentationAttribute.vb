Namespace Properties

    ''' <summary>
    ''' Attribute used to define the XML representation.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class XmlRepresentationAttribute : Inherits Attribute : Implements IXmlAttribute

#Region " Private Members "

        ''' <summary>
        ''' The XML representation.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Representation As XmlRepresentation

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the XML representation.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Representation() As XmlRepresentation
            Get
                Return Me.m_Representation
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the XmlRepresentationAttribute class.
        ''' </summary>
        ''' <param name="representation">The XML representation.</param>
        Public Sub New(Optional ByVal representation As XmlRepresentation = XmlRepresentation.AsElement)
            ' Any XmlRepresentation value is stored as given, including one that is not a named
            ' member; it is fixed once constructed.
            Me.m_Representation = representation
        End Sub 'New

#End Region 'Public Methods

    End Class 'XmlRepresentationAttribute

End Namespace 'Braretix.Shared.Properties
