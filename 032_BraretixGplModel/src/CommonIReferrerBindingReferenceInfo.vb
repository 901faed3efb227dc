''' <summary>
''' Reference held by an IResourcesReferrer on a resource usage; Update rewrites that referrer's
''' reference in every context it was found with.
''' </summary>
Public Class CommonIReferrerBindingReferenceInfo

    Inherits ExplicitReferenceInfo

    Private m_Contexts As List(Of Configuration.IResourceBasedContext)
    Private m_ResourceReferrer As Configuration.IResourcesReferrer

    ''' <summary>
    ''' Gets the property that uses the resource.
    ''' </summary>
    Public ReadOnly Property Resource As Configuration.ResourceUsageInfo
        Get
            Return CType([To], Configuration.ResourceUsageInfo)
        End Get
    End Property

    ''' <summary>
    ''' Creates a CommonIReferrerBindingReferenceInfo.
    ''' </summary>
    ''' <param name="referenceable">The property that refers to the resource.</param>
    ''' <param name="owner">The resource that is referred.</param>
    Public Sub New(referenceable As IReferenceable, owner As Configuration.ResourceUsageInfo, contexts As List(Of Configuration.IResourceBasedContext), referrer As Configuration.IResourcesReferrer)
        ' The referenceable fills both of the first two base arguments; owner is read back through
        ' [To] by Resource.
        MyBase.New(referenceable, referenceable, owner)
        m_Contexts = contexts
        m_ResourceReferrer = referrer
    End Sub


    Protected Overrides Sub Update()
        ' This is a reference comparison; when Referenceable is not the very same object as
        ' Resource, nothing is rewritten.
        If (Referenceable Is Resource) Then
            For Each ctx In m_Contexts
                m_ResourceReferrer.ChangeResourceReference(ctx, Me.Resource)
            Next
        End If
    End Sub
End Class
