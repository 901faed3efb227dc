Option Strict On
Option Explicit On


Namespace Configuration
    ''' <summary>
    ''' Describes an exception that is thrown when the configuration of a resource fails.
    ''' </summary>
    Public Class ResourceConfigurationException
        Inherits Exception
#Region "properties"
        ''' <summary>
        ''' The resource that has been unable to be configure.
        ''' </summary>
        Public ReadOnly Resource As AdvancedConfigurableResource

#End Region

        ''' <summary>
        ''' Creates a new <see cref="ResourceConfigurationException"/> instance.
        ''' </summary>
        ''' <param name="resource">The <see cref="AdvancedConfigurableResource"/> that has failed its configuration.</param>
        Public Sub New(resource As AdvancedConfigurableResource)
            ' The resource is not checked. Nothing is accepted and stored as is.
            MyBase.New()
            Me.Resource = resource
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="ResourceConfigurationException"/> instance.
        ''' </summary>
        ''' <param name="resource">The <see cref="AdvancedConfigurableResource"/> that has failed its configuration.</param>
        Public Sub New(resource As AdvancedConfigurableResource, message As String)
            ' Same as the parameterless form, with the message passed to Exception.
            MyBase.New(message)
            Me.Resource = resource
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="ResourceConfigurationException"/> instance.
        ''' </summary>
        ''' <param name="resource">The <see cref="AdvancedConfigurableResource"/> that has failed its configuration.</param>
        Public Sub New(resource As AdvancedConfigurableResource, message As String, innerException As Exception)
            ' The inner exception is kept for the cause of the configuration failure.
            MyBase.New(message, innerException)
            Me.Resource = resource
        End Sub

    End Class
End Namespace
