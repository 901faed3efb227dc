Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers


Namespace UIPlatforms.Bacnet.Configuration
    ''' <summary>
    ''' Reads PresentValue for every BACnet row of the grid in a single request and writes the
    ''' results into the rows.
    ''' </summary>
    Public Class BacnetDynamicResourceViewGridRefreshHandler
        Implements IDynamicResourceViewGridRefreshHandler
        ''' <summary>
        ''' The dynamic resource view grid will call this method to handle a refresh 
        ''' operation. 
        ''' </summary>
        ''' <param name="grid">The <see cref="DynamicResourceViewGrid"/> that will update the resource values.</param>
        ''' <param name="resourceWrappers">The collection of <see cref="DynamicResourceWrapper"/> currently displayed 
        ''' in the grid.</param>
        ''' <remarks >The implementation is responsible to refresh 
        ''' the values inside the rows based on the <see cref="DynamicResourceViewGrid.VisibleColumnInfo"/></remarks>
        Public Sub HandleRefresh(grid As DynamicResourceViewGrid, resourceWrappers As System.Collections.Generic.IEnumerable(Of ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
            'This is an example of how to read multiple values from devices without 
            'having to enumerate the resources in the grid. This can increase performance
            'because there is no round trip between read operations.
            Dim bacnetService As IBacnetService
            Dim rph As ReadPropertyHelper
            Dim objectReference As ObjectPropertyReference
            Dim valuesRead As Dictionary(Of ObjectPropertyReference, Object)
            Dim bacnetResources As Dictionary(Of ObjectPropertyReference, DynamicResourceWrapper)

            ' Without a BACnet service on the device, no row value is changed.
            bacnetService = grid.Application.DevicePlatform.Device.GetService(Of IBacnetService)()

            If bacnetService IsNot Nothing Then
                rph = bacnetService.CreateReadPropertyHelper()

                bacnetResources = New Dictionary(Of ObjectPropertyReference, DynamicResourceWrapper)()

                For Each wrapper As DynamicResourceWrapper In resourceWrappers
                    ' Rows that are not BACnet objects are skipped and keep their current values.
                    If TypeOf wrapper.Resource Is BacnetObjectResource Then
                        Dim bacnetResource As BacnetObjectResource
                        bacnetResource = DirectCast(wrapper.Resource, BacnetObjectResource)

                        objectReference = New ObjectPropertyReference(bacnetResource.GetObjectIdentifier(), PropertyIdentifier.PresentValue)
                        ' Add throws if two rows share the same object identifier.
                        bacnetResources.Add(objectReference, wrapper)
                    End If
                Next

                ' With no BACnet rows, no read request is made.
                If bacnetResources.Count <> 0 Then
                    valuesRead = rph.ReadObjectProperties(bacnetResources.Keys)

                    For Each objectKvp In valuesRead
                        Dim foundWrapper As DynamicResourceWrapper
                        ' Entries are matched on their identifier fields, not by a dictionary
                        ' lookup, so returned keys that are other instances still match. When
                        ' nothing matches, SingleOrDefault yields an empty pair whose Value is
                        ' Nothing.
                        foundWrapper = bacnetResources.Where(Function(p) p.Key.ObjectIdentifier = objectKvp.Key.ObjectIdentifier AndAlso
                                                                         p.Key.PropertyIdentifier = objectKvp.Key.PropertyIdentifier).SingleOrDefault().Value

                        If foundWrapper IsNot Nothing Then
                            ' A failed read shows "Read Error" in place of a value.
                            If TypeOf objectKvp.Value Is [Error] Then
                                foundWrapper.AddPropertyValue("PresentValue", "Read Error")
                            Else
                                If foundWrapper.Resource.ResourceFormat IsNot Nothing Then
                                    ' CSng requires a numeric present value whenever the resource
                                    ' has a format.
                                    foundWrapper.AddPropertyValue("PresentValue", foundWrapper.Resource.ResourceFormat.GetFormattedText(CSng(objectKvp.Value),
                                        grid.Application.ProjectManager.Project))
                                Else
                                    foundWrapper.AddPropertyValue("PresentValue", objectKvp.Value)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End Sub
    End Class
End Namespace
