' Shows property-ID validation errors for BACnet network value resources in a dynamic property UI.
' The UI may ask to customize a PropertyIdentifier editor that belongs to a
' BacnetIPObjectReference nested in an IP2BacnetNetworkValueResource. When it does, the handler
' records the resource and subscribes to value changes on the resource's operation, any-devices
' flag and target fields. Each real change, and each EvaluateChildErrors raised by the UI control,
' reruns the resource's property-ID validation. Any InvalidConfigurationException message becomes
' the editor's custom error. The set of registered resources is state shared by all members, and
' Dispose unsubscribes every one and detaches from the control.
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties

Namespace IP
    Public Class IP2DynamicUINetworkValuePropertyIDValidationCustomizationHandler

        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Resources whose change handlers are attached. The set keeps each resource subscribed
        ''' once, is the list revalidated on EvaluateChildErrors, and is the list unsubscribed on
        ''' Dispose.
        ''' </summary>
        Private m_RegisteredResources As New HashSet(Of IP2BacnetNetworkValueResource)

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)

            ' Stays subscribed for the handler's lifetime and is removed in Dispose.
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End Sub

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Sub Dispose()
            If Not IsDisposed Then
                ' ToList takes a snapshot because UnregisterResourceHandlers removes from the set,
                ' and changing a HashSet while enumerating it throws.
                For Each resource As IP2BacnetNetworkValueResource In m_RegisteredResources.ToList()
                    UnregisterResourceHandlers(resource)
                Next

                RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
            End If

            ' The base Dispose runs even when this instance was already disposed.
            MyBase.Dispose()
        End Sub

        Public Overrides Function _
            CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            ' Only the PropertyIdentifier of a BacnetIPObjectReference under a network value
            ' resource qualifies. The reference's other properties, and every property outside
            ' such a resource, return False.
            If TypeOf prop.Owner Is BacnetIPObjectReference AndAlso _
               prop.IsOwnedUnder(Of IP2BacnetNetworkValueResource)() Then
                Dim reference = CType(prop.Owner, BacnetIPObjectReference)
                Return prop Is reference.PropertyIdentifier
            Else
                Return False
            End If
        End Function

        Public Overrides Sub _
            CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' A False result stops the customization before any handler is registered.
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then
                Return
            End If

            ' Because CanCustomizePropertyEditor only accepts properties owned by a
            ' BacnetIPObjectReference, this direct cast normally fails, and the nearest owning
            ' resource is looked up instead. Any other kind of owner is ignored.
            Dim resource As IP2BacnetNetworkValueResource = TryCast(prop.Owner,
                                                                    IP2BacnetNetworkValueResource)

            If resource Is Nothing Then
                If TypeOf prop.Owner Is BacnetIPObjectReference Then
                    resource = prop.NearestOwner(Of IP2BacnetNetworkValueResource)()

                    If resource Is Nothing Then
                        Return
                    End If
                Else
                    Return
                End If
            End If

            ' This runs once per customized editor, and the duplicate guard in
            ' RegisterResourceHandlers makes repeated calls for the same resource harmless.
            RegisterResourceHandlers(resource)
        End Sub

        Private Sub _
            RegisterResourceHandlers(resource As IP2BacnetNetworkValueResource)
            ' Without this guard AddHandler would attach the same delegate again, and each change
            ' would then trigger validation more than once.
            If m_RegisteredResources.Contains(resource) Then
                Return
            End If

            m_RegisteredResources.Add(resource)

            ' Handlers go on the fields of the target object that Target.Value holds at
            ' registration time.
            AddHandler resource.Operation.ValueChanged, _
                       AddressOf OnResourcePropertyValueChanged
            AddHandler resource.UseAnyDevices.ValueChanged, _
                       AddressOf OnResourcePropertyValueChanged
            AddHandler _
                resource.Target.Value.DeviceInstance.ValueChanged, _
                AddressOf OnResourcePropertyValueChanged
            AddHandler resource.Target.Value.ObjectType.ValueChanged, _
                       AddressOf OnResourcePropertyValueChanged
            AddHandler _
                resource.Target.Value.ObjectInstance.ValueChanged, _
                AddressOf OnResourcePropertyValueChanged
            AddHandler _
                resource.Target.Value.PropertyIdentifier.ValueChanged, _
                AddressOf OnResourcePropertyValueChanged
        End Sub

        Private Sub _
            UnregisterResourceHandlers(resource As IP2BacnetNetworkValueResource)
            ' Skipping unknown resources keeps RemoveHandler calls paired with earlier AddHandler
            ' calls.
            If Not m_RegisteredResources.Contains(resource) Then
                Return
            End If

            m_RegisteredResources.Remove(resource)

            RemoveHandler resource.Operation.ValueChanged, _
                          AddressOf OnResourcePropertyValueChanged
            RemoveHandler resource.UseAnyDevices.ValueChanged, _
                          AddressOf OnResourcePropertyValueChanged
            RemoveHandler _
                resource.Target.Value.DeviceInstance.ValueChanged, _
                AddressOf OnResourcePropertyValueChanged
            RemoveHandler resource.Target.Value.ObjectType.ValueChanged, _
                          AddressOf OnResourcePropertyValueChanged
            RemoveHandler _
                resource.Target.Value.ObjectInstance.ValueChanged, _
                AddressOf OnResourcePropertyValueChanged
            RemoveHandler _
                resource.Target.Value.PropertyIdentifier.ValueChanged, _
                AddressOf OnResourcePropertyValueChanged
        End Sub

        Private Sub OnResourcePropertyValueChanged(sender As Object, _
                                                   e As PropertyValueChangedEventArgs)
            ' The resource is found from the root event's property rather than from sender, so a
            ' change deep inside the target maps to its owning resource.
            Dim resource As IP2BacnetNetworkValueResource = _
                    e.RootEvent.Property.NearestOwner(Of IP2BacnetNetworkValueResource)()

            ' Events for resources no longer registered are ignored, and so are events whose root
            ' did not actually change a value.
            If resource Is Nothing OrElse
               Not m_RegisteredResources.Contains(resource) OrElse
               Not e.RootEvent.ValueChanged Then
                Return
            End If

            CheckErrors(resource)
        End Sub

        Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
            For Each resource As IP2BacnetNetworkValueResource In m_RegisteredResources.ToList()
                CheckErrors(resource)
            Next
        End Sub

        Private Sub CheckErrors(resource As IP2BacnetNetworkValueResource)
            ' The editor can be Nothing, for example when it is not currently shown, and both
            ' helpers below tolerate that.
            Dim propertyIdEditor As PropertyEditor = _
                    ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, _
                                                                  resource.Target.Value.PropertyIdentifier)

            ' The error is cleared first, so a corrected value drops the old message and only a
            ' failing validation sets it again.
            ClearPropertyEditorCustomError(propertyIdEditor)

            Try
                resource.ValidatePropertyID()
            Catch ex As InvalidConfigurationException
                UpdatePropertyEditorCustomError(propertyIdEditor, ex.Message)
            Catch
                Throw
            End Try
        End Sub

        Private Sub _
            ClearPropertyEditorCustomError(propertyEditor As PropertyEditor)
            If propertyEditor Is Nothing Then
                Return
            End If

            propertyEditor.CustomError = String.Empty
        End Sub

        Private Sub _
            UpdatePropertyEditorCustomError(propertyEditor As PropertyEditor, _
                                            customError As String)
            ' Errors appear only on enabled editors in Standard display mode. In every other case
            ' the editor keeps the empty error set just before.
            If propertyEditor Is Nothing OrElse Not propertyEditor.Enabled OrElse
               propertyEditor.DisplayMode <>
               PropertyEditorDisplayMode.Standard Then
                Return
            End If

            propertyEditor.CustomError = customError
        End Sub
    End Class
End Namespace
