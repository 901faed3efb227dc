' Keeps a Windows Forms control's low and high limit panels in step with a SmartVueScene. At run
' time, Load subscribes to four scene value-change events and applies the current values once.
' This enables the limit group boxes and chooses between a static value editor and a register
' picker for each limit. Load also fills both register lists, then binds the panel to the scene,
' and Dispose removes the same four handlers. The add-register links open a creator dialog, refill
' both lists and select the new register on the matching limit.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win

Namespace UIPlatforms.Bacnet
Public Class SmartVueLimitsConfigurator
    ''' <summary>
    ''' Load and Disposed both dereference this, so it must be set before the control loads and stay
    ''' the same scene until disposal, or RemoveHandler would detach from different objects.
    ''' </summary>
    Private m_Scene As SmartVueScene

    Public Property Scene As SmartVueScene
        Get
            Return m_Scene
        End Get
        Set(value As SmartVueScene)
            m_Scene = value
        End Set
    End Property

    Private Sub SmartVueLimitsConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Every step here reads m_Scene, so the wiring and binding run only outside design mode.
        If Not Me.DesignMode Then
            AddHandler m_Scene.EnableLowLimit.ValueChanged, AddressOf EnableLowLimitValueChanged
            AddHandler m_Scene.EnableHighLimit.ValueChanged, AddressOf EnableHighLimitValueChanged
            AddHandler m_Scene.IsLowLimitTypeStatic.ValueChanged, AddressOf LowLimitTypeValueChanged
            AddHandler m_Scene.IsHighLimitTypeStatic.ValueChanged, AddressOf HighLimitTypeValueChanged

            ' The handlers fire only on later changes, so the scene's current values must be
            ' pushed to the controls here once.
            InitializeControls()

            pnlLimits.ObjectToBind = m_Scene
        End If
    End Sub

    Private Sub SmartVueLimitsConfigurator_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Mirrors Load exactly; without it the scene's properties would keep delegates pointing at
        ' this disposed control.
        If Not Me.DesignMode Then
            RemoveHandler m_Scene.EnableLowLimit.ValueChanged, AddressOf EnableLowLimitValueChanged
            RemoveHandler m_Scene.EnableHighLimit.ValueChanged, AddressOf EnableHighLimitValueChanged
            RemoveHandler m_Scene.IsLowLimitTypeStatic.ValueChanged, AddressOf LowLimitTypeValueChanged
            RemoveHandler m_Scene.IsHighLimitTypeStatic.ValueChanged, AddressOf HighLimitTypeValueChanged
        End If
    End Sub

    Private Sub InitializeControls()
        Me.EnableLowLimit(m_Scene.EnableLowLimit.Value)
        Me.EnableHighLimit(m_Scene.EnableHighLimit.Value)

        Me.UpdateLowLimits(m_Scene.IsLowLimitTypeStatic.Value)
        Me.UpdateHighLimits(m_Scene.IsHighLimitTypeStatic.Value)

        ' Load registers.
        LoadLimitRegisters(Me.epeLowLimitRegisters)
        LoadLimitRegisters(Me.epeHighLimitRegisters)
    End Sub

    Private Sub EnableLowLimitValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' NewValue is handed straight to a Boolean parameter, so it must convert implicitly to
        ' Boolean.
        EnableLowLimit(e.NewValue)
    End Sub
    Private Sub EnableHighLimitValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        EnableHighLimit(e.NewValue)
    End Sub
    Private Sub LowLimitTypeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        UpdateLowLimits(e.NewValue)
    End Sub
    Private Sub HighLimitTypeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        UpdateHighLimits(e.NewValue)
    End Sub

    ''' <summary>
    ''' Disabling the group box disables every editor inside it, whichever of value or register is
    ''' showing.
    ''' </summary>
    Private Sub EnableLowLimit(ByVal isEnable As Boolean)
        Me.ogbLowLimit.Enabled = isEnable
    End Sub

    Private Sub EnableHighLimit(ByVal isEnable As Boolean)
        Me.ogbHighLimit.Enabled = isEnable
    End Sub

    Private Sub UpdateLowLimits(ByVal isStaticLimit As Boolean)
        ' Exactly one of the pair is shown: True shows the fixed value editor, False shows the
        ' register panel.
        Me.npeLowLimitValue.ProgrammerVisible = isStaticLimit
        Me.opnlLowLimitRegister.ProgrammerVisible = Not isStaticLimit
    End Sub

    Private Sub UpdateHighLimits(ByVal isStaticLimit As Boolean)
        Me.npeHighLimitValue.ProgrammerVisible = isStaticLimit
        Me.opnlHighLimitRegister.ProgrammerVisible = Not isStaticLimit
    End Sub

    Private Sub llblAddLowRegister_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAddLowRegister.LinkClicked
        Using register As New SmartVueRegisterCreator
            register.SceneManager = m_Scene.SceneManager
            register.RegisterType = GetType(SmartVueValueRegister)
            ' Both lists are rebuilt because LoadLimitRegisters applies the same filter to each,
            ' so a new value register belongs in both. The new register is selected only on the
            ' low limit.
            If (register.ShowDialog = Windows.Forms.DialogResult.OK) Then
                ' Reload low register list.
                LoadLimitRegisters(Me.epeLowLimitRegisters)
                ' Call to load register also on High combo if added.
                LoadLimitRegisters(Me.epeHighLimitRegisters)
                ' Set selection on just added register.
                m_Scene.LowLimitRegister.Value = register.Register
            End If
        End Using
    End Sub

    Private Sub llblAddHighRegister_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAddHighRegister.LinkClicked
        Using register As New SmartVueRegisterCreator
            register.SceneManager = m_Scene.SceneManager
            register.RegisterType = GetType(SmartVueValueRegister)
            ' Same as the low link, except the new register is selected on the high limit.
            If (register.ShowDialog = Windows.Forms.DialogResult.OK) Then
                ' Call to load register also on low combo if added.
                LoadLimitRegisters(Me.epeLowLimitRegisters)
                ' Reload high register list.
                LoadLimitRegisters(Me.epeHighLimitRegisters)
                ' Set selection on just added register.
                m_Scene.HighLimitRegister.Value = register.Register
            End If
        End Using
    End Sub

    Private Sub LoadLimitRegisters(ByVal editor As EnumPropertyEditor)
        ' Clearing first lets this run repeatedly without duplicating items.
        editor.CustomEnumItems.Clear()
        For Each register In Me.Scene.SceneManager.GetAllRegisters()
            ' Excludes default and hidden registers and keeps only SmartVueValueRegister, the type
            ' the creator dialog is told to make, so a newly added register passes the filter.
            If Not register.IsDefaultRegister AndAlso register.IsVisibleToUser AndAlso TypeOf register Is SmartVueValueRegister Then
                Dim item As New CustomEnumItem(register)
                item.DisplayMode = CustomEnumDisplayMode.CustomName
                editor.CustomEnumItems.Add(item)
            End If
        Next
        ' Re-syncs the editor's shown selection with the rebuilt item list.
        editor.RefreshValue()
    End Sub

End Class
End Namespace
