' Hosts a property grid for the current selection and an actions pane of clickable links beneath
' it. Selection changes and grid focus loss flush the property edits collected so far into one
' composite undo command on the active document. Component-changed notifications from the project
' feed that command. The first change to a selected component starts a one-shot 100 ms timer,
' which opens a batch update on the active document and closes it when the timer fires.
' Expression-typed properties get their own looks and feels, and show a balloon tooltip with their
' script error on hover.
#Region ";Imports"
Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports System.Linq

Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinExplorerBar
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Infragistics.Win.Misc

Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Sidebar
Imports Braretix.Gpl.Model
Imports System.Collections.Generic
Imports VisualHint
Imports VisualHint.SmartPropertyGrid
Imports Braretix.Win.PropertyGrid
Imports System.ComponentModel.Design
Imports System.Timers
#End Region

Namespace Panes

    Partial Public Class PropertyEditor
        Inherits UserControl

#Region ";Fields"

        ''' <summary>
        ''' Characters that SendKeys treats as modifiers or grouping; GetEscapedSendKeyText wraps
        ''' each one in braces so it is typed literally.
        ''' </summary>
        Const SendKeyControlChars As String = "+^%~(){}[]"

        Private WithEvents m_Application As GplApplication
        ''' <summary>
        ''' Collects every property change made to the selection since the last flush; created
        ''' lazily in OnProjectComponentChanged and cleared by RegisterCurrentUndoCommand.
        ''' </summary>
        Private m_CurrentUndoCommand As Commands.CompositeCommand
        ''' <summary>
        ''' Set between the application's UndoStarted and UndoFinished events so that changes
        ''' replayed by undo are not recorded again as new undo entries.
        ''' </summary>
        Private m_CurrentlyInUndoOperation As Boolean
        ''' <summary>
        ''' One-shot timer that brackets a burst of component changes with
        ''' BeginBatchUpdate/FinishBatchUpdate on the active document.
        ''' </summary>
        Private WithEvents m_BatchCommandTimer As New System.Timers.Timer
        ''' <summary>
        ''' Document on which the current batch update was opened, remembered so the timer closes
        ''' the same document even if the active one changes meanwhile.
        ''' </summary>
        Private m_DocumentInUpdate As DrawingDocumentController
        Private m_SelectedItem As PropertyEnumerator
        ''' <summary>
        ''' Guards against re-entry while the validation handler writes the object's own value back
        ''' into the grid.
        ''' </summary>
        Private m_PropertyInUpdate As Boolean

        Private m_ExpressionErrorTooltip As New ToolTip() With {.IsBalloon = True,
                                                                .ToolTipTitle = "Script Error"}

        ''' <summary>
        ''' Nearest auto-hide ancestor, found in the ParentChanged handler; being WithEvents,
        ''' assigning it subscribes to its VisibleChanged.
        ''' </summary>
        Private WithEvents m_AutoHideControl As AutoHideControl

        ''' <summary>
        ''' Stored in each action link's Tag so the click handler knows which action to run and on
        ''' which object.
        ''' </summary>
        Private Class LinkActionInfo

            Public Action As ObjectActionInfo
            Public Obj As Object

            Public Sub New(action As ObjectActionInfo, obj As Object)
                Me.Action = action
                Me.Obj = obj
            End Sub

        End Class

#End Region

#Region ";Properties"


        <DCCategoryAttribute("General_CategoryAttribute_Design"),
         DCDescriptionAttribute("PropertyEditor_SelectedObject_DescriptionAttribute"),
         DefaultValue(CType(Nothing, Object))>
        Public Property SelectedObject() As Object
            Get
                ' Reads straight from the grid, so right after a setter call from a non-UI thread
                ' this can still return the previous selection until the queued BeginInvoke runs.
                Return GetSelectedObject()
            End Get
            Set(ByVal value As Object)
                SetSelectedObject(value)
            End Set
        End Property

        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property SelectedObjects As Object()
            Get
                Return GetSelectedObjects()
            End Get
            Set(value As Object())
                SetSelectedObjects(value)
            End Set
        End Property

        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Application() As GplApplication
            Get
                Return Me.m_Application
            End Get
            Set(ByVal Value As GplApplication)
                Me.m_Application = Value
            End Set
        End Property

#End Region

#Region ";Services"

        Public Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Avoid for the user to change commenting
            propertyGrid.ReadOnlyVisual = VisualHint.SmartPropertyGrid.PropertyGrid.ReadOnlyVisuals.Always

            ' Prevent carriage return to NOT show up in the property value
            propertyGrid.AcceptsReturn = False

            ' Allow Enter keys to Move
            propertyGrid.NavigationKeyMode = VisualHint.SmartPropertyGrid.PropertyGrid.NavigationKeyModes.ValueOnly

            ' TAB keys will navigate just like ENTER keys
            propertyGrid.TabKeyNavigationMode = VisualHint.SmartPropertyGrid.PropertyGrid.TabKeyNavigationModes.EditMode

            ' Extra vertical spacing per row, in pixels, applied before the custom looks and feels
            ' are registered.
            propertyGrid.PropertyVerticalMargin = 12

            ' Must run after InitializeComponent, because it configures the propertyGrid instance
            ' created there.
            RegisterPropertyCustomLooksAndFeels()
        End Sub

        ''' <summary>
        ''' Binds each expression property type to a look (how its value is drawn) and a feel (how
        ''' it is edited). Feels are registered as instances under their type name, and
        ''' RegisterFeelAttachment then refers to them by that same name string, so the two keys
        ''' must match. Boolean expressions share the base look but get their own feel. Color
        ''' expressions get the color look and feel, and function properties get the event look and
        ''' feel.
        ''' </summary>
        Private Sub RegisterPropertyCustomLooksAndFeels()
            ' The five generic instantiations that share BaseExpressionLook and
            ' BaseExpressionFeel; the list is reused for both registration loops below.
            Dim baseExpressionPropertyTypes() As Type = {GetType([Shared].Properties.ExpressionFormulaProperty(Of String)),
                                                         GetType([Shared].Properties.ExpressionFormulaProperty(Of Integer)),
                                                         GetType([Shared].Properties.ExpressionFormulaProperty(Of UInteger)),
                                                         GetType([Shared].Properties.ExpressionFormulaProperty(Of Single)),
                                                         GetType([Shared].Properties.ExpressionFormulaProperty(Of Double))}

            For Each propertyType In baseExpressionPropertyTypes
                propertyGrid.RegisterLookAttachment(propertyType, GetType(BaseExpressionLook))
            Next

            propertyGrid.RegisterLookAttachment(GetType([Shared].Properties.ExpressionFormulaProperty(Of Color)),
                                                GetType(Win.PropertyGrid.ColorExpressionLook))

            propertyGrid.RegisterLookAttachment(GetType([Shared].Properties.ExpressionFormulaProperty(Of Boolean)),
                                                GetType(BaseExpressionLook))

            propertyGrid.RegisterLookAttachment(GetType([Shared].Properties.ExpressionFunctionProperty),
                                                GetType(Win.PropertyGrid.EventLook))


            ' Each feel is built around this grid, so it cannot be shared with another grid
            ' instance.
            propertyGrid.RegisterFeel(GetType(BaseExpressionFeel).Name,
                                      New BaseExpressionFeel(propertyGrid))

            propertyGrid.RegisterFeel(GetType(ColorExpressionFeel).Name,
                                      New ColorExpressionFeel(propertyGrid))

            propertyGrid.RegisterFeel(GetType(BooleanExpressionFeel).Name,
                                      New BooleanExpressionFeel(propertyGrid))

            propertyGrid.RegisterFeel(GetType(EventFeel).Name,
                                      New EventFeel(propertyGrid))

            For Each propertyType In baseExpressionPropertyTypes
                propertyGrid.RegisterFeelAttachment(propertyType,
                                                    GetType(BaseExpressionFeel).Name)
            Next

            propertyGrid.RegisterFeelAttachment(GetType([Shared].Properties.ExpressionFormulaProperty(Of Color)), _
                                                GetType(ColorExpressionFeel).Name)

            propertyGrid.RegisterFeelAttachment(GetType([Shared].Properties.ExpressionFormulaProperty(Of Boolean)), _
                                                GetType(BooleanExpressionFeel).Name)

            propertyGrid.RegisterFeelAttachment(GetType([Shared].Properties.ExpressionFunctionProperty), _
                                                GetType(EventFeel).Name)
        End Sub

        Private Function GetSelectedObject() As Object
            Return propertyGrid.SelectedObject
        End Function
        ''' <summary>
        ''' Marshals to the UI thread with BeginInvoke, which returns at once; the assignment then
        ''' happens later, on the UI thread, through a recursive call that finds InvokeRequired
        ''' false.
        ''' </summary>
        Private Sub SetSelectedObject(ByVal selectedObject As Object)
            If InvokeRequired Then
                BeginInvoke(New MethodInvoker(Sub() SetSelectedObject(selectedObject)))
                Return
            End If

            propertyGrid.SelectedObject = selectedObject
        End Sub

        Private Function GetSelectedObjects() As Object()
            Return propertyGrid.SelectedObjects
        End Function
        ''' <summary>
        ''' Same UI-thread marshalling as SetSelectedObject, for a multi-selection.
        ''' </summary>
        Private Sub SetSelectedObjects(ByVal selectedObjects() As Object)
            If InvokeRequired Then
                BeginInvoke(New MethodInvoker(Sub() SetSelectedObjects(selectedObjects)))
                Return
            End If
            propertyGrid.SelectedObjects = selectedObjects
        End Sub

#End Region

#Region ";Property grid"

        ''' <summary>
        ''' Leaving the grid ends an editing session, so all edits gathered since the last flush
        ''' become one undo step.
        ''' </summary>
        Private Sub propertyGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles propertyGrid.Leave
            RegisterCurrentUndoCommand()
        End Sub

        ''' <summary>
        ''' The pending undo command is flushed before the actions pane is rebuilt, so edits made to
        ''' the previous selection are not merged with edits to the new one.
        ''' </summary>
        Private Sub propertyEditor_SelectedObjectsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles propertyGrid.SelectedObjectChanged
            RegisterCurrentUndoCommand()
            SetupActionsPaneForSelection()
        End Sub

        Private Sub propertyEditor_PropertySelected(ByVal sender As Object, ByVal e As VisualHint.SmartPropertyGrid.PropertySelectedEventArgs) Handles propertyGrid.PropertySelected
            ' Remembered for ResetSelectedProperty, and cleared when the project changes.
            m_SelectedItem = e.PropertyEnum
        End Sub

        ''' <summary>
        ''' Reacts only to invalid enum, out-of-range and overflow results. OK keeps the invalid
        ''' text so the user can correct it. Cancel copies the object's current value back into the
        ''' grid. For example, typing 99999999999 into an Integer property gives Overflow; choosing
        ''' Cancel restores the stored number. m_PropertyInUpdate stops that write-back from raising
        ''' a second message box.
        ''' </summary>
        Friend Sub propertyGrid_ValueValidation(ByVal sender As Object, ByVal e As VisualHint.SmartPropertyGrid.ValueValidationEventArgs) Handles propertyGrid.ValueValidation
            If (e.ValueValidationResult And (ValueValidationResults.EnumValueIsNotValid Or _
                                             ValueValidationResults.OutOfRange Or _
                                             ValueValidationResults.Overflow)) <> 0 Then
                If Not m_PropertyInUpdate Then
                    If MessageBox.Show(String.Format("Invalid '{0}' value.{1}{2}", DirectCast(e, VisualHint.SmartPropertyGrid.PropertyEventArgs).PropertyEnum.Property.DisplayName, Environment.NewLine, e.Exception.Message), _
                                       [Shared].Runtime.ApplicationInformation.ApplicationName, _
                                       MessageBoxButtons.OKCancel, _
                                       MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                        Try
                            'Reset the value to the one in the object, will stop validation loop
                            m_PropertyInUpdate = True
                            CType(e, VisualHint.SmartPropertyGrid.PropertyEventArgs).PropertyEnum.Property.Value.SetValue(CType(e, VisualHint.SmartPropertyGrid.PropertyEventArgs).PropertyEnum.Property.Value.GetValue)
                        Finally
                            m_PropertyInUpdate = False
                        End Try
                    End If

                    'Give Show focus on the propertyEditor to ensure tooltip will be shown
                    'If the focus is not give the propertyEditor, the tooltip is not alwasys shown.
                    Application.ShowProperties()
                    Me.Focus()
                End If
            End If
        End Sub

        ''' <summary>
        ''' With no selection or a multi-selection, an edit that would set Nothing is cancelled, so
        ''' mixed or empty values cannot wipe every selected object; a single selection may still
        ''' receive Nothing.
        ''' </summary>
        Private Sub propertyEditor_PropertyChanging(ByVal sender As Object, ByVal e As VisualHint.SmartPropertyGrid.PropertyChangingEventArgs) Handles propertyGrid.PropertyChanging
            If (Me.SelectedObjects Is Nothing) OrElse (Me.SelectedObjects.Length > 1) Then
                If e.NewValue Is Nothing Then
                    e.Cancel = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Looks at the property's current value and, when it is an expression with a stored
        ''' exception, shows that exception's message as a balloon over the whole grid. For any
        ''' other value, or an expression without an exception, the tooltip is deactivated.
        ''' </summary>
        Private Sub VisualHintPropertyGrid1_MouseEnterProperty(ByVal sender As System.Object, ByVal e As VisualHint.SmartPropertyGrid.SPGMouseEventArgs) Handles propertyGrid.MouseEnterProperty
            If Not IsNothing(e.PropertyEnumerator.Property.Value) Then
                Dim prop As [Shared].Properties.IExpressionProperty = TryCast(e.PropertyEnumerator.Property.Value.GetValue(), [Shared].Properties.IExpressionProperty)

                If prop?.ExpressionException IsNot Nothing Then
                    m_ExpressionErrorTooltip.SetToolTip(propertyGrid.InternalGrid, prop.ExpressionException.Message)
                    m_ExpressionErrorTooltip.Active = True
                Else
                    m_ExpressionErrorTooltip.Active = False
                End If
            End If
        End Sub

        Private Sub VisualHintPropertyGrid1_MouseLeaveProperty(ByVal sender As System.Object, ByVal e As VisualHint.SmartPropertyGrid.SPGMouseEventArgs) Handles propertyGrid.MouseLeaveProperty
            m_ExpressionErrorTooltip.Active = False
        End Sub

        ''' <summary>
        ''' Uses the last property reported by PropertySelected; the value is reset by the grid's
        ''' own default logic.
        ''' </summary>
        Public Sub ResetSelectedProperty()
            m_SelectedItem.Property.Value.ResetToDefaultValue()
        End Sub
#End Region

#Region ";Actions pane"

        ''' <summary>
        ''' The actions pane appears only for exactly one selected object. LoadCommands may hide it
        ''' again when that object has no valid actions, so the splitter is synced afterwards.
        ''' Layout is suspended so the pane and the splitter change together.
        ''' </summary>
        Private Sub SetupActionsPaneForSelection()
            SuspendLayout()

            If (Me.SelectedObjects Is Nothing) OrElse (Me.SelectedObjects.Length <> 1) Then
                actionsPane.Visible = False
            ElseIf Me.SelectedObjects.Length = 1 Then
                actionsPane.Visible = True
                LoadCommands(Me.SelectedObjects(0))
            End If

            commandsSplitter.Visible = actionsPane.Visible

            ResumeLayout()
        End Sub

        ''' <summary>
        ''' Tears down the previous links and builds new ones from the action list for the object.
        ''' Links start 4 pixels from the top of the pane. The pane stays visible only if at least
        ''' one link was added.
        ''' </summary>
        Private Sub LoadCommands(ByVal forObject As Object)
            actionsPane.SuspendLayout()

            Dim i As Integer

            'Dispose any previously created link label
            For i = actionsPane.Controls.Count - 1 To 0 Step -1
                Dim labelFont As Font = Nothing
                If TypeOf actionsPane.Controls(i) Is LinkLabel Then
                    RemoveHandler DirectCast(actionsPane.Controls(i), LinkLabel).LinkClicked, AddressOf OnLinkLabelClicked
                    labelFont = actionsPane.Controls(i).Font
                End If

                actionsPane.Controls(i).Dispose()
                ' Each link owns the Font created for it in LoadActionList, so the font is
                ' disposed together with its label.
                If labelFont IsNot Nothing Then labelFont.Dispose()
            Next

            Dim actions As List(Of ObjectActionInfo) = ObjectActionManager.GetActionsForObject(forObject)
            LoadActionList(actions, 0, forObject, 4)

            actionsPane.Visible = actionsPane.Controls.Count > 0
            actionsPane.ResumeLayout()
        End Sub

        ''' <summary>
        ''' Adds one link per action valid for the object. currentYPosition is ByRef so nested calls
        ''' keep advancing the same cursor by 16 pixels per link. Indentation is 16 pixels per
        ''' level: at level 1 the link sits at Left 22 and spans the client width minus 23. Only the
        ''' first valid action of the outermost list is bold. An action with sub-actions becomes a
        ''' non-clickable header above its children.
        ''' </summary>
        Private Sub LoadActionList(ByVal actionList As List(Of ObjectActionInfo), _
                                   ByVal indentLevel As Integer, _
                                   ByVal forObject As Object, _
                                   ByRef currentYPosition As Integer)
            Dim isTopLevel As Boolean = True
            Dim lnkLabel As LinkLabel


            For Each action In actionList
                If action.IsActionValid(forObject) Then
                    lnkLabel = New LinkLabel()
                    lnkLabel.AutoSize = False
                    lnkLabel.Height = 16
                    lnkLabel.Left = 6 + indentLevel * 16
                    ' Together with the Left/Right anchor, this keeps each link's right edge one
                    ' pixel inside the pane when the pane is resized.
                    lnkLabel.Width = actionsPane.ClientSize.Width - lnkLabel.Left - 1
                    lnkLabel.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
                    lnkLabel.Text = action.Text
                    lnkLabel.Top = currentYPosition
                    lnkLabel.LinkColor = Color.FromArgb(81, 120, 207)
                    lnkLabel.Tag = New LinkActionInfo(action, forObject)
                    If isTopLevel AndAlso indentLevel = 0 Then
                        lnkLabel.Font = New Font("Verdana", 8, FontStyle.Bold)
                    Else
                        lnkLabel.Font = New Font("Verdana", 8, FontStyle.Regular)
                    End If
                    AddHandler lnkLabel.LinkClicked, AddressOf OnLinkLabelClicked

                    actionsPane.Controls.Add(lnkLabel)

                    currentYPosition += lnkLabel.Height
                    If action.HasSubActions Then
                        Dim currPos As Integer = currentYPosition
                        LoadActionList(action.SubActions, indentLevel + 1, forObject, currentYPosition)

                        ' An empty link area turns the parent entry into plain header text; only
                        ' its sub-actions can be clicked.
                        lnkLabel.LinkArea = New LinkArea(0, 0)

                        ' An unchanged cursor means the recursive call added no link, for example
                        ' when every sub-action is invalid for the object. The header is then
                        ' removed and the cursor moved back so the next entry takes its place.
                        If currentYPosition = currPos Then
                            'Top level lineocmmand has no sub actions: remove entry from list
                            actionsPane.Controls.Remove(lnkLabel)
                            currentYPosition -= lnkLabel.Height
                            RemoveHandler lnkLabel.LinkClicked, AddressOf OnLinkLabelClicked
                            Dim removedFont As Font = lnkLabel.Font
                            lnkLabel.Dispose()
                            removedFont.Dispose()
                        End If
                    End If
                    ' Set after the first valid action even when its header was removed again, so
                    ' any later top-level action is drawn in the regular font.
                    isTopLevel = False
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only left clicks run the action. A NotSupportedException is shown to the user in an
        ''' error box; any other exception is only logged.
        ''' </summary>
        Private Sub OnLinkLabelClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
            If e.Button = MouseButtons.Left Then
                Dim action As LinkActionInfo = CType(CType(sender, LinkLabel).Tag, LinkActionInfo)

                Try
                    action.Action.InvokeAction(action.Obj)
                Catch ex As NotSupportedException
                    MessageBox.Show(ex.Message, _
                                    [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch ex As Exception
                    [Shared].Runtime.ErrorManager.LogError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The rectangle is shrunk by one pixel in each direction because DrawRectangle covers
        ''' width+1 by height+1 pixels. A 200x100 client area becomes a 199x99 rectangle whose right
        ''' and bottom edges land on pixels 199 and 99, inside the pane.
        ''' </summary>
        Private Sub actionsPane_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles actionsPane.Paint
            Dim p As New Pen(SystemColors.ControlDark)
            Dim r As New Rectangle(actionsPane.ClientRectangle.Location, actionsPane.ClientRectangle.Size)

            r.Width -= 1
            r.Height -= 1

            e.Graphics.DrawRectangle(p, r)
            p.Dispose()
        End Sub

        ''' <summary>
        ''' Resizing and scrolling move the border area, so the whole pane is repainted instead of
        ''' leaving stale border lines.
        ''' </summary>
        Private Sub actionsPane_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles actionsPane.Resize
            actionsPane.Invalidate()
        End Sub
        Private Sub actionsPane_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles actionsPane.Scroll
            actionsPane.Invalidate()
        End Sub

#End Region

#Region ";Application event handlers"

        ''' <summary>
        ''' Moves the change-service subscriptions from the old project to the new one, so only the
        ''' current project's components feed the undo and batch logic.
        ''' </summary>
        Private Sub m_Application_ProjectChanged(ByVal sender As Object, ByVal e As Documents.ProjectChangedEventArgs) Handles m_Application.ProjectChanged
            If e.OldProject IsNot Nothing Then
                RemoveHandler e.OldProject.Project.ChangeService.ComponentChanged, AddressOf OnProjectComponentChanged
                RemoveHandler e.OldProject.Project.ChangeService.ComponentChanging, AddressOf OnProjectComponentChanging
            End If

            'reset the main property when a new project has been set in order to release the old project.
            m_SelectedItem = Nothing

            If e.NewProject IsNot Nothing Then
                AddHandler e.NewProject.Project.ChangeService.ComponentChanged, AddressOf OnProjectComponentChanged
                AddHandler e.NewProject.Project.ChangeService.ComponentChanging, AddressOf OnProjectComponentChanging
            End If

            If e.NewProject Is Nothing Then
                'reset only the main property viewer.
                'additional documents (Block doc) uses property viewer else as desired control.
                SelectedObject = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Clearing the flag re-enables undo recording; the refresh shows the values that the undo
        ''' restored.
        ''' </summary>
        Private Sub m_Application_UndoFinished(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Application.UndoFinished
            m_CurrentlyInUndoOperation = False
            'Refresh grid
            propertyGrid.Refresh()
        End Sub

        Private Sub m_Application_UndoStarted(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Application.UndoStarted
            m_CurrentlyInUndoOperation = True
        End Sub
#End Region

#Region ";Project event handlers"

        ''' <summary>
        ''' Records a change only when it is outside an undo replay and the changed component is
        ''' part of the current selection. Each change becomes a ChangeObjectProperty holding old
        ''' and new values, added to the shared composite. Editing Width and then Height before
        ''' leaving the grid therefore gives one undo step with two entries. A RefreshProperties.All
        ''' attribute on the member rebuilds both grid and actions pane. A
        ''' CompilationTriggerAttribute starts a background compile of the project.
        ''' </summary>
        Private Sub OnProjectComponentChanged(ByVal sender As Object, ByVal e As ComponentChangedEventArgs)
            If Not m_CurrentlyInUndoOperation Then
                If Me.SelectedObjects IsNot Nothing AndAlso Array.IndexOf(Me.SelectedObjects, e.Component) <> -1 Then
                    If m_CurrentUndoCommand Is Nothing Then
                        m_CurrentUndoCommand = New Commands.CompositeCommand()
                    End If

                    'Log undo info
                    If m_Application.ProjectManager IsNot Nothing Then
                        'The original project in which this component was added is marked stale
                        m_Application.ProjectManager.Project.NotifyProjectChanged()
                    End If

                    m_CurrentUndoCommand.Commands.Add(New Commands.ChangeObjectProperty(New Model.PropertyChangedEventArgs(e.Component, e.Member.Name, e.OldValue, e.NewValue), e.Member))

                    'Check for commit attributes
                    Dim refreshAttr As RefreshPropertiesAttribute = e.Member.Attributes(GetType(RefreshPropertiesAttribute))

                    If refreshAttr IsNot Nothing AndAlso refreshAttr.RefreshProperties = RefreshProperties.All Then
                        propertyGrid.Refresh()
                        SetupActionsPaneForSelection()
                    End If

                    'Check for possible compilation trigger
                    If e.Member.Attributes(GetType(Shapes.Blocks.CompilationTriggerAttribute)) IsNot Nothing Then
                        Application.BackgroundCompiler.CompileProject()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the display name of the type's default property, or an empty string if none
        ''' qualifies. For each DefaultPropertyAttribute it looks up the property by name;
        ''' exceptions from that lookup, such as an ambiguous match, leave the property unresolved.
        ''' A DisplayNameAttribute overrides the property name. Browsable(False) makes it empty, so
        ''' the next attribute is tried. A property with no attributes at all yields the name from
        ''' the attribute.
        ''' </summary>
        Private Function GetDefaultPropertyDisplayName(ByVal item As Object) As String
            Dim res As String = String.Empty
            Dim defaultAttribs() As Object = item.GetType.GetCustomAttributes(GetType(DefaultPropertyAttribute), True)

            If defaultAttribs IsNot Nothing AndAlso defaultAttribs.Length > 0 Then
                For Each defaultattrib As DefaultPropertyAttribute In defaultAttribs
                    Dim prop As PropertyInfo = Nothing

                    Try
                        prop = item.GetType.GetProperty(defaultattrib.Name)
                    Catch ex As Exception
                    End Try

                    If prop IsNot Nothing Then
                        Dim attrs() As Object = Attribute.GetCustomAttributes(prop, True)

                        If attrs IsNot Nothing AndAlso attrs.Length > 0 Then
                            Dim dispName As String = prop.Name

                            For Each attr As Attribute In attrs
                                If TypeOf attr Is DisplayNameAttribute Then
                                    dispName = CType(attr, DisplayNameAttribute).DisplayName
                                ElseIf TypeOf attr Is BrowsableAttribute AndAlso Not CType(attr, BrowsableAttribute).Browsable Then
                                    dispName = String.Empty
                                    Exit For
                                End If
                            Next

                            If Not String.IsNullOrEmpty(dispName) Then
                                res = dispName
                                Exit For
                            End If
                        Else
                            res = defaultattrib.Name
                        End If
                    End If

                    If Not String.IsNullOrEmpty(res) Then
                        Exit For
                    End If
                Next
            End If

            Return res
        End Function

        ''' <summary>
        ''' Reacts only to the first change of a selected component while the timer is idle. Later
        ''' changes inside the 100 ms window are ignored here. SynchronizingObject = Me makes
        ''' Elapsed run on the UI thread, and AutoReset False makes it fire once. A batch update is
        ''' opened only if the active document is not already in one.
        ''' </summary>
        Private Sub OnProjectComponentChanging(ByVal sender As Object, ByVal e As ComponentChangingEventArgs)
            If Me.SelectedObjects IsNot Nothing AndAlso Array.IndexOf(Me.SelectedObjects, e.Component) <> -1 AndAlso (Not m_BatchCommandTimer.Enabled) Then
                'Start broadcasting
                m_BatchCommandTimer.SynchronizingObject = Me
                m_BatchCommandTimer.Interval = 100
                m_BatchCommandTimer.AutoReset = False

                'Enable broadcast on active document
                If m_Application.ProjectManager.ActiveDocument IsNot Nothing Then
                    If Not m_Application.ProjectManager.ActiveDocument.IsInBatchUpdate Then
                        m_Application.ProjectManager.ActiveDocument.BeginBatchUpdate()
                    End If

                    m_DocumentInUpdate = m_Application.ProjectManager.ActiveDocument
                Else
                    m_DocumentInUpdate = Nothing
                End If

                m_BatchCommandTimer.Start()
            End If
        End Sub

        ''' <summary>
        ''' Pushes the gathered composite onto the active document's undo stack when it has at least
        ''' one command and the document exists and is not locked. The field is cleared in every
        ''' case, so edits made while no unlocked document is active never reach an undo stack.
        ''' </summary>
        Private Sub RegisterCurrentUndoCommand()
            If m_CurrentUndoCommand IsNot Nothing AndAlso m_CurrentUndoCommand.Commands.Count > 0 Then
                If m_Application.ProjectManager IsNot Nothing Then
                    If m_Application.ProjectManager.ActiveDocument IsNot Nothing AndAlso Not m_Application.ProjectManager.ActiveDocument.Locked Then
                        m_Application.ProjectManager.ActiveDocument.AddUndoCommand(m_CurrentUndoCommand)
                    End If
                End If
            End If

            m_CurrentUndoCommand = Nothing
        End Sub

#End Region

#Region ";Context Menu Items Events"


        ''' <summary>
        ''' Focuses the grid first so the synthesized keystrokes go to the selected property's
        ''' editor.
        ''' </summary>
        Public Sub EditCurrentSelection(ByVal text As String)
            propertyGrid.Focus()
            SendKeys.Send(GetEscapedSendKeyText(text))
        End Sub

        ''' <summary>
        ''' Builds the SendKeys string one character at a time. Control characters are braced and
        ''' every other character is lowercased, so "A+b" becomes "a{+}b".
        ''' </summary>
        Private Function GetEscapedSendKeyText(ByVal text As String) As String
            Dim result As String = String.Empty

            For Each c As Char In text
                If SendKeyControlChars.Contains(c) Then
                    result += "{" & c & "}"
                Else
                    result += Char.ToLower(c)
                End If
            Next

            Return result
        End Function

#End Region

#Region ";Control and functionalities"

        ''' <summary>
        ''' The actions pane is rebuilt after enabling so its links match the new state; this only
        ''' happens for a single selected object.
        ''' </summary>
        Public Sub EnableControl(ByVal enablePropertyGrid As Boolean, ByVal enableActions As Boolean)
            propertyGrid.Enabled = enablePropertyGrid
            actionsPane.Enabled = enableActions

            If Me.SelectedObjects IsNot Nothing AndAlso Me.SelectedObjects.Length = 1 Then
                LoadCommands(Me.SelectedObject)
            End If
        End Sub

        ''' <summary>
        ''' Depth-first search. Items that have children (categories) are searched recursively and
        ''' are never matched themselves. Leaf labels are compared without their surrounding
        ''' parentheses, ignoring case, so "(Name)" matches "name". Returns Nothing when no leaf
        ''' matches.
        ''' </summary>
        Private Function GetDefaultGridItem(ByVal items As GridItemCollection, ByVal searchingName As String) As GridItem
            For Each item As GridItem In items
                'Match between item.Label and searchingName
                'The '(', ')' characters of item.Label are removed in case of defaultness
                'This method is start because the Infragistics.UltraPropertyGrid.SelectedGridItemChanged event occurred
                'When the selected property changed.
                'This selected property include the '(', ')' characters if the property is default.
                'In the PropertyGridSelectedGridItemChanged method, the '(', ')' characters are removed only to found match
                'Do item test to search other properties only
                If item.GridItems IsNot Nothing AndAlso item.GridItems.Count > 0 Then
                    Dim res As GridItem = GetDefaultGridItem(item.GridItems, searchingName)
                    If res IsNot Nothing Then Return res 'Match found, exit
                Else
                    'Test only the property that is not a category
                    If item.Label.Trim("(", ")").Equals(searchingName, StringComparison.InvariantCultureIgnoreCase) Then Return item 'Match found, exit
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Nothing is selected when the current item already matches, which the existing comment
        ''' notes avoids an endless loop. A property inside a category searches from its
        ''' grandparent's items, so every category is covered. A category item with a parent
        ''' searches its siblings. Any other item leaves the selection unchanged.
        ''' </summary>
        Private Sub SelectDefaultProperty(ByVal selected As GridItem, ByVal searchingName As String)
            Dim res As GridItem = Nothing

            'Exit if selected is null
            'Exit if selected is already the default value or is a category
            'The first condition is to avoid to go in infinity loop
            If selected IsNot Nothing AndAlso Not selected.Label.Trim("(", ")").Equals(searchingName, StringComparison.InvariantCultureIgnoreCase) Then
                If selected.Parent IsNot Nothing AndAlso selected.Parent.Parent IsNot Nothing Then
                    res = GetDefaultGridItem(selected.Parent.Parent.GridItems, searchingName)
                ElseIf selected.Parent IsNot Nothing AndAlso selected.GridItemType = GridItemType.Category Then
                    res = GetDefaultGridItem(selected.Parent.GridItems, searchingName)
                End If
            End If
            If res IsNot Nothing Then res.Select()
        End Sub

        ''' <summary>
        ''' Runs on the UI thread through SynchronizingObject. Disabling the timer lets the next
        ''' changing event open a new batch.
        ''' </summary>
        Private Sub m_BatchCommandTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_BatchCommandTimer.Elapsed
            m_BatchCommandTimer.Enabled = False

            If m_DocumentInUpdate IsNot Nothing Then
                m_DocumentInUpdate.FinishBatchUpdate()
            End If
        End Sub

        ''' <summary>
        ''' Re-entry guard for PropertyEditor_Enter, reset in a Finally block even if focusing
        ''' throws.
        ''' </summary>
        Private m_Entering As Boolean

        Private Sub PropertyEditor_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
            ' Entering the control hands focus to the grid; Mono raises Enter again while it does.
            If m_Entering Then Return
            m_Entering = True
            Try
                propertyGrid.Focus()
                propertyGrid.Select()
            Finally
                m_Entering = False
            End Try
        End Sub

        ''' <summary>
        ''' Execute the redraw problem of the editor of the property Displayname (ShowMemo && ShowCheckCombo)
        ''' </summary>
        Private Sub AutoHideWindow_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles m_AutoHideControl.VisibleChanged
            ' Only an open in-place list editor is handled; its drop-down container is hidden when
            ' the auto-hide pane closes.
            If Not m_AutoHideControl.Visible AndAlso TypeOf propertyGrid.ActiveControl Is VisualHint.SmartPropertyGrid.PropInPlaceList Then
                Dim currEditor As VisualHint.SmartPropertyGrid.IInPlaceControl = DirectCast(propertyGrid.ActiveControl, VisualHint.SmartPropertyGrid.IInPlaceControl)
                Dim dropDownContainer As Control = currEditor.GetDropDownContainer
                If dropDownContainer IsNot Nothing Then
                    dropDownContainer.Hide()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Walks up the parent chain to the nearest AutoHideControl ancestor; if none is found,
        ''' m_AutoHideControl keeps its previous value.
        ''' </summary>
        Private Sub propertyGrid_ParentChanged(sender As System.Object, e As System.EventArgs) Handles MyBase.ParentChanged
            Dim currentControl As Control = Me.Parent

            While currentControl IsNot Nothing
                If currentControl IsNot Nothing AndAlso TypeOf currentControl Is AutoHideControl Then
                    m_AutoHideControl = DirectCast(currentControl, AutoHideControl)

                    Return
                End If

                currentControl = currentControl.Parent
            End While
        End Sub

#End Region

    End Class

End Namespace
