' Builds property groups as single-column table panels holding one editor per row.
' FillGroupControl routes each property. A plain list expands into one collapsible section per
' item, and a property with children is either merged into the same table or made collapsible.
' Everything else gets a single editor from the UI builder. A collapsible section is a label row
' followed by a hidden nested table, which is filled on its first click one indentation level
' deeper. RecreatePropertyEditor swaps an editor for a fresh one in the same row, relying on
' CreateEditor having placed editors directly in a table panel.
Imports System.ComponentModel
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.Runtime

Namespace UIGeneration
    Public Class TablePropertyContainerUIBuilder : Inherits PropertyContainerUIBuilder

        ''' <summary>
        ''' When False, list items and non-merged child properties produce no UI at all:
        ''' CreateListEditors returns at once, and CreateComplexEditor does nothing for them.
        ''' </summary>
        Private m_SupportComplexProperties As Boolean = True
        ''' <summary>
        ''' Used as the top margin of every editor and expand label, so 0 makes rows touch.
        ''' </summary>
        Private m_EditorsSpacing As Integer = 0

        Public Property EditorsSpacing() As Integer
            Get
                Return m_EditorsSpacing
            End Get
            Set(ByVal value As Integer)
                m_EditorsSpacing = value
            End Set
        End Property

        Public Property SupportComplexProperties() As Boolean
            Get
                Return m_SupportComplexProperties
            End Get
            Set(ByVal Value As Boolean)
                m_SupportComplexProperties = Value
            End Set
        End Property

        ''' <summary>
        ''' Creates the table control which holds the property editors.
        ''' </summary>
        Protected Overrides Function CreateContainerControl(ByVal uiBuilder As DynamicUIBuilder, ByVal propGroup As PropertyGroup) As Control
            ' RowCount starts at 0 and grows by one for each control added, in step with the rows
            ' in use. The same container is built for nested sections, where propGroup is Nothing.
            Dim panel As New TableLayoutPanel
            panel.AutoSize = True
            panel.AutoSizeMode = AutoSizeMode.GrowAndShrink
            panel.ColumnCount = 1
            panel.Dock = DockStyle.Fill
            panel.RowCount = 0
            panel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            Return panel
        End Function

        ''' <summary>
        ''' The exclusion and Browsable checks are repeated here because nested calls (merged
        ''' children, expanded sections) pass lists that never went through GetPropertiesToBuild.
        ''' </summary>
        Protected Overrides Sub FillGroupControl(ByVal uiBuilder As DynamicUIBuilder, ByVal containerControl As Control, ByVal properties As List(Of ObjectProperty), ByVal indentationLevel As Integer)
            For Each prop As ObjectProperty In properties
                If (uiBuilder.ContainersToExclude.Contains(prop)) Then
                    Continue For
                End If
                ' Do not show properties with Browsable=false
                If prop.HasAttribute(GetType(BrowsableAttribute)) Then
                    If prop.GetAttribute(Of BrowsableAttribute)(True).Browsable = False Then
                        Continue For
                    End If
                End If

                ' For example, a list-typed property marked ManageableCollection gets one editor.
                ' Without the attribute, each IObjectPropertyContainer item becomes its own
                ' collapsible section.
                If GetType(IList).IsAssignableFrom(prop.ValueType) Then
                    ' Is a list of values
                    If prop.HasAttribute(GetType(ManageableCollectionAttribute)) Then
                        ' Passing Controls.Count appends at the next free row: after a label and
                        ' its nested table (two rows), the next editor goes to row 2.
                        CreateEditor(uiBuilder, containerControl, prop, indentationLevel, containerControl.Controls.Count)
                    Else
                        CreateListEditors(uiBuilder, containerControl, prop, indentationLevel)
                    End If
                ElseIf prop.HasAttribute(Of GroupPropertiesAttribute)(True, True) Then
                    CreateEditor(uiBuilder, containerControl, prop, indentationLevel, containerControl.Controls.Count)
                Else
                    If prop.HasChildren Then
                        CreateComplexEditor(uiBuilder, containerControl, prop, indentationLevel)
                    Else
                        CreateEditor(uiBuilder, containerControl, prop, indentationLevel, containerControl.Controls.Count)
                    End If
                End If
            Next
        End Sub

        Private Sub CreateListEditors(ByVal uiBuilder As DynamicUIBuilder, ByVal containerControl As Control, ByVal prop As ObjectProperty, ByVal indentationLevel As Integer)
            If Me.SupportComplexProperties = False Then Return
            ' Items not implementing IObjectPropertyContainer are skipped without any UI.
            For Each Obj As IObjectPropertyContainer In CType(prop.Value, IList).OfType(Of IObjectPropertyContainer)()
                If (uiBuilder.ContainersToExclude.Contains(Obj)) Then
                    Continue For
                End If
                CreateExpandableObjectEditors(uiBuilder, containerControl, Obj, indentationLevel)
            Next
        End Sub

        Private Sub CreateComplexEditor(ByVal uiBuilder As DynamicUIBuilder, ByVal containerControl As Control, ByVal prop As ObjectProperty, ByVal indentationLevel As Integer)
            ' Merged children are added to the same table at the same indentation, with no header
            ' row.
            If prop.HasAttribute(Of MergeInParentAttribute)(True, True) Then
                Me.FillGroupControl(uiBuilder, containerControl, prop.Properties.ToList, indentationLevel)
            ElseIf Me.SupportComplexProperties Then
                CreateExpandableObjectEditors(uiBuilder, containerControl, prop, indentationLevel)
            End If
        End Sub

        Private Function CreateEditor(ByVal uiBuilder As DynamicUIBuilder, ByVal containerControl As Control, ByVal prop As ObjectProperty, ByVal indentationLevel As Integer, ByVal desiredRowIndex As Integer) As PropertyEditor
            ' When the builder returns Nothing, no row is added and the caller gets Nothing.
            Dim editor As PropertyEditor = uiBuilder.CreateEditor(prop)
            If editor Is Nothing Then
                Return Nothing
            End If

            editor.Dock = DockStyle.Top
            editor.Margin = New Padding(0, Me.EditorsSpacing, 0, 0)
            editor.LeftIndentLevel = indentationLevel

            ' add a row to the table and put the editor into it
            CType(containerControl, TableLayoutPanel).RowCount += 1

            ' containerControl must be a TableLayoutPanel. The row count was raised first so that
            ' desiredRowIndex is within the declared rows.
            CType(containerControl, TableLayoutPanel).Controls.Add(editor, 0, desiredRowIndex)

            Return editor
        End Function

        Private Sub CreateExpandableObjectEditors(ByVal uiBuilder As DynamicUIBuilder, ByVal containerControl As Control, ByVal obj As IObjectPropertyContainer, ByVal indentationLevel As Integer)
            Dim expandButton As New Label
            expandButton.Dock = DockStyle.Top
            expandButton.Image = ResourceImageManager.GetResourceImage("RightArrowBlack")
            expandButton.ImageAlign = ContentAlignment.MiddleLeft
            expandButton.Margin = New Padding(0, Me.EditorsSpacing, 0, 0)
            ' The indent is 20 pixels per level, so level 2 gives 40 px. The leading spaces in the
            ' text leave room for the arrow image.
            expandButton.Padding = New Padding(20 * indentationLevel, 0, 0, 0) ' Control.Padding is now used to shift the editor/label to the right
            If TypeOf obj Is ObjectProperty Then
                expandButton.Text = "    " + CType(obj, ObjectProperty).DisplayName
            Else
                expandButton.Text = "    " + obj.Name
            End If
            expandButton.TextAlign = ContentAlignment.MiddleLeft

            ' create table to hold editors - initially collapsed
            CType(containerControl, TableLayoutPanel).RowCount += 1
            ' Each section takes two rows: the label in the current last row, and the hidden table
            ' in the row after it.
            CType(containerControl, TableLayoutPanel).Controls.Add(expandButton, 0, CType(containerControl, TableLayoutPanel).RowCount - 1)
            Dim container = CType(CreateContainerControl(uiBuilder, Nothing), System.Windows.Forms.TableLayoutPanel)
            container.Visible = False
            CType(containerControl, TableLayoutPanel).RowCount += 1
            CType(containerControl, TableLayoutPanel).Controls.Add(container, 0, CType(containerControl, TableLayoutPanel).RowCount - 1)

            ' Hovering shows the blue arrow and leaving restores the black one. Either way the
            ' arrow points down when the section is expanded and right when it is collapsed.
            AddHandler expandButton.MouseEnter, Sub(sender, e)
                                                    expandButton.Image = If(container.Visible, ResourceImageManager.GetResourceImage("DownArrowBlue"), ResourceImageManager.GetResourceImage("RightArrowBlue"))
                                                End Sub
            AddHandler expandButton.MouseLeave, Sub(sender, e)
                                                    expandButton.Image = If(container.Visible, ResourceImageManager.GetResourceImage("DownArrowBlack"), ResourceImageManager.GetResourceImage("RightArrowBlack"))
                                                End Sub
            AddHandler expandButton.MouseUp, Sub(sender, e)
                                                 ' If the fill creates no editors, Controls.Count
                                                 ' stays 0, so the fill is attempted again on every
                                                 ' click.
                                                 If (container.Controls.Count = 0) Then
                                                     ' first time creation property group: checks if the control is empty. 
                                                     ' if is empty creates the editors for that group and add it to control. 
                                                     ' If it is not empty there has been the creation before and can reused.
                                                     FillGroupControl(uiBuilder, container, obj.Properties.ToList, indentationLevel + 1)
                                                 End If
                                                 ' The second = is a comparison, so this toggles
                                                 ' visibility: True assigns (True = False), which is
                                                 ' False.
                                                 container.Visible = container.Visible = False
                                                 ' The blue arrow is used because the pointer is
                                                 ' still over the label at mouse-up.
                                                 expandButton.Image = If(container.Visible, ResourceImageManager.GetResourceImage("DownArrowBlue"), ResourceImageManager.GetResourceImage("RightArrowBlue"))
                                                 container.Focus()
                                             End Sub
        End Sub

        Public Overrides Function RecreatePropertyEditor(ByVal uiBuilder As DynamicUIBuilder, ByVal parentControl As Control, ByVal prop As ObjectProperty) As PropertyEditor
            ' Returns Nothing when no editor for this property exists under parentControl, and
            ' nothing is rebuilt.
            Dim propertyEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(parentControl, prop)
            If (propertyEditor Is Nothing) Then Return Nothing
            ' The parent is cast to TableLayoutPanel, since CreateEditor adds editors there
            ' directly. A row of -1 means no recorded position, so the code throws instead of
            ' guessing.
            Dim propertyEditorLayout = CType(propertyEditor.Parent, System.Windows.Forms.TableLayoutPanel)
            Dim propertyEditorRow As Integer = propertyEditorLayout.GetRow(propertyEditor)
            If propertyEditorRow = -1 Then
                Throw New Exception("Unable to identify editor position in its container control")
            End If

            Try
                ' Layout stays suspended while the old and new editors briefly share the row.
                ' Finally resumes it even when an exception is thrown.
                Braretix.Win.Controls.LayoutLogic.SuspendLayout(parentControl)
                ' The new editor reuses the old row and indent level. CreateEditor raises RowCount
                ' by one, and the decrement below brings it back to its previous value.
                Dim newEditor As PropertyEditor = Me.CreateEditor(uiBuilder, propertyEditorLayout, prop, propertyEditor.LeftIndentLevel, propertyEditorRow)
                If newEditor Is Nothing Then
                    Throw New Exception("Unable create new editor for property " + prop.Name)
                End If
                ' Copying TabIndex keeps the tab order unchanged after the swap.
                newEditor.TabIndex = propertyEditor.TabIndex
                propertyEditorLayout.Controls.Remove(propertyEditor)
                propertyEditor.Dispose()
                propertyEditorLayout.RowCount -= 1
                Return newEditor
            Finally
                Braretix.Win.Controls.LayoutLogic.ResumeLayout(parentControl)
            End Try
        End Function

    End Class

End Namespace
