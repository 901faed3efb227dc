' Shows BACnet/IP resources in a dynamic grid and redirects reference searches for aggregate block
' resources to the resource that owns them. Initialize adds Number, Name and Description columns,
' then runs the base initialization. The refresh handler ties live updates of the PresentValue
' property of object resources to the "PresentValue" column. FindAllResourceReferences uses
' GetResourceWrapperBlockResourceType to compare the selected wrapper's type with its underlying
' block type, and a difference between the two sends the search to the limited-resource variant.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Network.Data.Bacnet
Imports System.Diagnostics.CodeAnalysis

Public Class BacnetIPDynamicResourceViewer
    Inherits DynamicResourceViewGrid


    Protected Overrides Sub Initialize()
        Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
        Me.ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
        Me.ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))

        MyBase.Initialize()
    End Sub

    Protected Overrides Function CreateDynamicResourceViewRefreshHandler() As Object
        Dim refreshHandler As BacnetIPDynamicResourceViewGridRefreshHandler = New BacnetIPDynamicResourceViewGridRefreshHandler()

        ' Only PresentValue is registered, and only for BacnetIPObjectResource rows; other
        ' properties and resource types are not refreshed through this handler.
        refreshHandler.RegisterResourceViewerColumnRefreshInfo(GetType(BacnetIPObjectResource), PropertyIdentifier.PresentValue, New String() {"PresentValue"})
        Return refreshHandler
    End Function

    Private Function GetResourceWrapperBlockResourceType(ByVal resourceWrapper As ResourceWrapper) As Type
        'Get underlying block resource type. 
        'Typically this is used for 'aggregate' resources such as the LimitedAnalogOutput block and the underlying Bacnet Multistate Output resource
        Dim ri As ResourceBlockInfoAttribute = CType(System.Linq.Enumerable.FirstOrDefault(resourceWrapper.ResourceType.GetCustomAttributes(GetType(ResourceBlockInfoAttribute), True)), ResourceBlockInfoAttribute)

        ' The attribute lookup passes True, so an inherited ResourceBlockInfoAttribute also
        ' counts; without one the resource is not an aggregate and its own type is the answer.
        If (ri Is Nothing) Then
            Return resourceWrapper.ResourceType
        End If

        Dim limitedResource As Braretix.Gpl.Model.Shapes.Blocks.ILimitedResource = TryCast(ri.Block, Braretix.Gpl.Model.Shapes.Blocks.ILimitedResource)


        ' A block that is not an ILimitedResource also resolves to the wrapper's own type, so
        ' callers can detect an aggregate by comparing the result with ResourceType.
        If (limitedResource Is Nothing) Then
            Return resourceWrapper.ResourceType
        End If

        Return limitedResource.ResourceType
    End Function

    Protected Overrides Sub FindAllResourceReferences()
        ' With no selected rows there is nothing to search, so neither the limited-resource search
        ' nor the base search runs.
        If (Me.SelectedRows.Count = 0) Then
            Return
        End If

        ' Only the first selected wrapper decides which search runs, even when several rows are
        ' selected.
        Dim resourceWrapper As ResourceWrapper = Me.SelectedResourceWrappers(0)
        Dim resourceType As Type = resourceWrapper.ResourceType
        Dim resourceWrapperBlockResourceType As Type = Me.GetResourceWrapperBlockResourceType(resourceWrapper)

        'require - if this is a limited resource block, change focus to that resource 
        If Not resourceWrapperBlockResourceType Is resourceType Then
            ' Only the first relationship in which this resource is the target of the underlying
            ' block type is used; its FromResource is the aggregate that owns this resource.
            Dim relationship As ResourceRelationship = System.Linq.Enumerable.FirstOrDefault(resourceWrapper.Resource.GetRelationsAsTarget(resourceWrapperBlockResourceType))
            If Not relationship Is Nothing Then
                Me.Application.SearchResultsPane.FindLimitedResourceBlockReferences(relationship.FromResource)

                ' Returning here skips the base search. If no relationship is found, control falls
                ' through to the normal handling below.
                Return
            End If
        End If

        'Normal find all references handling for all other cases. 
        MyBase.FindAllResourceReferences()
    End Sub

End Class
