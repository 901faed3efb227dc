' A configuration form for a floating output resource, which pairs a hardware output that closes
' with one that opens. On load it subscribes to value changes of the resource's output source,
' close output and open output, fills the pickers, and removes the same handlers on close.
' InitializeScreen builds the pickers once. At display time, the AddingEnumMember handlers filter
' them item by item: they drop the index already picked on the other side and any index outside
' the selected source's range. Changing the source clears both picks, the timing editors are
' enabled only while both outputs are set, and validation fails while either is -1.
Imports Braretix.Shared.Constants
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace UIPlatforms.Bacnet
Public Class FloatingHardwareOutputConfiguration
    Inherits BacnetResourceConfiguration

    ''' <summary>
    ''' Set in InitializeScreen. It bounds the picker loop and is also the end of the index space
    ''' that IsOutputIndexValidForSource counts module ranges back from.
    ''' </summary>
    Private m_MaximumNumberOfResources As Integer
    ''' <summary>
    ''' Cached once in InitializeScreen; when False, IsOutputIndexValidForSource accepts every
    ''' index.
    ''' </summary>
    Private m_SupportsExtendedIO As Boolean

    ''' <summary>
    ''' The Update calls run before InitializeScreen because they only read the current close and
    ''' open values to enable the HOA threshold editors.
    ''' </summary>
    Private Sub FloatingHardwareOutputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler CType(Resource, BacnetFloatingOutputResource).OutputSource.ValueChanged, AddressOf OnOutputSourceChanged
        AddHandler CType(Resource, BacnetFloatingOutputResource).CloseOutput.ValueChanged, AddressOf OnCloseOutputChanged
        AddHandler CType(Resource, BacnetFloatingOutputResource).OpenOutput.ValueChanged, AddressOf OnOpenOutputChanged
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        UpdateCloseOutputConfiguration()
        UpdateOpenOutputConfiguration()
        Me.InitializeScreen()
    End Sub

    ''' <summary>
    ''' Detaches exactly the three handlers added on load, so the resource's properties stop calling
    ''' into this closed form.
    ''' </summary>
    Private Sub FloatingHardwareOutputConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        RemoveHandler CType(Resource, BacnetFloatingOutputResource).OutputSource.ValueChanged, AddressOf OnOutputSourceChanged
        RemoveHandler CType(Resource, BacnetFloatingOutputResource).CloseOutput.ValueChanged, AddressOf OnCloseOutputChanged
        RemoveHandler CType(Resource, BacnetFloatingOutputResource).OpenOutput.ValueChanged, AddressOf OnOpenOutputChanged
    End Sub

    Private Sub InitializeScreen()
        Me.m_MaximumNumberOfResources = Me.Application.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))
        Me.m_SupportsExtendedIO = CType(Me.Application.DevicePlatform, BacnetPlatform).SupportsExtendedIO()

        If m_SupportsExtendedIO Then
            Dim extendedIO As ExtendedIOComponent = CType(CType(Resource, ResourceUsageInfo).DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent))
            Me.epeOutputSource.CustomEnumItems.Add(New Network.Win.CustomEnumItem(0, extendedIO.MainDeviceName, extendedIO.MainDeviceName))
            For I = 1 To extendedIO.MaximumQuantity
                Dim extendedIOModule As ExtendedIOModule = extendedIO.GetExtendedIOModule(I - 1)
                Me.epeOutputSource.CustomEnumItems.Add(New Network.Win.CustomEnumItem(I, extendedIOModule.Name, extendedIOModule.Name))
            Next
        Else
            ' Without extended IO, a single blank source 0 is offered and the editor is hidden, so
            ' the source stays 0.
            Me.epeOutputSource.CustomEnumItems.Add(New Network.Win.CustomEnumItem(0, String.Empty, String.Empty))
            Me.epeOutputSource.Visible = False
        End If

        ' -1 is the "None" value for both pickers, and PerformValidation rejects it; the same item
        ' instances go into both lists.
        Dim none As New Network.Win.CustomEnumItem(-1, "None", "None")
        Me.epeCloseOutputNumber.CustomEnumItems.Add(none)
        Me.epeOpenOutputNumber.CustomEnumItems.Add(none)
        For I = 0 To m_MaximumNumberOfResources - 1
            ' Only outputs with the Floating feature that are free, or already held by this
            ' resource, are listed; the per-source and cross-picker filtering happens later in the
            ' AddingEnumMember handlers.
            If CanBeConfiguredAsFloatingOutput(I) Then
                Dim nameToDisplay As String = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(GetType(BacnetHardwareOutputResource)), I + 1)
                Dim item As New Network.Win.CustomEnumItem(I, nameToDisplay, nameToDisplay)
                Me.epeCloseOutputNumber.CustomEnumItems.Add(item)
                Me.epeOpenOutputNumber.CustomEnumItems.Add(item)
            End If
        Next

        Me.gbCloseBacnetProps.ObjectToBind = CType(Resource, BacnetFloatingOutputResource).TemporaryCloseOutput
        Me.gbOpenBacnetProps.ObjectToBind = CType(Resource, BacnetFloatingOutputResource).TemporaryOpenOutput

        ' Timing editors start enabled only if both outputs already have an index.
        EnableView(CType(Resource, BacnetFloatingOutputResource).CloseOutput.Value <> -1 AndAlso CType(Resource, BacnetFloatingOutputResource).OpenOutput.Value <> -1)
    End Sub

    ''' <summary>
    ''' Returns False when the template has no hardware output component or the output lacks the
    ''' Floating flag. It also returns False when another resource uses the index. The current close
    ''' and open indexes are exempt from that check, because the resource manager reports them as
    ''' used by this resource and they must stay selectable.
    ''' </summary>
    Private Function CanBeConfiguredAsFloatingOutput(ByVal outputIndex As Integer) As Boolean
        Dim hoComponent As HardwareOutputComponent = CType(CType(Resource, ResourceUsageInfo).DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputComponent))
        If hoComponent Is Nothing Then Return False
        If (hoComponent.GetHardwareOutputFeatures(outputIndex) And HardwareOutputFeatures.Floating) = 0 Then
            Return False
        End If
        Dim floatingOutput As BacnetFloatingOutputResource = CType(Resource, BacnetFloatingOutputResource)
        If outputIndex <> floatingOutput.CloseOutput.Value AndAlso outputIndex <> floatingOutput.OpenOutput.Value AndAlso Application.ProjectManager.Project.ResourceManager.IsResourceIndexUsed(GetType(BacnetHardwareOutputResource), outputIndex) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Clears any error left by PerformValidation, then refreshes the open picker so its filter
    ''' reruns and drops the newly chosen close index.
    ''' </summary>
    Private Sub OnCloseOutputChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
        Win.Controls.LayoutLogic.SuspendLayout(Me.tabConfiguration)
        Me.epeCloseOutputNumber.CustomError = String.Empty
        Me.epeOpenOutputNumber.RefreshValue()
        ' Uses e.NewValue for the close side and reads only the open side from the resource.
        EnableView(e.NewValue <> -1 AndAlso CType(Resource, BacnetFloatingOutputResource).OpenOutput.Value <> -1)
        UpdateCloseOutputConfiguration()
        Win.Controls.LayoutLogic.ResumeLayout(Me.tabConfiguration)
    End Sub

    ''' <summary>
    ''' The HOA threshold editors for the close side are enabled only while a close index of 0 or
    ''' more is selected.
    ''' </summary>
    Private Sub UpdateCloseOutputConfiguration()
        Dim closeOutput As BacnetFloatingOutputResource = CType(Resource, BacnetFloatingOutputResource)
        If closeOutput.CloseOutput.Value >= 0 Then
            Dim output As BacnetHardwareOutputResource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CInt(closeOutput.CloseOutput.Value)), BacnetHardwareOutputResource)
            Me.npeCloseOutputHoaOffThreshold.Enabled = True
            Me.npeCloseOutputHoaOnThreshold.Enabled = True
        Else
            Me.npeCloseOutputHoaOffThreshold.Enabled = False
            Me.npeCloseOutputHoaOnThreshold.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of OnCloseOutputChanged: clears the open error and refreshes the close picker so it
    ''' excludes the new open index.
    ''' </summary>
    Private Sub OnOpenOutputChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
        Win.Controls.LayoutLogic.SuspendLayout(Me.tabConfiguration)

        Me.epeOpenOutputNumber.CustomError = String.Empty
        Me.epeCloseOutputNumber.RefreshValue()
        EnableView(e.NewValue <> -1 AndAlso CType(Resource, BacnetFloatingOutputResource).CloseOutput.Value <> -1)
        UpdateOpenOutputConfiguration()

        Win.Controls.LayoutLogic.ResumeLayout(Me.tabConfiguration)
    End Sub

    ''' <summary>
    ''' The HOA threshold editors for the open side are enabled only while an open index of 0 or
    ''' more is selected.
    ''' </summary>
    Private Sub UpdateOpenOutputConfiguration()
        Dim openOutput As BacnetFloatingOutputResource = CType(Resource, BacnetFloatingOutputResource)
        If openOutput.OpenOutput.Value >= 0 Then
            Dim output As BacnetHardwareOutputResource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CInt(openOutput.OpenOutput.Value)), BacnetHardwareOutputResource)
            Me.npeOpenOutputHoaOffThreshold.Enabled = True
            Me.npeOpenOutputHoaOnThreshold.Enabled = True
        Else
            Me.npeOpenOutputHoaOffThreshold.Enabled = False
            Me.npeOpenOutputHoaOnThreshold.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs per candidate item. "None" always passes. Other items are cancelled if they equal the
    ''' current close output or fall outside the source's range; survivors are renamed with the
    ''' hardware output's default display name.
    ''' </summary>
    Private Sub OnAddingOpenOutput(ByVal sender As Object, ByVal e As Network.Win.AddingEnumMemberEventArgs) Handles epeOpenOutputNumber.AddingEnumMember
        If e.Item.NumericValue <> -1 Then
            If e.Item.NumericValue = CType(Resource, BacnetFloatingOutputResource).CloseOutput.Value OrElse Not IsOutputIndexValidForSource(CInt(e.Item.NumericValue)) Then
                e.Cancel = True
            Else
                Dim name As String = CType(Resource, ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CInt(e.Item.NumericValue)).GetDefaultNameToDisplay
                e.Item.MemberName = name
                e.Item.CustomName = name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of OnAddingOpenOutput, excluding the current open output instead.
    ''' </summary>
    Private Sub OnAddingCloseOutput(ByVal sender As Object, ByVal e As Network.Win.AddingEnumMemberEventArgs) Handles epeCloseOutputNumber.AddingEnumMember
        If e.Item.NumericValue <> -1 Then
            If e.Item.NumericValue = CType(Resource, BacnetFloatingOutputResource).OpenOutput.Value OrElse Not IsOutputIndexValidForSource(CInt(e.Item.NumericValue)) Then
                e.Cancel = True
            Else
                Dim name As String = CType(Resource, ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CInt(e.Item.NumericValue)).GetDefaultNameToDisplay
                e.Item.MemberName = name
                e.Item.CustomName = name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each source owns a different index range, so existing picks may no longer be valid and are
    ''' cleared.
    ''' </summary>
    Private Sub OnOutputSourceChanged(ByVal sender As Object, ByVal e As [Shared].Properties.PropertyValueChangedEventArgs)
        RefreshCloseAndOpenOutputList()
    End Sub

    Private Sub RefreshCloseAndOpenOutputList()
        Win.Controls.LayoutLogic.SuspendLayout(Me)
        Me.epeOpenOutputNumber.CustomError = String.Empty
        Me.epeCloseOutputNumber.CustomError = String.Empty
        ' Both values are reset before the pickers refresh, so the refresh re-filters with the new
        ' source and shows "None".
        CType(Me.Resource, BacnetFloatingOutputResource).OpenOutput.Value = -1
        CType(Me.Resource, BacnetFloatingOutputResource).CloseOutput.Value = -1
        Me.epeOpenOutputNumber.RefreshValue()
        Me.epeCloseOutputNumber.RefreshValue()
        ' Both outputs are now -1, so the timing editors are disabled, matching the rule used in
        ' the change handlers.
        EnableView(False)
        Win.Controls.LayoutLogic.ResumeLayout(Me)
    End Sub

    Private Sub EnableView(ByVal value As Boolean)
        Me.peMinPulseOn.Enabled = value
        Me.peMinPulseOff.Enabled = value
        Me.peResyncDeadBand.Enabled = value
        Me.peDriveTime.Enabled = value
        Me.peDirection.Enabled = value
    End Sub

    ''' <summary>
    ''' Both sides are checked so both pickers show their error at once; the base validation runs
    ''' only when both are set, since AndAlso short-circuits.
    ''' </summary>
    Public Overrides Function PerformValidation() As Boolean
        Dim invalid As Boolean
        If CType(Resource, BacnetFloatingOutputResource).CloseOutput.Value = -1 Then
            Me.epeCloseOutputNumber.CustomError = "Invalid value"
            invalid = True
        End If
        If CType(Resource, BacnetFloatingOutputResource).OpenOutput.Value = -1 Then
            Me.epeOpenOutputNumber.CustomError = "Invalid value"
            invalid = True
        End If
        Return Not invalid AndAlso MyBase.PerformValidation
    End Function

    ''' <summary>
    ''' Maps the source to an inclusive index range and tests the index against it. Native outputs
    ''' come first and each module's block of NumberOfOutputs follows, packed at the top of the
    ''' index space. Example: Max 20, MaximumQuantity 2, NumberOfOutputs 4 gives native 0 to 11,
    ''' module 1 gives 12 to 15, and module 2 gives 16 to 19.
    ''' </summary>
    Private Function IsOutputIndexValidForSource(ByVal outputIndex As Integer) As Boolean
        If Not Me.m_SupportsExtendedIO Then
            Return True
        End If
        Dim extendedIO As ExtendedIOComponent = CType(Me.Application.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent))
        Dim source As Integer = CInt(CType(Resource, BacnetFloatingOutputResource).OutputSource.Value)
        Dim rangeStartIndex As Integer
        Dim rangeEndIndex As Integer
        If source = 0 Then
            'Native output can be between 0 (if not extended IO mode) and Number of native outputs 
            rangeStartIndex = 0
            ' Native range: everything below the module blocks, so 20 - 2 * 4 - 1 = 11 in the
            ' example.
            rangeEndIndex = Me.m_MaximumNumberOfResources - extendedIO.MaximumQuantity * extendedIO.NumberOfOutputs - 1
        Else
            'Module output can be between 
            'Maximum number of resource - ((Maximum quantity - ModuleIndex + 1) * number of outputs per module)
            'Maximum number of resource - ((Maximum quantity - ModuleIndex + 1) * number of outputs per module) + number of outputs per module - 1
            For I = 1 To extendedIO.MaximumQuantity
                ' Module 1 in the example starts at 20 - (2 - 1 + 1) * 4 = 12 and ends at 12 + 4 -
                ' 1 = 15. A source with no matching module leaves both bounds at 0, so only index
                ' 0 passes.
                If I = source Then
                    rangeStartIndex = Me.m_MaximumNumberOfResources - ((extendedIO.MaximumQuantity - I + 1) * extendedIO.NumberOfOutputs)
                    rangeEndIndex = rangeStartIndex + extendedIO.NumberOfOutputs - 1
                    Exit For
                End If
            Next
        End If
        ' Both bounds are inclusive.
        Return outputIndex >= rangeStartIndex AndAlso outputIndex <= rangeEndIndex
    End Function

End Class
End Namespace
