' A ParameterInfo that also carries a name. ParameterInfoCollection finds entries of this kind by
' name, and it passes over entries that have no name.
Namespace Tools

    Public Class NamedParameterInfo
        Inherits ParameterInfo
        Implements INamedParameterInfo

        ''' <summary>
        ''' The value and the quoted flag are stored by the base class, and only the name is kept
        ''' here.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As String, ByVal quoted As Boolean)
            MyBase.New(value, quoted)
            m_Name = name
        End Sub

        Public ReadOnly Property Name() As String Implements INamedParameterInfo.Name
            Get
                Return m_Name
            End Get
        End Property

#Region " Statics, Constants and Members "
        Private m_Name As String
#End Region

    End Class

End Namespace
