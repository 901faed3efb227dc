' Shows policy validation errors on the Policy property editor of an
' IP2BacnetNetworkValueResource. When the dynamic UI customizes a Policy editor, the owning
' resource is recorded once, and one shared change handler is attached to its operation, device
' selection, target and policy properties. Any of those changes, or the control's
' EvaluateChildErrors event, reruns ValidatePolicy and copies the failure message onto the Policy
' editor. Dispose detaches the handlers of each recorded resource and the EvaluateChildErrors
' subscription.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties


Namespace IP
''' <summary>
''' Implements a <see cref="DynamicUICustomizationHandler"/> to perform logical validation on <see cref="BacnetIPNetworkValueResource.Policy"/>
''' when the <see cref="BacnetIPNetworkValueResource"/> properties are modified.
''' </summary>
Public Class IP2DynamicUINetworkValuePolicyValidationCustomizationHandler
    Inherits DynamicUICustomizationHandler

    ''' <summary>
    ''' Resources whose change handlers are attached. Membership keeps each resource subscribed once
    ''' and lets Dispose find what to detach.
    ''' </summary>
    Private m_RegisteredResources As HashSet(Of IP2BacnetNetworkValueResource)

    Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <inheritdoc/>
    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)

        m_RegisteredResources = New HashSet(Of IP2BacnetNetworkValueResource)

        ' Kept for the handler's lifetime so that a full error evaluation of the container
        ' revalidates every recorded resource. Dispose removes it again.
        AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub Dispose()
        If Not IsDisposed Then
            ' Unregister handlers
            For Each resource As IP2BacnetNetworkValueResource In m_RegisteredResources.ToList
                ' The loop runs over a ToList snapshot because UnregisterResourceHandlers removes
                ' the resource from the set, and changing a HashSet while enumerating it directly
                ' throws InvalidOperationException.
                UnregisterResourceHandlers(resource)
            Next

            RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End If

        ' The base Dispose runs even when the handler is already disposed, so only the
        ' unsubscription above is guarded by IsDisposed.
        MyBase.Dispose()
    End Sub

    ''' <inheritdoc/>
    Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
        Dim resource = TryCast(prop.Owner, IP2BacnetNetworkValueResource)
        ' Uses reference identity, so only the Policy property of the resource that owns prop
        ' qualifies. Any other property of that resource, or a property owned by another type,
        ' returns False.
        Return resource IsNot Nothing AndAlso prop Is resource.Policy
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
        ' If customization is canceled, no handlers are attached here for this resource.
        If Not NotifyPropertyEditorCustomizing(prop, editor) Then
            ' Customization canceled
            Return
        End If

        Dim resource = TryCast(prop.Owner, IP2BacnetNetworkValueResource)
        If resource IsNot Nothing Then
            ' This runs each time a Policy editor is customized. Repeat calls for the same
            ' resource are absorbed by the set check in RegisterResourceHandlers.
            RegisterResourceHandlers(resource)
        End If
    End Sub

    Private Sub RegisterResourceHandlers(resource As IP2BacnetNetworkValueResource)
        ' Without this guard a second call would add every handler again. One change would then
        ' validate twice, and the single RemoveHandler per event in Dispose would leave one
        ' subscription behind.
        If m_RegisteredResources.Contains(resource) Then
            Return
        End If

        m_RegisteredResources.Add(resource)

        ' Register member handlers
        AddHandler resource.Operation.ValueChanged, AddressOf OnResourcePropertyValueChanged
        ' A change to any of these fields, not just to Policy itself, reruns policy validation for
        ' this resource.
        AddHandler resource.UseAnyDevices.ValueChanged, AddressOf OnResourcePropertyValueChanged
        AddHandler resource.Target.Value.DeviceInstance.ValueChanged, AddressOf OnResourcePropertyValueChanged
        AddHandler resource.Target.Value.ObjectType.ValueChanged, AddressOf OnResourcePropertyValueChanged
        AddHandler resource.Target.Value.ObjectInstance.ValueChanged, AddressOf OnResourcePropertyValueChanged
        AddHandler resource.Target.Value.PropertyIdentifier.ValueChanged, AddressOf OnResourcePropertyValueChanged

        AddHandler resource.Policy.ValueChanged, AddressOf OnResourcePropertyValueChanged
    End Sub

    Private Sub UnregisterResourceHandlers(resource As IP2BacnetNetworkValueResource)
        If Not m_RegisteredResources.Contains(resource) Then
            Return
        End If

        ' The resource is removed before detaching, so the set stays equal to the resources that
        ' still hold handlers.
        m_RegisteredResources.Remove(resource)

        ' Unregister member handlers
        RemoveHandler resource.Operation.ValueChanged, AddressOf OnResourcePropertyValueChanged
        RemoveHandler resource.UseAnyDevices.ValueChanged, AddressOf OnResourcePropertyValueChanged
        RemoveHandler resource.Target.Value.DeviceInstance.ValueChanged, AddressOf OnResourcePropertyValueChanged
        RemoveHandler resource.Target.Value.ObjectType.ValueChanged, AddressOf OnResourcePropertyValueChanged
        RemoveHandler resource.Target.Value.ObjectInstance.ValueChanged, AddressOf OnResourcePropertyValueChanged
        RemoveHandler resource.Target.Value.PropertyIdentifier.ValueChanged, AddressOf OnResourcePropertyValueChanged

        RemoveHandler resource.Policy.ValueChanged, AddressOf OnResourcePropertyValueChanged
    End Sub

    Private Sub OnResourcePropertyValueChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ' The resource is found through NearestOwner on the root event's property rather than
        ' taken from sender. It is only validated when it is registered here and the root event
        ' reports an actual value change.
        Dim resource = e.RootEvent.Property.NearestOwner(Of IP2BacnetNetworkValueResource)()
        If resource IsNot Nothing AndAlso m_RegisteredResources.Contains(resource) AndAlso e.RootEvent.ValueChanged Then
            CheckErrors(resource)
        End If
    End Sub

    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
        ' A snapshot, so the loop is not affected if the set changes during validation.
        For Each resource As IP2BacnetNetworkValueResource In m_RegisteredResources.ToList
            CheckErrors(resource)
        Next
    End Sub

    Private Sub CheckErrors(resource As IP2BacnetNetworkValueResource)
        Dim editor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, resource.Policy)

        ' Cleared first so that a policy which now validates drops any stale message. On failure,
        ' the new message replaces it below.
        ClearPropertyEditorCustomError(editor)

        Try
            ' Only InvalidConfigurationException becomes an editor message. Any other exception is
            ' rethrown to whoever raised the change or evaluation event.
            resource.ValidatePolicy()
        Catch invalidConfigurationException As InvalidConfigurationException
            UpdatePropertyEditorCustomError(editor, invalidConfigurationException.Message)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ClearPropertyEditorCustomError(propertyEditor As PropertyEditor)
        ' A Nothing editor is tolerated, so validating a resource whose Policy editor was not
        ' found changes nothing.
        If propertyEditor Is Nothing Then
            Return
        End If

        propertyEditor.CustomError = String.Empty
    End Sub

    Private Sub UpdatePropertyEditorCustomError(propertyEditor As PropertyEditor, customError As String)
        ' Errors are shown only on enabled editors in Standard display mode. Because CheckErrors
        ' clears first, a disabled or non-Standard editor ends with an empty CustomError even when
        ' validation fails.
        If propertyEditor Is Nothing OrElse Not propertyEditor.Enabled OrElse propertyEditor.DisplayMode <> PropertyEditorDisplayMode.Standard Then
            Return
        End If

        propertyEditor.CustomError = customError
    End Sub
End Class
End Namespace
