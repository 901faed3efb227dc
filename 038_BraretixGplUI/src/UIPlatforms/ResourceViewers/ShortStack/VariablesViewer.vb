' Lists numeric, boolean and enum value resources in a grid, with static identity columns and two
' live columns, present value and Auto/Manual mode. The live columns call the device only when it
' is online. Otherwise, or when a read throws, the cell shows text instead of a value. Before a
' full refresh, each distinct network variable behind the listed rows is refreshed, so that the
' mode is evaluated again.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Shared.Collections

Namespace UIPlatforms.ResourceViewers.ShortStack
    Public Class VariablesViewer
        Inherits ResourceViewGrid

#Region " Viewer implementation "

        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return "Variables"
            End Get
        End Property

        Protected Overrides Sub Initialize()

            Me.SupportedResourceTypes.Add(GetType(ShortStackNumericValueResource))
            Me.SupportedResourceTypes.Add(GetType(ShortStackBooleanValueResource))
            Me.SupportedResourceTypes.Add(GetType(ShortStackEnumValueResource))

            Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            Me.ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
            Me.ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))

            ' Type is derived from each row's resource type through the resource manager's display
            ' name.
            Me.ResourceGridColumns.Add(New CustomTextGridColumn("Type", Me, "Type", AddressOf OnGetObjectType, Nothing))

            Me.ResourcePropertyNamesNetworkUpdate.Add("MemoryValue")

            ' The present value is computed by callback and is left out of property-change
            ' refreshes.
            Dim column As CustomTextGridColumn = New CustomTextGridColumn("PresentValue", Me, "Present Value", AddressOf OnGetPresentValue, Nothing)
            column.AutoDisplayWhenAdded = False
            column.RefreshOnPropertyChange = False
            Me.ResourceGridColumns.Add(column)

            column = New CustomTextGridColumn("Mode", Me, "Mode", AddressOf OnGetMode, Nothing)
            column.AutoDisplayWhenAdded = False
            column.RefreshOnPropertyChange = False
            Me.ResourceGridColumns.Add(column)

        End Sub

        ''' <summary>
        ''' Only a full refresh triggers the network reads; partial refreshes leave the variables as
        ''' they are.
        ''' </summary>
        Protected Overrides Sub OnBeforeRefresh(ByVal resourceWrappers As List(Of ResourceWrapper), ByVal refreshAll As Boolean)

            If (refreshAll) Then

                'Force refresh the network variables to re-evaluate the variable Mode
                Dim networkVariables As PowerList(Of Braretix.Network.Data.Lon.INetworkVariable) = New PowerList(Of Braretix.Network.Data.Lon.INetworkVariable)()
                ' Turning off multiple instances removes duplicates, so if three rows share one
                ' network variable, Refresh runs on it once rather than three times.
                networkVariables.AllowMultipleInstances = False

                For Each resourceWrapper As ResourceWrapper In resourceWrappers
                    ' Every listed resource must derive from ShortStackObjectValueResource, or
                    ' DirectCast throws.
                    networkVariables.Add(DirectCast(resourceWrapper.Resource, ShortStackObjectValueResource).GetNetworkVariable())
                Next

                For Each networkVariable As Braretix.Network.Data.Lon.ILonDataObject In networkVariables
                    networkVariable.Refresh()
                Next networkVariable

            End If
        End Sub


        Private Function OnGetPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object

            If (Not Application.DevicePlatform.DeviceIsOnline) Then

                Return "Device is offline"
            Else
                Try
                    Dim resource As ShortStackObjectValueResource = CType(resourceWrapper.Resource, ShortStackObjectValueResource)

                    ' Without a format the raw read result is shown; with one, the result is
                    ' converted to Single and formatted against the current project.
                    If (resource.ResourceFormat Is Nothing) Then

                        Return resource.Read(False)
                    Else

                        Return resource.ResourceFormat.GetFormattedText(CSng(resource.Read(False)), Application.ProjectManager.Project)
                    End If
                Catch ex As Exception

                    ' Any failure in reading or formatting is shown as its message in the cell
                    ' instead of propagating to the grid.
                    Return ex.Message
                End Try
            End If

        End Function

        Private Function OnGetMode(ByVal resourceWrapper As ResourceWrapper) As Object

            If (Not Application.DevicePlatform.DeviceIsOnline) Then

                Return "Device is offline"
            Else
                Try
                    ' The manual flag from the resource is turned into the label "Manual" or
                    ' "Auto"; a failed read falls through to the message below.
                    Return CStr(IIf(CType(resourceWrapper.Resource, ShortStackObjectValueResource).IsManual(False), "Manual", "Auto"))
                Catch ex As Exception

                    Return ex.Message
                End Try
            End If

        End Function

        Private Function OnGetObjectType(ByVal resourceWrapper As ResourceWrapper) As Object

            Return Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(resourceWrapper.ResourceType)
        End Function

#End Region

    End Class
End Namespace
