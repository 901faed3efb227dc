' Pairs the creation info for one REST request with an optional context. A fresh request object is
' built from that info by GenericRequestFactory on every call to CreateRequestObject.
Imports Braretix.Network.Data.Rest.Requests

Namespace Configuration.IP2.Synchronization

    Public Class IP2ConfigurationRequest

        Public ReadOnly Property Context As IIP2ConfigurationContext

        Public ReadOnly Property Data As GenericRequestCreationInfo

        Public Sub New(data As GenericRequestCreationInfo)
            ' With this constructor, Context stays Nothing.
            Me.New(data, Nothing)
        End Sub

        Public Sub New(data As GenericRequestCreationInfo, context As IIP2ConfigurationContext)
            Me.Data = data
            Me.Context = context
        End Sub

        Public Function CreateRequestObject() As Object
            Return GenericRequestFactory.CreateRequest(Me.Data)
        End Function

    End Class

End Namespace
