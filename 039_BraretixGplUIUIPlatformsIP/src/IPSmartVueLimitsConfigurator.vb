' Keeps the limits panel's controls in step with one scene's limit settings. Load subscribes to
' four scene property changes, sets both group boxes' enabled state and which editor each limit
' shows from the current values, fills both register lists, then binds the panel to the scene.
' Each change handler reruns the same enable or show/hide step, so the first display and later
' edits take one path. Disposed removes the same four handlers.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win

''' <summary>
''' Panel of the scene limits dialog: the low and high limits of one IP SmartVue scene, each enabled
''' on its own and either a static value or a value register. Scene must be set before Load.
''' </summary>
Public Class IPSmartVueLimitsConfigurator

    Private m_Scene As SmartVueScene

    Public Property Scene() As SmartVueScene
        Get
            Return m_Scene
        End Get
        Set(ByVal value As SmartVueScene)
            m_Scene = value
        End Set
    End Property

    Private Sub IPSmartVueLimitsConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The designer hosts the panel with no scene, so nothing is wired or loaded there.
        If Not Me.DesignMode Then
            AddHandler m_Scene.EnableLowLimit.ValueChanged, AddressOf EnableLowLimitValueChanged
            AddHandler m_Scene.EnableHighLimit.ValueChanged, AddressOf EnableHighLimitValueChanged
            AddHandler m_Scene.IsLowLimitTypeStatic.ValueChanged, AddressOf LowLimitTypeValueChanged
            AddHandler m_Scene.IsHighLimitTypeStatic.ValueChanged, AddressOf HighLimitTypeValueChanged

            ' ValueChanged fires only on later edits, so the current values are applied once here
            ' by hand.
            Me.ogbLowLimit.Enabled = m_Scene.EnableLowLimit.Value
            Me.ogbHighLimit.Enabled = m_Scene.EnableHighLimit.Value
            Me.UpdateLimitType(Me.npeLowLimitValue, Me.epeLowLimitRegisters, m_Scene.IsLowLimitTypeStatic.Value)
            Me.UpdateLimitType(Me.npeHighLimitValue, Me.epeHighLimitRegisters, m_Scene.IsHighLimitTypeStatic.Value)
            Me.LoadLimitRegisters(Me.epeLowLimitRegisters)
            Me.LoadLimitRegisters(Me.epeHighLimitRegisters)

            Me.pnlLimits.ObjectToBind = m_Scene
        End If
    End Sub

    Private Sub IPSmartVueLimitsConfigurator_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Mirrors Load: handlers exist only outside design mode, and a scene that was never set
        ' has none to remove.
        If Not Me.DesignMode AndAlso m_Scene IsNot Nothing Then
            RemoveHandler m_Scene.EnableLowLimit.ValueChanged, AddressOf EnableLowLimitValueChanged
            RemoveHandler m_Scene.EnableHighLimit.ValueChanged, AddressOf EnableHighLimitValueChanged
            RemoveHandler m_Scene.IsLowLimitTypeStatic.ValueChanged, AddressOf LowLimitTypeValueChanged
            RemoveHandler m_Scene.IsHighLimitTypeStatic.ValueChanged, AddressOf HighLimitTypeValueChanged
        End If
    End Sub

    Private Sub EnableLowLimitValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' The event's new value is cast to Boolean to set the group box's enabled state.
        Me.ogbLowLimit.Enabled = CBool(e.NewValue)
    End Sub

    Private Sub EnableHighLimitValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        Me.ogbHighLimit.Enabled = CBool(e.NewValue)
    End Sub

    Private Sub LowLimitTypeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Reuses the Load path, so a switch by the user hides one editor and shows the other
        ' exactly as at start-up.
        Me.UpdateLimitType(Me.npeLowLimitValue, Me.epeLowLimitRegisters, CBool(e.NewValue))
    End Sub

    Private Sub HighLimitTypeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        Me.UpdateLimitType(Me.npeHighLimitValue, Me.epeHighLimitRegisters, CBool(e.NewValue))
    End Sub

    ''' <summary>
    ''' The value editor and the register list sit at the same spot: a static limit shows the value,
    ''' a dynamic one the register.
    ''' </summary>
    Private Sub UpdateLimitType(ByVal valueEditor As NumericPropertyEditor, ByVal registerEditor As EnumPropertyEditor, ByVal isStaticLimit As Boolean)
        ' For example, True shows the numeric editor and hides the register list, and False does
        ' the reverse.
        valueEditor.ProgrammerVisible = isStaticLimit
        registerEditor.ProgrammerVisible = Not isStaticLimit
    End Sub

    ''' <summary>
    ''' Offers the user's value registers (default and hidden ones left out).
    ''' </summary>
    Private Sub LoadLimitRegisters(ByVal editor As EnumPropertyEditor)
        ' Cleared first so that loading again does not add each register twice.
        editor.CustomEnumItems.Clear()
        For Each register In m_Scene.SceneManager.GetAllRegisters()
            ' Only value registers qualify, so validity-bit registers and other register types
            ' never appear as limit sources.
            If Not register.IsDefaultRegister AndAlso register.IsVisibleToUser AndAlso TypeOf register Is SmartVueValueRegister Then
                Dim item As New CustomEnumItem(register)
                item.DisplayMode = CustomEnumDisplayMode.CustomName
                editor.CustomEnumItems.Add(item)
            End If
        Next
        ' Called once the rebuilt list is in place.
        editor.RefreshValue()
    End Sub

End Class
