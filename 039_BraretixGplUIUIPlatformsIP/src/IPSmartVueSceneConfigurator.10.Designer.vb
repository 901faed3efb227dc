Imports System.ComponentModel
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Controls.ProgrammingEditors
Imports Braretix.Win
Imports Braretix.Win.Helpers

Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    Friend WithEvents epeUnitRegisterSelection As Network.Win.EnumPropertyEditor
    Friend WithEvents npeIconStartBase As Network.Win.NumericPropertyEditor
    Friend WithEvents epeChangeRegisterValueRegisters As Network.Win.EnumPropertyEditor
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor9 As Network.Win.BooleanPropertyEditor
    Friend WithEvents epeChangeRegisterConditions As Network.Win.EnumPropertyEditor
    Friend WithEvents NumericPropertyEditor13 As Network.Win.NumericPropertyEditor
    Friend WithEvents dgvCompilationErrors As System.Windows.Forms.DataGridView
    Friend WithEvents gbAllRegisters As System.Windows.Forms.GroupBox
    Friend WithEvents dgvAllRegisters As System.Windows.Forms.DataGridView
    Friend WithEvents Label18 As Braretix.Win.Controls.Label
    Friend WithEvents gbAllConditions As System.Windows.Forms.GroupBox
    Friend WithEvents dgvAllConditions As System.Windows.Forms.DataGridView
    Friend WithEvents gbAllEnumerations As System.Windows.Forms.GroupBox
    Friend WithEvents dgvAllEnumerations As System.Windows.Forms.DataGridView
    Friend WithEvents MemberValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MemberName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gbAllScenes As System.Windows.Forms.GroupBox
    Friend WithEvents dgvAllScenes As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn5 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As DataGridViewTextBoxColumn
    Friend WithEvents dgvIconMembers As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn8 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents Scene As DataGridViewTextBoxColumn
    Friend WithEvents Description As DataGridViewTextBoxColumn
    Friend WithEvents Index As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As DataGridViewTextBoxColumn
    Friend WithEvents Entries As DataGridViewTextBoxColumn
    Friend WithEvents Column1 As DataGridViewTextBoxColumn
    Friend WithEvents lblAllowNull As System.Windows.Forms.Label
    Friend WithEvents bpeAllowNull As Network.Win.BooleanPropertyEditor
    Friend WithEvents EnumPropertyEditor12 As Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor1 As Network.Win.EnumPropertyEditor
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor18 As Network.Win.BooleanPropertyEditor
    Friend WithEvents epeEditDateTimeRegisters As Network.Win.EnumPropertyEditor
    Friend WithEvents epeEditDateTimeFormats As Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor13 As Network.Win.EnumPropertyEditor
    Friend WithEvents BooleanPropertyEditor17 As Network.Win.BooleanPropertyEditor
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents epeEditDateTimeConditions As Network.Win.EnumPropertyEditor
    Friend WithEvents epeEditDateTimeTextSection As Network.Win.EnumPropertyEditor
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor16 As Network.Win.BooleanPropertyEditor
    Friend WithEvents tpeEditDateTimeSceneText As Network.Win.TextPropertyEditor
    Friend WithEvents lblConfigureTimeSyncRecipient As LinkLabel
    Friend WithEvents lblTimeSync As System.Windows.Forms.Label
    Private WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents utabMain As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Private WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Private WithEvents utabpScene As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
End Class
