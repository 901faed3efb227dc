' Fills the "Value" and "Status" columns for each IP2 BACnet network value during a grid refresh.
' It reads the remote object from its device and formats the property that the resource targets.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace IP2
    Public Class _
        IP2DynamicResourceViewGridNetworkValueRefreshHandler

        Implements IDynamicResourceViewGridRefreshHandler

        Public Sub _
            HandleRefresh(grid As DynamicResourceViewGrid,
                          resourceWrappers As IEnumerable(Of ResourceWrapper)) _
            Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
            For Each wrapper In resourceWrappers.OfType(Of DynamicResourceWrapper)() _
                .Where(Function(w) _
                           TypeOf w.Resource Is _
                               IP2BacnetNetworkValueResource)
                Dim networkValue = _
                        CType(wrapper.Resource, _
                              IP2BacnetNetworkValueResource)
                ' Both start as "Read Error" and the catch below is empty. Whatever was not
                ' assigned before a failure keeps that text: if the read itself throws, both show
                ' "Read Error", and if only GetFormattedNetworkStatus throws, the real value shows
                ' beside a "Read Error" status.
                Dim value = "Read Error"
                Dim status = "Read Error"

                Try
                    Dim remoteObject = _
                            New IP2BacnetNetworkValueRuntimeHelper(networkValue).ReadRemoteObjectFromDevice()

                    ' The remote property is looked up by the configured PropertyIdentifier and
                    ' formatted with the resource's own ResourceFormat.
                    Dim propertyId = networkValue.Target.Value.PropertyIdentifier.Value
                    Dim remoteProperty = remoteObject.Properties(propertyId)

                    value = _
                        remoteProperty.GetFormattedValue(networkValue.ResourceFormat)
                    status = _
                        remoteProperty.GetFormattedNetworkStatus()
                Catch ex As Exception
                End Try

                ' Both entries are added for every network value row, whether the device read
                ' succeeded or not.
                wrapper.AddPropertyValue("Value", _
                                         value)
                wrapper.AddPropertyValue("Status", _
                                         status)
            Next
        End Sub
    End Class

End Namespace
