' Carries a title, a message and a LexiconConversionStatus as event data. All three are fixed by
' the constructor and exposed read-only.
Namespace Lexicon

    Public Class LexiconConversionInfoArgs
        Inherits EventArgs

        Private m_Type As LexiconConversionStatus
        Private m_Message As String
        Private m_Title As String

        Public ReadOnly Property Title() As String
            Get
                Return Me.m_Title

            End Get
        End Property

        ''' <summary>
        ''' Overridable, so a derived class can supply message text other than the one given to the
        ''' constructor.
        ''' </summary>
        Public Overridable ReadOnly Property Message() As String
            Get
                Return Me.m_Message
            End Get
        End Property
        Public ReadOnly Property InfoType() As LexiconConversionStatus
            Get
                Return Me.m_Type
            End Get
        End Property
        Public Sub New(title As String, message As String, infoType As LexiconConversionStatus)
            Me.m_Message = message
            Me.m_Type = infoType
            Me.m_Title = title
        End Sub
    End Class

End Namespace
