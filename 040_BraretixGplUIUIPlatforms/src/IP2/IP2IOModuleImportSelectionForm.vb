' Import selection form for IP2 I/O modules. After the base form's resource columns, it adds two
' text columns bound to the ConfiguredModuleTypeName and DiscoveredModuleTypeName members of each
' import info row, so both type names appear side by side for every module offered for import.
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Network.Win

Namespace IP2
    Public Class IP2IOModuleImportSelectionForm
        Inherits ResourceImportSelectionForm

#Region "Constants"
        Private Const ConfiguredTypeColumnKey As String = "configuredType"
        Private Const DiscoveredTypeColumnKey As String = "discoveredType"
#End Region

#Region "Ctors"
        Public Sub New()
            Me.Width = 850
        End Sub
#End Region

#Region "Resource columns"
        Protected Overrides Sub SetupResourceColumns(ByVal columnDefinitions As ObjectSelectionColumnDefinitionCollection)
            MyBase.SetupResourceColumns(columnDefinitions)

            Dim configuredTypeColumn As New ObjectSelectionColumnDefinition(ConfiguredTypeColumnKey)
            With configuredTypeColumn
                .Text = "Configured Type"
                .PreferedWidth = 120
                ' The column reads the member named by this string on the handler's import info
                ' type, so the string has to stay in step with that member's name.
                .BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(Me.ImportHandler.ImportInfoType, "ConfiguredModuleTypeName"))
            End With
            columnDefinitions.Add(configuredTypeColumn)

            Dim discoveredTypeColumn As New ObjectSelectionColumnDefinition(DiscoveredTypeColumnKey)
            With discoveredTypeColumn
                .Text = "Discovered Type"
                .PreferedWidth = 120
                .BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(Me.ImportHandler.ImportInfoType, "DiscoveredModuleTypeName"))
            End With
            columnDefinitions.Add(discoveredTypeColumn)
        End Sub
#End Region

    End Class
End Namespace
