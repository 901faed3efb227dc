' Links a SmartSense module to the resource it uses; updating the reference writes that resource's
' index into the module's configuration and saves it.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Platforms.IP.SmartSense
    Public Class IPSmartSenseModuleReferenceInfo
        Inherits ExplicitReferenceInfo

        Public ReadOnly Property SmartSenseModuleResource As SmartSenseModuleResource
            Get
                ' DirectCast throws InvalidCastException if the owner of the reference's source is
                ' not a SmartSenseModuleResource.
                Return DirectCast(Me.From.Owner, SmartSenseModuleResource)
            End Get
        End Property

        Public ReadOnly Property Resource As ResourceUsageInfo
            Get
                Return DirectCast(Me.To, ResourceUsageInfo)
            End Get
        End Property

        Public Sub New(referenceable As IReferenceable, ByVal configResource As SmartSenseConfigurationResource, ByVal deviceResource As SmartSenseModuleResource)
            MyBase.New(referenceable, deviceResource, configResource)
        End Sub

        Protected Overrides Sub Update()
            ' The index is set before Save is called, so the save includes it.
            SmartSenseModuleResource.Configuration.FastSetValue(Me.Resource.Index)
            SmartSenseModuleResource.Configuration.Save()
        End Sub
    End Class

End Namespace
