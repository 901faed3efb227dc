' Refreshes internal variable resources with one batched read from the device. One
' internal-variable request is built for each wrapper whose resource is an
' InternalVariableResource, keyed by that wrapper's Index. All requests go through the device's
' IGfxService at once. Each returned value is then matched back to its wrapper by index and
' stored, formatted, as the "Value" dynamic property.
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Network.Data

''' <summary>
''' This class provides a default handler to support refreshing of internals variables.
''' </summary>
Public Class DynamicResourceViewGridInternalVariableRefreshHandler
    Implements IDynamicResourceViewGridRefreshHandler

    ''' <summary>
    ''' Method called by the DynamicResourceViewGrid to handle gpl resources refresh
    ''' </summary>
    Public Sub HandleRefresh(ByVal grid As DynamicResourceViewGrid, ByVal resourceWrappers As IEnumerable(Of ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
        ' DirectCast requires the device to implement INetworkObject; otherwise it throws before
        ' any read is made.
        Dim gfxService As IGfxService = DirectCast(grid.Application.DevicePlatform.Device, INetworkObject).GetService(Of IGfxService)()
        Dim resourceSpecifications As List(Of ResourceValueSpecification) = New List(Of ResourceValueSpecification)
        Dim resourceValues As List(Of ResourceValue)

        ' Generate Resource specifications
        For Each resourceWrapper In resourceWrappers
            If TypeOf resourceWrapper.Resource Is InternalVariableResource Then
                resourceSpecifications.Add(New ResourceValueSpecification(resourceWrapper.Index, IPMemoryElement.InternalVariable))
            End If
        Next

        resourceValues = gfxService.ReadMultipleResourceValues(resourceSpecifications)

        For Each resourceValue In resourceValues
            ' The first wrapper with an equal Index wins, so indexes should be unique. CType
            ' throws if that wrapper is a plain ResourceWrapper rather than a
            ' DynamicResourceWrapper.
            Dim dynamicWrapper As DynamicResourceWrapper = CType(resourceWrappers.FirstOrDefault(Function(item) item.Index = resourceValue.Specification.ResourceIndex), DynamicResourceWrapper)

            ' A returned value whose index matches no wrapper is skipped.
            If dynamicWrapper Is Nothing Then
                Continue For
            End If

            If resourceValue.Specification.ValueType = IPMemoryElement.InternalVariable Then
                ' This replaces any earlier "Value", so each refresh overwrites the previous
                ' reading.
                dynamicWrapper.AddPropertyValue("Value", resourceValue.GetFormattedValue(dynamicWrapper.Resource.ResourceFormat, grid.Application.ProjectManager.Project))
            End If
        Next
    End Sub
End Class
