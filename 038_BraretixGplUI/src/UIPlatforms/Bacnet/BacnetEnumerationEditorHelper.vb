' Keeps two enum property editors in step with a BACnet enumeration resource: one lists the
' state-text enumerations the user may pick, the other lists default values taken from the chosen
' enumeration's members. Run fills both lists. The link click opens either a format dialog in
' binary mode or a custom-enumeration dialog otherwise; on OK it writes the choice to the
' resource, rebuilds the lists, records the format as recent and notifies an optional view model.
' A handler on the resource's enumeration property rebuilds the default list on every change, and
' Dispose detaches it. Set the mode flags and limits before Run, because the lists read them only
' when they are built.
Imports System.Runtime.CompilerServices
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.Interfaces
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.Formats
Imports Braretix.Network.Win
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
Public Class BacnetEnumerationEditorHelper
    Implements IDisposable

    Private m_Application As GplApplication
    Private m_Resource As IEnumerationResource
    Private m_EnumerationEditor As EnumPropertyEditor
    Private m_DefaultValueEditor As EnumPropertyEditor
    Private WithEvents m_ConfigureLink As System.Windows.Forms.LinkLabel
    Private m_BinaryMode As Boolean
    ''' <summary>
    ''' Integer.MaxValue leaves the default-value list effectively uncapped.
    ''' </summary>
    Private m_MaximumMembers As Integer = Integer.MaxValue
    Private m_ShowNotConfiguredItem As Boolean
    ''' <summary>
    ''' Key given to the placeholder first item of the enumeration list in binary mode, or when
    ''' ShowNotConfiguredItem is set.
    ''' </summary>
    Private m_InvalidEnumValue As Double = 65535
    Private m_ViewModel As BacnetResourceViewModel

    Public Property InvalidEnumValue As Double
        Get
            Return m_InvalidEnumValue
        End Get
        Set(value As Double)
            m_InvalidEnumValue = value
        End Set
    End Property

    Public Property BinaryMode As Boolean
        Get
            Return m_BinaryMode
        End Get
        Set(value As Boolean)
            m_BinaryMode = value
        End Set
    End Property

    Public Property ShowNotConfiguredItem As Boolean
        Get
            Return m_ShowNotConfiguredItem
        End Get
        Set(value As Boolean)
            m_ShowNotConfiguredItem = value
        End Set
    End Property

    Public Property MaximumMembers As Integer
        Get
            Return m_MaximumMembers
        End Get
        Set(value As Integer)
            m_MaximumMembers = value
        End Set
    End Property

    ''' <summary>
    ''' Subscribes to the resource's EnumerationProperty.ValueChanged, so resource must not be
    ''' Nothing, and Dispose must be called to remove that subscription.
    ''' </summary>
    Public Sub New(ByVal application As GplApplication,
                   ByVal resource As IEnumerationResource,
                   ByVal enumerationEditor As EnumPropertyEditor,
                   ByVal defaultValueEditor As EnumPropertyEditor,
                   ByVal configureLabel As System.Windows.Forms.LinkLabel)

        m_Application = application
        m_Resource = resource
        m_EnumerationEditor = enumerationEditor
        m_DefaultValueEditor = defaultValueEditor
        m_ConfigureLink = configureLabel

        'add value changed handler 
        AddHandler m_Resource.EnumerationProperty.ValueChanged, AddressOf Me.OnEnumerationPropertyChanged
    End Sub

    ''' <summary>
    ''' The view model given here is the one told to refresh via
    ''' IEnumerationEditable.UpdateEnumeration after a confirmed dialog.
    ''' </summary>
    Public Sub New(ByVal application As GplApplication,
                   ByVal resource As IEnumerationResource,
                   ByVal viewModel As BacnetResourceViewModel,
                   ByVal enumerationEditor As EnumPropertyEditor,
                   ByVal defaultValueEditor As EnumPropertyEditor,
                   ByVal configureLabel As System.Windows.Forms.LinkLabel)
        Me.New(application, resource, enumerationEditor, defaultValueEditor, configureLabel)
        m_ViewModel = viewModel
    End Sub


    ''' <summary>
    ''' Initializes the helper.
    ''' </summary>
    Public Sub Run()
        BuildCustomEnumList()
        BuildDefaultValueList()
    End Sub

    ''' <summary>
    ''' The result of ConfigureFormat is not needed here, because both branches already rebuild the
    ''' lists themselves.
    ''' </summary>
    Private Sub OnConfigureLinkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ConfigureLink.Click
        ConfigureFormat()
    End Sub

    ''' <summary>
    ''' Returns True only when the user confirms with OK; a cancelled dialog falls out of the Using
    ''' block and yields the Boolean default, False.
    ''' </summary>
    Public Function ConfigureFormat() As Boolean
        If m_BinaryMode Then
            Return ConfigureBooleanFormat()
        Else
            Return ConfigureMultiStateFormat()
        End If
    End Function

    Private Function ConfigureBooleanFormat() As Boolean
        Dim currentFormat As PortFormat
        ' m_Resource must also be a ResourceUsageInfo, or the cast fails; an existing format is
        ' passed to the dialog only when it is a BooleanFormat.
        If TypeOf CType(m_Resource, ResourceUsageInfo).ResourceFormat Is Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat Then
            currentFormat = CType(CType(m_Resource, ResourceUsageInfo).ResourceFormat, Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat)
        Else
            currentFormat = Nothing
        End If

        ' The dialog offers only numeric and boolean format types for a binary resource.
        Dim formatTypes As List(Of Type) = New List(Of Type)
        formatTypes.Add(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.NumericValueFormat))
        formatTypes.Add(GetType(Braretix.Gpl.UI.UIPlatforms.Formats.BooleanFormat))

        Using formatBuilder As New FormatCreator()
            formatBuilder.Application = m_Application
            formatBuilder.FormatTypes = formatTypes
            formatBuilder.Format = currentFormat
            If formatBuilder.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                CType(m_Resource, ResourceUsageInfo).ResourceFormat = formatBuilder.Format

                'add enums if necessary, and reconfigure
                Dim binaryResource As StateTextResource = CType(m_Application.projectmanager.Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                ' Counting before and after CreateEnumsForBinaryObjects shows whether enumerations
                ' were added: for example, 5 before and 6 after starts a device reconfiguration,
                ' while 5 and 5 skips it.
                Dim previousEnumCount As Integer = binaryResource.Enumerations.Count

                binaryResource.CreateEnumsForBinaryObjects()

                If binaryResource.Enumerations.Count <> previousEnumCount Then
                    ' Started without waiting, so the lists below are rebuilt while the device
                    ' update may still be running.
                    binaryResource.ConfigureDeviceAsync(m_Application.DevicePlatform)
                End If

                'update combos
                BuildCustomEnumList()
                BuildDefaultValueList()

                Dim recentFormatHelper As New RecentFormatHelper(m_Application.ProjectManager.Project)
                recentFormatHelper.AddToRecentFormats(formatBuilder.Format)

                'update view model it BacnetResourceViewModel
                If (m_ViewModel IsNot Nothing AndAlso TypeOf m_ViewModel Is IEnumerationEditable) Then
                    Dim viewModel As IEnumerationEditable = CType(m_ViewModel, IEnumerationEditable)
                    viewModel.UpdateEnumeration()
                End If

                ' Reached only on OK; a cancel drops through to the implicit False.
                Return True
            End If
        End Using
    End Function

    Private Function ConfigureMultiStateFormat() As Boolean
        'custom enumeration management
        Using configureDialog As New ConfigureCustomEnumerations()
            configureDialog.Application = m_Application
            ' The dialog will not accept OK unless an enumeration is selected.
            configureDialog.NeedEnumerationSelectedForOK = True
            'Create an inactive stateText resource
            Dim stateTextResource As StateTextResource = CType(m_Application.projectmanager.Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
            ' Only the enumerations managed by the state-text resource are offered.
            configureDialog.AllowedEnumerationManagers.Add(stateTextResource)
            Dim currentEnumeration As Enumeration = m_Resource.Enumeration
            If (currentEnumeration IsNot Nothing) Then
                configureDialog.SelectedEnumeration = currentEnumeration
            End If
            configureDialog.ShowDialog()
            'update combos
            BuildCustomEnumList()
            If configureDialog.DialogResult = System.Windows.Forms.DialogResult.OK Then
                m_Resource.Enumeration = configureDialog.SelectedEnumeration
                BuildDefaultValueList()    'update default value binding

                'add the current format to the recent format list for future use
                Dim recentFormatHelper As New RecentFormatHelper(m_Application.projectmanager.Project)
                ' The recent-format entry refers to the enumeration by its manager key and its own
                ' key.
                recentFormatHelper.AddToRecentFormats(New EnumFormat(m_Resource.Enumeration.ManagerKey, m_Resource.Enumeration.Key))

                'update view model it BacnetResourceViewModel
                If (m_ViewModel IsNot Nothing AndAlso TypeOf m_ViewModel Is IEnumerationEditable) Then
                    Dim viewModel As IEnumerationEditable = CType(m_ViewModel, IEnumerationEditable)
                    viewModel.UpdateEnumeration()
                End If

                Return True
            End If
        End Using
    End Function


    ''' <summary>
    ''' Build the first combo for selection of the state format.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BuildCustomEnumList()
        ' Cleared first so that repeated calls do not duplicate entries; binary mode always adds
        ' the placeholder, and multi-state mode adds it only when ShowNotConfiguredItem is set.
        m_EnumerationEditor.CustomEnumItems.Clear()
        If BinaryMode Then
            'add the "<not configured>" item with the value in m_InvalidEnumValue
            m_EnumerationEditor.CustomEnumItems.Add(New CustomEnumItem(InvalidEnumValue, "<Active / Inactive  (Default)>"))
        ElseIf ShowNotConfiguredItem() Then
            m_EnumerationEditor.CustomEnumItems.Add(New CustomEnumItem(InvalidEnumValue, "<Not Configured>"))
        End If

        Dim resource As StateTextResource = CType(m_Application.projectmanager.Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
        For Each enumeration In resource.Enumerations
            ' In binary mode, only enumerations with exactly two members are listed; a
            ' three-member enumeration is skipped, while multi-state mode lists all of them.
            If BinaryMode = False OrElse enumeration.Members.Count = 2 Then
                m_EnumerationEditor.CustomEnumItems.Add(New CustomEnumItem(enumeration.Key, enumeration.Name))
            End If
        Next
        'Rebind PropertyEditor after populated list "CustomEnumItems".
        m_EnumerationEditor.RefreshValue()
    End Sub

    ''' <summary>
    ''' Make list of permitted default values
    ''' </summary>
    ''' <remarks>Note that the list may be empty if the selected enumeration is not
    ''' a FixedValueEnumeration!</remarks>
    Private Sub BuildDefaultValueList()
        ' Layout is suspended while items are replaced and resumed at the end.
        LayoutLogic.SuspendLayout(m_DefaultValueEditor)
        m_DefaultValueEditor.CustomEnumItems.Clear()
        ' Re-enabled on every rebuild; only the no-enumeration, not-configured multi-state case
        ' below disables it again.
        m_DefaultValueEditor.Enabled = True
        If (m_Resource.Enumeration IsNot Nothing) Then
            For Each memberBase In m_Resource.Enumeration.Members
                ' Members that are not FixedValueEnumerationMember are skipped, so the list can
                ' end up empty.
                Dim member As FixedValueEnumerationMember = TryCast(memberBase, FixedValueEnumerationMember)
                If member IsNot Nothing Then
                    ' Binary mode shifts values down by one: members valued 1 and 2 become 0 and
                    ' 1, matching the Inactive/Active fallback below.
                    m_DefaultValueEditor.CustomEnumItems.Add(New CustomEnumItem(member.NumericValue - If(BinaryMode, 1, 0), member.TextValue))
                    ' The check runs after each add, so the list stops at MaximumMembers items; a
                    ' value below 1 never matches, and no cap applies.
                    If (m_DefaultValueEditor.CustomEnumItems.Count = MaximumMembers) Then
                        Exit For
                    End If
                End If
            Next
        Else
            ' Without an enumeration, binary mode offers fixed Inactive = 0 and Active = 1;
            ' multi-state mode leaves the list empty, and it is disabled only when
            ' ShowNotConfiguredItem is set.
            If (BinaryMode) Then
                m_DefaultValueEditor.CustomEnumItems.AddRange( _
                        New CustomEnumItem() { _
                        New CustomEnumItem(0, "Inactive"), _
                        New CustomEnumItem(1, "Active")})
            ElseIf (ShowNotConfiguredItem) Then
                m_DefaultValueEditor.Enabled = False
            End If
        End If
        m_DefaultValueEditor.RefreshValue()
        LayoutLogic.ResumeLayout(m_DefaultValueEditor)
    End Sub

    ''' <summary>
    ''' If the user modifies the custom enumeration, update Default Value list.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnEnumerationPropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Raised by the resource's enumeration property, so changes made outside the dialogs also
        ' refresh the default-value choices.
        BuildDefaultValueList()
    End Sub

#Region "IDisposable Support"
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the subscription made in the constructor so that the resource stops calling into
        ' this helper. Setting the WithEvents field to Nothing below also detaches the Click
        ' handler.
        RemoveHandler m_Resource.EnumerationProperty.ValueChanged, AddressOf Me.OnEnumerationPropertyChanged
        m_ConfigureLink = Nothing
    End Sub
#End Region

End Class
End Namespace
