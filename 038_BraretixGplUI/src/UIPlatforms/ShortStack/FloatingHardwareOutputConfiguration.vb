' Property page for a floating output resource built from two hardware outputs, a close output and
' an open output, optionally limited to one output source when the device supports extended I/O.
' On load it subscribes to value changes of the resource's source, close and open properties,
' fills the source and output drop-down lists, and binds the two output groups to the resource's
' temporary close and open outputs. The same handlers are removed when the form closes. Choosing
' either output refreshes the other list so the AddingEnumMember filters can drop the new choice,
' and changing the source resets both outputs to -1. Validation fails while either output is still
' -1.
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace UIPlatforms.ShortStack
''' <summary>
''' Represents a Floating hardware output resource property page.
''' </summary>
Public Class FloatingHardwareOutputConfiguration
    ''' <summary>
    ''' Maximum number of Output this resource can used. This is set at load time.
    ''' </summary>
    Private m_MaximumNumberOfResources As Integer
    ''' <summary>
    ''' Set to true if the current device support ExtendedIO module
    ''' </summary>
    Private m_SupportsExtendedIO As Boolean
    
    ''' <summary>
    ''' The group titles and editors are set from the current close and open values before
    ''' InitializeScreen fills the lists, so an existing resource opens with its outputs already
    ''' described.
    ''' </summary>
    Private Sub FloatingHardwareOutputConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        AddHandler CType(Resource, ShortStackFloatingOutputResource).OutputSource.ValueChanged, AddressOf OnOutputSourceChanged
        AddHandler CType(Resource, ShortStackFloatingOutputResource).CloseOutput.ValueChanged, AddressOf OnCloseOutputChanged
        AddHandler CType(Resource, ShortStackFloatingOutputResource).OpenOutput.ValueChanged, AddressOf OnOpenOutputChanged
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        UpdateCloseOutputConfiguration()
        UpdateOpenOutputConfiguration()
        InitializeScreen()
    End Sub

    ''' <summary>
    ''' Detaches the three handlers attached on load, so the resource's properties keep no
    ''' references to this closed page.
    ''' </summary>
    Private Sub FloatingHardwareOutputConfiguration_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler CType(Resource, ShortStackFloatingOutputResource).OutputSource.ValueChanged, AddressOf OnOutputSourceChanged
        RemoveHandler CType(Resource, ShortStackFloatingOutputResource).CloseOutput.ValueChanged, AddressOf OnCloseOutputChanged
        RemoveHandler CType(Resource, ShortStackFloatingOutputResource).OpenOutput.ValueChanged, AddressOf OnOpenOutputChanged
    End Sub

    Private Sub InitializeScreen()
        ' Both fields are set here, before the lists are filled, because the AddingEnumMember
        ' handlers call IsOutputIndexValidForSource, which reads them.
        m_MaximumNumberOfResources = Application.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))
        m_SupportsExtendedIO = CType(Application.DevicePlatform, ShortStackPlatform).SupportsExtendedIO()

        If m_SupportsExtendedIO Then
            ' Source value 0 is the main device, and values 1 to MaximumQuantity are the modules,
            ' with module i read from zero-based position i - 1; IsOutputIndexValidForSource
            ' interprets the source value with this same numbering.
            Dim ioComponent As ExtendedIOComponent = CType(CType(Resource.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)

            epeOutputSource.CustomEnumItems.Add(New CustomEnumItem(0, ioComponent.MainDeviceName, ioComponent.MainDeviceName))

            For i As Integer = 1 To ioComponent.MaximumQuantity
                Dim ioModule As ExtendedIOModule = ioComponent.GetExtendedIOModule(i - 1)
                epeOutputSource.CustomEnumItems.Add(New CustomEnumItem(i, ioModule.Name, ioModule.Name))
            Next
        Else
            ' Without extended I/O, a single hidden entry 0 is the only source choice, and
            ' IsOutputIndexValidForSource ignores the source entirely.
            epeOutputSource.CustomEnumItems.Add(New CustomEnumItem(0, String.Empty, String.Empty))
            epeOutputSource.Visible = False
        End If

        ' The value -1 means no output chosen; EnableView, the Update methods and
        ' PerformValidation all test for it, and both AddingEnumMember handlers accept it without
        ' filtering.
        Dim noneOutputCustomEnumItem As New CustomEnumItem(-1.0, "None", "None")
        epeCloseOutputNumber.CustomEnumItems.Add(noneOutputCustomEnumItem)
        epeOpenOutputNumber.CustomEnumItems.Add(noneOutputCustomEnumItem)

        ' Every hardware output index that passes CanBeConfiguredAsFloatingOutput becomes a
        ' candidate, and the same item is added to both lists; the AddingEnumMember handlers still
        ' filter each list by the other output and by source range, and they rename the items they
        ' keep.
        For i As Integer = 0 To m_MaximumNumberOfResources - 1
            If CanBeConfiguredAsFloatingOutput(i) Then
                Dim customText As String = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(GetType(ShortStackHardwareOutputResource)), (i + 1))
                Dim outputItem As New CustomEnumItem(i, customText, customText)
                epeCloseOutputNumber.CustomEnumItems.Add(outputItem)
                epeOpenOutputNumber.CustomEnumItems.Add(outputItem)
            End If
        Next

        ' The groups edit the temporary close and open output objects held by the resource, not
        ' the hardware output resources themselves.
        gbCloseShortStackProps.ObjectToBind = CType(Resource, ShortStackFloatingOutputResource).TemporaryCloseOutput
        gbOpenShortStackProps.ObjectToBind = CType(Resource, ShortStackFloatingOutputResource).TemporaryOpenOutput

        ' The drive and pulse settings are editable only when both outputs are set, for example
        ' close 2 and open 3, but not close 2 and open -1.
        EnableView(CType(Resource, ShortStackFloatingOutputResource).CloseOutput.Value <> -1 AndAlso (CType(Resource, ShortStackFloatingOutputResource).OpenOutput.Value <> -1))
    End Sub

    ''' <summary>
    ''' Returns False when the device template has no hardware output component or the index lacks
    ''' the Floating feature flag. An index already held by this resource's own close or open output
    ''' counts as available, even though the resource manager reports it as used.
    ''' </summary>
    Private Function CanBeConfiguredAsFloatingOutput(outputIndex As Integer) As Boolean
        Dim outputComponent As HardwareOutputComponent = CType(CType(Resource.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputComponent)), HardwareOutputComponent)

        If outputComponent Is Nothing OrElse (outputComponent.GetHardwareOutputFeatures(outputIndex) And HardwareOutputFeatures.Floating) = 0 Then
            Return False
        End If

        Dim floatingOutput As ShortStackFloatingOutputResource = CType(Resource, ShortStackFloatingOutputResource)

        ' To allow the user to select the close name when adding a new element, we consider the close output resource as a valid resource.
        If outputIndex <> floatingOutput.CloseOutput.Value AndAlso outputIndex <> floatingOutput.OpenOutput.Value AndAlso Application.ProjectManager.Project.ResourceManager.IsResourceIndexUsed(GetType(ShortStackHardwareOutputResource), outputIndex) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Clears any "Invalid value" error left by PerformValidation on the close field. It then
    ''' refreshes the open list so its filter runs again against the new close value, and updates
    ''' the enabled state and the close group.
    ''' </summary>
    Private Sub OnCloseOutputChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        LayoutLogic.SuspendLayout(tabConfiguration)
        epeCloseOutputNumber.CustomError = String.Empty
        epeOpenOutputNumber.RefreshValue()

        EnableView(e.NewValue <> -1 AndAlso CType(Resource, ShortStackFloatingOutputResource).OpenOutput.Value <> -1)
        UpdateCloseOutputConfiguration()

        LayoutLogic.ResumeLayout(tabConfiguration)
    End Sub

    ''' <summary>
    ''' For any index 0 or above, creates an inactive hardware output resource at that index only to
    ''' read its names for the group title, and enables the threshold and name editors; for -1 it
    ''' shows a plain title and disables them.
    ''' </summary>
    Private Sub UpdateCloseOutputConfiguration()
        Dim floatingOutput As ShortStackFloatingOutputResource = CType(Resource, ShortStackFloatingOutputResource)

        If floatingOutput.CloseOutput.Value >= 0 Then
            Dim closeOutput As ShortStackHardwareOutputResource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(floatingOutput.CloseOutput.Value)), ShortStackHardwareOutputResource)
            gbCloseShortStackProps.Text = closeOutput.LmoName & " - " & closeOutput.OutputVariableName & " (Close Output)"
            npeCloseOutputHoaOffThreshold.Enabled = True
            npeCloseOutputHoaOnThreshold.Enabled = True
            tpeCloseOutputName.Enabled = True
        Else
            gbCloseShortStackProps.Text = "Close Output"
            npeCloseOutputHoaOffThreshold.Enabled = False
            npeCloseOutputHoaOnThreshold.Enabled = False
            tpeCloseOutputName.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of OnCloseOutputChanged with the roles of the open and close outputs swapped.
    ''' </summary>
    Private Sub OnOpenOutputChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        LayoutLogic.SuspendLayout(tabConfiguration)
        epeOpenOutputNumber.CustomError = String.Empty
        epeCloseOutputNumber.RefreshValue()

        EnableView(e.NewValue <> -1 AndAlso CType(Resource, ShortStackFloatingOutputResource).CloseOutput.Value <> -1)
        UpdateOpenOutputConfiguration()

        LayoutLogic.ResumeLayout(tabConfiguration)
    End Sub

    ''' <summary>
    ''' Mirror of UpdateCloseOutputConfiguration for the open output group and its editors.
    ''' </summary>
    Private Sub UpdateOpenOutputConfiguration()
        Dim floatingOutput As ShortStackFloatingOutputResource = CType(Resource, ShortStackFloatingOutputResource)

        If floatingOutput.OpenOutput.Value >= 0 Then
            Dim openOutput As ShortStackHardwareOutputResource = CType(Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(floatingOutput.OpenOutput.Value)), ShortStackHardwareOutputResource)
            gbOpenShortStackProps.Text = openOutput.LmoName & " - " & openOutput.OutputVariableName & " (Open Output)"
            npeOpenOutputHoaOffThreshold.Enabled = True
            npeOpenOutputHoaOnThreshold.Enabled = True
            tpeOpenOutputName.Enabled = True
        Else
            gbOpenShortStackProps.Text = "Open Output"
            npeOpenOutputHoaOffThreshold.Enabled = False
            npeOpenOutputHoaOnThreshold.Enabled = False
            tpeOpenOutputName.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs for each item offered to the open list. Cancels the index that the close output already
    ''' uses and any index outside the selected source's range, so one output cannot be both open
    ''' and close. Kept items are renamed to the default display name of an inactive hardware output
    ''' at that index.
    ''' </summary>
    Private Sub OnAddingOpenOutput(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeOpenOutputNumber.AddingEnumMember
        If e.Item.NumericValue = -1 Then
            Exit Sub
        End If

        If e.Item.NumericValue = CType(Resource, ShortStackFloatingOutputResource).CloseOutput.Value OrElse Not IsOutputIndexValidForSource(CInt(e.Item.NumericValue)) Then
            e.Cancel = True
        Else
            Dim displayName As String = CType(Resource, ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(e.Item.NumericValue)).GetDefaultNameToDisplay()
            e.Item.MemberName = displayName
            e.Item.CustomName = displayName
        End If
    End Sub

    ''' <summary>
    ''' Same filter as OnAddingOpenOutput, except that it excludes the index currently chosen as the
    ''' open output.
    ''' </summary>
    Private Sub OnAddingCloseOutput(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeCloseOutputNumber.AddingEnumMember
        If e.Item.NumericValue = -1 Then
            Exit Sub
        End If

        If e.Item.NumericValue = CType(Resource, ShortStackFloatingOutputResource).OpenOutput.Value OrElse Not IsOutputIndexValidForSource(CInt(e.Item.NumericValue)) Then
            e.Cancel = True
        Else
            Dim displayName As String = CType(Resource, ResourceUsageInfo).ResourceManager.CreateInactiveResource(GetType(ShortStackHardwareOutputResource), CInt(e.Item.NumericValue)).GetDefaultNameToDisplay()
            e.Item.MemberName = displayName
            e.Item.CustomName = displayName
        End If
    End Sub

    Private Sub OnOutputSourceChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        RefreshCloseAndOpenOutputList()
    End Sub

    ''' <summary>
    ''' Indexes chosen under the old source may fall outside the new source's range, so both outputs
    ''' are reset to -1 before both lists are refreshed, and the drive settings stay disabled until
    ''' both outputs are chosen again.
    ''' </summary>
    Private Sub RefreshCloseAndOpenOutputList()
        LayoutLogic.SuspendLayout(Me)

        epeOpenOutputNumber.CustomError = String.Empty
        epeCloseOutputNumber.CustomError = String.Empty

        CType(Resource, ShortStackFloatingOutputResource).OpenOutput.Value = -1
        CType(Resource, ShortStackFloatingOutputResource).CloseOutput.Value = -1
        epeOpenOutputNumber.RefreshValue()
        epeCloseOutputNumber.RefreshValue()

        EnableView(False)
        LayoutLogic.ResumeLayout(Me)
    End Sub

    Private Sub EnableView(ByVal value As Boolean)
        peMinPulseOn.Enabled = value
        peMinPulseOff.Enabled = value
        peResyncDeadBand.Enabled = value
        peDriveTime.Enabled = value
        peDirection.Enabled = value
    End Sub

    ''' <summary>
    ''' Both checks run, so both fields can show an error at the same time; because of AndAlso, the
    ''' base validation runs only when neither output is -1.
    ''' </summary>
    Public Overrides Function PerformValidation() As Boolean
        Dim errorExist As Boolean

        If CType(Resource, ShortStackFloatingOutputResource).CloseOutput.Value = -1 Then
            epeCloseOutputNumber.CustomError = "Invalid value"
            errorExist = True
        End If

        If CType(Resource, ShortStackFloatingOutputResource).OpenOutput.Value = -1 Then
            epeOpenOutputNumber.CustomError = "Invalid value"
            errorExist = True
        End If

        Return (Not errorExist) AndAlso MyBase.PerformValidation()
    End Function

    ''' <summary>
    ''' Extended I/O outputs occupy the top of the index range, one block of NumberOfOutputs per
    ''' module in module order, and the main device gets everything below. Example: with 20 outputs,
    ''' MaximumQuantity 2 and NumberOfOutputs 4, source 0 allows 0 to 11, source 1 allows 12 to 15
    ''' (20 - 2*4 = 12), and source 2 allows 16 to 19.
    ''' </summary>
    Private Function IsOutputIndexValidForSource(ByVal outputIndex As Integer) As Boolean
        If Not m_SupportsExtendedIO Then
            Return True
        End If

        Dim ioComponent As ExtendedIOComponent = CType(CType(Application.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
        Dim selectedSource As Integer = CInt(CType(Resource, ShortStackFloatingOutputResource).OutputSource.Value)
        Dim minOutputIndex As Integer
        Dim maxOutputIndex As Integer

        If selectedSource = 0 Then
            minOutputIndex = 0
            maxOutputIndex = m_MaximumNumberOfResources - ioComponent.MaximumQuantity * ioComponent.NumberOfOutputs - 1
        Else
            ' A source value outside 1 to MaximumQuantity matches no module, so both bounds stay 0
            ' and only index 0 passes.
            For i As Integer = 1 To ioComponent.MaximumQuantity
                If i = selectedSource Then
                    minOutputIndex = m_MaximumNumberOfResources - (ioComponent.MaximumQuantity - i + 1) * ioComponent.NumberOfOutputs
                    maxOutputIndex = (minOutputIndex + ioComponent.NumberOfOutputs - 1)
                    Exit For
                End If
            Next
        End If

        ' Both bounds are inclusive.
        Return (outputIndex >= minOutputIndex) AndAlso (outputIndex <= maxOutputIndex)
    End Function
End Class
End Namespace
