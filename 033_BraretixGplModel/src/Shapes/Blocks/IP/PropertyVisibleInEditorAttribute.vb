Namespace Shapes.Blocks.IP

    ''' <summary>
    ''' Gives the place of a block property in the block's editor.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class PropertyVisibleInEditorAttribute
        Inherits Attribute

        Private ReadOnly m_Order As Integer

        Public Sub New(ByVal order As Integer)
            m_Order = order
        End Sub

        Public ReadOnly Property Order As Integer
            Get
                Return m_Order
            End Get
        End Property

    End Class

End Namespace
