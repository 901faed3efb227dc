Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' Tells whether a block property may be left without a value.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class PropertyAllowUndefinedValueAttribute
        Inherits Attribute

        Private ReadOnly m_Allow As Boolean

        Public Sub New(ByVal allow As Boolean)
            m_Allow = allow
        End Sub

        Public ReadOnly Property Allow As Boolean
            Get
                Return m_Allow
            End Get
        End Property

    End Class

End Namespace
