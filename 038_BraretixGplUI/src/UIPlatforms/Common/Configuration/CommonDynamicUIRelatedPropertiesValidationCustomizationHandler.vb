Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win

Namespace UIPlatforms.Common.Configuration
''' <summary>
''' Watches the related properties of every container that implements
''' IRelatedPropertiesValidatorContainer and has validators. When one of them changes, it re-runs
''' each validator that lists it and shows the result on the editors of all that validator's
''' properties.
''' </summary>
Public Class CommonDynamicUIRelatedPropertiesValidationCustomizationHandler
    Inherits DynamicUICustomizationHandler

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' These lists are used as sets: the Contains checks before each Add keep one entry per object.
    ''' A second AddHandler on a property would make OnValueChanged run twice per change.
    ''' </summary>
    Private m_RegisteredRelatedPropertiesValidatorContainers As New List(Of IRelatedPropertiesValidatorContainer)
    Private m_RegisteredValueChangedHandlersRelatedProperties As New List(Of ObjectProperty)

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)

        AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub
    Public Overrides Sub Dispose()
        If Not IsDisposed Then
            ' The handler added in the constructor is removed before the base dispose, so the
            ' control stops calling OnEvaluateChildErrors on a disposed instance.
            RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

            'on s'assure d'effacer les handlers!
            For Each relatedProp As ObjectProperty In m_RegisteredValueChangedHandlersRelatedProperties.ToList()
                ' The loop walks a ToList copy because this call removes the property from the
                ' list being enumerated, which would otherwise throw InvalidOperationException.
                UnregisterRelatedPropertyEventHandler(relatedProp)
            Next

            'on libère l'instance
            MyBase.Dispose()
        End If
    End Sub

    Private Sub RegisterRelatedPropertyValueChangedEventHandler(relatedProperty As ObjectProperty)
        ' A property shared by several validators gets only one handler. Nothing entries are
        ' skipped.
        If relatedProperty IsNot Nothing AndAlso Not m_RegisteredValueChangedHandlersRelatedProperties.Contains(relatedProperty) Then
            AddHandler relatedProperty.ValueChanged, AddressOf OnValueChanged

            m_RegisteredValueChangedHandlersRelatedProperties.Add(relatedProperty)
        End If
    End Sub
    Private Sub UnregisterRelatedPropertyEventHandler(relatedProperty As ObjectProperty)
        If relatedProperty IsNot Nothing AndAlso m_RegisteredValueChangedHandlersRelatedProperties.Contains(relatedProperty) Then
            RemoveHandler relatedProperty.ValueChanged, AddressOf OnValueChanged

            m_RegisteredValueChangedHandlersRelatedProperties.Remove(relatedProperty)
        End If
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
        'on ignore les conteneurs de propriétés qui ne sont pas gérés par l'interface de validation des propriétés liées
        Dim relatedPropertiesValidatorContainer As IRelatedPropertiesValidatorContainer = TryCast(prop.Owner, IRelatedPropertiesValidatorContainer)

        'on parcours uniquement les conteneurs de propriétés qui sont gérés par l'interface de validation des propriétés liées
        'et qui ne sont pas déjà enregistrés pour y ajouter nos gestionnaires d'événements
        If relatedPropertiesValidatorContainer IsNot Nothing AndAlso relatedPropertiesValidatorContainer.GetRelatedPropertiesValidators().Count > 0 AndAlso Not m_RegisteredRelatedPropertiesValidatorContainers.Contains(relatedPropertiesValidatorContainer) Then
            ' prop.Owner is the same object as the cast result, so OnValueChanged finds it by
            ' reference through e.Property.Owner. A container with no validators is not added
            ' here, so it is looked at again for each of its editors.
            m_RegisteredRelatedPropertiesValidatorContainers.Add(prop.Owner)

            'on ajoute notre gestionnaire d'événements pour gérer automatiquement les propriétés liées
            'on profite de ce travail pour y ajouter tous les gestionnaires d'événement sur les validateurs pour gérer les propriétés liées
            For Each relatedPropertiesValidator As IRelatedPropertiesValidator In relatedPropertiesValidatorContainer.GetRelatedPropertiesValidators()
                For Each relatedProperty As ObjectProperty In relatedPropertiesValidator.GetRelatedProperties()
                    RegisterRelatedPropertyValueChangedEventHandler(relatedProperty)
                Next
            Next
        End If

        ' This is always False: the call is only used to register handlers and never changes the
        ' editor.
        Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
        'on ne fait rien, c'est purement pour enregistrer nos gestionnaires d'événements
    End Sub

    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
        'on parcourt tous les conteneurs à la recherche d'erreurs
        For Each relatedPropertiesValidatorContainer As IRelatedPropertiesValidatorContainer In m_RegisteredRelatedPropertiesValidatorContainers
            CheckErrors(relatedPropertiesValidatorContainer)
        Next
    End Sub
    Private Sub OnValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
        '1) on recherche le conteneur de propriétés dans les validateurs duquel se trouve la propriété ayant bougé
        Dim relatedPropertiesValidatorContainer As IRelatedPropertiesValidatorContainer = m_RegisteredRelatedPropertiesValidatorContainers.FirstOrDefault(Function(c) c Is e.Property.Owner)

        '2) on inspecte chaque validateur du conteneur trouvé à l'étape 1 à la recherche de la propriété ayant bougé dans ses propriétés liées pour ensuite revalider tous les éditeurs
        If relatedPropertiesValidatorContainer IsNot Nothing Then
            'on parcours la liste des validateurs pour vérifier quels sont ceux qui gèrent la propriété dont la valeur vient de bouger
            'et on demande donc de revalider ceux-ci pour obtenir et marquer les erreurs sur les éditeurs correspondant à leurs propriétés liées
            For Each relatedPropertiesValidator As IRelatedPropertiesValidator In relatedPropertiesValidatorContainer.GetRelatedPropertiesValidators()
                ' Only validators that list the changed property are re-checked. When several do,
                ' each writes CustomError on the editors it covers, in validator order.
                If relatedPropertiesValidator.GetRelatedProperties().Contains(e.Property) Then
                    CheckErrors(relatedPropertiesValidator)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Méthode gérant les propriétés liées pour un conteneur de propriétés
    ''' </summary>
    ''' <param name="relatedPropertiesValidatorContainer">Conteneur de propriétés implémentant l'interface de gestion de validateurs de propriétés liées</param>
    ''' <remarks>Cette méthode va boucler sur chaque validateur de propriétés pour enclencher une revalidation et gérer l'affichage des erreurs concernant les propriétés liées</remarks>
    Private Sub CheckErrors(relatedPropertiesValidatorContainer As IRelatedPropertiesValidatorContainer)
        'on lance la vérification pour chaque validateur
        For Each relatedPropertiesValidator As IRelatedPropertiesValidator In relatedPropertiesValidatorContainer.GetRelatedPropertiesValidators()
            CheckErrors(relatedPropertiesValidator)
        Next
    End Sub
    ''' <summary>
    ''' Méthode gérant les propriétés liées pour un validateur de propriétés
    ''' </summary>
    ''' <param name="relatedPropertiesValidator">Un validateur de propriétés liées</param>
    ''' <remarks>Cette méthode va d'abord obtenir la liste des éditeurs correspondant aux propriétés liées gérées par le validateur. Elle va ensuite lancer la revalidation pour le validateur et modifier, en cas d'erreurs, les messages d'erreurs affichés sur les éditeurs de propriétés liées</remarks>
    Private Sub CheckErrors(relatedPropertiesValidator As IRelatedPropertiesValidator)
        If relatedPropertiesValidator IsNot Nothing Then
            'on commence par obtenir les contrôles correspondant aux propriétés liées dans le validateur
            Dim relatedEditors As New List(Of PropertyEditor)

            For Each relatedProperty As ObjectProperty In relatedPropertiesValidator.GetRelatedProperties()
                ' Properties without an editor on this control are skipped. If none of them has
                ' one, Validate is not called at all.
                Dim relatedPropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, relatedProperty)

                If relatedPropertyEditor IsNot Nothing Then
                    relatedEditors.Add(relatedPropertyEditor)
                End If
            Next

            'on s'assure d'avoir au moins un contrôle lié au validateur à gérer
            If relatedEditors.Count <> 0 Then
                'on procède à la validation du validateur
                Try
                    ' Failure must be reported by throwing ArgumentException or a derived type,
                    ' and its message becomes the shown error. Any other exception propagates. The
                    ' cast throws if the validator is not IValidatable.
                    CType(relatedPropertiesValidator, IValidatable).Validate()

                    'la valeur du validateur est correcte, on s'assure d'enlever tous les messages d'erreur éventuels
                    For Each relatedEditor In relatedEditors
                        ' This clears a message left by an earlier failed check on these editors.
                        relatedEditor.CustomError = String.Empty
                    Next
                Catch ae As System.ArgumentException
                    'une erreur de validation est survenue, on affiche l'erreur et son message sur tous les éditeurs des propriétées liés
                    For Each relatedEditor In relatedEditors
                        ' The same message goes on every related editor, so the error shows
                        ' whichever field the user looks at.
                        relatedEditor.CustomError = ae.Message
                    Next
                End Try
            End If
        End If
    End Sub
End Class
End Namespace
