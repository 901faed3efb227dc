Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree

Namespace Global.Braretix.Gpl.UI.UIPlatforms.ObjectTree.IP.SmartSense
    ''' <summary>
    ''' Smart Sense displayable group
    ''' </summary>
    Public Class SmartSenseDisplayableGroup
        Inherits DisplayableObjectGroup
        Implements IDisplayableResource
        Implements IDisposable

#Region "Constructors & Destructors"
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent">Object tree displayable parent</param>
        ''' <param name="commonResource">Smart Sense common ressource</param>
        ''' <remarks>Smart Sense devices list node</remarks>
        Public Sub New(parent As IDisplayableObject, commonResource As SmartSenseCommonResource)
            ' The display name is fixed and does not come from the resource.
            MyBase.New(parent, "BLE Room Devices")

            ' Each image has a predicate that picks at most one of them. A warning is shown only
            ' when there are no critical errors. Info is shown only when there are neither errors
            ' nor warnings. Neither is shown while this node has its own ErrorMessage.
            Me.ImageAttributes.Add(
                 New DisplayableObjectImageAttribute("Warning",
                                                        GplApplication.GetApplicationImage("Warning"),
                                                        AddressOf ShouldDisplayWarningImage))

            Me.ImageAttributes.Add(
                 New DisplayableObjectImageAttribute("Info",
                                                        GplApplication.GetApplicationImage("AboutSmall"),
                                                        AddressOf ShouldDisplayInfoImage))

            ' m_CommonResource is declared WithEvents, so this assignment is what connects
            ' OnCompilationOutputChanged. Events raised before this line are not handled.
            Me.m_CommonResource = commonResource
        End Sub

        ''' <summary>
        ''' Dispose Smart Sense displayable group
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            ' These removals must mirror the subscriptions made in OnTreeManagerChanged.
            ' RemoveHandler with a new delegate still matches, because delegates compare equal
            ' when their target and method are the same.
            If Me.TreeManager IsNot Nothing Then
                RemoveHandler Me.TreeManager.ObjectAdded, New DisplayableObjectTreeManager.ObjectAddedEventHandler(AddressOf Me.OnTreeManagerObjectAdded)
                RemoveHandler Me.TreeManager.ObjectRemoved, New DisplayableObjectTreeManager.ObjectRemovedEventHandler(AddressOf Me.OnTreeManagerObjectRemoved)
                RemoveHandler Me.TreeManager.ObjectErrorChanged, New DisplayableObjectTreeManager.ObjectErrorChangedEventHandler(AddressOf Me.OnTreeManagerObjectErrorChanged)
                Dim objectTreeManager As DisplayableResourceManager = TryCast(Me.TreeManager, DisplayableResourceManager)

                If objectTreeManager IsNot Nothing AndAlso objectTreeManager.Application IsNot Nothing AndAlso objectTreeManager.Application.UIPlatform IsNot Nothing Then

                    If objectTreeManager.Application.UIPlatform.ResourcesTreeDisplayer IsNot Nothing Then
                        RemoveHandler objectTreeManager.Application.UIPlatform.ResourcesTreeDisplayer.BeforeValidateNodes, New ObjectTreeDisplayer.BeforeValidateNodesEventHandler(AddressOf Me.OnBeginValidate)
                    End If

                End If
            End If

            ' Clearing a WithEvents field also detaches its Handles subscriptions, so
            ' CompilationOutputChanged no longer reaches this node.
            m_CommonResource = Nothing
        End Sub

        ''' <summary>
        ''' Method used to clear errors before new error notifications sent by children nodes. This guarantee that a removed node will not be taken in account.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub OnBeginValidate(ByVal sender As Object, ByVal e As EventArgs)
            ' Clear previous errors
            m_ValidationErrors.Clear()
        End Sub
#End Region

#Region "Public Functions"
#End Region

#Region "FriendOverrides Functions"
#End Region

#Region "Protected Functions"
        '***********************************************************************************
        '* TITLE:        OnTreeManagerChanged
        '*
        '* DESCRIPTION:
        '*
        '* INPUT: 
        '*
        '* OUTPUT:
        '*
        '* ALGORITHM:    
        '*
        '* NOTES:        
        '*
        '***********************************************************************************
        '* REV HISTORY:
        '*
        '* NAME        DATE       DESCRIPTION
        '*
        '***********************************************************************************
        Protected Overrides Sub OnTreeManagerChanged(oldTreeManager As DisplayableObjectTreeManager, newTreeManager As DisplayableObjectTreeManager)
            ' Handlers move from the old manager to the new one, so events arrive only from the
            ' current manager. BeforeValidateNodes is subscribed only when the manager is a
            ' DisplayableResourceManager and the whole chain down to ResourcesTreeDisplayer is
            ' set.
            MyBase.OnTreeManagerChanged(oldTreeManager, newTreeManager)
            If oldTreeManager IsNot Nothing Then
                RemoveHandler oldTreeManager.ObjectAdded, New DisplayableObjectTreeManager.ObjectAddedEventHandler(AddressOf Me.OnTreeManagerObjectAdded)
                RemoveHandler oldTreeManager.ObjectRemoved, New DisplayableObjectTreeManager.ObjectRemovedEventHandler(AddressOf Me.OnTreeManagerObjectRemoved)
                RemoveHandler oldTreeManager.ObjectErrorChanged, New DisplayableObjectTreeManager.ObjectErrorChangedEventHandler(AddressOf Me.OnTreeManagerObjectErrorChanged)
                Dim objectTreeManager As DisplayableResourceManager = TryCast(oldTreeManager, DisplayableResourceManager)

                If objectTreeManager IsNot Nothing AndAlso objectTreeManager.Application IsNot Nothing AndAlso objectTreeManager.Application.UIPlatform IsNot Nothing Then

                    If objectTreeManager.Application.UIPlatform.ResourcesTreeDisplayer IsNot Nothing Then
                        RemoveHandler objectTreeManager.Application.UIPlatform.ResourcesTreeDisplayer.BeforeValidateNodes, New ObjectTreeDisplayer.BeforeValidateNodesEventHandler(AddressOf Me.OnBeginValidate)
                    End If

                End If
            End If

            If newTreeManager IsNot Nothing Then
                AddHandler newTreeManager.ObjectAdded, New DisplayableObjectTreeManager.ObjectAddedEventHandler(AddressOf Me.OnTreeManagerObjectAdded)
                AddHandler newTreeManager.ObjectRemoved, New DisplayableObjectTreeManager.ObjectRemovedEventHandler(AddressOf Me.OnTreeManagerObjectRemoved)
                AddHandler newTreeManager.ObjectErrorChanged, New DisplayableObjectTreeManager.ObjectErrorChangedEventHandler(AddressOf Me.OnTreeManagerObjectErrorChanged)
                Dim objectTreeManager As DisplayableResourceManager = TryCast(newTreeManager, DisplayableResourceManager)

                If objectTreeManager IsNot Nothing AndAlso objectTreeManager.Application IsNot Nothing AndAlso objectTreeManager.Application.UIPlatform IsNot Nothing Then

                    If objectTreeManager.Application.UIPlatform.ResourcesTreeDisplayer IsNot Nothing Then
                        AddHandler objectTreeManager.Application.UIPlatform.ResourcesTreeDisplayer.BeforeValidateNodes, New ObjectTreeDisplayer.BeforeValidateNodesEventHandler(AddressOf Me.OnBeginValidate)
                    End If

                End If
            End If
        End Sub

        '***********************************************************************************
        '* TITLE:        OnCompilationOutputChanged
        '*
        '* DESCRIPTION:
        '*
        '* INPUT: 
        '*
        '* OUTPUT:
        '*
        '* ALGORITHM:    
        '*
        '* NOTES:        
        '*
        '***********************************************************************************
        '* REV HISTORY:
        '*
        '* NAME        DATE       DESCRIPTION
        '*
        '***********************************************************************************
        Private Sub OnCompilationOutputChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_CommonResource.CompilationOutputChanged
            ' The compilation errors are replaced as a whole, not merged. Validation errors are
            ' kept apart in m_ValidationErrors and are not touched here.
            Me.m_CompilationErrors = (CType(sender, SmartSenseCommonResource)).ConfigurationCompilationManager.GetCompilationOutput(False).Errors

            ' With no tree manager, the new errors are stored but no revalidation or redraw is
            ' requested.
            If TreeManager IsNot Nothing Then
                'Gérer les erreurs de ValidateConfig
                TreeManager.NotifyValidateRequested(Me)
                TreeManager.NotifyObjectChanged(Me)
            End If
        End Sub
#End Region

#Region "Internal Overrides Functions"
#End Region

#Region "Private Functions"
        '***********************************************************************************
        '* TITLE:        GetDisplayControl
        '*
        '* DESCRIPTION:
        '*
        '* INPUT: 
        '*
        '* OUTPUT:
        '*
        '* ALGORITHM:    
        '*
        '* NOTES:        
        '*
        '***********************************************************************************
        '* REV HISTORY:
        '*
        '* NAME        DATE       DESCRIPTION
        '*
        '***********************************************************************************
        Public Overrides Function GetDisplayControl() As Control
            ' Each call creates a new viewer and makes it the current control.
            ' RefreshDisplayControl updates only that current one.
            Dim configurationErrorViewer As New Global.Braretix.Gpl.UIPlatforms.ResourceViewers.IP.SmartSense.SmartSenseConfigurationErrorViewer()
            MyBase.SetCurrentDisplayControl(configurationErrorViewer)
            Return configurationErrorViewer
        End Function

        ''' <summary>
        ''' Refresh error grid
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshDisplayControl()
            ' TryCast gives Nothing when no viewer is shown or another control is current, and the
            ' refresh is then skipped.
            Dim configurationErrorViewer = TryCast(Me.CurrentDisplayControl, Global.Braretix.Gpl.UIPlatforms.ResourceViewers.IP.SmartSense.SmartSenseConfigurationErrorViewer)
            If configurationErrorViewer IsNot Nothing Then
                configurationErrorViewer.LoadErrorGrid(GetErrorsToDisplay())
            End If
        End Sub

        ''' <summary>
        ''' Build the set of errors and warnings to display for this node
        ''' </summary>
        ''' <returns>Return a smart sense error collection</returns>
        ''' <remarks></remarks>
        Private Function GetErrorsToDisplay() As SmartSenseErrorCollection
            ' Every compilation message is kept, whatever its severity. A validation critical is
            ' added only when no critical for the same entity (compared by reference) is already
            ' in the list. Example: compilation has a critical for A; validation has criticals for
            ' A and B; the result holds the compilation critical for A plus the validation one for
            ' B. Validation warnings and info never reach this list.
            Dim errors As New SmartSenseErrorCollection()
            errors.AddRange(m_CompilationErrors) 'messages from compilation

            For Each error_ In m_ValidationErrors.Criticals 'errors from validation
                Dim critical As SmartSenseError = error_
                If errors.Criticals.FirstOrDefault(Function(err) err.EntityInError Is critical.EntityInError) Is Nothing Then
                    errors.Add(error_)
                End If
            Next
            Return errors
        End Function

        ''' <summary>
        ''' Validate this Smart Sense displayable object.
        ''' </summary>
        ''' <remarks>If validation fails, exception is thrown</remarks>
        Public Overrides Sub Validate()
            ' Exceptions from ValidateConfiguration are swallowed. The outcome is decided only by
            ' the critical count below.
            Try
                Me.CommonResource.ValidateConfiguration(CommonResource.Project.DevicePlatform)
            Catch ex As Exception
            End Try

            'Refresh before test
            RefreshDisplayControl()

            ' Any critical left after the merge fails validation. Because of the merge, a
            ' validation error already covered by a compilation critical does not add to the
            ' count.
            If GetErrorsToDisplay.Criticals.Count Then
                Throw New InvalidConfigurationException("There are errors in the BLE Room Device configuration.")
            End If
        End Sub

        ''' <summary>
        ''' Add or replace a validation error
        ''' </summary>
        ''' <param name="errorMessage">Error message</param>
        ''' <param name="entity">Smart Sense entity</param>
        ''' <remarks></remarks>
        Public Sub AddOrReplaceValidationError(ByVal errorMessage As String, ByVal entity As ISmartSenseEntity)
            ' Removing first keeps at most one validation error per entity, and the latest message
            ' wins.
            RemoveValidationErrors(entity)
            m_ValidationErrors.AddCritical(errorMessage, entity)
        End Sub

        ''' <summary>
        ''' Remove validation errors of an entity
        ''' </summary>
        ''' <param name="entity">Smart Sense entity</param>
        ''' <returns>True if entity is removed, False otherwise</returns>
        ''' <remarks></remarks>
        Public Function RemoveValidationErrors(ByVal entity As ISmartSenseEntity) As Boolean
            ' The matches are copied to a list before removal, so the collection is not changed
            ' while the query is still reading it. Entities are matched by reference. Returning
            ' False when nothing matched lets callers skip the notifications.
            Dim errToRemove = (From err In m_ValidationErrors Where err.EntityInError Is entity).ToList()
            If errToRemove.Count = 0 Then
                Return False
            End If
            errToRemove.ForEach(Sub(err) m_ValidationErrors.Remove(err))
            Return True
        End Function

        ''' <summary>
        ''' Determine whether we should display the warning image
        ''' </summary>
        ''' <param name="image">Image attribute</param>
        ''' <param name="obj">Displayable object</param>
        ''' <returns>Returns True if the image should be displayed, False otherwise.</returns>
        ''' <remarks>This handler takes into account the image attribute and displayable object to determine if the warning image should be displayed.</remarks>
        Private Function ShouldDisplayWarningImage(image As DisplayableObjectImageAttribute, obj As IDisplayableObject) As Boolean
            ' The node's own error message takes priority over the warning image.
            If Not String.IsNullOrEmpty(MyBase.ErrorMessage) Then Return False

            'Display warning image
            Return Not Me.HasErrors AndAlso Me.HasVWarnings
        End Function

        ''' <summary>
        ''' Determine whether we should display the Info image
        ''' </summary>
        ''' <param name="image">Image attribute</param>
        ''' <param name="obj">Displayable object</param>
        ''' <returns>Returns True if the image should be displayed, False otherwise.</returns>
        ''' <remarks>This handler takes into account the image attribute and displayable object to determine if the Info image should be displayed.</remarks>
        Private Function ShouldDisplayInfoImage(image As DisplayableObjectImageAttribute, obj As IDisplayableObject) As Boolean
            ' Info ranks below both errors and warnings, so it appears only when neither is
            ' present.
            If Not String.IsNullOrEmpty(MyBase.ErrorMessage) Then Return False

            'Display info image
            Return Not Me.HasErrors AndAlso Not Me.HasVWarnings AndAlso Me.HasMessages
        End Function

        ''' <summary>
        ''' Catch object added in tree manager
        ''' </summary>
        ''' <param name="sender">Source</param>
        ''' <param name="e">Event args</param>
        ''' <remarks></remarks>
        Private Sub OnTreeManagerObjectAdded(sender As Object, e As DisplayableObjectEventArgs)
            ' Only property-container nodes whose container is an ISmartSenseEntity are tracked.
            ' All other added objects are ignored.
            Dim pc = TryCast(e.Object, PropertyContainerDisplayableObject)

            If pc Is Nothing Then Return

            Dim entity = TryCast(pc.Container, ISmartSenseEntity)

            If entity Is Nothing Then Return

            ' An object added without an error message changes nothing and raises no notification.
            If Not String.IsNullOrEmpty(e.Object.ErrorMessage) Then
                AddOrReplaceValidationError(e.Object.ErrorMessage, entity)
                TreeManager.NotifyValidateRequested(Me)
                TreeManager.NotifyObjectChanged(Me)
            End If
        End Sub

        ''' <summary>
        ''' Catch object removed in tree manager
        ''' </summary>
        ''' <param name="sender">Source</param>
        ''' <param name="e">Event args</param>
        ''' <remarks></remarks>
        Private Sub OnTreeManagerObjectRemoved(sender As Object, e As DisplayableObjectEventArgs)
            Dim pc = TryCast(e.Object, PropertyContainerDisplayableObject)

            If pc Is Nothing Then Return

            Dim entity = TryCast(pc.Container, ISmartSenseEntity)

            If entity Is Nothing Then Return

            ' Notifications are sent only when an error was actually removed, which avoids a
            ' revalidation for entities that had none.
            If RemoveValidationErrors(entity) Then
                TreeManager.NotifyValidateRequested(Me)
                TreeManager.NotifyObjectChanged(Me)
            End If
        End Sub

        ''' <summary>
        ''' Catch object error changed in tree manager
        ''' </summary>
        ''' <param name="sender">Source</param>
        ''' <param name="e">Event args</param>
        ''' <remarks></remarks>
        Private Sub OnTreeManagerObjectErrorChanged(sender As Object, e As DisplayableObjectErrorChangedEventArgs)
            Dim pc = TryCast(e.Object, PropertyContainerDisplayableObject)

            If pc Is Nothing Then Return

            Dim entity = TryCast(pc.Container, ISmartSenseEntity)

            If entity Is Nothing Then Return

            Dim hasChanged As Boolean = False

            ' A non-empty message always counts as a change, even when the text is the same as
            ' before. A cleared message counts only if an error was really removed.
            If Not String.IsNullOrEmpty(e.Object.ErrorMessage) Then
                AddOrReplaceValidationError(e.Object.ErrorMessage, entity)
                hasChanged = True
            Else
                hasChanged = RemoveValidationErrors(entity)
            End If

            If hasChanged Then
                TreeManager.NotifyValidateRequested(Me)
                TreeManager.NotifyObjectChanged(Me)
            End If
        End Sub

        ''' <summary>
        ''' Save changed on this object and its children objects
        ''' </summary>
        ''' <param name="recursive">True if call to save changes is recursive for children objects, False if not</param>
        ''' <remarks></remarks>
        Public Overrides Sub SaveChanges(recursive As Boolean)
            'Gérer la save
            If Me.CommonResource.HasChanged Then
                ' The steps run in this order: the project is flagged as changed, the resource is
                ' saved, then device configuration is started. None of them run when HasChanged is
                ' False.
                Me.CommonResource.Project.NotifyProjectChanged()
                Me.CommonResource.Save()

                Me.CommonResource.ConfigureDeviceAsync(Me.CommonResource.DevicePlatform)
            End If
            ' The base save runs whether or not the resource changed, so children are always
            ' saved.
            MyBase.SaveChanges(recursive)
        End Sub

        ''' <summary>
        ''' Cancel changes on on this object and its children objects
        ''' </summary>
        ''' <param name="recursive">True if call to cancel changes is recursive for children objects, False if not</param>
        ''' <remarks></remarks>
        Public Overrides Sub CancelChanges(recursive As Boolean)
            'Gérer la cancel
            If Me.CommonResource.HasChanged Then Me.CommonResource.Cancel()

            ' The base cancel runs whether or not the resource changed.
            MyBase.CancelChanges(recursive)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' WithEvents is needed for the Handles clause on OnCompilationOutputChanged.
        ''' </summary>
        Private WithEvents m_CommonResource As SmartSenseCommonResource

        Public ReadOnly Property CommonResource() As SmartSenseCommonResource
            Get
                Return m_CommonResource
            End Get
        End Property

        ''' <summary>
        ''' Exposes CommonResource to IDisplayableResource as an AdvancedConfigurableResource.
        ''' </summary>
        Private ReadOnly Property IDisplayableResource_Resource() As AdvancedConfigurableResource Implements IDisplayableResource.Resource
            Get
                Return CommonResource
            End Get
        End Property

        ''' <summary>
        ''' Both collections start empty. HasErrors, HasVWarnings and HasMessages read them straight
        ''' away.
        ''' </summary>
        Private m_CompilationErrors As New SmartSenseErrorCollection()
        Private m_ValidationErrors As New SmartSenseErrorCollection()

        ''' <summary>
        ''' Counts every critical in both lists, including ones that GetErrorsToDisplay drops as
        ''' duplicates for the same entity.
        ''' </summary>
        Private ReadOnly Property HasErrors() As Boolean
            Get
                Return m_CompilationErrors.Any(Function(e) e.Severity = ErrorSeverity.Critical) OrElse m_ValidationErrors.Any(Function(e) e.Severity = ErrorSeverity.Critical)
            End Get
        End Property

        Private ReadOnly Property HasVWarnings() As Boolean
            Get
                Return m_CompilationErrors.Any(Function(e) e.Severity = ErrorSeverity.Warning) OrElse m_ValidationErrors.Any(Function(e) e.Severity = ErrorSeverity.Warning)
            End Get
        End Property

        Private ReadOnly Property HasMessages() As Boolean
            Get
                Return m_CompilationErrors.Any(Function(e) e.Severity = ErrorSeverity.Message) OrElse m_ValidationErrors.Any(Function(e) e.Severity = ErrorSeverity.Message)
            End Get
        End Property
#End Region
    End Class
End Namespace
