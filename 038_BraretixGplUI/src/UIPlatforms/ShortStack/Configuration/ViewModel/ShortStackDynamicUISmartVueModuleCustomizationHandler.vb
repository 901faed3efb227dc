' Shows a conflict error on the MAC address editor of SmartVue module resource view models when
' the underlying model resource reports that address as already in use. CanCustomizePropertyEditor
' accepts only the MacAddress property, and only outside a multiple-property container.
' CustomizePropertyEditor then records that property's view model. Each EvaluateChildErrors raised
' by the control rechecks every recorded view model, and Dispose unsubscribes and empties the set.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    Public Class ShortStackDynamicUISmartVueModuleCustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Filled by RegisterResourceViewModel and emptied by Dispose; a view model appears here at
        ''' most once.
        ''' </summary>
        Private m_RegisteredResourceViewModels As New HashSet(Of ShortStackSmartVueModuleResourceViewModel)

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Create an DynamicUICustomizationHandler for a PropertyContainerDynamicUI control 
        ''' that contains the UI for a ModuleResourceViewModel instance.
        ''' </summary>
        ''' <param name="dynamicUIControl"></param>
        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End Sub

        Public Overrides Sub Dispose()
            If (Not IsDisposed) Then
                RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

                ' Iterates a ToList copy because UnregisterResourceViewModel removes from the set,
                ' and changing a HashSet while enumerating it directly throws.
                For Each resourceViewModel As ShortStackSmartVueModuleResourceViewModel In m_RegisteredResourceViewModels.ToList
                    UnregisterResourceViewModel(resourceViewModel)
                Next
            End If
            ' Runs on every Dispose call, outside the IsDisposed guard.
            MyBase.Dispose()
        End Sub

        Private Sub OnEvaluateChildErrors(ByVal sender As Object, ByVal e As EventArgs)
            For Each resourceViewModel As ShortStackSmartVueModuleResourceViewModel In m_RegisteredResourceViewModels

                Dim macAddressEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl,
                                                                                                       resourceViewModel.MacAddress)
                ' A view model whose MAC address has no editor on this control is skipped.
                If (Nothing IsNot macAddressEditor) Then
                    Dim resource As ShortStackSmartVueModuleResource = TryCast(resourceViewModel.ModelResource, ShortStackSmartVueModuleResource)
                    ' The check needs the model resource as a ShortStackSmartVueModuleResource;
                    ' for any other model resource type the editor's error is left as it was.
                    If (Nothing IsNot resource) Then
                        ' The error is cleared before the check, so a conflict that has since been
                        ' resolved stops showing its old error.
                        macAddressEditor.CustomError = String.Empty
                        If resource.IsMacAddressAlreadyInUse() Then
                            macAddressEditor.CustomError = String.Format("The {0} is already used by another ComSensor.", resourceViewModel.MacAddress.DisplayName)
                        End If
                    End If
                End If

            Next
        End Sub

        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            If Not TypeOf prop.Owner Is ShortStackSmartVueModuleResourceViewModel Then
                Return False
            End If

            Dim resourceViewModel As ShortStackSmartVueModuleResourceViewModel = DirectCast(prop.Owner, ShortStackSmartVueModuleResourceViewModel)

            If (prop Is resourceViewModel.MacAddress) Then
                ' Returns False inside a ShortStackMultiplePropertyContainerConfiguration, so
                ' there the view model is never registered and no MAC check runs.
                Return Not (TypeOf DynamicUIControl Is ShortStackMultiplePropertyContainerConfiguration)
            End If

            Return False
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
            ' The view model is registered only when NotifyPropertyEditorCustomizing returns True.
            If (NotifyPropertyEditorCustomizing(prop, editor)) Then
                Dim resourceViewModel As ShortStackSmartVueModuleResourceViewModel = TryCast(prop.Owner,
                                                                                             ShortStackSmartVueModuleResourceViewModel)
                If (Nothing IsNot resourceViewModel) Then
                    RegisterResourceViewModel(resourceViewModel)
                End If
            End If
        End Sub

        Private Sub RegisterResourceViewModel(resourceViewModel As ShortStackSmartVueModuleResourceViewModel)
            If Not m_RegisteredResourceViewModels.Contains(resourceViewModel) Then
                m_RegisteredResourceViewModels.Add(resourceViewModel)
            End If
        End Sub

        Private Sub UnregisterResourceViewModel(resourceViewModel As ShortStackSmartVueModuleResourceViewModel)
            If m_RegisteredResourceViewModels.Contains(resourceViewModel) Then
                m_RegisteredResourceViewModels.Remove(resourceViewModel)
            End If
        End Sub

    End Class
End Namespace
