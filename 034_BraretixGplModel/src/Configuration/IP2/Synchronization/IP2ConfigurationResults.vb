' Holds the outcome of one configuration request: the request, the RestSharp response if any, and
' the exception if any. The sender fills the response and error after construction through
' SetResponse and SetError. Also defines the event argument types that carry one result or a whole
' batch of results.
Option Strict On

Namespace Configuration.IP2.Synchronization

    Public Class IP2ConfigurationResult

        Private m_Request As IP2ConfigurationRequest

        Private m_Response As RestSharp.IRestResponse

        Private m_Error As Exception

        Public ReadOnly Property Request As IP2ConfigurationRequest
            Get
                Return Me.m_Request
            End Get
        End Property

        Public ReadOnly Property Response As RestSharp.IRestResponse
            Get
                Return Me.m_Response
            End Get
        End Property

        Public ReadOnly Property [Error] As Exception
            Get
                Return Me.m_Error
            End Get
        End Property

        ''' <summary>
        ''' HasResponse and HasError are independent; a failed HTTP call can set both.
        ''' </summary>
        Public ReadOnly Property HasResponse As Boolean
            Get
                Return Me.Response IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasError As Boolean
            Get
                Return Me.Error IsNot Nothing
            End Get
        End Property

        Public Sub New(request As IP2ConfigurationRequest)
            Me.m_Request = request
        End Sub

        Public Sub New(request As IP2ConfigurationRequest, [error] As Exception)
            Me.New(request)

            ' Only a RestRequestException supplies a response; for any other exception, Response
            ' stays Nothing.
            Me.m_Response = TryCast([error], Network.Data.Rest.Requests.RestRequestException)?.Response
            Me.m_Error = [error]
        End Sub

        Public Sub New(request As IP2ConfigurationRequest, response As RestSharp.IRestResponse)
            Me.New(request)

            Me.m_Response = response
        End Sub

        ''' <summary>
        ''' Passing Nothing clears the error, which the batch sender does when copying a successful
        ''' single result.
        ''' </summary>
        Public Sub SetError([error] As Exception)
            Me.m_Error = [error]
        End Sub

        Public Sub SetResponse(response As RestSharp.IRestResponse)
            Me.m_Response = response
        End Sub

    End Class

    Public Class IP2ConfigurationResultsEventArgs
        Inherits EventArgs

        Private m_Results As IP2ConfigurationResultCollection

        Public ReadOnly Property Results As IP2ConfigurationResultCollection
            Get
                Return Me.m_Results
            End Get
        End Property

        ''' <summary>
        ''' Copies into a new collection, so a handler that adds or removes items does not alter the
        ''' list passed in. The result objects themselves are shared.
        ''' </summary>
        Public Sub New(results As IP2ConfigurationResultCollection)
            Me.m_Results = New IP2ConfigurationResultCollection
            Me.m_Results.AddRange(results)
        End Sub

    End Class

    Public Class IP2ConfigurationResultEventArgs
        Inherits EventArgs

        Private m_Result As IP2ConfigurationResult

        Public ReadOnly Property Result As IP2ConfigurationResult
            Get
                Return Me.m_Result
            End Get
        End Property

        ''' <summary>
        ''' The result is shared, not copied, so a handler calling SetError or SetResponse changes
        ''' what the caller receives.
        ''' </summary>
        Public Sub New(result As IP2ConfigurationResult)
            Me.m_Result = result
        End Sub

    End Class

End Namespace
