' Records an attribute to be added, as an AttributeChangeInfo, together with the
' AllowAtributeOverrite flag, which is fixed at construction and is True when the one-argument
' constructor is used.
Namespace Properties

    ''' <summary>
    ''' Attribute addition change info
    ''' </summary>
    Public Class AttributeAdditionChangeInfo
        Inherits AttributeChangeInfo

        Private m_AllowAtributeOverrite As Boolean

        Public ReadOnly Property AllowAtributeOverrite() As Boolean
            Get
                Return m_AllowAtributeOverrite
            End Get
        End Property

        Public Sub New(ByVal attribute As Attribute)
            Me.New(attribute, True)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal attribute As Attribute, ByVal allowAtributeOverrite As Boolean)
            MyBase.New(attribute)
            ' Set only here, since the property has no setter.
            Me.m_AllowAtributeOverrite = allowAtributeOverrite
        End Sub

    End Class

End Namespace
