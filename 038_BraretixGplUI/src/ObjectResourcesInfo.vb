Imports Braretix.Gpl.Model.Configuration

''' <summary>
''' Gather information on resources associated to an object. 
''' </summary>
Public Class ObjectResourcesInfo

#Region " Fields "

    Private m_Resources As New List(Of AdvancedConfigurableResource)
    Private m_ResourceDescription As New Dictionary(Of AdvancedConfigurableResource, String)

#End Region

#Region " Constructors "


    ''' <summary>
    ''' Default constructor to make inheritance easier.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' No description is registered here, so GetResourceDescription returns the resource Name
    ''' for this resource.
    ''' </summary>
    Public Sub New(ByVal value As AdvancedConfigurableResource)
        m_Resources.Add(value)
    End Sub


#End Region


#Region " Methods "

    ''' <summary>
    ''' Register an resource and the object property (or virtual location) which consumes it.
    ''' </summary>
    Public Sub RegisterResource(ByVal resource As AdvancedConfigurableResource, ByVal description As String)
        ' Registering the same resource again replaces its description. The list keeps the
        ' resource once, at its first position.
        m_ResourceDescription(resource) = description
        If Not m_Resources.Contains(resource) Then
            m_Resources.Add(resource)
        End If
    End Sub

    ''' <summary>
    ''' Get the resource description.
    ''' </summary>
    Public Function GetResourceDescription(ByVal resource As AdvancedConfigurableResource) As String
        ' A Nothing resource throws from the dictionary lookup.
        If m_ResourceDescription.ContainsKey(resource) Then
            Return m_ResourceDescription(resource)
        Else
            Return resource.Name
        End If
    End Function


#End Region

#Region " Properties "

    ''' <summary>
    ''' Get the resources associated to the object.
    ''' </summary>
    Public Overridable ReadOnly Property Resources() As List(Of AdvancedConfigurableResource)
        Get
            ' This is the live list, not a copy, so callers' changes alter this object.
            Return m_Resources
        End Get
    End Property

#End Region

End Class
