' Form that edits a BACnet manual time sync resource: on load it hands the resource's recipient to
' the recipient control, and validation checks that control before the base checks.
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace UIPlatforms.Bacnet
''' -----------------------------------------------------------------------------
''' <summary>
'''    Manual time sync configuration final view
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ManualTimeSyncConfiguration
    Inherits BacnetResourceConfiguration


#Region " Class Members "

    Private m_Application As GplApplication

#End Region ' Class Members


#Region " Properties "

    Public ReadOnly Property ManualTimeSyncResource As BacnetManualTimeSyncResource
        Get
            ' Narrows the inherited resource to the manual time sync type; a resource of any other
            ' type fails this conversion.
            Return Me.Resource
        End Get
    End Property

#End Region ' Properties


#Region " Event Handlers "
    Private Sub ManualTimeSyncConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        ' Binds the control to the resource's recipient so the recipient is edited in place.
        rcRecipient.Recipient = ManualTimeSyncResource.Recipient
        rcRecipient.Application = Me.Application

        ' Broadcast is allowed as a recipient choice here.
        rcRecipient.EnableBroadcast = True
    End Sub

#End Region


#Region " Validation "


    ''' <summary>
    ''' Runs the base validation only when the recipient control passes.
    ''' </summary>
    Public Overrides Function PerformValidation() As Boolean
        If Not rcRecipient.PerformValidation Then
            Return False
        Else
            Return MyBase.PerformValidation()
        End If

    End Function

#End Region ' Validation

End Class
End Namespace
