' A dynamic property editor for a light and sunblind module, exposing the base PropertyContainer
' as a typed Resource. Validation runs two model checks and shows any thrown message as a custom
' error on a specific editor, then runs the base validation. Application only holds the instance
' passed to the constructor.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.ViewModel
Imports Braretix.Win
Imports Braretix.Shared.Network
Imports DynamicPropertiesAttribute = Braretix.Gpl.Model.ModelReflection.DynamicPropertiesAttribute
Imports Braretix.Shared.Collections
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Rx.Collections
Imports System.Reactive.Subjects
Imports System.Reactive.Linq
Imports System.Reactive.Disposables
Imports System.Reactive
Imports System.Linq.Expressions
Imports System.ComponentModel

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
Public Class BacnetLightAndSunblindModuleConfiguration
    Inherits PropertyContainerDynamicUI

    Private m_Application As GplApplication

    Public ReadOnly Property Application As GplApplication
        Get
            Return m_Application
        End Get
    End Property

    Public Property Resource As BacnetLightAndSunblindModuleResourceViewModel
        Get
            ' Resource and PropertyContainer are the same object, so the typed view and the base
            ' stay in step.
            Return PropertyContainer
        End Get
        Set
            PropertyContainer = Value
        End Set
    End Property

    Public Sub New(application As GplApplication)
        m_Application = application
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub ISupportsValidation_Validate()

        ' A MAC address usage problem is reported on the editor for the Number property.
        Dim macAddressEditor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(Me, Resource.Number)
        If macAddressEditor IsNot Nothing Then
            ' The old error is cleared first, so a problem the user has fixed no longer shows; a
            ' thrown exception's message becomes the new error.
            macAddressEditor.CustomError = String.Empty
            Try
                CType(Resource.ModelResource, BacnetLightAndSunblindModuleResource).ValidateMacAddressUsage()
            Catch exc As Exception
                macAddressEditor.CustomError = exc.Message
            End Try
        End If

        ' The variable is reused: output usage limit errors attach to the ModuleIdentifier editor.
        ' A check runs only if its editor is found on this control.
        macAddressEditor = ObjectBindingHelper.FindPropertyEditorControl(Me, Resource.ModuleIdentifier)
        If macAddressEditor IsNot Nothing Then
            macAddressEditor.CustomError = String.Empty
            Try
               CType(Resource.ModelResource, BacnetLightAndSunblindModuleResource).ValidateOutputResourceUsageLimitation()
            Catch exc As Exception
                macAddressEditor.CustomError = exc.Message
            End Try
        End If

        MyBase.ISupportsValidation_Validate()
    End Sub

End Class
End Namespace
