' Shows the BACnet hardware inputs and outputs of the project in a resource grid, with columns
' whose text is computed by callbacks from each row's ResourceWrapper. A hardware output
' configured as Floating is linked to a BacnetFloatingOutputResource, and the Name, Type,
' delete-pair and find-references paths all follow that link through the first relationship, or
' through GetFloatingResource, of the output. The Present Value column reads the device live
' through the BACnet service, only while the device is online. The column order set in Initialize
' is relied on later by SetApplication and SortResourceGridColumn.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.ComponentModel

Namespace UIPlatforms.ResourceViewers.Bacnet
  ''' <summary>
  ''' Displays the hardware inputs and outputs
  ''' </summary>
  Public Class HardwareIOsViewer
    Inherits ResourceViewGrid

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property ViewerName As String
      Get
        Return "Hardware IOs"
      End Get
    End Property

    ''' <inheritdoc/>
    Protected Overrides Sub Initialize()
      SupportedResourceTypes.Add(GetType(BacnetHardwareInputResource))
      SupportedResourceTypes.Add(GetType(BacnetHardwareOutputResource))

      ResourcePropertyNamesNetworkUpdate.Add("Value")

      'Add the source to the viewer
      ResourceGridColumns.Add(New TextDataBoundGridColumn("Source", Me, "GetSourceNameToDisplay()", "Source"))
      ' Keep Source at position 0 and Number at position 1: SetApplication toggles
      ' ResourceGridColumns(0), and SortResourceGridColumn sorts by grid column 1.
      ResourceGridColumns.Add(New ShortStack.HardwareIONumberGridColumn("Number", Me, "Number"))
      ResourceGridColumns.Add(New CustomTextGridColumn("Name", Me, "Name", AddressOf OnGetHardwareIOName, AddressOf OnSetHardwareIOName))
      ResourceGridColumns.Add(New CustomTextGridColumn("Type", Me, "Type", AddressOf OnGetHardwareIOType, Nothing))
      ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
      ResourceGridColumns.Add(New CustomTextGridColumn("DefaultValue", Me, "Default Value", AddressOf OnGetHardwareIODefaultValue, Nothing))
      Dim presentValueColumn As New CustomTextGridColumn("PresentValue", Me, "Present Value", AddressOf OnGetHardwareIOPresentValue, Nothing)
      ' Its getter reads from the device on every call, so the column starts hidden and is not
      ' redrawn when a resource property changes.
      presentValueColumn.AutoDisplayWhenAdded = False
      presentValueColumn.RefreshOnPropertyChange = False
      ResourceGridColumns.Add(presentValueColumn)
      ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))


      'Add custom buttons
      CustomButtons.Add(New CustomButtonInfo("AddFloating", My.Resources.UI_Strings.HardwareIOsViewer_AddFloatingPair, AddressOf OnAddFloatingPairClicked))
      CustomButtons.Add(New CustomButtonInfo("DeleteFloating", My.Resources.UI_Strings.HardwareIOsViewer_DeleteFloatingPair, AddressOf OnDeleteFloatingPairClicked))

    End Sub

    ''' <inheritdoc/>
    Protected Overrides Function CreateResourceWrapper(resource As ResourceUsageInfo) As ResourceWrapper
      Return New ResourceWrapper(resource)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
      ' The Name column may display "pair/name" for floating outputs, so the cell is reset to the
      ' bare resource name before editing, and the prefix never reaches OnSetHardwareIOName.
      If e.ColumnIndex = Me.Columns("Name").Index Then
        Dim resourceWrapper As ResourceWrapper = TryCast(Me.Rows(e.RowIndex).Tag, ResourceWrapper)
        If resourceWrapper IsNot Nothing Then
          Me(e.ColumnIndex, e.RowIndex).Value = resourceWrapper.Resource.Name
        End If
      End If
    End Sub

#Region "HardwareIOs specifics"

    Private Function OnGetHardwareIOName(ByVal resourceWrapper As ResourceWrapper) As Object
      Dim name As String = resourceWrapper.Name
      ' Only floating outputs get a prefix, taken from the first relation where the output is the
      ' target. For example, pair "Valve1" and output "Out3" display as "Valve1/Out3". An output
      ' with no relation shows its own name.
      If TypeOf resourceWrapper.Resource Is BacnetHardwareOutputResource AndAlso DirectCast(resourceWrapper.Resource, BacnetHardwareOutputResource).SignalType.Value = OutputSignalType.Floating Then
        Dim relations As List(Of ResourceRelationship) = resourceWrapper.Resource.GetRelationsAsTarget()
        If (relations.Count > 0) Then
          name = DirectCast(DirectCast(relations(0).FromResource, BacnetFloatingOutputResource), ResourceUsageInfo).Name + "/" + name
        End If
      End If
      Return name
    End Function

    Private Sub OnSetHardwareIOName(resourceWrapper As ResourceWrapper, value As Object)
      ' A floating output's name is also kept on the matching temporary output of its pair, both
      ' ObjectName and Name, and saved there. The match is by index against CloseOutput and then
      ' OpenOutput. If neither matches, or the output has no pair yet, only the wrapper name below
      ' changes.
      If TypeOf resourceWrapper.Resource Is BacnetHardwareOutputResource AndAlso DirectCast(resourceWrapper.Resource, BacnetHardwareOutputResource).SignalType.Value = OutputSignalType.Floating AndAlso resourceWrapper.Resource.GetRelationsAsTarget().Count > 0 Then
        Dim floatingObject As BacnetFloatingOutputResource = DirectCast(resourceWrapper.Resource.GetRelationsAsTarget()(0).FromResource, BacnetFloatingOutputResource)
        If (floatingObject.CloseOutput.Value = resourceWrapper.Index) Then
          floatingObject.TemporaryCloseOutput.ObjectName.Value = CStr(value)
          floatingObject.TemporaryCloseOutput.Name = CStr(value)
          floatingObject.TemporaryCloseOutput.Save()
        ElseIf (floatingObject.OpenOutput.Value = resourceWrapper.Index) Then
          floatingObject.TemporaryOpenOutput.ObjectName.Value = CStr(value)
          floatingObject.TemporaryOpenOutput.Name = CStr(value)
          floatingObject.TemporaryOpenOutput.Save()
        End If
      End If

      ' The wrapper name is updated in every case, after any save of the temporary output above.
      resourceWrapper.Name = CStr(value)
    End Sub

    ''' <summary>
    ''' Inputs show the description of their signal interpretation. Outputs show the description of
    ''' their signal type, and floating outputs that have a pair add " / Open" or " / Close".
    ''' </summary>
    Private Function OnGetHardwareIOType(ByVal resourceWrapper As ResourceWrapper) As Object
      If TypeOf resourceWrapper.Resource Is BacnetHardwareInputResource Then
        Dim type As InputSignalInterpretation = DirectCast(resourceWrapper.Resource, BacnetHardwareInputResource).SignalInterpretation.Value
        Return EnumTools.GetEnumMemberDescription(type.[GetType](), CType(type, [Enum]))
      Else
        Dim type As OutputSignalType = DirectCast(resourceWrapper.Resource, BacnetHardwareOutputResource).SignalType.Value

        If type = OutputSignalType.Floating Then
          Dim floating As BacnetFloatingOutputResource = DirectCast(resourceWrapper.Resource, BacnetHardwareOutputResource).GetFloatingResource()
          If floating IsNot Nothing Then
            ' Any floating output whose index is not OpenOutput is labeled Close. For example,
            ' with OpenOutput 4, index 4 shows "/ Open" and index 5 shows "/ Close".
            If (resourceWrapper.Resource.Index = floating.OpenOutput.Value) Then
              Return EnumTools.GetEnumMemberDescription(type.[GetType](), CType(type, [Enum])) + " / Open"
            Else
              Return EnumTools.GetEnumMemberDescription(type.[GetType](), CType(type, [Enum])) + " / Close"
            End If
          End If
        End If
        ' Reached for non-floating outputs and for floating outputs whose GetFloatingResource
        ' returned Nothing.
        Return EnumTools.GetEnumMemberDescription(type.[GetType](), CType(type, [Enum]))
      End If
    End Function

    Private Function OnGetHardwareIODefaultValue(ByVal resourceWrapper As ResourceWrapper) As Object

      Dim defaultValueString As String = String.Empty
      ' NaN stays in place for an Unassigned output or a Disconnected input, so such an output or
      ' input is displayed as the formatted or plain text of NaN rather than a number.
      Dim defaultValue As Single = Single.NaN

      If TypeOf resourceWrapper.Resource Is BacnetHardwareOutputResource Then
        Dim output As BacnetHardwareOutputResource = DirectCast(resourceWrapper.Resource, BacnetHardwareOutputResource)
        If Not output.SignalType.Value = OutputSignalType.Unassigned Then
          defaultValue = CSng(DirectCast(output.Default, ScalarProperty).Value)
        End If
      ElseIf TypeOf resourceWrapper.Resource Is BacnetHardwareInputResource Then
        Dim input As BacnetHardwareInputResource = DirectCast(resourceWrapper.Resource, BacnetHardwareInputResource)
        If Not input.SignalInterpretation.Value = InputSignalInterpretation.Disconnected Then
          defaultValue = CSng(DirectCast(input.Default, ScalarProperty).Value)
        End If
      Else
        ' Neither input nor output: the fixed text is returned before the BacnetObjectResource
        ' cast below.
        Return "Unconfigured"
      End If

      Dim inputScalarResource As BacnetObjectResource = DirectCast(resourceWrapper.Resource, BacnetObjectResource)

      ' With a resource format, the value is formatted against the current project. Otherwise CStr
      ' gives the culture-dependent plain text, for example "21.5".
      If inputScalarResource.ResourceFormat IsNot Nothing Then
        defaultValueString = resourceWrapper.Resource.ResourceFormat.GetFormattedText(defaultValue,
                                                    MyBase.Application.ProjectManager.Project)
      Else
        defaultValueString = CStr(defaultValue)
      End If

      Return defaultValueString
    End Function

    ''' <summary>
    ''' When the device is offline, the fixed text is returned without touching the device.
    ''' Otherwise PresentValue is read as Single and formatted like the default value. Any exception
    ''' from the read, the cast or the formatting becomes the cell text instead of propagating.
    ''' </summary>
    Private Function OnGetHardwareIOPresentValue(ByVal resourceWrapper As ResourceWrapper) As Object
      If Not MyBase.Application.DevicePlatform.DeviceIsOnline Then
        Return "Device is offline"
      End If

      Try
        Dim presentValue As String = String.Empty
        Dim objectIdentifier As ObjectIdentifier = DirectCast(resourceWrapper.Resource, BacnetObjectResource).GetObjectIdentifier()

        Dim value As Single = CSng(MyBase.Application.DevicePlatform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService)().ReadObjectProperty(objectIdentifier, PropertyIdentifier.PresentValue, GetType(Single)))
        Dim inputScalarResource As BacnetObjectResource = DirectCast(resourceWrapper.Resource, BacnetObjectResource)

        If inputScalarResource.ResourceFormat IsNot Nothing Then
          presentValue = resourceWrapper.Resource.ResourceFormat.GetFormattedText(value,
                                                      MyBase.Application.ProjectManager.Project)
        Else
          presentValue = CStr(value)
        End If

        Return presentValue
      Catch ex As Exception
        Return ex.Message
      End Try
    End Function


    ''' <summary>
    ''' Same result as OnGetHardwareIOType, but floating outputs get no Open or Close suffix.
    ''' </summary>
    Private Function GetHardwareIOType(ByVal resourceWrapper As ResourceWrapper) As Object
      If TypeOf resourceWrapper.Resource Is BacnetHardwareInputResource Then
        Dim type As InputSignalInterpretation = DirectCast(resourceWrapper.Resource, BacnetHardwareInputResource).SignalInterpretation.Value
        Return EnumTools.GetEnumMemberDescription(type.[GetType](), CType(type, [Enum]))
      Else
        Dim type As OutputSignalType = DirectCast(resourceWrapper.Resource, BacnetHardwareOutputResource).SignalType.Value
        Return EnumTools.GetEnumMemberDescription(type.[GetType](), CType(type, [Enum]))
      End If
    End Function
#End Region

#Region "Custom button clicks"
    Protected Overrides Function IsCustomButtonVisible(button As CustomButtonInfo) As Boolean
      Select Case button.ButtonKey
        Case "DeleteFloating"
          ' Only the first selected row decides visibility. Delete is offered only when that row
          ' is a hardware output configured as Floating.
          If MyBase.SelectedRows.Count > 0 AndAlso MyBase.SelectedResourceWrappers(0).ResourceType Is GetType(BacnetHardwareOutputResource) Then
            Return DirectCast(MyBase.SelectedResourceWrappers(0).Resource, BacnetHardwareOutputResource).SignalType.Value = OutputSignalType.Floating
          Else
            Return False
          End If
        Case Else
          ' AddFloating, and any key other than DeleteFloating, is always shown.
          Return True
      End Select
    End Function

    ''' <summary>
    ''' Takes the first index for a floating output resource, creates the next such resource from
    ''' that index, and opens its configuration. Application.UIPlatform must be a BacnetUIPlatform,
    ''' and the created resource must be an AdvancedConfigurableResource, or the casts throw.
    ''' </summary>
    Private Sub OnAddFloatingPairClicked(ByVal sender As Object, ByVal e As EventArgs)
      Dim firstResourceIndex As Integer = MyBase.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(BacnetFloatingOutputResource), True)
      Dim resourceInfos As ResourceUsageInfo = MyBase.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetFloatingOutputResource), Nothing, String.Empty, True, 0, firstResourceIndex)

      DirectCast(MyBase.Application.UIPlatform, BacnetUIPlatform).ShowResourceConfiguration(New AdvancedConfigurableResource() {DirectCast(resourceInfos, AdvancedConfigurableResource)})
    End Sub

    Private Sub OnDeleteFloatingPairClicked(ByVal sender As Object, ByVal e As EventArgs)
      ' Nothing happens when the selected row's output has no pair yet.
      If MyBase.SelectedResourceWrappers(0).Resource.GetRelationsAsTarget().Count = 0 Then Return
      'Get the floating pair from the selected row's hardware output resource
      Dim floatingPair As BacnetFloatingOutputResource = DirectCast(MyBase.SelectedResourceWrappers(0).Resource.GetRelationsAsTarget()(0).FromResource, BacnetFloatingOutputResource)
      ' Button2 (No) is the default, so pressing Enter does not delete the pair.
      If MessageBox.Show(My.Resources.UI_Strings.HardwareIOsViewer_DeleteFloatingPairConfirmation,
                         ApplicationInformation.ApplicationName,
                         MessageBoxButtons.YesNo,
                         MessageBoxIcon.Question,
                         MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
        floatingPair.Delete()
      End If
    End Sub

    ''' <summary>
    ''' Returns the distinct floating pairs behind the selected rows, in row order. Both outputs of
    ''' a pair resolve to the same pair, so Contains keeps it once. Rows without a wrapper, and
    ''' input rows, are skipped.
    ''' </summary>
    Private Function GetSelectedFloatingPairs() As List(Of BacnetFloatingOutputResource)

      Dim floatingPairs As New List(Of BacnetFloatingOutputResource)

      For Each row As DataGridViewRow In MyBase.SelectedRows
        Dim resourceWrapper As ResourceWrapper = TryCast(row.Tag, ResourceWrapper)
        If resourceWrapper IsNot Nothing Then
          Dim floatingPair As BacnetFloatingOutputResource
          If TypeOf resourceWrapper.Resource Is BacnetHardwareOutputResource Then
            Dim output As BacnetHardwareOutputResource = DirectCast(resourceWrapper.Resource, BacnetHardwareOutputResource)
            floatingPair = output.GetFloatingResource()
          Else
            floatingPair = Nothing
          End If

          If floatingPair IsNot Nothing AndAlso Not floatingPairs.Contains(floatingPair) Then
            floatingPairs.Add(floatingPair)
          End If
        End If
      Next

      Return floatingPairs
    End Function

#End Region

#Region "Find all references"
    ''' <summary>
    ''' With no selection nothing happens. If any selected output belongs to a floating pair, only
    ''' the first such pair's block references are searched. Otherwise the base search runs.
    ''' </summary>
    Protected Overrides Sub FindAllResourceReferences()
      If Not MyBase.SelectedRows.Count = 0 Then
        Dim floatingPairs As List(Of BacnetFloatingOutputResource) = Nothing

        floatingPairs = GetSelectedFloatingPairs()

        If floatingPairs.Count > 0 Then
          MyBase.Application.SearchResultsPane.FindLimitedResourceBlockReferences(floatingPairs(0))
        Else
          MyBase.FindAllResourceReferences()
        End If
      End If
    End Sub
#End Region


    Protected Overrides Sub SetApplication(application As GplApplication)
      MyBase.SetApplication(application)

      'Make the Source column visible only if the device supports extended IOs
      If MyBase.Application IsNot Nothing Then
        ' The base call above sets Application first. The device platform must be a BacnetPlatform
        ' for this cast.
        MyBase.ResourceGridColumns(0).DataGridColumn.Visible = DirectCast(MyBase.Application.DevicePlatform, BacnetPlatform).SupportsExtendedIO()
      End If
    End Sub

    Protected Overrides Sub SortResourceGridColumn()
      ' Grid column 1 is Number because of the order in which Initialize adds the columns.
      MyBase.Sort(MyBase.Columns(1), ListSortDirection.Ascending) 'by the number column
    End Sub
  End Class
End Namespace
