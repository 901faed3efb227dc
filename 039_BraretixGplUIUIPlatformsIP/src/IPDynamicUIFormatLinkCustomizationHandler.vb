' Adds a "Configure..." link beside the default-value editor of certain BACnet IP resources and
' lets the user edit the resource's port format through it. CanCustomizePropertyEditor chooses
' which properties get the link. CustomizePropertyEditor attaches the link. Clicking it runs
' EditResourceFormat, which opens a FormatCreator dialog while the tree manager's
' multiple-selection replication is suspended. On OK, ReplicateResourceFormatChanged assigns the
' chosen format to every affected container. It collects failures per container, and these are
' handed to SetWarningMessage.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Formats
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Public Class IPDynamicUIFormatLinkCustomizationHandler
    Inherits DynamicUICustomizationHandler
    ' One font shared by every "Configure..." link.
    Private Shared ReadOnly s_LinkFont As New Drawing.Font("Tahoma", 8)

    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Only the owner's default-value property qualifies, compared by reference with Is. Hardware
    ''' inputs and outputs qualify only when digital: an input whose SignalInterpretation is
    ''' anything but Digital returns False.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean

        Select Case True
            Case TypeOf prop.Owner Is BacnetIPHardwareInputResource
                Dim input As BacnetIPHardwareInputResource = DirectCast(prop.Owner, BacnetIPHardwareInputResource)
                If prop IsNot input.Default Then
                    Return False
                End If
                Select Case input.SignalInterpretation.Value
                    Case BacnetIPInputSignalInterpretation.Digital
                        Return True
                    Case Else
                        Return False
                End Select
            Case TypeOf prop.Owner Is BacnetIPHardwareOutputResource
                Dim output As BacnetIPHardwareOutputResource = DirectCast(prop.Owner, BacnetIPHardwareOutputResource)
                Return prop Is output.Default AndAlso output.SignalType.Value = BacnetIPOutputSignalType.Digital
            Case TypeOf prop.Owner Is BacnetIPBinaryValueResource
                Dim bv As BacnetIPBinaryValueResource = DirectCast(prop.Owner, BacnetIPBinaryValueResource)
                Return prop Is bv.DefaultValue
            Case TypeOf prop.Owner Is BacnetIPMultiStateValueResource
                Dim mv As BacnetIPMultiStateValueResource = DirectCast(prop.Owner, BacnetIPMultiStateValueResource)
                Return prop Is mv.DefaultValue
            Case Else
                Return False

        End Select
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)

        ' The link is added only when NotifyPropertyEditorCustomizing returns True and the owner
        ' is a ResourceUsageInfo; otherwise the editor is left unchanged.
        If NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim resource As ResourceUsageInfo = TryCast(prop.Owner, ResourceUsageInfo)
            If resource IsNot Nothing Then
                Dim lnkLabel As New LinkLabel()
                lnkLabel.AutoSize = True
                lnkLabel.Cursor = Cursors.Hand
                lnkLabel.Text = "Configure..."
                lnkLabel.Font = s_LinkFont
                lnkLabel.LinkColor = Drawing.Color.CornflowerBlue
                lnkLabel.Enabled = True
                ' The lambda captures this call's resource and prop, so each link edits the
                ' resource it was created for.
                AddHandler lnkLabel.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                               EditResourceFormat(resource, prop)
                                           End Sub
                editor.ExtraControls.Add(lnkLabel)
            End If
        End If
    End Sub

    Private Sub EditResourceFormat(ByVal resource As ResourceUsageInfo, ByVal prop As ObjectProperty)
        ' Suspend and resume are paired through Finally, so replication is restored even if the
        ' dialog or the assignment throws. While suspended, the new format reaches the selected
        ' containers only through ReplicateResourceFormatChanged.
        DynamicUIControl.TreeManager.SuspendMultipleSelectionReplicatePropertyChange()
        Try
            Using formatCreator As New FormatCreator()
                formatCreator.Text = resource.Name + " Format Editor"
                ' The tree manager must be a DisplayableResourceManager here; CType throws
                ' InvalidCastException for any other type.
                formatCreator.Application = CType(DynamicUIControl.TreeManager, DisplayableResourceManager).Application
                formatCreator.Format = resource.ResourceFormat
                If Windows.Forms.DialogResult.OK = formatCreator.ShowDialog() Then
                    ' A cleared (Nothing) format is still replicated below but is not added to the
                    ' recent formats.
                    If formatCreator.Format IsNot Nothing Then
                        formatCreator.RecentFormatHelper.AddToRecentFormats(formatCreator.Format)
                    End If
                    ' Cancelling the dialog skips this block, so no resource changes and no
                    ' warning is set.
                    Dim exceptions As Dictionary(Of IObjectPropertyContainer, Exception) = ReplicateResourceFormatChanged(formatCreator.Format, prop)
                    DynamicUIControl.TreeManager.SetWarningMessage(prop, exceptions)
                End If
            End Using
        Finally
            DynamicUIControl.TreeManager.ResumeMultipleSelectionReplicatePropertyChange()
        End Try
    End Sub

    ''' <summary>
    ''' With a multiple-selection configuration, every selected container is updated; otherwise only
    ''' the property's owner is. If the owner is not a container, the list stays empty and an empty
    ''' dictionary is returned.
    ''' </summary>
    Private Function ReplicateResourceFormatChanged(ByVal format As PortFormat, ByVal prop As ObjectProperty) As Dictionary(Of IObjectPropertyContainer, Exception)
        Dim exceptions As New Dictionary(Of IObjectPropertyContainer, Exception)
        Dim containers As New List(Of IObjectPropertyContainer)

        If TypeOf DynamicUIControl Is BacnetIPMultiplePropertyContainerConfiguration Then
            containers.AddRange(DirectCast(DynamicUIControl, BacnetIPMultiplePropertyContainerConfiguration).PropertyContainers)
        Else
            If TypeOf prop.Owner Is IObjectPropertyContainer Then
                containers.Add(TryCast(prop.Owner, IObjectPropertyContainer))
            End If
        End If

        For Each propertyContainerObject As IObjectPropertyContainer In containers
            Try
                If TypeOf propertyContainerObject Is ResourceUsageInfo Then
                    ' Each ResourceUsageInfo receives the result of its own Clone call rather than
                    ' the dialog's instance, while Nothing is assigned as Nothing.
                    DirectCast(propertyContainerObject, ResourceUsageInfo).ResourceFormat = If(format IsNot Nothing, format.Clone(), Nothing)
                End If
            Catch ex As Exception
                ' A failing container is recorded under its own key and the loop continues, so an
                ' empty dictionary means every assignment succeeded.
                exceptions(propertyContainerObject) = ex
            End Try
        Next
        Return exceptions
    End Function
End Class
