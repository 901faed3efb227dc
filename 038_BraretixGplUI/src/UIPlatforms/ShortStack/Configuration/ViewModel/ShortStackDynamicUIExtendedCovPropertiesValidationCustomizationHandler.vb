' Checks pairs of COV min-send-time and period properties on ShortStack light output, sunblind
' output, VAV actuator and space comfort controller resource view models. The property name pairs
' for each view model type are fixed at construction. The first time the dynamic UI asks about a
' MinSendTime property of a listed type, the owning view model is recorded and ValueChanged is
' hooked on all of its paired properties. After that, a value change or the control's
' EvaluateChildErrors event runs every pair of the affected view models through the shared pair
' validation helper. Dispose unhooks those handlers and the control event.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win

Namespace UIPlatforms.ShortStack.Configuration.ViewModel

    ''' <summary>
    ''' Defines a DynamicUICustomizationHandler that is used to validate the COV min send time and period property pairs.
    ''' </summary>
    Public Class ShortStackDynamicUIExtendedCovPropertiesValidationCustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' View models whose pair properties have been hooked. Only CanCustomizePropertyEditor adds
        ''' to this list, and it adds each view model at most once. The list drives revalidation and
        ''' the unhooking in Dispose.
        ''' </summary>
        Private m_RegisteredShortStackResourceViewModels As New List(Of ShortStackResourceViewModel)
        ''' <summary>
        ''' Pair names are keyed by exact runtime type, so a subclass of a listed view model type
        ''' finds no entry and is never registered.
        ''' </summary>
        Private m_RegisteredResourcePropertyNames As New Dictionary(Of Type, List(Of PropertyPair))

        ''' <summary>
        ''' Names a min-send-time property and the period property it is validated against; both are
        ''' looked up by name in the owner's Properties.
        ''' </summary>
        Private Class PropertyPair
            Public ReadOnly Property MinValuePropertyName As String
            Public ReadOnly Property MaxValuePropertyName As String

            Public Sub New(ByVal minValueName As String,
                           ByVal maxValueName As String)
                MinValuePropertyName = minValueName
                MaxValuePropertyName = maxValueName
            End Sub
        End Class


        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
            InitializePropertyNames()
            ' Until CanCustomizePropertyEditor has registered a view model, this event validates
            ' nothing, because it only walks registered view models.
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
        End Sub

        ''' <summary>
        ''' Example: a light output view model gets three pairs, so registering one hooks six
        ''' ValueChanged handlers.
        ''' </summary>
        Private Sub InitializePropertyNames()
            m_RegisteredResourcePropertyNames(GetType(ShortStackLightOutputResourceViewModel)) = New List(Of PropertyPair)(
                                                                                        New PropertyPair() {
                                                                                        New PropertyPair(
                                                                                        "OutputLampValueFeedbackCovMinSendTime", "OutputLampValueFeedbackCovPeriod"),
                                                                                        New PropertyPair(
                                                                                        "OutputRunHoursCovMinSendTime", "OutputRunHoursCovPeriod"),
                                                                                          New PropertyPair(
                                                                                        "OutputLampValueCovMinSendTime", "OutputLampValueCovPeriod")
                                                                                          })

            m_RegisteredResourcePropertyNames(GetType(ShortStackSunblindOutputResourceViewModel)) = New List(Of PropertyPair)(
                                                                                        New PropertyPair() {
                                                                                        New PropertyPair(
                                                                                        "OutputSunblindSettingFwdCovMinSendTime", "OutputSunblindSettingFwdCovPeriod"),
                                                                                        New PropertyPair(
                                                                                        "OutputSunblindStatusCovMinSendTime", "OutputSunblindStatusCovPeriod")
                                                                                          })


            m_RegisteredResourcePropertyNames(GetType(ShortStackVavActuatorResourceViewModel)) = New List(Of PropertyPair)(
                                                                                        New PropertyPair() {
                                                                                        New PropertyPair(
                                                                                        "CovMinSendTimePosition", "CovPeriodPosition"),
                                                                                        New PropertyPair(
                                                                                        "CovMinSendTimeCommand", "CovPeriodCommand")
                                                                                          })


            m_RegisteredResourcePropertyNames(GetType(ShortStackSpaceComfortControllerResourceViewModel)) = New List(Of PropertyPair)(
                                                                                        New PropertyPair() {
                                                                                        New PropertyPair(
                                                                                        "SpaceTempOutputCovMinSendTime", "SpaceTempOutputCovPeriod"),
                                                                                        New PropertyPair(
                                                                                        "UnitStatusOutputCovMinSendTime", "UnitStatusOutputCovPeriod")
                                                                                          })

        End Sub

        Public Overrides Sub Dispose()
            ' The guard makes repeated Dispose calls do nothing; the base Dispose runs only on the
            ' first call.
            If (Not IsDisposed) Then
                RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

                For Each resourceViewModel As ShortStackResourceViewModel In m_RegisteredShortStackResourceViewModels
                    ' This lookup cannot miss, because a view model is only registered after its
                    ' type was found as a key.
                    For Each propPair As PropertyPair In m_RegisteredResourcePropertyNames(resourceViewModel.GetType)
                        RemovePropertyValueChangedHandler(resourceViewModel.Properties(propPair.MinValuePropertyName))
                        RemovePropertyValueChangedHandler(resourceViewModel.Properties(propPair.MaxValuePropertyName))
                    Next
                Next
                MyBase.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Returns True only for a MinSendTime-named property of a listed type whose owner is not
        ''' yet registered. For example, the first query about OutputLampValueCovMinSendTime on a
        ''' light output view model registers it and returns True. A later
        ''' OutputRunHoursCovMinSendTime on the same view model returns False, and so does any
        ''' CovPeriod property.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty,
                                            editor As PropertyEditor) As Boolean

            If (prop.Name.Contains("MinSendTime")) AndAlso (Me.m_RegisteredResourcePropertyNames.ContainsKey(prop.Owner.GetType)) _
                AndAlso (Not m_RegisteredShortStackResourceViewModels.Contains(CType(prop.Owner, ShortStackResourceViewModel))) Then
                Dim resource As ShortStackResourceViewModel = DirectCast(prop.Owner, ShortStackResourceViewModel)
                m_RegisteredShortStackResourceViewModels.Add(resource)
                ' Hooks every pair of the type at once, not only the pair that holds the queried
                ' property.
                For Each propPair As PropertyPair In m_RegisteredResourcePropertyNames(resource.GetType)
                    AddPropertyValueChangedHandler(resource.Properties(propPair.MinValuePropertyName))
                    AddPropertyValueChangedHandler(resource.Properties(propPair.MaxValuePropertyName))
                Next

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Leaves the editor unchanged; this handler works only through validation.
        ''' </summary>
        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty,
                                                     ByVal editor As PropertyEditor)
            ' No UI customization needed
        End Sub

        ''' <summary>
        ''' Skips a Nothing property, so hooking never fails on it.
        ''' </summary>
        Private Sub AddPropertyValueChangedHandler(ByVal prop As ObjectProperty)
            If prop IsNot Nothing Then
                AddHandler prop.ValueChanged, AddressOf OnValueChanged
            End If
        End Sub

        ''' <summary>
        ''' Mirrors the Nothing check in AddPropertyValueChangedHandler, so Dispose unhooks exactly
        ''' what was hooked.
        ''' </summary>
        Private Sub RemovePropertyValueChangedHandler(ByVal prop As ObjectProperty)
            If prop IsNot Nothing Then
                RemoveHandler prop.ValueChanged, AddressOf OnValueChanged
            End If
        End Sub

        ''' <summary>
        ''' Revalidates every pair of every registered view model whenever the control evaluates
        ''' child errors.
        ''' </summary>
        Private Sub OnEvaluateChildErrors(ByVal sender As Object,
                                          ByVal e As EventArgs)

            For Each resourceViewModel As ShortStackResourceViewModel In m_RegisteredShortStackResourceViewModels
                ValidateViewModel(resourceViewModel)
            Next
        End Sub

        Private Sub OnValueChanged(ByVal sender As Object,
                                   ByVal e As PropertyValueChangedEventArgs)

            ' Revalidates all pairs of the owner, not just the pair that changed, so one edit
            ' refreshes the errors for the whole view model.
            If m_RegisteredShortStackResourceViewModels.Contains(DirectCast(e.Property.Owner, ShortStackResourceViewModel)) Then
                ValidateViewModel(DirectCast(e.Property.Owner, ShortStackResourceViewModel))
            End If
        End Sub

        ''' <summary>
        ''' The min-send-time property is passed first and the period second, together with this
        ''' handler's dynamic UI control.
        ''' </summary>
        Private Sub ValidateCovPropertiesPair(ByVal covMinSendTimeProperty As ObjectProperty, covPeriodProperty As ObjectProperty)
            PairNumericPropertiesValidationHelper.CheckPropertiesErrors(covMinSendTimeProperty,
                                                                        covPeriodProperty,
                                                                        Me.DynamicUIControl)
        End Sub

        ''' <summary>
        ''' Pairs are validated in the order InitializePropertyNames lists them for the view model's
        ''' type.
        ''' </summary>
        Private Sub ValidateViewModel(ByVal resource As ShortStackResourceViewModel)
            For Each propPair As PropertyPair In m_RegisteredResourcePropertyNames(resource.GetType)
                ValidateCovPropertiesPair(resource.Properties(propPair.MinValuePropertyName),
                                      resource.Properties(propPair.MaxValuePropertyName))
            Next
        End Sub

    End Class
End Namespace
