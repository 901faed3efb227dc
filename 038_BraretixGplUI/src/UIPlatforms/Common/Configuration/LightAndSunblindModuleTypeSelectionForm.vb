' A dialog that lets the user pick a light-and-sunblind module type and exposes the choice as
' ModuleId. The combo is filled from SelectableModuleTypes on Load. It is filled again when
' AllowNone or the list changes after the combo's handle exists. m_Blocked prevents re-entry in
' both directions: selection events do not write back while the code itself changes the combo, and
' the ModuleId setter does not reselect while the combo is writing to it. OK closes with
' DialogResult.OK only while the form is not in error.
#Region " Imports "

Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration.Common

#End Region

Namespace UIPlatforms.Common.Configuration

    Public Class LightAndSunblindModuleTypeSelectionForm
        Inherits ObjectForm

#Region " Fields "

        ''' <summary>
        ''' Marks the absence of a module. A type whose Identifier equals this value is listed only
        ''' while AllowNone is True.
        ''' </summary>
        Private Const NoneModuleId As Integer = -1

        Private m_Application As GplApplication
        Private m_SelectableModuleTypes As List(Of LightAndSunblindModuleInfo)
        Private m_ModuleId As Integer = NoneModuleId
        Private m_AllowNone As Boolean = True
        Private m_Blocked As Boolean

#End Region

#Region " Properties "

        Public Property Application As GplApplication
            Get
                Return m_Application
            End Get
            Set(value As GplApplication)
                m_Application = value
            End Set
        End Property

        Public Property ModuleId As Integer
            Get
                Return m_ModuleId
            End Get
            Set(value As Integer)
                m_ModuleId = value

                ' Before the combo's handle exists, the value is only stored; FillModulesCombo
                ' applies it when the form loads.
                If Not m_Blocked Then
                    If cbModules.IsHandleCreated AndAlso Not cbModules.IsDisposed Then
                        RefreshModulesComboSelection()
                    End If
                End If
            End Set
        End Property

        Public Property AllowNone As Boolean
            Get
                Return m_AllowNone
            End Get
            Set(value As Boolean)
                ' Changing AllowNone refills the combo so that the -1 entry is added or removed.
                If value <> m_AllowNone Then
                    m_AllowNone = value

                    If cbModules.IsHandleCreated AndAlso Not cbModules.IsDisposed Then
                        FillModulesCombo()
                    End If
                End If
            End Set
        End Property

        Public Property SelectableModuleTypes As List(Of LightAndSunblindModuleInfo)
            Get
                If m_SelectableModuleTypes Is Nothing Then
                    ' When no list is set, a new empty list is returned each time. Items added to
                    ' that list are not kept.
                    Return New List(Of LightAndSunblindModuleInfo)
                End If

                Return m_SelectableModuleTypes
            End Get
            Set(value As List(Of LightAndSunblindModuleInfo))
                ' The comparison is by reference, so changing the same list in place does not
                ' refill the combo.
                If value IsNot m_SelectableModuleTypes Then
                    m_SelectableModuleTypes = value

                    If cbModules.IsHandleCreated AndAlso Not cbModules.IsDisposed Then
                        FillModulesCombo()
                    End If
                End If
            End Set
        End Property

#End Region

#Region " Methods "

        Private Sub BacnetObjectSetValueForm_Load(sender As Object, e As EventArgs) Handles Me.Load
            FillModulesCombo()
        End Sub

        Private Sub cbModules_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbModules.SelectedIndexChanged
            ' A Nothing selection, such as after the selection is cleared, leaves ModuleId
            ' unchanged.
            If (cbModules.SelectedItem IsNot Nothing) AndAlso Not m_Blocked Then
                m_Blocked = True
                ModuleId = CInt(CType(cbModules.SelectedItem, CustomEnumItem).NumericValue)
                m_Blocked = False
            End If
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
            If Not IsInError Then
                DialogResult = System.Windows.Forms.DialogResult.OK
                Close()
            End If
        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        End Sub

        Private Sub FillModulesCombo()
            cbModules.Items.Clear()

            ' Defaults to the first type's identifier. For example, with identifiers {3, 5} and
            ' ModuleId -1, ModuleId becomes 3 and item 3 is selected below. If the first
            ' identifier is -1 itself, ModuleId stays -1.
            If (ModuleId = NoneModuleId) AndAlso (SelectableModuleTypes.Count > 0) Then
                ' The setter's refresh runs against the combo that was just cleared; the loop
                ' below selects the matching item.
                ModuleId = SelectableModuleTypes(0).Identifier
            End If

            For Each moduleType As LightAndSunblindModuleInfo In SelectableModuleTypes
                If (moduleType.Identifier <> NoneModuleId) OrElse AllowNone Then
                    Dim comboItem As New CustomEnumItem(moduleType.Identifier, moduleType.Name)
                    cbModules.Items.Add(comboItem)

                    ' If ModuleId matches no listed item, nothing is selected and ModuleId keeps
                    ' its value.
                    If comboItem.NumericValue = ModuleId Then
                        m_Blocked = True
                        cbModules.SelectedItem = comboItem
                        m_Blocked = False
                    End If
                End If
            Next
        End Sub

        Private Sub RefreshModulesComboSelection()
            Dim comboItem As CustomEnumItem = Nothing

            ' If no item matches, comboItem stays Nothing and the combo's selection is cleared.
            For Each itemObj As Object In cbModules.Items
                Dim item As CustomEnumItem = CType(itemObj, CustomEnumItem)

                If item.NumericValue = ModuleId Then
                    comboItem = item
                    Exit For
                End If
            Next

            ' Blocking keeps SelectedIndexChanged from writing the selection back into ModuleId.
            m_Blocked = True
            cbModules.SelectedItem = comboItem
            m_Blocked = False
        End Sub

#End Region

    End Class

End Namespace
