' Edits the low and high limit settings of a SmartVue scene. On load, outside the designer, it
' subscribes to four Boolean scene properties and syncs the controls to their current values
' before binding the panel. Each enable flag turns its group box on or off. Each static/register
' flag chooses between a fixed value editor and a register selector. The add-register links open a
' creator dialog, reload both register lists and assign the new register to the matching limit.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.ShortStack
Public Class SmartVueLimitsConfigurator

    ''' <summary>
    ''' Must be set before Load runs outside the designer, because the load and dispose handlers
    ''' dereference it.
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

#Region "Life cycle"

    ''' <summary>
    ''' Handlers are attached before InitializeControls, so later property changes keep the UI in
    ''' step, and binding happens only once the controls reflect the current values.
    ''' </summary>
    Private Sub SmartVueLimitsConfigurator_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not DesignMode Then
            AddHandler m_Scene.EnableLowLimit.ValueChanged, AddressOf EnableLowLimitValueChanged
            AddHandler m_Scene.EnableHighLimit.ValueChanged, AddressOf EnableHighLimitValueChanged

            AddHandler m_Scene.IsLowLimitTypeStatic.ValueChanged, AddressOf LowLimitTypeValueChanged
            AddHandler m_Scene.IsHighLimitTypeStatic.ValueChanged, AddressOf HighLimitTypeValueChanged

            InitializeControls()

            pnlLimits.ObjectToBind = m_Scene

        End If
    End Sub

    ''' <summary>
    ''' Detaches from the same scene instance it subscribed to. If Scene is replaced after Load, the
    ''' handlers on the original scene stay attached.
    ''' </summary>
    Private Sub SmartVueLimitsConfigurator_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not DesignMode Then
            RemoveHandler m_Scene.EnableLowLimit.ValueChanged, AddressOf EnableLowLimitValueChanged
            RemoveHandler m_Scene.EnableHighLimit.ValueChanged, AddressOf EnableHighLimitValueChanged

            RemoveHandler m_Scene.IsLowLimitTypeStatic.ValueChanged, AddressOf LowLimitTypeValueChanged
            RemoveHandler m_Scene.IsHighLimitTypeStatic.ValueChanged, AddressOf HighLimitTypeValueChanged
        End If
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' ValueChanged only fires on later changes, so the current values are applied here once to set
    ''' the initial UI state.
    ''' </summary>
    Private Sub InitializeControls()
        EnableLowLimit(m_Scene.EnableLowLimit.Value)
        EnableHighLimit(m_Scene.EnableHighLimit.Value)

        UpdateLowLimits(m_Scene.IsLowLimitTypeStatic.Value)
        UpdateHighLimits(m_Scene.IsHighLimitTypeStatic.Value)

        LoadLimitRegisters(epeLowLimitRegisters)
        LoadLimitRegisters(epeHighLimitRegisters)
    End Sub

#End Region

#Region "User Interface handling"

    ''' <summary>
    ''' NewValue is converted with CBool, so a value that cannot convert to Boolean throws here.
    ''' </summary>
    Private Sub EnableLowLimitValueChanged(sender As Object, e As [Shared].Properties.PropertyValueChangedEventArgs)
        EnableLowLimit(CBool(e.NewValue))
    End Sub

    Private Sub EnableHighLimitValueChanged(sender As Object, e As [Shared].Properties.PropertyValueChangedEventArgs)
        EnableHighLimit(CBool(e.NewValue))
    End Sub

    Private Sub LowLimitTypeValueChanged(sender As Object, e As [Shared].Properties.PropertyValueChangedEventArgs)
        UpdateLowLimits(CBool(e.NewValue))
    End Sub

    Private Sub HighLimitTypeValueChanged(sender As Object, e As [Shared].Properties.PropertyValueChangedEventArgs)
        UpdateHighLimits(CBool(e.NewValue))
    End Sub

    Private Sub EnableLowLimit(isEnable As Boolean)
        ogbLowLimit.Enabled = isEnable
    End Sub

    Private Sub EnableHighLimit(isEnable As Boolean)
        ogbHighLimit.Enabled = isEnable
    End Sub

#End Region

#Region "Limits handling"

    ''' <summary>
    ''' When isStaticLimit is True, the numeric value editor is shown and the register panel is
    ''' hidden. When it is False, the reverse applies, so exactly one of the two is visible to the
    ''' programmer.
    ''' </summary>
    Private Sub UpdateLowLimits(isStaticLimit As Boolean)
        npeLowLimitValue.ProgrammerVisible = isStaticLimit
        opnlLowLimitRegister.ProgrammerVisible = Not isStaticLimit
    End Sub

    Private Sub UpdateHighLimits(isStaticLimit As Boolean)
        npeHighLimitValue.ProgrammerVisible = isStaticLimit
        opnlHighLimitRegister.ProgrammerVisible = Not isStaticLimit
    End Sub

#End Region

#Region "Register handling"

    Private Sub llblAddLowRegister_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblAddLowRegister.LinkClicked
        Using creator As New SmartVueRegisterCreator
            creator.SceneManager = m_Scene.SceneManager
            creator.RegisterType = GetType(SmartVueValueRegister)

            ' Both lists are reloaded because a new value register qualifies for either limit. The
            ' reload comes before the assignment, so the editor already contains the new item when
            ' it is selected.
            If creator.ShowDialog() = DialogResult.OK Then
                LoadLimitRegisters(epeLowLimitRegisters)
                LoadLimitRegisters(epeHighLimitRegisters)
                m_Scene.LowLimitRegister.Value = CType(creator.Register, ISmartVueValueHolder)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Mirrors the low-limit handler but assigns the created register to HighLimitRegister.
    ''' </summary>
    Private Sub llblAddHighRegister_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblAddHighRegister.LinkClicked
        Using creator As New SmartVueRegisterCreator
            creator.SceneManager = m_Scene.SceneManager
            creator.RegisterType = GetType(SmartVueValueRegister)

            If creator.ShowDialog() = DialogResult.OK Then
                LoadLimitRegisters(epeLowLimitRegisters)
                LoadLimitRegisters(epeHighLimitRegisters)
                m_Scene.HighLimitRegister.Value = CType(creator.Register, ISmartVueValueHolder)
            End If
        End Using
    End Sub

    Private Sub LoadLimitRegisters(editor As Network.Win.EnumPropertyEditor)
        ' Clearing first keeps repeated calls from adding duplicate items.
        editor.CustomEnumItems.Clear()
        For Each register As SmartVueRegister In Scene.SceneManager.GetAllRegisters()
            ' Only user-visible, non-default value registers are offered as limit sources.
            If Not register.IsDefaultRegister AndAlso register.IsVisibleToUser AndAlso TypeOf register Is SmartVueValueRegister Then
                Dim item As New Network.Win.CustomEnumItem(register) With {.DisplayMode = Network.Win.CustomEnumDisplayMode.CustomName}
                editor.CustomEnumItems.Add(item)
            End If
        Next
        ' Refreshes the displayed selection against the rebuilt item list.
        editor.RefreshValue()
    End Sub

#End Region

End Class
End Namespace
