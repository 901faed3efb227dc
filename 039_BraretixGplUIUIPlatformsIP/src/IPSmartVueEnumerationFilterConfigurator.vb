Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win

''' <summary>
''' Panel of the filter dialog: binds to one IP SmartVue scene and switches between a static member
''' list and a validity-bit register as the filter source. Scene must be set before Load.
''' </summary>
Public Class IPSmartVueEnumerationFilterConfigurator

    Private m_Scene As SmartVueScene

    Public Property Scene() As SmartVueScene
        Get
            Return m_Scene
        End Get
        Set(ByVal value As SmartVueScene)
            m_Scene = value
        End Set
    End Property

    Private Sub IPSmartVueEnumerationFilterConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            AddHandler m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableFilterValueChanged
            AddHandler m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf FilterTypeValueChanged

            Me.ogbFilterConfiguration.Enabled = m_Scene.EnableEnumerationFilter.Value
            Me.UpdateFilterType(m_Scene.IsStaticEnumerationFilter.Value)
            Me.LoadValidityBitFieldRegisters()
            Me.LoadMembers()

            Me.pnlAvailabilityFilter.ObjectToBind = m_Scene
        End If
    End Sub

    Private Sub IPSmartVueEnumerationFilterConfigurator_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not Me.DesignMode AndAlso m_Scene IsNot Nothing Then
            RemoveHandler m_Scene.EnableEnumerationFilter.ValueChanged, AddressOf EnableFilterValueChanged
            RemoveHandler m_Scene.IsStaticEnumerationFilter.ValueChanged, AddressOf FilterTypeValueChanged
        End If
    End Sub

    Private Sub EnableFilterValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        Me.ogbFilterConfiguration.Enabled = CBool(e.NewValue)
    End Sub

    Private Sub FilterTypeValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        Me.UpdateFilterType(CBool(e.NewValue))
    End Sub

    Private Sub UpdateFilterType(ByVal isStaticFilter As Boolean)
        Me.clbMembers.Visible = isStaticFilter
        Me.epeFilterRegisters.ProgrammerVisible = Not isStaticFilter
    End Sub

    ''' <summary>
    ''' Lists the members the scene selects from: the enumeration of a string or value enumeration
    ''' scene, or the selectable icons of an icon group scene (from the register's offset on). The
    ''' list position is the bit position of the filter.
    ''' </summary>
    Private Sub LoadMembers()
        Dim sceneFunction As SmartVueSceneFunction = m_Scene.SceneFunction.Value

        If m_Scene.SceneValue.Value Is Nothing OrElse m_Scene.SceneValue.Value.ValueSelect = -1 Then
            Exit Sub
        End If

        If sceneFunction = SmartVueSceneFunction.SelectStringEnumeration OrElse sceneFunction = SmartVueSceneFunction.SelectValueEnumeration Then
            Dim enumRegister = DirectCast(m_Scene.SceneValue.Value, SmartVueEnumRegister)
            If enumRegister.EnumerationValue.Value IsNot Nothing AndAlso enumRegister.EnumerationValue.Value.Index <> -1 Then
                For Each member In enumRegister.EnumerationValue.Value.Members
                    Me.clbMembers.Items.Add(member)
                Next
            End If
        ElseIf sceneFunction >= SmartVueSceneFunction.SelectFanSpeedIconGroup AndAlso sceneFunction <= SmartVueSceneFunction.SelectClockIconGroup Then
            Dim register = DirectCast(m_Scene.SceneValue.Value, SmartVueEnumRegister)
            If register.IsIconRegister Then
                Dim maximumItems = register.GetNumberOfSelectableIcons()
                Dim index = 0
                For Each item In Braretix.Shared.Tools.EnumTools.GetEnumMembersUsingDescription(register.IconType)
                    If index >= register.Offset.Value AndAlso Me.clbMembers.Items.Count < maximumItems Then
                        Me.clbMembers.Items.Add(item.Value)
                    End If
                    index += 1
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offers the user's validity-bit registers (default and hidden ones left out).
    ''' </summary>
    Private Sub LoadValidityBitFieldRegisters()
        Me.epeFilterRegisters.CustomEnumItems.Clear()
        For Each register In m_Scene.SceneManager.GetAllRegisters()
            If Not register.IsDefaultRegister AndAlso register.IsVisibleToUser AndAlso TypeOf register Is SmartVueValidityBitRegister Then
                Dim item As New CustomEnumItem(register)
                item.DisplayMode = CustomEnumDisplayMode.CustomName
                Me.epeFilterRegisters.CustomEnumItems.Add(item)
            End If
        Next
        Me.epeFilterRegisters.RefreshValue()
    End Sub

End Class
