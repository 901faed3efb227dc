' Abstract base for attribute change entries: each holds one attribute, set in the constructor and
' exposed read-only, and subclasses tell the kind of change.
Namespace Properties

    ''' <summary>
    ''' Atttibute change info
    ''' </summary>
    Public MustInherit Class AttributeChangeInfo

        Private m_Attribute As Attribute
        Public ReadOnly Property Attribute() As Attribute
            Get
                Return m_Attribute
            End Get
        End Property

        ''' <summary>
        ''' Constrcutor
        ''' </summary>
        Public Sub New(ByVal attribute As Attribute)
            m_Attribute = attribute
        End Sub

    End Class

End Namespace
