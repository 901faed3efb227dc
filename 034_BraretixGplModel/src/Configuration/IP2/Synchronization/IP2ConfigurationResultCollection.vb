' Keeps configuration results in a List. One constructor adds an empty result per request, in
' order, and GetRequestResult finds a request's result by object reference.
Option Strict On

Namespace Configuration.IP2.Synchronization

    Public Class IP2ConfigurationResultCollection
        Inherits List(Of IP2ConfigurationResult)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(requests As IEnumerable(Of IP2ConfigurationRequest))
            MyBase.New()

            For Each request In requests
                Me.Add(New IP2ConfigurationResult(request))
            Next
        End Sub

        Public Function GetRequestResult(request As IP2ConfigurationRequest) As IP2ConfigurationResult
            ' Returns Nothing when the request is absent; if a request appears twice, the first
            ' match wins.
            Return Me.FirstOrDefault(Function(r) r.Request Is request)
        End Function

    End Class

End Namespace
