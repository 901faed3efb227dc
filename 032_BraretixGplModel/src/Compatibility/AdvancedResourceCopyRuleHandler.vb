' Wraps a typed copy callback so it can be run through the non-generic handler interface, and
' records the outcome of running it. The constructor stores the name and callback and starts
' Result at Awaiting. Execute casts both resources to the generic types and invokes the callback.
' It then sets Result to Success, or to Fail with the caught exception kept in Exception.
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility

    Public Class AdvancedResourceCopyRuleHandler(Of FromT As AdvancedConfigurableResource, ToT As AdvancedConfigurableResource)
        Implements IAdvancedResourceCopyRuleHandler

        Private m_Name As String
        Private m_Callback As Action(Of FromT, ToT)
        Private m_Result As AdvancedResourceCopyRuleHandlerResult
        Private m_Exception As System.Exception

        Public ReadOnly Property Name As String Implements IAdvancedResourceCopyRuleHandler.Name
            Get
                Return m_Name
            End Get
        End Property


        Public ReadOnly Property Result As AdvancedResourceCopyRuleHandlerResult Implements IAdvancedResourceCopyRuleHandler.Result
            Get
                Return m_Result
            End Get
        End Property


        Public ReadOnly Property Exception As System.Exception Implements IAdvancedResourceCopyRuleHandler.Exception
            Get
                Return m_Exception
            End Get
        End Property


        Public Sub New(name As String, callback As Action(Of FromT, ToT))
            m_Name = name
            m_Callback = callback
            ' Awaiting marks a handler whose Execute has not run yet.
            m_Result = AdvancedResourceCopyRuleHandlerResult.Awaiting
        End Sub

        Public Sub Execute(fromResource As AdvancedConfigurableResource, toResource As AdvancedConfigurableResource) Implements IAdvancedResourceCopyRuleHandler.Execute
            Try
                ' A resource of the wrong type makes DirectCast throw, and that is caught below
                ' like a callback error, so callers see Fail rather than an exception.
                m_Callback(DirectCast(fromResource, FromT), DirectCast(toResource, ToT))
                m_Result = AdvancedResourceCopyRuleHandlerResult.Success
            Catch ex As System.Exception
                m_Result = AdvancedResourceCopyRuleHandlerResult.Fail
                m_Exception = ex
            End Try
        End Sub

    End Class

End Namespace
