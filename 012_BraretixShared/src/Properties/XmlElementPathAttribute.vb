Namespace Properties

    ''' <summary>
    ''' Attribute used to indicates the element path.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class XmlElementPathAttribute : Inherits Attribute : Implements IXmlAttribute

#Region " Private Members "

        ''' <summary>
        ''' The XML element path.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Path As String

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the XML tag path.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Path() As String
            Get
                Return Me.m_Path
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the XmlTagPathAttribute class.
        ''' </summary>
        ''' <param name="path">The path.</param>
        Public Sub New(ByVal path As String)
            ' The path is stored verbatim and is neither parsed nor checked here; Nothing and
            ' empty strings are kept as they are.
            Me.m_Path = path
        End Sub 'New

#End Region 'Public Methods

    End Class 'XmlElementPathAttribute

End Namespace 'Braretix.Shared.Properties
