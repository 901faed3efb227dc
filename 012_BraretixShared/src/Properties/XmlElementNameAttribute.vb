Namespace Properties

    ''' <summary>
    ''' Attribute to indicates the XML element name.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field Or AttributeTargets.Class, AllowMultiple:=False)> _
    Public NotInheritable Class XmlElementNameAttribute : Inherits Attribute : Implements IXmlAttribute

#Region " Private Members "

        ''' <summary>
        ''' The XML tag name.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Name As String

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the XML tag name.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Name() As String
            Get
                Return Me.m_Name
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the XmlTagNameAttribute class.
        ''' </summary>
        ''' <param name="name">The name.</param>
        Public Sub New(ByVal name As String)
            ' Unlike the other markers here, this one may also be placed on a class. The name is
            ' stored as given, with no check that it is a valid XML name.
            Me.m_Name = name
        End Sub 'New

#End Region 'Public Methods

    End Class 'XmlElementNameAttribute

End Namespace 'Braretix.Shared.Properties
