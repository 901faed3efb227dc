' Flags MAC address conflicts on module resource view models in a single-object property UI.
' CanCustomizePropertyEditor accepts only the MacAddress property, and only when the control is
' not a multiple-selection configuration. CustomizePropertyEditor then registers the view model in
' a set. On each EvaluateChildErrors pass, the MacAddress editor of every registered view model is
' found, and its CustomError is set or cleared from IsMacAddressAlreadyInUse. Dispose unsubscribes
' and empties the set.
Imports System.Linq
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
    Public Class BacnetDynamicUISmartVueModuleCustomizationHandler
        Inherits DynamicUICustomizationHandler

#Region "Fields"

        ''' <summary>
        ''' Holds each registered view model once. No per-item event subscriptions are kept, only
        ''' membership.
        ''' </summary>
        Private m_RegisteredResourceViewModels As HashSet(Of BacnetSmartVueModuleResourceViewModel)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Indicates whether the custom dynamic UI handler also customizes property editors
        ''' </summary>
        Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new <see cref="BacnetDynamicUISmartVueModuleCustomizationHandler" />.
        ''' </summary>
        ''' <param name="dynamicUIControl"></param>
        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)

            m_RegisteredResourceViewModels = New HashSet(Of BacnetSmartVueModuleResourceViewModel)
            ' This is the only trigger for the MAC check: a conflict is shown or cleared only when
            ' the control runs its error evaluation.
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Releases any resource used by this object.
        ''' </summary>
        Public Overrides Sub Dispose()
            If Not IsDisposed Then
                RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

                ' Iterates a ToList copy because UnregisterResourceViewModel removes items from
                ' the set, and enumerating the set directly while removing would throw
                ' InvalidOperationException.
                For Each resourceVM As BacnetSmartVueModuleResourceViewModel In m_RegisteredResourceViewModels.ToList()
                    UnregisterResourceViewModel(resourceVM)
                Next resourceVM
            End If

            MyBase.Dispose()
        End Sub

        Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
            For Each resourceVM As BacnetSmartVueModuleResourceViewModel In m_RegisteredResourceViewModels
                ' A view model with no bound MacAddress editor, or whose resource is not a
                ' BacnetSmartVueModuleResource, is skipped and its editor is left as it was.
                Dim targetEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, resourceVM.MacAddress)

                If Not targetEditor Is Nothing Then
                    Dim targetResource = TryCast(resourceVM.ModelResource, BacnetSmartVueModuleResource)

                    If Not targetResource Is Nothing Then
                        ' Clearing first makes an earlier conflict message disappear once
                        ' IsMacAddressAlreadyInUse returns False. This also overwrites any other
                        ' CustomError on this editor.
                        targetEditor.CustomError = String.Empty
                        If targetResource.IsMacAddressAlreadyInUse() Then
                            ' The message uses the property's DisplayName, so it follows whatever
                            ' label the editor shows.
                            targetEditor.CustomError = String.Format("The {0} is already used by another ComSensor.", resourceVM.MacAddress.DisplayName)
                        End If
                    End If
                End If
            Next resourceVM
        End Sub

		''' <summary>
		''' Determines whether or not the provided property editor may be customized given the provided property
		''' </summary>
		''' <param name="prop">The property</param>
		''' <param name="editor">The editor</param>
		''' <returns></returns>
		Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
			Dim resourceViewModel As BacnetSmartVueModuleResourceViewModel = TryCast(prop.Owner, BacnetSmartVueModuleResourceViewModel)

			If resourceViewModel Is Nothing Then
				Return False
			Else
				' True only for the MacAddress property itself, compared by reference, outside
				' multiple-selection configurations.
				Return If(prop Is resourceViewModel.MacAddress AndAlso Not TypeOf DynamicUIControl Is BacnetMultiplePropertyContainerConfiguration, True, False)
			End If
		End Function

		''' <summary>
		''' Customizes the provided editor given the provided property
		''' </summary>
		''' <param name="prop">The property</param>
		''' <param name="editor">The editor</param>
		Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
			' Registration happens only when NotifyPropertyEditorCustomizing returns True.
			If NotifyPropertyEditorCustomizing(prop, editor) Then
				Dim resourceVM As BacnetSmartVueModuleResourceViewModel = TryCast(prop.Owner, BacnetSmartVueModuleResourceViewModel)

				If Not resourceVM Is Nothing Then
					RegisterResourceViewModel(resourceVM)
				End If
			End If
		End Sub

		''' <summary>
		''' Registers the <see cref="BacnetSmartVueModuleResourceViewModel" />
		''' </summary>
		''' <param name="resourceViewModel"></param>
		Private Sub RegisterResourceViewModel(resourceViewModel As BacnetSmartVueModuleResourceViewModel)
            ' Registering the same view model again leaves a single entry.
            If Not m_RegisteredResourceViewModels.Contains(resourceViewModel) Then
                m_RegisteredResourceViewModels.Add(resourceViewModel)
            End If
        End Sub

		''' <summary>
		''' Unregisters the <see cref="BacnetSmartVueModuleResourceViewModel" />
		''' </summary>
		''' <param name="resourceViewModel"></param>
		Private Sub UnregisterResourceViewModel(resourceViewModel As BacnetSmartVueModuleResourceViewModel)
			If m_RegisteredResourceViewModels.Contains(resourceViewModel) Then
				m_RegisteredResourceViewModels.Remove(resourceViewModel)
			End If
		End Sub

		#End Region

	End Class
End Namespace
