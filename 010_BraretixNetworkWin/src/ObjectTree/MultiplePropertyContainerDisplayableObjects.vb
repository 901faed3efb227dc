' Edits a multi-selection of property containers through one dynamic UI bound to the first
' selected container, and copies each user edit on that container onto the matching property of
' every other selected container. BeginSelection subscribes to the first container's changing,
' changed and cancelled events and builds the UI, and EndSelection disposes the UI and removes
' those handlers. OnEditedPropertyChanging records which property the user is editing, and
' OnEditedPropertyChanged replicates only that property between SuspendUpdate and ResumeUpdate.
' Per-object copy failures become one warning text. Because ResumeUpdate queues a UI rebuild,
' BuildUI attaches that text to the rebuilt editor.
Imports Braretix.Network.Win.Runtime
Imports Braretix.Shared.Properties


Namespace ObjectTree
    Public Class MultiplePropertyContainerDisplayableObjects
        Inherits MultipleDisplayableObject
        Implements IDisposable

        ''' <summary>
        ''' Created lazily by BuildUI, reused across rebuilds of the same selection, and disposed
        ''' and cleared by EndSelection.
        ''' </summary>
        Private m_ConfigurationControl As PropertyContainerDynamicUI
        ''' <summary>
        ''' First selected container, the only one whose events are subscribed, so it is the sole
        ''' source of replicated edits.
        ''' </summary>
        Private m_ContainerToEdit As IObjectPropertyContainer
        ''' <summary>
        ''' True between SuspendUpdate and ResumeUpdate; OnEditedPropertyChanged ignores every
        ''' change while it is set.
        ''' </summary>
        Private m_UpdateSuspended As Boolean

        ''' <summary>
        ''' Only changes whose root property is this one are replicated. It is cleared by
        ''' OnUpdateSuspended and by a cancelled change to a different value.
        ''' </summary>
        Private m_EditingProperty As ObjectProperty
        ''' <summary>
        ''' Pairs the property whose replication failed with the formatted message, so each rebuild
        ''' of the UI can show it again on the new editor control.
        ''' </summary>
        Private m_LastPropertyReplicationWarning As Tuple(Of ObjectProperty, String)

        Private m_WarningProvider As ErrorProvider

        ''' <summary>
        ''' Set only around Builder.BuildUI so changing events raised while editors are populated
        ''' are not taken as a user edit.
        ''' </summary>
        Private m_BuildingUI As Boolean

        Public ReadOnly Property UpdateSuspended As Boolean
            Get
                Return m_UpdateSuspended
            End Get
        End Property

        Public ReadOnly Property BuildingUI As Boolean
            Get
                Return m_BuildingUI
            End Get
        End Property

        Private ReadOnly Property WarningProvider As ErrorProvider
            Get
                ' Created on first use, so a selection that never fails a copy never allocates an
                ' ErrorProvider.
                If (m_WarningProvider Is Nothing) Then
                    m_WarningProvider = New ErrorProvider()
                    m_WarningProvider.Icon = CType(ResourceImageManager.GetResourceImage("WarningProvider"), System.Drawing.Icon)
                End If

                Return m_WarningProvider
            End Get
        End Property

        Public Sub New(parent As IDisplayableObject)
            MyBase.New(parent)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ending the selection first disposes the UI and detaches the container handlers
            ' before the warning provider is released.
            EndSelection()

            If m_WarningProvider IsNot Nothing Then
                m_WarningProvider.Dispose()
                m_WarningProvider = Nothing
            End If
        End Sub

        Public Overrides Function GetDisplayControl() As System.Windows.Forms.Control
            Return m_ConfigurationControl
        End Function

        Public Overrides Sub Validate()
            ' Without an active selection there is no control, and validation does nothing.
            If m_ConfigurationControl IsNot Nothing Then
                CType(m_ConfigurationControl, ISupportsValidation).Validate()
            End If
        End Sub

        Public Overrides Sub BeginSelection()
            If DisplayableObjects.Count = 0 Then
                Exit Sub
            End If

            ' UI is built only when every selected object is a property container. Any other kind
            ' makes the method return without subscribing, so GetDisplayControl returns Nothing.
            Dim nestedObject = DisplayableObjects.FirstOrDefault(Function(o As IDisplayableObject) Not TypeOf (o) Is PropertyContainerDisplayableObject)
            If (nestedObject IsNot Nothing) Then
                Exit Sub
            End If

            ' The first selected object becomes the edited one; the others only receive replicated
            ' values.
            m_ContainerToEdit = CType(DisplayableObjects(0), PropertyContainerDisplayableObject).Container
            AddHandler m_ContainerToEdit.PropertyValueChanging, AddressOf OnEditedPropertyChanging
            AddHandler m_ContainerToEdit.PropertyChanged, AddressOf OnEditedPropertyChanged
            AddHandler m_ContainerToEdit.PropertyChangeCancelled, AddressOf OnEditedPropertyChangeCancelled

            BuildUI()
        End Sub

        Public Overrides Sub EndSelection()
            If m_ConfigurationControl IsNot Nothing Then
                m_ConfigurationControl.Dispose()
                m_ConfigurationControl = Nothing
            End If

            ' Fields are cleared after cleanup, so EndSelection can run twice, as happens when
            ' Dispose follows an explicit EndSelection.
            If m_ContainerToEdit IsNot Nothing Then
                RemoveHandler m_ContainerToEdit.PropertyValueChanging, AddressOf OnEditedPropertyChanging
                RemoveHandler m_ContainerToEdit.PropertyChanged, AddressOf OnEditedPropertyChanged
                RemoveHandler m_ContainerToEdit.PropertyChangeCancelled, AddressOf OnEditedPropertyChangeCancelled
                m_ContainerToEdit = Nothing
            End If
        End Sub

        Public Sub BuildUI()
            ' Also reached from the BuildUI queued by OnUpdateResumed, which can run after
            ' EndSelection has cleared the selection.
            If m_ContainerToEdit Is Nothing Then
                'No selection !
                Exit Sub
            End If

            ' A tree manager that implements IDisplayControlProvider supplies the control;
            ' otherwise a default one is created. Either way it is set up only once per selection.
            If m_ConfigurationControl Is Nothing Then
                If TypeOf (TreeManager) Is IDisplayControlProvider Then
                    m_ConfigurationControl = CType(CType(TreeManager, IDisplayControlProvider).GetDisplayControl(Me), PropertyContainerDynamicUI)
                    m_ConfigurationControl.TreeManager = TreeManager
                Else
                    m_ConfigurationControl = New PropertyContainerDynamicUI()
                    m_ConfigurationControl.TreeManager = TreeManager
                End If

                ' Attached only when the control is created, so rebuilds don't stack handlers. It
                ' cancels the editor for any property whose container is in the exclusion list.
                AddHandler m_ConfigurationControl.Builder.EditorCreator.EditorCreating, Sub(sender As Object, e As EditorCreatingEventArgs)
                                                                                            If m_ConfigurationControl.Builder.ContainersToExclude.Contains(CType(e.Property, IObjectPropertyContainer)) Then
                                                                                                e.Cancel = True
                                                                                            End If
                                                                                        End Sub
            End If

            ' Exclusions are recomputed on every build from the containers currently selected, so
            ' stale entries from an earlier build never apply.
            m_ConfigurationControl.Builder.ContainersToExclude.Clear()
            m_ConfigurationControl.Builder.ContainersToExclude.AddRange(MultiplePropertyContainerExclusionsHelper.GetContainerExclusions(m_ContainerToEdit, From displayable In DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)() Select displayable.Container))

            Dim initialAutoScroll = New Point(0, 0)

            If m_ConfigurationControl.Controls.Count > 0 Then
                initialAutoScroll = CType(m_ConfigurationControl.Controls(0), ScrollableControl).AutoScrollPosition
            End If

            m_BuildingUI = True
            m_ConfigurationControl.Builder.BuildUI(m_ConfigurationControl, m_ContainerToEdit)
            m_BuildingUI = False

            ' Rebuilding replaces the editor controls, so the stored warning must be re-attached
            ' to the new ones.
            ShowLastPropertyReplicationWarning()
        End Sub

        Private Sub ShowLastPropertyReplicationWarning()
            If m_LastPropertyReplicationWarning IsNot Nothing Then
                ' If the failed property has no editor in the current UI, the warning stays stored
                ' but is not shown.
                Dim editor = ObjectBindingHelper.FindPropertyEditorControl(m_ConfigurationControl, m_LastPropertyReplicationWarning.Item1)
                If editor IsNot Nothing Then
                    WarningProvider.SetError(editor.GetActiveControl(), m_LastPropertyReplicationWarning.Item2)
                End If
            End If
        End Sub

        Private Sub OnEditedPropertyChanging(sender As Object, e As PropertyValueChangingEventArgs)

            If m_ConfigurationControl IsNot Nothing Then
                ' Layout is suspended for each incoming change and a resume is queued, so bursts
                ' of dependent changes lay out once.
                m_ConfigurationControl.LayoutLogic.SuspendLayout()
                m_ConfigurationControl.LayoutLogic.QueueResumeLayout()
            End If

            ' Tracking starts only on a real change that begins while nothing is tracked. For
            ' example, 5 to 7 records the property, 5 to 5 is ignored, and a second changing event
            ' leaves the first property tracked.
            If m_EditingProperty Is Nothing AndAlso Not Object.Equals(e.RootEvent.CurrentValue, e.RootEvent.NewValue) Then

                If Not UpdateSuspended AndAlso Not BuildingUI Then
                    'Memorize the property that is currently edited.
                    m_EditingProperty = e.RootEvent.Property

                    'Reset the last property warning.
                    m_LastPropertyReplicationWarning = Nothing
                End If
            End If
        End Sub

        Private Sub OnEditedPropertyChangeCancelled(sender As Object, e As PropertyValueChangeCancelledEventArgs)
            ' Only the tracked property's cancellations matter; cancellations on other properties
            ' leave tracking untouched.
            If m_EditingProperty Is e.RootEvent.Property Then
                If Not Object.Equals(e.RootEvent.CurrentValue, e.RootEvent.CancelledValue) Then
                    'Only reset the editing reference if the value isn't back to the initial value.
                    m_EditingProperty = Nothing
                End If
            End If
        End Sub

        Private Sub OnEditedPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)

            If UpdateSuspended Then
                'Avoids nested calls from replicating the same changes...
                Exit Sub
            End If

            ' Order matters: the suspension check runs first, so changes made during replication
            ' never reach the equality or property tests.
            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                'Skip if no value change actually took place.
                Exit Sub
            End If

            If e.RootEvent.Property IsNot m_EditingProperty Then
                'Happens when a major property value (like the manufacturer) change updates minor ones (like the model number).
                Exit Sub
            End If

            ' SuspendUpdate clears the tracked property, so every replicated edit has to be
            ' detected again by the next changing event.
            SuspendUpdate()

            Try
                ReplicatePropertyChange(sender, e)
            Finally
                ResumeUpdate()
            End Try
        End Sub

        Private Sub ReplicatePropertyChange(sender As Object, e As PropertyValueChangedEventArgs)
            'Read current property values.
            Dim container = CType(sender, IObjectPropertyContainer)
            Dim changedProp = e.RootEvent.Property

            Dim containerCopyErrors = New Dictionary(Of PropertyContainerDisplayableObject, Exception)()

            'Goes through every selected item and adjust its respective property value as needed.
            For Each item In From selectedItem In DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)() Where selectedItem.Container IsNot container
                ' Each target resolves the changed property's path on its own. Nothing means the
                ' target lacks that nested element, and it is skipped.
                Dim targetContainer = LookupTargetPropertyFromChangedEvent(item.Container, e)

                If targetContainer Is Nothing Then
                    'Probably a sub-objet.
                    Continue For
                End If

                ' A failing target does not stop the loop; its exception is kept under its
                ' displayable object so the warning can name it.
                Try
                    CopyProperty(changedProp, targetContainer)
                Catch ex As Exception
                    'This may happen !!!
                    containerCopyErrors.Add(item, ex)
                End Try
            Next

            ' A fully successful copy keeps whatever warning is stored, which was already cleared
            ' when this edit began.
            If containerCopyErrors.Count <> 0 Then
                m_LastPropertyReplicationWarning = New Tuple(Of ObjectProperty, String)(changedProp, FormatPropertyReplicationWarning(containerCopyErrors))
            End If
        End Sub


        ''' <summary>
        ''' Builds a header that depends on the count, then one " - name" line per failed object, at
        ''' most ten. An empty dictionary yields an empty string.
        ''' </summary>
        Private Function FormatPropertyReplicationWarning(containerCopyErrors As Dictionary(Of PropertyContainerDisplayableObject, Exception)) As String
            Dim result As String = String.Empty

            If containerCopyErrors.Count > 10 Then
                result = String.Format("The change could not be applied to {0} objects in the selection.{1}{1}{2}{1}", containerCopyErrors.Count,
                                       vbLf,
                                       "The first objects are: ")
            ElseIf containerCopyErrors.Count > 1 Then
                result = String.Format("The change could not be applied to {0} objects in the selection.{1}{1}{2}{1}", containerCopyErrors.Count,
                                       vbLf,
                                       "The objects are: ")
            ElseIf containerCopyErrors.Count = 1 Then
                result = String.Format("The change could not be applied to {0} object in the selection.{1}{1}{2}{1}", containerCopyErrors.Count,
                                       vbLf,
                                       "The object is: ")
            End If

            Dim objectCount As Integer

            For Each pair In containerCopyErrors
                objectCount += 1

                ' With 12 failures, entries 1 to 10 add their names, entry 11 appends " - ..." and
                ' the loop stops, so entry 12 is never read.
                If objectCount > 10 Then
                    result += vbLf + " - ..."
                    Exit For
                ElseIf objectCount > 1 Then
                    result += vbLf
                End If

                result += " - " + pair.Key.DisplayName
            Next

            Return result
        End Function

        ''' <summary>
        ''' Every incompatibility is raised as an exception for the caller to collect. The warning
        ''' text lists only object names, not these messages.
        ''' </summary>
        Private Sub CopyProperty(sourceProp As ObjectProperty, targetProp As ObjectProperty)
            Dim sourceValue = sourceProp.Value

            If targetProp.IsReadOnly Then
                Throw New Exception("Cannot update a readonly property")
            End If

            If Not MultiplePropertyContainerExclusionsHelper.IsPropertyOperational(targetProp) Then
                Throw New Exception("Cannot update an unused property")
            End If

            Dim isSourceCustomEditMode = MultiplePropertyContainerExclusionsHelper.IsPropertyUsingCustomEnumeration(sourceProp)
            Dim isTargetCustomEditMode = MultiplePropertyContainerExclusionsHelper.IsPropertyUsingCustomEnumeration(targetProp)

            ' Both properties must agree on whether they use a custom enumeration; a mismatch is
            ' refused rather than converted.
            If isSourceCustomEditMode <> isTargetCustomEditMode Then
                Throw New Exception("Incompatible edition mode")
            End If

            Dim targetCustomEditMemberValue As Integer

            ' Custom enumeration values are passed as Int32 and mapped to the target's matching
            ' member value, which replaces the source value. A value with no compatible member is
            ' refused.
            If isSourceCustomEditMode Then
                Dim sourceValueAsInt = Convert.ToInt32(sourceValue)

                If Not MultiplePropertyContainerExclusionsHelper.IsPropertyCustomEnumerationMemberCompatible(sourceProp, targetProp, sourceValueAsInt, targetCustomEditMemberValue) Then
                    Throw New Exception("Unsupported value")
                End If

                sourceValue = targetCustomEditMemberValue
            End If

            targetProp.AdvancedSetValue(sourceValue, True)
        End Sub

        ''' <summary>
        ''' Each recursive call consumes one level of the event chain, from the root event down to
        ''' the innermost one, and descends into the target container to match.
        ''' </summary>
        Private Function LookupTargetPropertyFromChangedEvent(container As IObjectPropertyContainer, e As PropertyValueChangedEventArgs) As ObjectProperty
            'Try to lookup a similar property in the container.

            'We assume the name of the property hasn't changed.

            If container Is Nothing Then
                'This may happen when adding or removing elements
                'from arrays.
                Return Nothing
            End If

            ' Innermost event reached: the target property is found by the same name in the
            ' current container.
            If e.SourceEvent Is Nothing Then
                'We are at the first level.
                Return container.Properties(e.Property.Name)
            End If

            ' A list-valued property is descended by the event's item index rather than by name,
            ' so the matching element is the one at the same position in the target's list.
            If TypeOf (e) Is ItemPropertyValueChangedEventArgs AndAlso TypeOf (container) Is ObjectProperty AndAlso TypeOf (CType(container, ObjectProperty).Value) Is IList Then
                'Array case.

                Dim array = CType(CType(container, ObjectProperty).Value, IList)
                Dim index = CType(e, ItemPropertyValueChangedEventArgs).ItemIndex
                Dim arrayItemContainer As IObjectPropertyContainer = Nothing

                ' An index outside the target's list leaves the container Nothing, and the next
                ' call returns Nothing so this target is skipped. For example, index 3 in a
                ' two-item list.
                If index >= 0 AndAlso index < array.Count Then
                    arrayItemContainer = CType(array(index), IObjectPropertyContainer)
                End If

                Return LookupTargetPropertyFromChangedEvent(arrayItemContainer, e.SourceEvent)
            Else
                'Single level case.
                If e.Property Is e.SourceEvent.Property Then
                    'We are at the first level.
                    Return LookupTargetPropertyFromChangedEvent(container, e.SourceEvent)
                Else
                    'Go down one level.
                    Return LookupTargetPropertyFromChangedEvent(container.Properties(e.Property.Name), e.SourceEvent)
                End If
            End If
        End Function

        ''' <summary>
        ''' Flag first, then tracking cleared, then the tree manager told that a batch has started.
        ''' SuspendReplicatePropertyChange uses the same path to stop replication during external
        ''' batch changes.
        ''' </summary>
        Public Sub SuspendUpdate()
            m_UpdateSuspended = True
            OnUpdateSuspended()
            TreeManager.NotifyMultipleObjectsBatchUpdateStarted(Me, EventArgs.Empty)
        End Sub

        Public Sub OnUpdateSuspended()
            m_EditingProperty = Nothing
        End Sub

        ''' <summary>
        ''' Lets callers applying their own changes to the selection suppress replication here;
        ''' resuming also queues a UI rebuild.
        ''' </summary>
        Public Overrides Sub SuspendReplicatePropertyChange()
            SuspendUpdate()
        End Sub

        Public Overrides Sub ResumeReplicatePropertyChange()
            ResumeUpdate()
        End Sub

        ''' <summary>
        ''' Maps errors keyed by container back to this selection's displayable objects and ignores
        ''' containers not selected. It shows the warning at once, and clears it when errors is
        ''' Nothing or nothing matches.
        ''' </summary>
        Public Overrides Sub SetPropertyReplicationWarning(prop As ObjectProperty, errors As Dictionary(Of IObjectPropertyContainer, Exception))
            Dim containerCopyErrors = New Dictionary(Of PropertyContainerDisplayableObject, Exception)()
            For Each item In DisplayableObjects.OfType(Of PropertyContainerDisplayableObject)()
                If errors IsNot Nothing AndAlso errors.ContainsKey(item.Container) Then containerCopyErrors.Add(item, errors(item.Container))
            Next

            If containerCopyErrors.Count <> 0 Then
                m_LastPropertyReplicationWarning = New Tuple(Of ObjectProperty, String)(prop, FormatPropertyReplicationWarning(containerCopyErrors))
                ShowLastPropertyReplicationWarning()
            Else
                m_LastPropertyReplicationWarning = Nothing
            End If
        End Sub

        Public Sub ResumeUpdate()
            ' Flag is cleared before the tree manager is notified, so work triggered by that
            ' notification is not treated as suspended.
            m_UpdateSuspended = False
            TreeManager.NotifyMultipleObjectsBatchUpdateFinished(Me, EventArgs.Empty)
            OnUpdateResumed()
        End Sub

        Public Sub OnUpdateResumed()
            If (m_ConfigurationControl IsNot Nothing) Then
                m_ConfigurationControl.LayoutLogic.SuspendLayout()
                ' BeginInvoke defers the rebuild until the current event handling has returned on
                ' the UI thread. The layout suspended here is not resumed in this class.
                m_ConfigurationControl.BeginInvoke(Sub()
                                                       BuildUI()
                                                   End Sub)
            End If
        End Sub
    End Class
End Namespace
