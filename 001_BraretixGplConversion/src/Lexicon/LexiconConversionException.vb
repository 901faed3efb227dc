' Carries lexicon conversion problems in two forms. One is an exception with a name and a
' warning-only flag. The other is a set of event arguments that wrap an exception under the
' "Error" label, with a Warning or Error status chosen by the same kind of flag.
Namespace Lexicon
    Public Class LexiconConversionErrorInfoArgs
        Inherits LexiconConversionInfoArgs

        Public ReadOnly Property [Error]() As Exception
            Get
                Return m_Error
            End Get
        End Property : Private m_Error As Exception

        Public Sub New(ByVal message As String, ByVal isWarningOnly As Boolean, ByVal [error] As Exception)
            ' isWarningOnly True gives status Warning and False gives Error, while the label stays
            ' "Error" either way.
            MyBase.New("Error", message, If(isWarningOnly, LexiconConversionStatus.Warning, LexiconConversionStatus.Error))
            m_Error = [error]
        End Sub
    End Class

    Public Class LexiconConversionException
        Inherits Exception

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property : Private _Name As String

        Public ReadOnly Property IsWarningOnly() As Boolean
            Get
                Return m_IsWarningOnly
            End Get
        End Property : Private m_IsWarningOnly As Boolean

        Public Sub New(ByVal name As String, ByVal message As String, ByVal isWarningOnly As Boolean)
            MyBase.New(message)
            _Name = name
            m_IsWarningOnly = isWarningOnly
        End Sub
    End Class
End Namespace
