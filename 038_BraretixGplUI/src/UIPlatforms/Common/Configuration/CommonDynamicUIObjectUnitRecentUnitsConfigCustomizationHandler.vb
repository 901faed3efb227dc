' Adds a recent-units button beside each unit property editor that edits a generic
' engineering-units property, and keeps the button in step with that property.
' CustomizePropertyEditor builds the button, and RegisterEditorCustomizationHandlers records an
' EditorCustomizationInfo and subscribes to the property, button and editor events. A mouse down
' on the button asks the application's UI platform to show a recent-unit menu below the button.
' Picking an item, reported through the manager's ListToolItemEvent, writes that unit's id into
' the property, while selecting a unit in the editor's tree adds it to the manager's recent list.
' Registrations are undone when an editor is disposed or when this handler is disposed.
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinToolbars

Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Common.Configuration
    ''' <summary>
    ''' Customization handler for the Recent units button
    ''' </summary>
    Public Class CommonDynamicUIObjectUnitRecentUnitsConfigCustomizationHandler
        Inherits DynamicUICustomizationHandler

#Region " Subclasses and Structures "

        ''' <summary>
        ''' Groups a button with its property and editor, so a handler that receives only one of the
        ''' three as sender can find the other two by searching RegisteredCustomInfos.
        ''' </summary>
        Protected Class EditorCustomizationInfo

#Region "Properties"
            Public Property Button As UltraButton
            Public Property [Property] As ObjectProperty
            Public Property Editor As UnitPropertyEditor
#End Region


            Public Sub New(ByVal button As UltraButton, ByVal [prop] As ObjectProperty, ByVal unitEditor As UnitPropertyEditor)
                Me.Editor = unitEditor
                Me.Button = button
                Me.Property = prop
            End Sub

        End Class

#End Region

#Region " Member Variables "
        ''' <summary>
        ''' Holds one entry per registered editor; UnregisterEditorCustomizationHandlers removes
        ''' entries, so the list only contains registrations whose handlers are still attached.
        ''' </summary>
        Private m_RegisteredCustomInfos As New List(Of EditorCustomizationInfo)
        ''' <summary>
        ''' Declared WithEvents so OnRecentUnitListClick is attached through Handles; assigning
        ''' Nothing in Dispose detaches it.
        ''' </summary>
        Private WithEvents m_RecentUnitManager As RecentUnitManager

#End Region

#Region " Properties "
        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Protected ReadOnly Property RegisteredCustomInfos As List(Of EditorCustomizationInfo)
            Get
                Return m_RegisteredCustomInfos
            End Get
        End Property

        Protected ReadOnly Property RecentUnitManager As RecentUnitManager
            Get
                Return m_RecentUnitManager
            End Get
        End Property

#End Region

#Region " Constructor "
        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI, ByVal manager As RecentUnitManager)
            MyBase.New(dynamicUIControl)

            m_RecentUnitManager = manager
        End Sub

#End Region

#Region " Event Handling "
        ''' <summary>
        ''' Handles the click event on a recent unit from the list
        ''' </summary>
        ''' <param name="sender">The clicked ListToolItem object</param>
        ''' <param name="e">The ToolClickEventArgs</param>
        Private Sub OnRecentUnitListClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles m_RecentUnitManager.ListToolItemEvent
            ' The list item's Tag must be a UnitConfigurationElement, which the manager turns into
            ' an EngineeringUnitsFormat; the sender is passed on unchanged and
            ' SetUnitPropertyValue treats it as the target property.
            SetUnitPropertyValue(sender, Me.RecentUnitManager.CreateUnitFromConfigurationElement(DirectCast(DirectCast(e.ListToolItem, SubObjectBase).Tag, UnitConfigurationElement)))
        End Sub


        Private Sub OnNewUnitSelected(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs)
            ' Only the first node of the new selection is used; TryCast passes Nothing to the
            ' manager when that node's Tag is not a Unit.
            RecentUnitManager.AddToRecentUnitList(TryCast(DirectCast(e.NewSelections(0), Infragistics.Win.UltraWinTree.UltraTreeNode).Tag, Unit))
        End Sub

        Private Sub OnUltraButtonMouseDown(sender As Object, e As MouseEventArgs)
            DropDownRecentUnitList(DirectCast(sender, UltraButton))
        End Sub

        ''' <summary>
        ''' Looks up the info by the property that raised the event, because the event carries no
        ''' reference to the button.
        ''' </summary>
        Private Sub OnAttributeChanged(ByVal sender As Object, ByVal e As MemberAttributesChangedEventArgs)
            ' Hides or shows the button accordingly to the readonly attribute of the property
            Dim customizationInfoSet = From curCustomInfo In RegisteredCustomInfos Where curCustomInfo.Property Is sender

            If customizationInfoSet IsNot Nothing AndAlso customizationInfoSet.Count > 0 Then
                ' Only the first matching info is updated; the button hides while the property is
                ' read-only and reappears when it becomes editable.
                customizationInfoSet(0).Button.Visible = Not customizationInfoSet(0).Property.IsReadOnly
            End If
        End Sub

        Private Sub OnCustomizedEditorsDisposed(ByVal sender As Object, e As EventArgs)
            Dim customizationInfoSet = From curCustomInfo In RegisteredCustomInfos Where curCustomInfo.Editor Is sender

            ' Count converts to Boolean here, so any nonzero count counts as a match.
            If customizationInfoSet IsNot Nothing AndAlso customizationInfoSet.Count Then
                UnregisterEditorCustomizationHandlers(customizationInfoSet(0))
            End If
        End Sub

#End Region

#Region " Methods "
        Private Sub DropDownRecentUnitList(ByVal button As UltraButton)
            ' Get the property of the customized editor
            Dim customizationInfoSet = From curCustomInfo In RegisteredCustomInfos Where curCustomInfo.Button Is button

            If customizationInfoSet IsNot Nothing AndAlso customizationInfoSet.Count Then
                Dim userClickedProperty As ObjectProperty = customizationInfoSet(0).Property
                ' Converts the button's bottom-left corner from parent to screen coordinates so
                ' the menu opens just below it; a button with Left 120 and Bottom 20 in a parent
                ' whose origin is at screen (400, 300) yields (520, 320).
                Dim location As Point = button.Parent.PointToScreen(New Point(button.Left, button.Bottom))
                ' DirectCast requires the tree manager to be a DisplayableResourceManager and
                ' throws otherwise.
                DirectCast(MyBase.DynamicUIControl.TreeManager, DisplayableResourceManager).Application.UIPlatform.ShowContextMenuOnRecentUnitList(userClickedProperty, location)
            End If
        End Sub


        Private Sub SetUnitPropertyValue(ByVal sender As Object, ByVal format As EngineeringUnitsFormat)
            ' The value is written only when the manager accepts the sender as a generic
            ' engineering-units property; a sender that is not an ObjectProperty reaches that
            ' check as Nothing.
            If Me.RecentUnitManager.IsEngineeringUnitsGenericProperty(TryCast(sender, ObjectProperty)) Then
                DirectCast(sender, ObjectProperty).Value = format.Units.Id
            End If
        End Sub


        Public Overrides Sub Dispose()
            If Not Me.IsDisposed Then
                ' First Unregister event registration for each element of the registered custom info
                For Each customInfoItem As EditorCustomizationInfo In RegisteredCustomInfos.ToArray
                    UnregisterEditorCustomizationHandlers(customInfoItem)
                Next
                m_RecentUnitManager = Nothing
                MyBase.Dispose()
            End If
        End Sub


        ''' <summary>
        ''' Both conditions are required: the editor must be a UnitPropertyEditor, which the later
        ''' DirectCast depends on, and the manager must accept the property.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
            Return TypeOf editor Is UnitPropertyEditor AndAlso Me.RecentUnitManager.IsEngineeringUnitsGenericProperty(prop)
        End Function


        ''' <summary>
        ''' Customizes the PropertyEditor
        ''' </summary>
        ''' <param name="prop">The property to customize</param>
        ''' <param name="editor">The property editor to customize</param>
        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
            'Check if it is handled by the information object. If it is still the case
            'then add the recent unit list button
            If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
                ' Builds the button only when NotifyPropertyEditorCustomizing returns True.
                Dim newButton As New UltraButton

                newButton.ShowFocusRect = False
                newButton.ButtonStyle = UIElementButtonStyle.Borderless
                ' Uses the button's default height for both sides, giving a square icon button.
                newButton.Size = New Size(newButton.Height, newButton.Height)

                newButton.Appearance.Image = GplApplication.GetResourceImage("Recent")
                newButton.Appearance.BackColor = Color.Transparent
                newButton.Appearance.BackGradientStyle = GradientStyle.None
                editor.ExtraControls.Add(newButton)
                ' Sets the initial visibility from the read-only state; OnAttributeChanged keeps
                ' it current afterwards.
                newButton.Visible = Not prop.IsReadOnly

                'Register event handler
                Me.RegisterEditorCustomizationHandlers(New EditorCustomizationInfo(newButton, prop, DirectCast(editor, UnitPropertyEditor)))
            End If
        End Sub

        ''' <summary>
        ''' Subscribes to the property's attribute changes, the button's mouse down, the editor's
        ''' unit selection and the editor's disposal, then records the info so these handlers can be
        ''' removed later.
        ''' </summary>
        Private Sub RegisterEditorCustomizationHandlers(ByVal customizationInfo As EditorCustomizationInfo)
            AddHandler customizationInfo.Property.AttributesChanged, AddressOf Me.OnAttributeChanged
            AddHandler customizationInfo.Button.MouseDown, AddressOf Me.OnUltraButtonMouseDown
            AddHandler customizationInfo.Editor.SelectedUnitChanged, AddressOf OnNewUnitSelected
            AddHandler DirectCast(customizationInfo.Editor, UnitPropertyEditor).Disposed, AddressOf Me.OnCustomizedEditorsDisposed

            Me.RegisteredCustomInfos.Add(customizationInfo)
        End Sub

        ''' <summary>
        ''' Removes the same four handlers that were added at registration and drops the list entry;
        ''' it is called when the editor is disposed and for every remaining entry when this handler
        ''' is disposed.
        ''' </summary>
        Private Sub UnregisterEditorCustomizationHandlers(ByVal customizationInfo As EditorCustomizationInfo)
            RemoveHandler customizationInfo.Property.AttributesChanged, AddressOf Me.OnAttributeChanged
            RemoveHandler customizationInfo.Button.MouseDown, AddressOf Me.OnUltraButtonMouseDown
            RemoveHandler customizationInfo.Editor.SelectedUnitChanged, AddressOf OnNewUnitSelected
            RemoveHandler DirectCast(customizationInfo.Editor, UnitPropertyEditor).Disposed, AddressOf Me.OnCustomizedEditorsDisposed

            Me.RegisteredCustomInfos.Remove(customizationInfo)
        End Sub


#End Region


#Region " Class Members "
#End Region

    End Class
End Namespace
