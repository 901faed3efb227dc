' Defines an AggregateException subtype for configuration errors; its three constructors pass
' their arguments straight to the base class, so it can hold several inner exceptions.
Namespace Configuration.IP2.Synchronization

    Public Class IP2ConfigurationException
        Inherits AggregateException

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerExceptions As IEnumerable(Of Exception))
            MyBase.New(message, innerExceptions)
        End Sub

    End Class

End Namespace
