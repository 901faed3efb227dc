Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Network.Win

Namespace IP2
    ''' <summary>
    ''' Lists the remote objects found on the devices for import as IP2 network values: beside the
    ''' resource columns, the device and the object type and instance each remote object comes from.
    ''' </summary>
    Public Class IP2NetworkValueRemoteObjectImportSelectionForm
        Inherits ResourceImportSelectionForm

#Region "Constants"
        Private Const DeviceColumnKey As String = "device"
        Private Const DeviceInstanceColumnKey As String = "deviceInstance"
        Private Const ObjectTypeColumnKey As String = "objectType"
        Private Const ObjectInstanceColumnKey As String = "objectInstance"
#End Region

#Region "Ctors"
        Public Sub New()
            ' The form is widened for the four extra columns.
            Me.Width = 1000
        End Sub
#End Region

#Region "Resource columns"
        Protected Overrides Sub SetupResourceColumns(ByVal columnDefinitions As ObjectSelectionColumnDefinitionCollection)
            MyBase.SetupResourceColumns(columnDefinitions)

            ' The members are named by strings: they are the properties of IP2NetworkValueRemoteObjectImportInfo.
            AddMemberColumn(columnDefinitions, DeviceColumnKey, "Device", "DeviceName")
            AddMemberColumn(columnDefinitions, DeviceInstanceColumnKey, "Device Instance", "DeviceInstance")
            AddMemberColumn(columnDefinitions, ObjectTypeColumnKey, "Object Type", "ObjectType")
            AddMemberColumn(columnDefinitions, ObjectInstanceColumnKey, "Object Instance", "ObjectInstance")
        End Sub

        Private Sub AddMemberColumn(ByVal columnDefinitions As ObjectSelectionColumnDefinitionCollection, ByVal key As String, ByVal text As String, ByVal memberName As String)
            Dim column As New ObjectSelectionColumnDefinition(key)
            column.Text = text
            column.PreferedWidth = 120
            column.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(Me.ImportHandler.ImportInfoType, memberName))
            columnDefinitions.Add(column)
        End Sub
#End Region

    End Class
End Namespace
