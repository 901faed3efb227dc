' Checks that a light output resource's minimum dimming level and maximum dimming level are
' numbers and that the minimum is not above the maximum, showing any problem as a custom error on
' both property editors. CanCustomizePropertyEditor picks out those two properties, and
' CustomizePropertyEditor then subscribes to the resource's value changes once and records it in a
' set. A value change or the control's EvaluateChildErrors event runs CheckErrors, which clears
' and then re-sets the editors' errors. Dispose unsubscribes every recorded resource and then the
' control event.
#Region " Imports "

Imports System.Collections.Generic
Imports System.Linq

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

#End Region

Public Class IPDynamicUILightOutputPropertiesValidationCustomizationHandler
    Inherits DynamicUICustomizationHandler

#Region " Fields "

    ''' <summary>
    ''' Resources whose ValueChanged handlers are attached; membership guards against double
    ''' subscription and is what EvaluateChildErrors and Dispose walk.
    ''' </summary>
    Private ReadOnly m_RegisteredResources As HashSet(Of BacnetIPLightOutputResource)

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region " Construction "

    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)

        m_RegisteredResources = New HashSet(Of BacnetIPLightOutputResource)()

        'Handle EvaluateChildErrors from the DynamicUIControl.
        AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub

    Public Overrides Sub Dispose()
        If Not IsDisposed Then

            ' ToList copies the set first because UnregisterResourceHandlers removes from it, and
            ' removing while enumerating the HashSet itself would throw.
            For Each resource As BacnetIPLightOutputResource In m_RegisteredResources.ToList()
                UnregisterResourceHandlers(resource)
            Next

            'Unregister EvaluateChildErrors from the DynamicUIControl.
            RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End If
        ' The base Dispose runs whether or not this instance was already disposed.
        MyBase.Dispose()
    End Sub

#End Region

#Region " Public Methods "

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
        Dim retVal As Boolean

        ' When the control is a BacnetIPMultiplePropertyContainerConfiguration, no property is
        ' customized at all.
        If TypeOf DynamicUIControl Is BacnetIPMultiplePropertyContainerConfiguration Then
            retVal = False
        ElseIf Not TypeOf prop.Owner Is BacnetIPLightOutputResource Then
            retVal = False
        Else
            Dim resource = DirectCast(prop.Owner, BacnetIPLightOutputResource)

            ' Select Case True takes the first case that is True; the checks compare by reference,
            ' so only the resource's own two property objects match.
            Select Case True
                Case prop Is resource.MinimumDimmingLevel,
                    prop Is resource.MaximumDimmingLevel
                    retVal = True
                Case Else
                    retVal = False
            End Select
        End If

        Return retVal
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        ' Registration happens only when NotifyPropertyEditorCustomizing returns True.
        If Me.NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim resource As BacnetIPLightOutputResource = TryCast(prop.Owner, BacnetIPLightOutputResource)

            If resource IsNot Nothing Then
                ' This runs once per editor, so a resource arrives here twice, once for each
                ' dimming property; the set check makes the second call do nothing.
                RegisterResourceHandlers(resource)
            End If
        End If
    End Sub

#End Region

#Region " Registration "

    Private Sub RegisterResource(ByVal resource As BacnetIPLightOutputResource)
        If Not m_RegisteredResources.Contains(resource) Then
            m_RegisteredResources.Add(resource)
        End If
    End Sub

    Private Sub UnregisterResource(ByVal resource As BacnetIPLightOutputResource)
        If m_RegisteredResources.Contains(resource) Then
            m_RegisteredResources.Remove(resource)
        End If
    End Sub

    Private Sub RegisterResourceHandlers(ByVal resource As BacnetIPLightOutputResource)
        ' Without this check both handlers would be attached again and CheckErrors would run twice
        ' for each change.
        If Not m_RegisteredResources.Contains(resource) Then
            m_RegisteredResources.Add(resource)

            AddHandler resource.MinimumDimmingLevel.ValueChanged, AddressOf OnResourcePropertyValueChanged
            AddHandler resource.MaximumDimmingLevel.ValueChanged, AddressOf OnResourcePropertyValueChanged
        End If
    End Sub

    Private Sub UnregisterResourceHandlers(ByVal resource As BacnetIPLightOutputResource)
        ' Handlers are removed only for a recorded resource, so a second call for the same
        ' resource does nothing.
        If m_RegisteredResources.Contains(resource) Then
            m_RegisteredResources.Remove(resource)

            RemoveHandler resource.MinimumDimmingLevel.ValueChanged, AddressOf OnResourcePropertyValueChanged
            RemoveHandler resource.MaximumDimmingLevel.ValueChanged, AddressOf OnResourcePropertyValueChanged
        End If
    End Sub

#End Region

#Region " Validation Management "

    Private Sub OnResourcePropertyValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' The resource is found from the root event's property rather than from sender, and is
        ' ignored unless it is registered and the value really changed.
        Dim resource = OwnedObjectExtensions.NearestOwner(Of BacnetIPLightOutputResource)(e.RootEvent.Property)

        If resource IsNot Nothing AndAlso
            Me.m_RegisteredResources.Contains(resource) AndAlso
            e.RootEvent.ValueChanged Then

            CheckErrors(resource)
        End If
    End Sub

    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
        ' Every registered resource is rechecked on each EvaluateChildErrors, not only the one
        ' last edited.
        For Each resource In m_RegisteredResources
            CheckErrors(resource)
        Next
    End Sub

    Private Sub CheckErrors(ByVal resource As BacnetIPLightOutputResource)
        Dim minimumDimmingEditor = ObjectBindingHelper.FindPropertyEditorControl(Me.DynamicUIControl, resource.MinimumDimmingLevel)
        Dim maximumDimmingEditor = ObjectBindingHelper.FindPropertyEditorControl(Me.DynamicUIControl, resource.MaximumDimmingLevel)
        ' If either editor cannot be found, neither editor's error is cleared or set.
        If minimumDimmingEditor IsNot Nothing AndAlso
            maximumDimmingEditor IsNot Nothing Then

            Dim minimumDimmingDisplayName = CType(resource.MinimumDimmingLevel, ObjectMember).DisplayName
            Dim maximumDimmingDisplayName = CType(resource.MaximumDimmingLevel, ObjectMember).DisplayName

            ' Clearing first removes stale errors: with minimum 80 and maximum 50 both editors
            ' show an error, and after the maximum becomes 90 no case matches, so both stay clear.
            ClearPropertyEditorCustomError(minimumDimmingEditor)
            ClearPropertyEditorCustomError(maximumDimmingEditor)

            Select Case True
                ' The NaN case comes first, and only the editor whose value is NaN gets a message;
                ' a comparison involving NaN is False, so the next case could not catch it.
                Case Single.IsNaN(resource.MinimumDimmingLevel.Value) OrElse
                    Single.IsNaN(resource.MaximumDimmingLevel.Value)

                    If Single.IsNaN(resource.MinimumDimmingLevel.Value) Then
                        UpdatePropertyEditorCustomError(minimumDimmingEditor, String.Format("{0} must be a number.", minimumDimmingDisplayName))
                    End If
                    If Single.IsNaN(resource.MaximumDimmingLevel.Value) Then
                        UpdatePropertyEditorCustomError(maximumDimmingEditor, String.Format("{0} must be a number.", maximumDimmingDisplayName))
                    End If

                ' With minimum 60 and maximum 40, 60 > 40 is True and both editors get the same
                ' message; equal values pass.
                Case resource.MinimumDimmingLevel.Value > resource.MaximumDimmingLevel.Value
                    UpdatePropertyEditorCustomError(minimumDimmingEditor, String.Format("{0} must not be greater than {1}.", minimumDimmingDisplayName, maximumDimmingDisplayName))
                    UpdatePropertyEditorCustomError(maximumDimmingEditor, String.Format("{0} must not be greater than {1}.", minimumDimmingDisplayName, maximumDimmingDisplayName))
            End Select
        End If
    End Sub

    Private Sub ClearPropertyEditorCustomError(ByVal propertyEditor As PropertyEditor)
        If propertyEditor IsNot Nothing Then
            propertyEditor.CustomError = String.Empty
        End If
    End Sub

    Private Sub UpdatePropertyEditorCustomError(ByVal propertyEditor As PropertyEditor, ByVal customError As String)
        ' Disabled editors and those not in the default display mode get no error, yet
        ' ClearPropertyEditorCustomError still clears them.
        If propertyEditor IsNot Nothing AndAlso
            propertyEditor.Enabled AndAlso
            propertyEditor.DisplayMode = PropertyEditorDisplayMode.[Default] Then
            propertyEditor.CustomError = customError
        End If
    End Sub

#End Region

End Class
