' Shows identity-key validation errors on the editors of key-related properties for any container
' implementing IObjectPropertyContainerIdentityKeyDriven. When the UI customizes an editor for one
' of those properties, the container is recorded and a ValueChanged handler is attached to each of
' its key-related properties. A real value change on a registered container, or an
' EvaluateChildErrors event from the UI control, runs ValidateKey. Its
' InvalidConfigurationException message is then placed on every key-related editor at once.
' Dispose unsubscribes all recorded containers and detaches from the control event.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Identity

Namespace IP
    Public Class _
        IP2DynamicUIObjectPropertyContainerIdentityKeyValidationCustomizationHandler

        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Containers whose key-property handlers are attached. The set prevents double
        ''' subscription and drives revalidation and Dispose.
        ''' </summary>
        Private m_RegisteredContainers _
            As New HashSet(Of IObjectPropertyContainerIdentityKeyDriven)

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)

            AddHandler dynamicUIControl.EvaluateChildErrors, _
                       AddressOf OnEvaluateChildErrors
        End Sub

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Sub Dispose()
            If Not IsDisposed Then
                ' ToList takes a snapshot because unregistering removes containers from the set
                ' being enumerated.
                For Each container In m_RegisteredContainers.ToList()
                    UnregisterContainerHandlers(container)
                Next

                RemoveHandler DynamicUIControl.EvaluateChildErrors, _
                              AddressOf OnEvaluateChildErrors
            End If

            MyBase.Dispose()
        End Sub

        Public Overrides Function _
            CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            Dim container = TryCast(prop.Owner, _
                                    IObjectPropertyContainerIdentityKeyDriven)

            If container Is Nothing Then
                Return False
            Else
                ' A property qualifies only if its direct owner lists it among its key-related
                ' properties. Unlike the network value handler, no nearest-owner search is made.
                Return container.GetKeyRelatedProperties.Contains(prop)
            End If
        End Function

        Public Overrides Sub _
            CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then
                Return
            End If

            Dim container = TryCast(prop.Owner, _
                                    IObjectPropertyContainerIdentityKeyDriven)

            If container Is Nothing Then
                Return
            End If

            RegisterContainerHandlers(container)
        End Sub

        Private Sub _
            RegisterContainerHandlers(container As IObjectPropertyContainerIdentityKeyDriven)
            ' Duplicate guard: without it every key property would receive another copy of the
            ' handler each time one of its editors is customized.
            If m_RegisteredContainers.Contains(container) Then
                Return
            End If

            m_RegisteredContainers.Add(container)

            ' GetKeyRelatedProperties is enumerated here and again when unregistering, and
            ' handlers are removed from whatever it returns at that later time.
            For Each prop In container.GetKeyRelatedProperties
                AddHandler prop.ValueChanged, _
                           AddressOf OnIdentityKeyPropertyValueChanged
            Next
        End Sub

        Private Sub _
            UnregisterContainerHandlers(container As IObjectPropertyContainerIdentityKeyDriven)
            If Not m_RegisteredContainers.Contains(container) Then
                Return
            End If

            m_RegisteredContainers.Remove(container)

            For Each prop In container.GetKeyRelatedProperties
                RemoveHandler prop.ValueChanged, _
                              AddressOf OnIdentityKeyPropertyValueChanged
            Next
        End Sub

        Private Sub _
            OnIdentityKeyPropertyValueChanged(sender As Object, _
                                              e As PropertyValueChangedEventArgs)
            ' The changed root property must be owned directly by a registered container,
            ' otherwise the event is ignored.
            Dim container As IObjectPropertyContainerIdentityKeyDriven = _
                    TryCast(e.RootEvent.Property.Owner,
                            IObjectPropertyContainerIdentityKeyDriven)

            If container Is Nothing OrElse
               Not m_RegisteredContainers.Contains(container) OrElse
               Not e.RootEvent.ValueChanged Then
                Return
            End If

            CheckErrors(container)
        End Sub

        Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
            For Each container In m_RegisteredContainers.ToList()
                CheckErrors(container)
            Next
        End Sub

        Private Sub _
            CheckErrors(container As IObjectPropertyContainerIdentityKeyDriven)
            For Each prop In container.GetKeyRelatedProperties
                ' Every key-related editor is cleared before validating, so once the key becomes
                ' valid the error disappears from all of them together.
                ClearPropertyEditorCustomError( _
                    ObjectBindingHelper.FindPropertyEditorControl( _
                    DynamicUIControl, _
                    prop))
            Next

            Try
                container.ValidateKey()
            Catch ex As InvalidConfigurationException
                ' The same message goes on each key-related editor, because ValidateKey judges the
                ' key as a whole rather than one field. A key of two properties therefore shows
                ' the error on both editors.
                For Each prop In container.GetKeyRelatedProperties
                    UpdatePropertyEditorCustomError( _
                        ObjectBindingHelper.FindPropertyEditorControl( _
                        DynamicUIControl, _
                        prop), _
                        ex.Message)
                Next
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
            ' The message is shown only on enabled editors in Standard display mode, while missing
            ' editors are skipped.
            If propertyEditor Is Nothing OrElse Not propertyEditor.Enabled OrElse
               propertyEditor.DisplayMode <>
               PropertyEditorDisplayMode.Standard Then
                Return
            End If

            propertyEditor.CustomError = customError
        End Sub
    End Class
End Namespace
