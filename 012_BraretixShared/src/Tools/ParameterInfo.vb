' Holds one parameter's value text and whether it was written inside quotation delimiters. Both
' are fixed at construction. The Quoted flag lets a reader tell a quoted "x" from a bare x.
Namespace Tools

    Public Class ParameterInfo
        Implements IParameterInfo

        ''' <summary>
        ''' The value is kept as given, with no trimming or unquoting.
        ''' </summary>
        Public Sub New(ByVal value As String, ByVal quoted As Boolean)
            m_Value = value
            m_Quoted = quoted
        End Sub

        Public ReadOnly Property Value() As String Implements IParameterInfo.Value
            Get
                Return m_Value
            End Get
        End Property

        Public ReadOnly Property Quoted() As Boolean Implements IParameterInfo.Quoted
            Get
                Return m_Quoted
            End Get
        End Property

#Region " Statics,Consts and Fields "
        Private m_Quoted As Boolean
        Private m_Value As Object
#End Region

    End Class

End Namespace
