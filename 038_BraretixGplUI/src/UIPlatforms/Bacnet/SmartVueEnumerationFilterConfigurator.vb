' A user control that edits the enumeration filter of a SmartVueScene. On load it subscribes to
' the scene's EnableEnumerationFilter and IsStaticEnumerationFilter properties so the filter group
' and the member and register panels follow their values. It then fills the member checklist from
' the scene's enum or icon register, lists validity-bit registers in the filter register editor,
' and binds the panel to the scene. Scene must be assigned before Load, because the Load handler
' dereferences it; the Disposed handler removes the same two handlers.
Imports System.ComponentModel

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win


Namespace UIPlatforms.Bacnet
Public Class SmartVueEnumerationFilterConfigurator

    Private m_Scene As SmartVueScene

#Region "Public Properties"

    Public Property Scene() As SmartVueScene
        Get
            Return Me.m_Scene
        End Get
        Set(ByVal value As SmartVueScene)
            Me.m_Scene = value
        End Set
    End Property

#End Region 'Public Properties

#Region "Public Methods"

    Private Sub SmartVueEnumerationFilterConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Not DesignMode) Then
            ' Runs only outside the designer, matching the Disposed handler, so each AddHandler
            ' here has a RemoveHandler with the same delegate.
            AddHandler Me.m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableAvailabilityFilterValueChanged
            AddHandler Me.m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf StaticAvailabilityFilterValueChanged
            Me.InitializeControls()
            Me.pnlAvailabilityFilter.ObjectToBind = Me.m_Scene
        End If
    End Sub

    Private Sub SmartVueEnumerationFilterConfigurator_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If (Not DesignMode) Then
            RemoveHandler Me.m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableAvailabilityFilterValueChanged
            RemoveHandler Me.m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf StaticAvailabilityFilterValueChanged
        End If
    End Sub

#End Region 'Public Methods

#Region "Private Methods"


    Private Sub llblAddFilterRegister_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAddFilterRegister.LinkClicked
        ' The creator is limited to validity-bit registers. On OK the editor list is reloaded
        ' first, so it already holds the new register when FilterRegister is set to it.
        Using owner As New SmartVueRegisterCreator()
            owner.SceneManager = Me.m_Scene.SceneManager
            owner.RegisterType = GetType(SmartVueValidityBitRegister)
            If (owner.ShowDialog() = DialogResult.OK) Then
                Me.LoadValidityBitFieldRegisters(Me.epeFilterRegisters)
                Me.m_Scene.FilterRegister.Value = owner.Register
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Applies the current enable and static flags, reloads the register list, then fills
    ''' clbMembers according to SceneFunction; other functions leave the checklist empty.
    ''' </summary>
    Private Sub InitializeControls()
        Me.UpdateEnableAvailabilityFilter(Me.m_Scene.EnableEnumerationFilter.Value)
        Me.UpdateFilterType(Me.m_Scene.IsStaticEnumerationFilter.Value)
        Me.LoadValidityBitFieldRegisters(Me.epeFilterRegisters)

        If (Me.m_Scene.SceneFunction.Value = SmartVueSceneFunction.SelectStringEnumeration OrElse Me.m_Scene.SceneFunction.Value = SmartVueSceneFunction.SelectValueEnumeration) Then

            ' A ValueSelect of -1 adds no members.
            If Not Me.m_Scene.SceneValue.Value.ValueSelect = -1 Then
                Dim enumRegister = DirectCast(Me.m_Scene.SceneValue.Value, SmartVueEnumRegister)

                ' Members are added only when an enumeration is assigned and its Index is not -1.
                If Not enumRegister.EnumerationValue.Value Is Nothing AndAlso Not enumRegister.EnumerationValue.Value.Index = -1 Then
                    For Each member In enumRegister.EnumerationValue.Value.Members
                        Me.clbMembers.Items.Add(member)
                    Next
                End If
            End If

        ElseIf (Me.m_Scene.SceneFunction.Value >= SmartVueSceneFunction.SelectFanSpeedIconGroup AndAlso Me.m_Scene.SceneFunction.Value <= SmartVueSceneFunction.SelectClockIconGroup) Then
            If Not Me.m_Scene.SceneValue.Value.ValueSelect = -1 Then
                Dim register = DirectCast(Me.m_Scene.SceneValue.Value, SmartVueEnumRegister)
                If (register.IsIconRegister) Then
                    Dim enumList = Tools.EnumTools.GetEnumMembersUsingDescription(register.IconType)
                    Dim maxNumberOfSelectableItems = register.GetNumberOfSelectableIcons()
                    Dim index = 0
                    Dim numberOffItems = 0

                    'numberOffItems can be smaller than enumList.count if icon with offset <> 0 (like hands)
                    For Each item In enumList
                        ' Skips items before Offset and stops adding once the selectable limit is
                        ' reached. For example, with Offset 2, a limit of 3 and six enum items,
                        ' indexes 0 and 1 are skipped, 2 to 4 are added, and 5 is dropped by the
                        ' limit.
                        If index >= register.Offset.Value AndAlso numberOffItems < maxNumberOfSelectableItems Then
                            Me.clbMembers.Items.Add(item.Value)
                            numberOffItems = numberOffItems + 1
                        End If

                        index = index + 1
                    Next
                End If
            End If
        End If

    End Sub

    Private Sub EnableAvailabilityFilterValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Called when the scene's enable flag changes; the new value is converted with CBool.
        Me.UpdateEnableAvailabilityFilter(CBool(e.NewValue))
    End Sub

    Private Sub StaticAvailabilityFilterValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        Me.UpdateFilterType(CBool(e.NewValue))
    End Sub

    Private Sub UpdateEnableAvailabilityFilter(ByVal isEnable As Boolean)
        Me.ogbFilterConfiguration.Enabled = isEnable
    End Sub

    Private Sub UpdateFilterType(ByVal IsStaticAvailabilityFilter As Boolean)
        ' Exactly one panel is visible at a time: a static filter shows the member checklist, and
        ' a non-static one shows the filter register picker.
        Me.opnlAvailableMembers.ProgrammerVisible = IsStaticAvailabilityFilter
        Me.opnlFilterRegister.ProgrammerVisible = Not IsStaticAvailabilityFilter
    End Sub

    ''' <summary>
    ''' Rebuilds the editor's custom items from all registers of the scene manager. Default and
    ''' hidden registers are skipped, and only validity-bit registers are kept, each shown by its
    ''' custom name.
    ''' </summary>
    Private Sub LoadValidityBitFieldRegisters(ByVal editor As EnumPropertyEditor)
        ' Update register list
        editor.CustomEnumItems.Clear()

        For Each register In Me.Scene.SceneManager.GetAllRegisters()

            If (register.IsDefaultRegister OrElse Not register.IsVisibleToUser) Then
                Continue For
            End If

            If TypeOf (register) Is SmartVueValidityBitRegister Then
                ' Wrap register using EnumItem
                Dim item = New CustomEnumItem(register)
                item.DisplayMode = CustomEnumDisplayMode.CustomName
                editor.CustomEnumItems.Add(item)
            End If
        Next
        ' Refreshes after the rebuild so the editor's shown value matches the new item list.
        editor.RefreshValue()
    End Sub

#End Region 'Private Methods

End Class
End Namespace
