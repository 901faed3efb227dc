' Drives the editor for a scene's enumeration availability filter. On load it reads the assigned
' scene to set control state, fills the member checklist and the icon-range and filter-register
' pickers, then binds the scene to the object panel. Handlers on the scene's enable and
' static-filter flags keep the filter group's enabled state, and which of two panels shows, in
' step with later changes; they are removed on dispose. Scene must be set before Load, which uses
' it directly. Creating a filter register is left to derived classes.
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace UIPlatforms.Common.Configuration
Public MustInherit Class SmartVueEnumerationFilterConfigurator

    ''' <summary>
    ''' Set through Scene before the control loads; Load, Disposed and every update method read it.
    ''' </summary>
    Private m_Scene As SmartVueScene

    '----------------Properties----------------
    Public Property Scene() As SmartVueScene
        Get
            Return m_Scene
        End Get
        Set(ByVal value As SmartVueScene)
            m_Scene = value
        End Set
    End Property

    Public ReadOnly Property AvailabilityFilter() As ObjectPanel
        Get
            Return Me.pnlAvailabilityFilter
        End Get
    End Property

    Public ReadOnly Property EnumMembers() As CheckedListBox
        Get
            Return Me.clbMembers
        End Get
    End Property

    '----------------Event Handlers----------------

    Private Sub SmartVueEnumerationFilterConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only at run time: the handlers track later flag changes, while InitializeControls
        ' applies the values the flags hold now.
        If Not Me.DesignMode Then
            ' Register to events.
            AddHandler m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableAvailabilityFilterValueChanged
            AddHandler m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf StaticAvailabilityFilterValueChanged

            ' Initialize the UI controls
            InitializeControls()

            ' Assign the scene to the object panel
            Me.pnlAvailabilityFilter.ObjectToBind = m_Scene
        End If
    End Sub

    Private Sub SmartVueEnumerationFilterConfigurator_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Mirrors the registration in Load, so the scene's properties stop calling into this
        ' disposed control.
        If Not Me.DesignMode Then
            ' Un-register from events
            RemoveHandler m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableAvailabilityFilterValueChanged
            RemoveHandler m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf StaticAvailabilityFilterValueChanged
        End If
    End Sub

    ''' <summary>
    ''' The link only forwards to the derived class, which decides how a register is created.
    ''' </summary>
    Private Sub llblAddFilterRegister_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAddFilterRegister.LinkClicked
        CreateFilterRegister()
    End Sub
    '----------------Methods----------------
    Private Sub InitializeControls()
        ' The ValueChanged handlers fire only on later changes, so the current flag values are
        ' pushed to the controls here once.
        UpdateEnableAvailabilityFilter(m_Scene.EnableEnumerationFilter.Value)
        UpdateFilterType(m_Scene.IsStaticEnumerationFilter.Value)
        UpdateFilterIconRange()
        LoadFilterIconRange()
        LoadValidityBitFieldRegisters()

        ' Enumeration functions list the selected enumeration's member names. A ValueSelect of -1,
        ' a missing enumeration or an enumeration Index of -1 leaves the checklist empty.
        If (m_Scene.SceneFunction.Value = SmartVueSceneFunction.CommandEnumerationArray OrElse
            m_Scene.SceneFunction.Value = SmartVueSceneFunction.CommandEnumerationRegister) Then
            If (m_Scene.SceneValue.Value.ValueSelect <> -1) Then
                ' The selected value is assigned to an enum register here, so a value of any other
                ' type raises InvalidCastException at this line.
                Dim enumReg As SmartVueEnumRegister = m_Scene.SceneValue.Value

                If (enumReg.EnumerationValue.Value IsNot Nothing AndAlso
                      enumReg.EnumerationValue.Value.Index <> -1) Then
                    For Each kvp As String In enumReg.EnumerationValue.Value.Members
                        clbMembers.Items.Add(kvp)
                    Next
                End If
            End If
        ElseIf (m_Scene.SceneFunction.Value >= SmartVueSceneFunction.CommandIconFunctionArray1 AndAlso
                m_Scene.SceneFunction.Value <= SmartVueSceneFunction.CommandIconFunctionArray10) Then
            If (m_Scene.SceneValue.Value.ValueSelect <> -1) Then
                Dim enumReg As SmartVueEnumRegister = m_Scene.SceneValue.Value

                If (enumReg.IsIconRegister) Then
                    Dim enumMembers As Dictionary(Of Long, String) = EnumTools.GetEnumMembersUsingDescription(enumReg.IconType)
                    Dim nbOfSelectableIcons As Integer = enumReg.GetNumberOfSelectableIcons()
                    Dim index As Integer = 0
                    Dim iconAdded As Integer = 0

                    ' Members are walked in the order the dictionary returns them. For example,
                    ' with Offset 3, four selectable icons and ten members, the members at
                    ' positions 3 to 6 are added; index keeps counting while iconAdded stops
                    ' further adds at 4.
                    For Each kvp As KeyValuePair(Of Long, String) In enumMembers
                        ' This condition is to take the icons from offset to their corresponding range.
                        If (index >= enumReg.Offset.Value) AndAlso (iconAdded < nbOfSelectableIcons) Then
                            clbMembers.Items.Add(kvp.Value)
                            iconAdded += 1
                        End If

                        index += 1
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub EnableAvailabilityFilterValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        UpdateEnableAvailabilityFilter(CBool(e.NewValue))
    End Sub

    Private Sub StaticAvailabilityFilterValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        UpdateFilterType(CBool(e.NewValue))
    End Sub

    Private Sub UpdateEnableAvailabilityFilter(ByVal isEnable As Boolean)
        Me.ogbFilterConfiguration.Enabled = isEnable
    End Sub

    Private Sub UpdateFilterType(ByVal IsStaticAvailabilityFilter As Boolean)
        ' Exactly one panel shows: the member list for a static filter, the filter register for a
        ' dynamic one.
        Me.opnlAvailableMembers.ProgrammerVisible = IsStaticAvailabilityFilter
        Me.opnlFilterRegister.ProgrammerVisible = Not IsStaticAvailabilityFilter
    End Sub

    Private Sub UpdateFilterIconRange()
        With Me.epeFilterIconRange
            ' The icon range picker stays hidden unless GetSupportedIconRanges finds at least one
            ' range.
            .ProgrammerVisible = (GetSupportedIconRanges().Count > 0)
        End With
    End Sub

    Protected Sub LoadValidityBitFieldRegisters()
        With Me.epeFilterRegisters
            ' Clearing first means repeated calls from derived classes rebuild the list rather
            ' than duplicate it.
            .CustomEnumItems.Clear()

            For Each currentRegister As SmartVueRegister In Scene.SceneManager.GetAllRegisters()
                ' Only non-default, user-visible validity bit registers can serve as filter
                ' registers; each item carries the register object itself.
                If Not currentRegister.IsDefaultRegister AndAlso currentRegister.IsVisibleToUser AndAlso TypeOf currentRegister Is SmartVueValidityBitRegister Then
                    Dim citm As CustomEnumItem = New CustomEnumItem(currentRegister)
                    citm.DisplayMode = CustomEnumDisplayMode.DataObject

                    .CustomEnumItems.Add(citm)
                End If
            Next
        End With

        Me.epeFilterRegisters.RefreshValue()
    End Sub

    Private Sub LoadFilterIconRange()
        With epeFilterIconRange
            .CustomEnumItems.Clear()
            For Each cii As SmartVueIconRange In GetSupportedIconRanges()
                Dim description As String = EnumTools.GetEnumMemberDescription(GetType(SmartVueIconRange), cii)
                ' Each range is stored as its numeric value converted to Double, shown with its
                ' enum description.
                Dim citm As CustomEnumItem = New CustomEnumItem(CDbl(cii), description)
                .CustomEnumItems.Add(citm)
            Next
        End With
        Me.epeFilterIconRange.RefreshValue()
    End Sub

    ''' <summary>
    ''' Returns an empty list unless the scene has an icon function with a selected icon register.
    ''' The visibility check and the picker load both depend on this result.
    ''' </summary>
    Private Function GetSupportedIconRanges() As List(Of SmartVueIconRange)
        Dim iconRangeList As New List(Of SmartVueIconRange)
        Dim currentSceneFunction As SmartVueSceneFunction = m_Scene.SceneFunction.Value
        Dim valueHolder As ISmartVueValueHolder = m_Scene.SceneValue.Value

        If (currentSceneFunction >= SmartVueSceneFunction.CommandIconFunctionArray1 AndAlso
           currentSceneFunction <= SmartVueSceneFunction.CommandIconFunctionArray10 AndAlso
            valueHolder.ValueSelect <> -1) Then
            Dim enumReg As SmartVueEnumRegister = valueHolder

            If (enumReg.IsIconRegister) Then
                iconRangeList.AddRange(enumReg.GetSupportedIconRanges())
            End If
        End If

        Return iconRangeList
    End Function

    ''' <summary>
    ''' Called from the add-filter-register link; each derived class supplies the creation step.
    ''' </summary>
    Protected MustOverride Sub CreateFilterRegister()

End Class
End Namespace
