Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' Configuration panel of a light and sunblind module in the resource tree. It adds model checks for
''' MAC address and output usage, and shows any failure on the related editor.
''' </summary>
Public Class BacnetIPLightAndSunblindModuleConfiguration
    Inherits PropertyContainerDynamicUI

    Private m_Application As GplApplication
    Public ReadOnly Property Application As GplApplication
        Get
            Return m_Application
        End Get
    End Property

    Public ReadOnly Property Resource As Braretix.Gpl.Model.Configuration.IP.BacnetIPLightAndSunblindModuleResource
        Get
            Return PropertyContainer
        End Get
    End Property

    Sub New(application As GplApplication)
        m_Application = application
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If Resource IsNot Nothing Then RemoveHandler Resource.ModuleIdentifier.ValueChanged, AddressOf OnModuleIdentifierChanged
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnPropertyContainerChanged(oldContainer As Braretix.Shared.Properties.IObjectPropertyContainer, newContainer As Braretix.Shared.Properties.IObjectPropertyContainer)
        MyBase.OnPropertyContainerChanged(oldContainer, newContainer)
        If oldContainer IsNot Nothing Then RemoveHandler CType(oldContainer, Braretix.Gpl.Model.Configuration.IP.BacnetIPLightAndSunblindModuleResource).ModuleIdentifier.ValueChanged, AddressOf OnModuleIdentifierChanged
        If newContainer IsNot Nothing Then AddHandler CType(newContainer, Braretix.Gpl.Model.Configuration.IP.BacnetIPLightAndSunblindModuleResource).ModuleIdentifier.ValueChanged, AddressOf OnModuleIdentifierChanged
    End Sub

    ''' <summary>
    ''' The module type decides which properties show (the address among them), so the editors are
    ''' built again once the change is over.
    ''' </summary>
    Private Sub OnModuleIdentifierChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        BuildUIAsync()
    End Sub

    Protected Overrides Sub ISupportsValidation_Validate()
        ' The MAC address check reports on the Number editor, the output usage check on the
        ' ModuleIdentifier editor. A check whose editor is not on this page is skipped.
        Dim editor As Braretix.Network.Win.PropertyEditor = Braretix.Network.Win.ObjectBindingHelper.FindPropertyEditorControl(Me, Resource.Number)
        If editor IsNot Nothing Then
            editor.CustomError = String.Empty
            Try
                Resource.ValidateMacAddressUsage()
            Catch exc As Exception
                editor.CustomError = exc.Message
            End Try
        End If

        editor = Braretix.Network.Win.ObjectBindingHelper.FindPropertyEditorControl(Me, Resource.ModuleIdentifier)
        If editor IsNot Nothing Then
            editor.CustomError = String.Empty
            Try
                Resource.ValidateOutputResourceUsageLimitation()
            Catch exc As Exception
                editor.CustomError = exc.Message
            End Try
        End If

        ' Base validation runs after the custom errors are set.
        MyBase.ISupportsValidation_Validate()
    End Sub
End Class
