' Fills the "Value" column during a resource grid refresh, setting it for each IP2 control numeric
' variable to the variable's formatted present value.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace IP2
    Public Class IP2DynamicResourceViewGridControlVariableRefreshHandler

        Implements IDynamicResourceViewGridRefreshHandler

        Public Sub _
            HandleRefresh(grid As DynamicResourceViewGrid,
                          resourceWrappers As IEnumerable(Of ResourceWrapper)) _
            Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
            ' Wrappers that are not DynamicResourceWrapper, and resources of any other type, get
            ' no "Value" entry from this handler.
            For Each wrapper In resourceWrappers.OfType(Of DynamicResourceWrapper)()

                Dim variableResource = _
                        TryCast(wrapper.Resource, _
                                IP2ControlNumericVariableResource)

                If variableResource Is Nothing Then
                    Continue For
                End If

                Dim formattedValue As String

                ' Any exception while formatting makes that row show "Read Error" instead of
                ' aborting the refresh for the remaining rows.
                Try
                    formattedValue =
                        CType(variableResource, IPresentValueHolder).GetFormattedValue()
                Catch ex As Exception
                    formattedValue = "Read Error"
                End Try

                wrapper.AddPropertyValue("Value", _
                                         formattedValue)
            Next
        End Sub
    End Class

End Namespace
