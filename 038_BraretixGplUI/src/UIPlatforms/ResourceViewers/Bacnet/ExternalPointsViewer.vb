' Shows the BACnet external point resources in a grid with their configured fields, a time
' interval column, and live value and status columns. On a full refresh with the device online,
' OnBeforeRefresh reads point values from the device in batches and stores them on the
' ValueAndStatusResourceWrapper instances made by CreateResourceWrapper. The Current Value and
' Status columns then read those wrapper properties. The context menu opens configuration for one
' point, or disables or duplicates every selected point.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data

Namespace UIPlatforms.ResourceViewers.Bacnet

    Public Class ExternalPointsViewer
        Inherits ResourceViewGrid

        ''' <summary>
        ''' Largest number of points asked for in one device request. For example, 200 wrappers are
        ''' sent as batches of 92, 92 and 16.
        ''' </summary>
        Private Const MaxExternalPointquery As Integer = 92
#Region "Constructors"

        Public Sub New()

        End Sub

#End Region

#Region "Public properties"

        Public Overrides ReadOnly Property ViewerName As String
            Get
                Return "Network Values"
            End Get
        End Property

#End Region

#Region "Overridables"

        ''' <summary>
        ''' Current Value and Status are bound to the wrapper rather than the resource. They are
        ''' hidden when added and do not refresh on property changes, because OnBeforeRefresh is
        ''' what fills them.
        ''' </summary>
        Protected Overrides Sub Initialize()
            SupportedResourceTypes.Add(GetType(BacnetExternalPointResource))
            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Configuration Type", Me, "BindingType/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Access Type", Me, "AccessType/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Device Instance", Me, "DeviceID/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Object Instance", Me, "GetObjectIdentifier()"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Property", Me, "PropertyID/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Data Type", Me, "DataType/Value"))
            ResourceGridColumns.Add(New TextDataBoundGridColumn("Default Value", Me, "DefaultValue/Value"))

            ResourceGridColumns.Add(New CustomTextGridColumn("Time Interval", Me,
                                        New GridColumnGetValueCallback(AddressOf OnGetTimeIntervalValue),
                                        Nothing))

            Dim valueColumn = New TextDataBoundGridColumn("Current Value", Me, "Value", "Current Value", DataBoundQueryType.UseResourceWrapper)
            valueColumn.AutoDisplayWhenAdded = False
            valueColumn.RefreshOnPropertyChange = False
            ResourceGridColumns.Add(valueColumn)

            Dim statusColumn = New TextDataBoundGridColumn("Status", Me, "Status", "Status", DataBoundQueryType.UseResourceWrapper)
            statusColumn.AutoDisplayWhenAdded = False
            statusColumn.RefreshOnPropertyChange = False
            ResourceGridColumns.Add(statusColumn)

            Dim configureTool = New ButtonTool("Configure")
            configureTool.SharedProps.Caption = "Configure..."
            Dim disableTool = New ButtonTool("Disable")
            disableTool.SharedProps.Caption = "Disable"
            Dim duplicateTool = New ButtonTool("Duplicate")
            duplicateTool.SharedProps.Caption = "Duplicate..."

            AddContextMenuItem(configureTool)
            AddContextMenuItem(duplicateTool)
            AddContextMenuItem(disableTool)
        End Sub

        ''' <summary>
        ''' The base handler runs after the viewer-specific action for every key, including keys not
        ''' matched here.
        ''' </summary>
        Protected Overrides Sub OnContextMenuToolClicked(tool As Infragistics.Win.UltraWinToolbars.ToolBase)
            Select Case tool.Key
                Case "Configure"
                    ' Uses only the first selected wrapper; UpdateContextMenuToolsVisibility shows
                    ' this item only when exactly one row is selected.
                    ConfigureBlock(SelectedResourceWrappers(0))
                Case "Disable"
                    DisableSelectedPoints()
                Case "Duplicate"
                    DuplicatePoints()
            End Select
            MyBase.OnContextMenuToolClicked(tool)
        End Sub

        Protected Sub ConfigureBlock(wrapper As ResourceWrapper)
            CType(Application.UIPlatform, UIPlatforms.Bacnet.BacnetUIPlatform).ShowResourceConfiguration(New AdvancedConfigurableResource() {CType(wrapper.Resource, AdvancedConfigurableResource)})

        End Sub

        Private Sub DisableSelectedPoints()
            ' Handles pending UI messages before the wait cursor is set. The Finally block
            ' restores the cursor even if Disable throws partway through the selection.
            System.Windows.Forms.Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            Try

                For Each wrpr In SelectedResourceWrappers
                    CType(wrpr.Resource, BacnetExternalPointResource).Disable(True)
                    ' Repaints after each point, so progress shows while a long selection is being
                    ' disabled.
                    Me.Update()
                Next
            Finally
                Cursor.Current = Cursors.Default
            End Try


        End Sub

        Private Sub DuplicatePoints()
            ' The generator receives all selected points before its modal dialog opens, and Using
            ' disposes it once the dialog closes.
            Using generator = New UIPlatforms.Bacnet.ExternalPointGenerator
                For Each wrpr In SelectedResourceWrappers
                    generator.PointsToDuplicate.Add(CType(wrpr.Resource, BacnetExternalPointResource))
                Next
                generator.Application = Application
                generator.ShowDialog()
            End Using
        End Sub

        Protected Overrides Sub UpdateContextMenuToolsVisibility()
            GetContextMenuItem("Configure").SharedProps.Visible = (SelectedRows.Count = 1)
            ' Marks Duplicate as the start of a new group in the menu.
            GetContextMenuItem("Duplicate").SharedProps.ToolInstances(0).InstanceProps.IsFirstInGroup = True
            GetContextMenuItem("Disable").SharedProps.Visible = SelectedRows.Count >= 1
            GetContextMenuItem("Duplicate").SharedProps.Visible = SelectedRows.Count >= 1


            MyBase.UpdateContextMenuToolsVisibility()
        End Sub

        Protected Overrides Function CreateResourceWrapper(resource As ResourceUsageInfo) As ResourceWrapper
            ' Every row gets this wrapper type, so the casts in OnBeforeRefresh succeed.
            Return New ValueAndStatusResourceWrapper(resource)

        End Function

        Protected Overrides Sub OnBeforeRefresh(resourceWrappers As System.Collections.Generic.List(Of ResourceWrapper), refreshAll As Boolean)
            ' Partial refreshes and an offline device leave the stored values and statuses as they
            ' are.
            If Not refreshAll OrElse Not Application.DevicePlatform.DeviceIsOnline Then
                Exit Sub
            End If
            Dim wrappers = resourceWrappers.Count
            Dim queryCount As Integer
            Dim index As Integer = 0
            Dim buildingData = New List(Of Byte)
            While index < wrappers
                ' Picks the smaller of the remaining count and the batch limit: with 100 wrappers,
                ' index 0 gives 92 and index 92 gives 8.
                queryCount = CInt(IIf(wrappers - index < MaxExternalPointquery, wrappers - index, MaxExternalPointquery))

                For i = 0 To queryCount - 1
                    Dim wrp = CType(resourceWrappers(i + index), ValueAndStatusResourceWrapper)
                    ' Each point is sent as a 16-bit index in the resource's configured byte
                    ' order, so a batch request is 2 × queryCount bytes long. CShort throws
                    ' OverflowException for an index outside the Int16 range.
                    Dim indexData = BinaryConverter.GetBytes(CShort(wrp.Index), CType(wrp.Resource, BinaryConfigurableResource).ConfigurationEndianness)
                    buildingData.AddRange(indexData)
                Next
                Dim resultData = CType(Application.DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)().SendPrivateData(15, buildingData.ToArray)
                ' Cleared so the next batch starts with an empty request.
                buildingData.Clear()
                ' Each reply record is 5 bytes: a 4-byte Single, then a status byte. For a batch
                ' of 8 the reply must be exactly 40 bytes, or the whole batch is skipped and keeps
                ' its old values. For i = 2, the value is read from bytes 10 to 13 and the status
                ' from byte 14.
                If resultData.Length = queryCount * 5 Then
                    For i = 0 To queryCount - 1
                        Dim wrp = CType(resourceWrappers(i + index), ValueAndStatusResourceWrapper)
                        Dim value = BinaryConverter.ToSingle(resultData, i * 5, CType(wrp.Resource, BinaryConfigurableResource).ConfigurationEndianness)
                        Dim status = resultData(i * 5 + 4)
                        wrp.Value = value
                        wrp.Status = CType(status, ExternalPointStatus)
                    Next
                End If

                index += queryCount
            End While
        End Sub


        ''' <summary>
        ''' Both groups of access types show the poll time in seconds, for example a PollTime of 30
        ''' gives "30 s". Every other access type shows "N/A".
        ''' </summary>
        Private Function OnGetTimeIntervalValue(resourceWrapper As ResourceWrapper) As Object
            Dim extPointResource = CType(resourceWrapper.Resource, BacnetExternalPointResource)
            Select Case extPointResource.AccessType.Value
                Case ExternalPointAccessType.AbsentStill, _
                     ExternalPointAccessType.AbsentWhenOff, _
                     ExternalPointAccessType.AbsentWhenOn, _
                     ExternalPointAccessType.DisabledWhenOn
                    Return CStr(extPointResource.PollTime.Value) & " s"
                Case ExternalPointAccessType.WrittenBySlaveAlways, _
                     ExternalPointAccessType.WrittenBySlaveAlwaysAlarm, _
                     ExternalPointAccessType.WrittenBySlaveStill
                    Return CStr(extPointResource.PollTime.Value) & " s"
                Case Else
                    Return "N/A"
            End Select

        End Function

#End Region

    End Class

End Namespace
