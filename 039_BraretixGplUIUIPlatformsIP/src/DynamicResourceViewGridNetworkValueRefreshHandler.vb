' Refreshes BACnet/IP network value resources with one batched read from the device's IGfxService.
' Each network value wrapper yields two requests, one for its value and one for its status, both
' keyed by the wrapper's Index. Each returned value is routed back to its wrapper by index. It is
' stored under the "Value" or "Status" dynamic property, depending on which element was read.
Imports System.Globalization
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Network.Data
Imports Braretix.Shared.Tools

''' <summary>
''' This class provides a default handler to support refreshing of Network Values.
''' </summary>
Public Class DynamicResourceViewGridNetworkValueRefreshHandler
    Implements IDynamicResourceViewGridRefreshHandler

    ''' <summary>
    ''' Method called by the DynamicResourceViewGrid to handle gpl resources refresh
    ''' </summary>
    Public Sub HandleRefresh(ByVal grid As DynamicResourceViewGrid, ByVal resourceWrappers As IEnumerable(Of ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
        Dim gfxService As IGfxService = DirectCast(grid.Application.DevicePlatform.Device, INetworkObject).GetService(Of IGfxService)()
        Dim resourceSpecifications As List(Of ResourceValueSpecification) = New List(Of ResourceValueSpecification)
        Dim resourceValues As List(Of ResourceValue)

        ' Generate Resource specifications
        For Each resourceWrapper In resourceWrappers
            If TypeOf resourceWrapper.Resource Is BacnetIPNetworkValueResource Then
                ' Two requests are made per resource, so a matched wrapper receives both a Value
                ' and a Status on every refresh.
                resourceSpecifications.Add(New ResourceValueSpecification(resourceWrapper.Index, IPMemoryElement.NetworkValue))
                resourceSpecifications.Add(New ResourceValueSpecification(resourceWrapper.Index, IPMemoryElement.NetworkValueStatus))
            End If
        Next

        resourceValues = gfxService.ReadMultipleResourceValues(resourceSpecifications)

        For Each resourceValue In resourceValues
            Dim dynamicWrapper As DynamicResourceWrapper = CType(resourceWrappers.FirstOrDefault(Function(item) item.Index = resourceValue.Specification.ResourceIndex), DynamicResourceWrapper)
            Dim statusValue As Integer

            If dynamicWrapper Is Nothing Then
                Continue For
            End If

            If resourceValue.Specification.ValueType = IPMemoryElement.NetworkValue Then
                ' A reading of NaN, in any letter case, is stored as the text "null" instead of
                ' the raw string.
                dynamicWrapper.AddPropertyValue("Value", If(resourceValue.Value.ToLower() = "nan", "null", resourceValue.Value))
            ElseIf Integer.TryParse(resourceValue.Value, NumberStyles.Any, CultureInfo.InvariantCulture, statusValue) Then
                dynamicWrapper.AddPropertyValue("Status", EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueStatus), CType(statusValue, BacnetIPNetworkValueStatus)))
            Else
                ' A status that is not an integer falls back to the value formatted with the
                ' resource's format, again turning NaN into "null".
                dynamicWrapper.AddPropertyValue("Status", If(resourceValue.Value.ToLower() = "nan", "null", resourceValue.GetFormattedValue(dynamicWrapper.Resource.ResourceFormat, grid.Application.ProjectManager.Project)))
            End If
        Next
    End Sub
End Class
