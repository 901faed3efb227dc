Namespace Properties

    ''' <summary>
    ''' Indicates that the property should be represented in a large text field.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=True)> _
    Public Class LargeTextAttribute
        Inherits Attribute

        ''' <summary>
        ''' No range check, so zero or negative counts are stored as given.
        ''' </summary>
        Private m_NumberOfLines As Integer
        Public ReadOnly Property NumberOfLines() As Integer
            Get
                Return m_NumberOfLines
            End Get
        End Property

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        ''' <remarks>Allows to specify multiple lines.</remarks>
        Public Sub New()
            ' The parameterless form means a single line.
            m_NumberOfLines = 1
        End Sub

        Public Sub New(ByVal numberOfLines As Integer)
            m_NumberOfLines = numberOfLines
        End Sub

    End Class

End Namespace
