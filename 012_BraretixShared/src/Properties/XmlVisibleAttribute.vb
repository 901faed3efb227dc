Namespace Properties

    ''' <summary>
    ''' Attribute used to indicate if a Parameter is visible in Xml file.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class XmlVisibleAttribute : Inherits Attribute : Implements IBooleanAttribute, IXmlAttribute

#Region " Private Members "

        ''' <summary>
        ''' XmlVisible flag.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Visible As Boolean

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the serializable flag.
        ''' </summary>
        Public ReadOnly Property Visible() As Boolean
            Get
                Return Me.m_Visible
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the XmlVisibleAttribute class.
        ''' </summary>
        ''' <param name="visible">The XmlVisible flag.</param>
        Public Sub New(ByVal visible As Boolean)
            ' No parameterless constructor, so every use states True or False; the flag is fixed
            ' after construction.
            Me.m_Visible = visible
        End Sub

        ''' <summary>
        ''' Gets the Visible flag.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                ' Exposes Visible through IBooleanAttribute so it can be read alongside the other
                ' flag attributes without knowing this type.
                Return Me.Visible
            End Get
        End Property

#End Region 'Public Methods

    End Class 'XmlVisibleAttribute

End Namespace 'Braretix.Shared.Properties
