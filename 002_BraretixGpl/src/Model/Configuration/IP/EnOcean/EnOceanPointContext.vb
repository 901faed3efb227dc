' Pairs an EnOcean device resource with one of its points so that resource-based code can reach
' the resource through IResourceBasedContext. It also describes the point in messages and can
' re-target the point's resource reference. Both values are set once in the constructor.
Namespace Model.Configuration.IP.EnOcean

    ''' <summary>
    ''' Class used to build contextualized information around EnOceanPoint.
    ''' </summary>
    Public Class EnOceanPointContext
        Implements IResourceBasedContext

        Private m_Resource As EnOceanDeviceResource
        Private m_Point As EnOceanPoint

        ''' <inheritdoc/>
        Private ReadOnly Property IResourceBasedContext_Resource As ResourceUsageInfo Implements IResourceBasedContext.Resource
            Get
                ' Returns the same instance as the typed Resource property.
                Return Resource
            End Get
        End Property

        Public ReadOnly Property Resource As EnOceanDeviceResource
            Get
                Return m_Resource
            End Get
        End Property

        Public ReadOnly Property Point As EnOceanPoint
            Get
                Return m_Point
            End Get
        End Property

        Public Sub New(resource As EnOceanDeviceResource, point As EnOceanPoint)
            m_Resource = resource
            m_Point = point
        End Sub

        ''' <inheritdoc/>
        Public Overrides Function ToString() As String
            ' Point name and resource name are quoted, and the text ends with a space, e.g.
            ' "'Temp' point of EnOcean device 'Room1' ".
            Return String.Format("'{0}' point of EnOcean device '{1}' ", Point.Name.Value, Resource.Name)
        End Function

        Public Sub ChangeResourceReference(res As ResourceUsageInfo)
            ' The reference is changed first and the property saved afterwards, so the save
            ' includes the new target.
            Point.ResourceReference.Value.SetResourceReference(res)
            Point.ResourceReference.Save()
        End Sub
    End Class
End Namespace
