' Fills the grid tabs of a configurator user control with registers, conditions, enumerations,
' scenes and compilation errors, taking them from m_SceneManager and m_CompilationOutput and
' storing each model object in its row's Tag. The class also compiles entities and refreshes
' register bindings and the visibility of the "CompilationErrors" tree node. It resets the
' configuration, fills property editors with custom enum items and generates unique default names.
' It finds or removes register bindings, which live on Resource for standard registers and on
' Resource.Config for shared ones. InitializeErrorsView reads m_CompilationOutput, so
' CompileEntities must have set it first.
#Region " Imports "
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Win
Imports Braretix.Shared.Tools
Imports Braretix.Win
Imports Infragistics.Win.UltraWinTree
Imports System.ComponentModel
Imports System.Text
Imports Infragistics.Win
#End Region

Namespace UIPlatforms.ShortStack
Partial Public Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

#Region " Controls "
#End Region

#Region " Private Enums "
    ''' <summary>
    ''' Members take implicit integer values in declaration order, from Scene = 0 to Motion = 13;
    ''' Error is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Private Enum NodeImage
        Scene
        SubMenu
        Register
        Enumeration
        MainRolling
        QuikEdit
        Menu
        AdvancedMenu
        Condition
        [Error]
        Temperature
        Dew
        Co2
        Motion
    End Enum
#End Region

#Region " Private Properties "
#End Region

#Region " Private Methods - Registers View "

#Region " Initialization "

    ''' <summary>
    ''' nodeKey selects the register set: "Registers" merges standard and shared registers, while
    ''' the other two keys read one section list each; hidden registers are skipped in every case.
    ''' An unrecognised key leaves the list and the format string empty, so the grid is cleared and
    ''' the group box title becomes an empty string.
    ''' </summary>
    Private Sub InitializeAllRegistersView(ByVal nodeKey As String)
        Dim registers As New List(Of SmartVueRegister)

        Dim groupBoxText As String = String.Empty
        Select Case nodeKey
            Case "Registers"
                groupBoxText = "Value List ({0})"
                For Each register In Me.m_SceneManager.GetAllRegisters()
                    If (register.IsVisibleToUser = False) Then
                        Continue For
                    End If
                    ' GetAllRegisters can return registers from other sections; only standard and
                    ' shared ones are kept here.
                    If (register.Section = SmartVueRegisterSection.StandardRegisters) OrElse (register.Section = SmartVueRegisterSection.SharedRegisters) Then
                        registers.Add(register)
                    End If
                Next

            Case "StandardRegisters"
                groupBoxText = "Local Value List ({0})"
                For Each register In Me.m_SceneManager.StandardRegisters
                    If (register.IsVisibleToUser = False) Then
                        Continue For
                    End If
                    registers.Add(register)
                Next

            Case "SharedRegisters"
                groupBoxText = "Global Value List ({0})"
                For Each register In Me.m_SceneManager.SharedRegisters
                    If (register.IsVisibleToUser = False) Then
                        Continue For
                    End If
                    registers.Add(register)
                Next

        End Select
        
        Me.utabMain.SelectedTab = Me.utabAllRegisters.Tab

        ' The count is the number of rows about to be added, e.g. three visible local registers
        ' give "Local Value List (3)".
        Me.gbAllRegisters.Text = String.Format(groupBoxText, registers.Count)

        Me.dgvAllRegisters.Rows.Clear()

        For Each register In registers
            Dim bindingInfo As SmartVueBindingInfo = Nothing

            ' Standard-register bindings are kept on the resource and shared-register bindings on
            ' its Config, the same split GetRegisterBindingInfo uses; other sections leave
            ' bindingInfo as Nothing.
            If register.Section = SmartVueRegisterSection.StandardRegisters Then
                bindingInfo = SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.RegisterBindings, register)
            ElseIf register.Section = SmartVueRegisterSection.SharedRegisters Then
                bindingInfo = SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.Config.RegisterBindings, register)
            End If

            Dim objectIdentification As String = String.Empty
            If bindingInfo IsNot Nothing Then
                Dim linkedResource As ShortStackResource = bindingInfo.GetResourceFromObjectIdentifier(Me.Resource.ResourceManager)
                ' The link column shows the full resource name only when the bound resource can be
                ' resolved and is Active; otherwise it stays empty.
                If (linkedResource IsNot Nothing) AndAlso (linkedResource.Active) Then
                    objectIdentification = bindingInfo.GetFullResourceNameFromObjectIdentifier(Me.Resource.ResourceManager)
                End If
            End If

            ' The first column is one-based, so a register whose GetIndex(True) returns 0 shows as
            ' 1.
            Me.dgvAllRegisters.Rows.Add(New Object() {register.GetIndex(True) + 1, register.Name.Value, objectIdentification})

            ' The row just added is always the last one, and its Tag keeps the register so row
            ' handlers can reach the model object.
            Me.dgvAllRegisters.Rows(Me.dgvAllRegisters.Rows.Count - 1).Tag = register
        Next

        ' Clearing the selection means no row appears selected when the tab opens.
        Me.dgvAllRegisters.ClearSelection()
    End Sub

#End Region

#End Region

#Region " Private Methods - Conditions View "

#Region " Initialization "

    ''' <summary>
    ''' Default conditions are left out, so conditionCount counts only the rows shown and the title
    ''' never includes default conditions.
    ''' </summary>
    Private Sub InitializeAllConditionsView()
        Me.utabMain.SelectedTab = Me.utabAllConditions.Tab

        Me.dgvAllConditions.Rows.Clear()

        Dim conditionCount As Integer

        For Each condition In Me.m_SceneManager.Conditions
            If condition.IsDefaultCondition Then
                Continue For
            End If

            ' Indexes are shown one-based, e.g. Index 4 displays as 5.
            Me.dgvAllConditions.Rows.Add(New Object() {condition.Index + 1, condition.Name.Value})
            Me.dgvAllConditions.Rows(Me.dgvAllConditions.Rows.Count - 1).Tag = condition

            conditionCount += 1
        Next

        Me.dgvAllConditions.ClearSelection()

        Me.gbAllConditions.Text = String.Format("Condition List ({0})", conditionCount)
    End Sub

#End Region

#End Region

#Region " Private Methods - Enumerations View "

#Region " Initialization "

    ''' <summary>
    ''' Every enumeration gets a row, so the title count can use Enumerations.Count directly. The
    ''' last column joins the names of linked registers with ", ", e.g. "Fan, Pump", and is empty
    ''' when none are linked.
    ''' </summary>
    Private Sub InitializeAllEnumerationsView()
        Me.utabMain.SelectedTab = Me.utabAllEnumerations.Tab

        Me.dgvAllEnumerations.Rows.Clear()

        For Each enumeration In Me.m_SceneManager.Enumerations
            Me.dgvAllEnumerations.Rows.Add(New Object() {enumeration.Name.Value, enumeration.Members.Count, String.Join(", ", enumeration.GetRegisterNamesLinkedToEnumeration().ToArray())})
            Me.dgvAllEnumerations.Rows(Me.dgvAllEnumerations.Rows.Count - 1).Tag = enumeration
        Next

        Me.dgvAllEnumerations.ClearSelection()

        Me.gbAllEnumerations.Text = String.Format("Enumeration List ({0})", Me.m_SceneManager.Enumerations.Count)
    End Sub

#End Region

#End Region

#Region " Private Methods - Errors View "

#Region " Initialization "

    ''' <summary>
    ''' Friend so that other classes in the assembly can open the error view; it selects the error
    ''' tree node as well as the tab.
    ''' </summary>
    Friend Sub InitializeErrorsView()
        Me.utwMenu.Nodes("CompilationErrors").Selected = True
        Me.utabMain.SelectedTab = Me.utabCompilationErrors.Tab

        ' The title uses NumberOfFatalErrors even when no rows are added below, which happens when
        ' CompilationFailed is False.
        Me.gbErrorList.Text = String.Format("Error List ({0})", Me.m_CompilationOutput.NumberOfFatalErrors)

        Me.dgvCompilationErrors.Rows.Clear()

        If Me.m_CompilationOutput.CompilationFailed Then
            For Each compilationError In Me.m_CompilationOutput.Errors
                ' Ignore non fatal errors
                If Not compilationError.Fatal Then
                    Continue For
                End If

                ' Initialize row
                Me.dgvCompilationErrors.Rows.Add(New Object() {compilationError.EntityInError.Name.Value, compilationError.ErrorMessage})

                ' Add tag data to access to connected scene resource
                Me.dgvCompilationErrors.Rows(Me.dgvCompilationErrors.Rows.Count - 1).Tag = compilationError.EntityInError
            Next
        End If

        ' Hide selection
        Me.dgvCompilationErrors.ClearSelection()
    End Sub

#End Region

#End Region

#Region " Private Methods - Scenes View "

#Region " Initialization "

    ''' <summary>
    ''' "Scenes" lists every scene, and the other keys keep only scenes of the matching
    ''' SmartVueSceneSection. An unknown key leaves the grid empty with an empty title.
    ''' </summary>
    Private Sub InitializeAllScenesView(ByVal nodeKey As String)
        Dim scenes As New List(Of SmartVueScene)

        Dim groupBoxText As String = String.Empty
        Select Case nodeKey
            Case "Scenes"
                groupBoxText = "Scene List ({0})"
                For Each sceneItem In Me.m_SceneManager.GetAllScenes()
                    scenes.Add(sceneItem)
                Next

            Case "MainRollingScenes"
                groupBoxText = "Main Rolling Scene List ({0})"
                For Each sceneItem In Me.m_SceneManager.GetAllScenes()
                    If (sceneItem.Section = SmartVueSceneSection.MainRollingScenes) Then
                        scenes.Add(sceneItem)
                    End If
                Next

            Case "QuickEditScenes"
                groupBoxText = "Quick Edit Scene List ({0})"
                For Each sceneItem In Me.m_SceneManager.GetAllScenes()
                    If (sceneItem.Section = SmartVueSceneSection.QuickEdit) Then
                        scenes.Add(sceneItem)
                    End If
                Next

            Case "MenuScenes"
                groupBoxText = "Menu Scene List ({0})"
                For Each sceneItem In Me.m_SceneManager.GetAllScenes()
                    If (sceneItem.Section = SmartVueSceneSection.MenuScenes) Then
                        scenes.Add(sceneItem)
                    End If
                Next

            Case "AdvancedMenuScenes"
                groupBoxText = "Advanced Menu Scene List ({0})"
                For Each sceneItem In Me.m_SceneManager.GetAllScenes()
                    If (sceneItem.Section = SmartVueSceneSection.AdvancedMenuScenes) Then
                        scenes.Add(sceneItem)
                    End If
                Next

        End Select

        Me.utabMain.SelectedTab = Me.utabAllScenes.Tab

        Me.dgvAllScenes.Rows.Clear()

        For Each sceneItem In scenes
            ' The second column shows the description of the scene's SmartVueSceneFunction member
            ' rather than its raw enum name.
            Me.dgvAllScenes.Rows.Add(New Object() {sceneItem.Name.Value, EnumTools.GetEnumMemberDescription(GetType(SmartVueSceneFunction), sceneItem.SceneFunction.Value)})

            Me.dgvAllScenes.Rows(Me.dgvAllScenes.Rows.Count - 1).Tag = sceneItem
        Next

        Me.dgvAllScenes.ClearSelection()

        Me.gbAllScenes.Text = String.Format(groupBoxText, scenes.Count)
    End Sub

#End Region

#End Region

#Region " Private Methods - Enumeration Editor "

    ''' <summary>
    ''' Cancels adding a date-time format to the editor when the configuration reports that format
    ''' as obsolete, so obsolete formats cannot be added.
    ''' </summary>
    Private Sub OnAddingEditDateTimeFormatMember(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeEditDateTimeFormats.AddingEnumMember
        ' Check Format validity
        Dim config As SmartVueResource = Me.Resource.Config

        Dim format = CInt(e.Item.NumericValue)
        Dim restriction As String = Nothing
        If config.IsGlobalDateTimePropertyObsolete(format, restriction) Then
            ' Cancel addition
            e.Cancel = True
        End If
    End Sub

#End Region

#Region " Private Methods - Compilation "

    Private Sub CompileEntities()
        ' Compilation must come first, because both binding collections below are compiled against
        ' its output.
        Me.m_CompilationOutput = Me.m_SceneManager.Compile(Me.m_Resource.Config)

        ' Init binding with shared register that have a local copy
        Me.m_Resource.CompileRegisterBindings(Me.m_CompilationOutput)
        Me.m_Resource.Config.CompileRegisterBindings(Me.m_CompilationOutput)

        ' Wrapping the visibility change in BeginUpdate/EndUpdate keeps the tree from repainting
        ' during the change.
        Me.utwMenu.BeginUpdate()

        ' Update menu tree to display error nodes 
        Me.utwMenu.Nodes("CompilationErrors").Visible = Me.m_CompilationOutput.CompilationFailed

        Me.utwMenu.EndUpdate()
    End Sub

#End Region

#Region " Public Methods - Reset Configuration "

    ''' <summary>
    ''' The configuration is reset before InitializeConfigurator rebuilds the views from it.
    ''' BeginUpdate/EndUpdate let the menu tree redraw once at the end instead of during the
    ''' rebuild.
    ''' </summary>
    Public Sub ResetConfiguration()
        Me.utwMenu.BeginUpdate()

        Me.Resource.Config.ResetConfiguration()

        Me.InitializeConfigurator()

        Me.utwMenu.EndUpdate()
    End Sub

#End Region

#Region "Private Methods - Property Editor - Load Registers & Conditions "

    ''' <summary>
    ''' Unlike the conditions grid, the editor's item list keeps default conditions; each item shows
    ''' its numeric value, and RefreshValue runs only after the list is complete.
    ''' </summary>
    Private Sub LoadConditions(editor As EnumPropertyEditor)
        editor.CustomEnumItems.Clear()

        For Each condition In Me.m_SceneManager.Conditions
            Dim item = New CustomEnumItem(condition)
            item.DisplayMode = CustomEnumDisplayMode.NumericValue

            editor.CustomEnumItems.Add(item)
        Next

        editor.RefreshValue()
    End Sub

    ''' <summary>
    ''' A register is offered when it is not a default register, is visible, and its type is
    ''' registerType or derives from it. When registerType is exactly SmartVueEnumRegister, only
    ''' registers whose IsIconRegister equals includeIconEnumRegisters are kept.
    ''' </summary>
    Private Sub LoadRegisters(editor As EnumPropertyEditor, registerType As Type, includeIconEnumRegisters As Boolean)
        editor.CustomEnumItems.Clear()

        For Each register In Me.m_SceneManager.GetAllRegisters()
            If register.IsDefaultRegister OrElse Not register.IsVisibleToUser Then
                Continue For
            End If

            If registerType.IsAssignableFrom(register.GetType()) Then
                If (registerType Is GetType(SmartVueEnumRegister)) AndAlso _
                   (DirectCast(register, SmartVueEnumRegister).IsIconRegister <> includeIconEnumRegisters) Then
                    Continue For
                End If
                Dim item = New CustomEnumItem(register)
                item.DisplayMode = CustomEnumDisplayMode.NumericValue

                editor.CustomEnumItems.Add(item)
            End If
        Next

        ' Delay-register editors also get fixed choices after the registers: a separator (only if
        ' registers were added), a scene-level default register, optional date-time formats and a
        ' "Text" item with value 0.
        If registerType Is GetType(SmartVueDelayRegister) Then
            If editor.CustomEnumItems.Count > 0 Then
                'HACK: Add separator
                Dim separator = New StringBuilder().Append("-"c, editor.EditingControlWidth).ToString()
                editor.CustomEnumItems.Add(New CustomEnumItem(-1R, separator, separator, New SmartVueValueHolder(-1)))
            End If

            'Add scene level
            Dim item = New CustomEnumItem(Me.m_SceneManager.DefaultRegisters(9))
            item.DisplayMode = CustomEnumDisplayMode.NumericValue
            editor.CustomEnumItems.Add(item)

            ' AndAlso short-circuits, so the casts run only after a node is known to be selected
            ' and to carry a SmartVueScene; the format items appear only for scenes whose function
            ' is NormalDisplay.
            If Me.utwMenu.SelectedNodes.Count > 0 AndAlso TypeOf DirectCast(Me.utwMenu.SelectedNodes(0), UltraTreeNode).Tag Is SmartVueScene AndAlso _
               DirectCast(DirectCast(Me.utwMenu.SelectedNodes(0), UltraTreeNode).Tag, SmartVueScene).SceneFunction.Value = SmartVueSceneFunction.NormalDisplay Then
                'Add formats
                Dim description = EnumTools.GetEnumMemberDescription(GetType(SmartVueDateTimeFormat), SmartVueDateTimeFormat.MonthAndDay)
                ' Each format item uses the enum value converted to Long as its numeric value and
                ' the member description for both display texts.
                editor.CustomEnumItems.Add(New CustomEnumItem(CType(SmartVueDateTimeFormat.MonthAndDay, Long), description, description, New SmartVueValueHolder(SmartVueDateTimeFormat.MonthAndDay)))
                description = EnumTools.GetEnumMemberDescription(GetType(SmartVueDateTimeFormat), SmartVueDateTimeFormat.Time24h)
                editor.CustomEnumItems.Add(New CustomEnumItem(CType(SmartVueDateTimeFormat.Time24h, Long), description, description, New SmartVueValueHolder(SmartVueDateTimeFormat.Time24h)))
                description = EnumTools.GetEnumMemberDescription(GetType(SmartVueDateTimeFormat), SmartVueDateTimeFormat.Time)
                editor.CustomEnumItems.Add(New CustomEnumItem(CType(SmartVueDateTimeFormat.Time, Long), description, description, New SmartVueValueHolder(SmartVueDateTimeFormat.Time)))
            End If

            'Add Text
            editor.CustomEnumItems.Add(New CustomEnumItem(0R, "Text", "Text", New SmartVueValueHolder(0)))
        End If

        editor.RefreshValue()
    End Sub

#End Region

#Region " Private Methods - Set Unique Name "

    ''' <summary>
    ''' Tries suffixes 1, 2, 3 and so on until the scene manager has no entity of the same kind with
    ''' that name. For example, if "New Condition 1" and "New Condition 2" exist, the name becomes
    ''' "New Condition 3". Entities of any other type leave the loop at once with their name
    ''' unchanged.
    ''' </summary>
    Private Sub SetUniqueName(entity As ISmartVueEntity)
        Dim i As Integer = 1
        Dim uniqueName = False
        Do While Not uniqueName
            Select Case True
                Case TypeOf entity Is SmartVueRegister
                    If Me.m_SceneManager.GetRegister(String.Format("New Value {0}", i)) Is Nothing Then
                        uniqueName = True
                        entity.Name.Value = String.Format("New Value {0}", i)
                    End If

                Case TypeOf entity Is SmartVueCondition
                    If Me.m_SceneManager.GetCondition(String.Format("New Condition {0}", i)) Is Nothing Then
                        uniqueName = True
                        entity.Name.Value = String.Format("New Condition {0}", i)
                    End If

                Case TypeOf entity Is SmartVueEnumeration
                    If Me.m_SceneManager.GetEnumeration(String.Format("New Enumeration {0}", i)) Is Nothing Then
                        uniqueName = True
                        entity.Name.Value = String.Format("New Enumeration {0}", i)
                    End If

                Case Else
                    Exit Do
            End Select
            i += 1
        Loop
    End Sub

#End Region

#Region " Private Methods - Register Binding Info "

    ''' <summary>
    ''' Returns Nothing for registers outside the standard and shared sections.
    ''' </summary>
    Private Function GetRegisterBindingInfo(ByVal register As SmartVueRegister) As SmartVueBindingInfo
        If (register.Section = SmartVueRegisterSection.StandardRegisters) Then
            Return SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.RegisterBindings, register)
        ElseIf (register.Section = SmartVueRegisterSection.SharedRegisters) Then
            Return SmartVueBindingInfoObjectHelper.GetRegisterBindingInfo(Me.Resource.Config.RegisterBindings, register)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing when the binding or its register is Nothing. Otherwise the binding is removed
    ''' from the collection that matches its register's section, and other sections are ignored.
    ''' </summary>
    Private Sub RemoveRegisterBindingInfo(ByVal bindingInfo As SmartVueBindingInfo)
        If (bindingInfo Is Nothing) OrElse (bindingInfo.Register.Value Is Nothing) Then
            Return
        End If

        Select Case bindingInfo.Register.Value.Section
            Case SmartVueRegisterSection.StandardRegisters
                Me.Resource.RegisterBindings.Remove(bindingInfo)

            Case SmartVueRegisterSection.SharedRegisters
                Me.Resource.Config.RegisterBindings.Remove(bindingInfo)
        End Select
    End Sub

#End Region

End Class
End Namespace
