Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    ''' <summary>
    ''' Property panel for a light and sunblind module resource. It shows module limitation
    ''' violations as editor errors.
    ''' </summary>
    Public Class ShortStackLightAndSunblindModuleConfiguration
        Inherits PropertyContainerDynamicUI

        Private m_Application As GplApplication

        Public ReadOnly Property Application As GplApplication
            Get
                Return m_Application
            End Get
        End Property

        Public Property Resource As ShortStackLightAndSunblindModuleResourceViewModel
            Get
                Return DirectCast(Me.PropertyContainer, ShortStackLightAndSunblindModuleResourceViewModel)
            End Get
            Set(ByVal value As ShortStackLightAndSunblindModuleResourceViewModel)
                Me.PropertyContainer = value
            End Set
        End Property

        Public Sub New(ByVal application As GplApplication)
            m_Application = application
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

        End Sub

        Protected Overrides Sub ISupportsValidation_Validate()

            'Limitation # 1:  only 1 output resource per Light And Sunblind Module is allowed.
            'Such output resource is automatically created when the App "Primary Light And Sunblind Module" is created
            'This validation is required to let the user know that he is doing something wrong
            Dim macAddressEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(Me,
                                                                                             Resource.Number)
            ' This editor is the one bound to Resource.Number, so the MAC address usage error is
            ' shown on that field. Without the editor, no error is shown.
            If (Nothing IsNot macAddressEditor) Then
                ' The error is cleared first, so a violation that no longer holds stops showing
                ' after the next validation.
                macAddressEditor.CustomError = String.Empty
                Try
                    CType(Resource.ModelResource, ShortStackLightAndSunblindModuleResource).ValidateMacAddressUsage()

                Catch ex As System.Exception
                    ' The model method reports a violation by throwing. The exception message
                    ' becomes the editor error text.
                    macAddressEditor.CustomError = ex.Message
                End Try
            End If

            'Limitation # 2: on Module base can have only one ouput resource of the same type
            'This validation is required to let the user know that he is doing something wrong
            macAddressEditor = ObjectBindingHelper.FindPropertyEditorControl(Me,
                                                                                             Resource.ModuleIdentifier)
            If (Nothing IsNot macAddressEditor) Then
                macAddressEditor.CustomError = String.Empty
                Try
                    CType(Resource.ModelResource, ShortStackLightAndSunblindModuleResource).ValidateOutputResourceUsageLimitation()

                Catch ex As System.Exception
                    macAddressEditor.CustomError = ex.Message
                End Try
            End If

            ' Base validation runs after both custom errors are set, so it sees their current
            ' state.
            MyBase.ISupportsValidation_Validate()
        End Sub

    End Class
End Namespace
