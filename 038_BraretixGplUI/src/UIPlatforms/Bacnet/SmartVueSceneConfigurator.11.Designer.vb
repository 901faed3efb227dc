Namespace UIPlatforms.Bacnet
Partial Class SmartVueSceneConfigurator
    Inherits Win.Controls.ScalableUserControl

    Friend WithEvents btnStringValueFilter As System.Windows.Forms.Button
    Friend WithEvents EnumPropertyEditor8 As Network.Win.EnumPropertyEditor
    Friend WithEvents tpeValueAvailability As Network.Win.TextPropertyEditor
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
    Friend WithEvents Label18 As Win.Controls.Label
    Friend WithEvents gbAllConditions As System.Windows.Forms.GroupBox
    Friend WithEvents dgvAllConditions As System.Windows.Forms.DataGridView
    Friend WithEvents gbAllEnumerations As System.Windows.Forms.GroupBox
    Friend WithEvents dgvAllEnumerations As System.Windows.Forms.DataGridView
    Friend WithEvents MemberValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MemberName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gbAllScenes As System.Windows.Forms.GroupBox
    Friend WithEvents dgvAllScenes As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvIconMembers As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Scene As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Index As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Entries As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ogbSpaceTempProps As Network.Win.ObjectGroupBox
    Friend WithEvents ogbHumidityProps As Network.Win.ObjectGroupBox
    Friend WithEvents ogbSpaceTempAlarms As Network.Win.ObjectGroupBox
    Friend WithEvents SpaceTempAnalogValueAlarmConfigurator As AnalogValueAlarmConfigurator
    Friend WithEvents TextPropertyEditor2 As Network.Win.TextPropertyEditor
    Friend WithEvents SpaceTempUnitProperty As BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor10 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor11 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor12 As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbHumidityAlarms As Network.Win.ObjectGroupBox
    Friend WithEvents HumidityAnalogValueAlarmConfigurator As AnalogValueAlarmConfigurator
    Friend WithEvents TextPropertyEditor7 As Network.Win.TextPropertyEditor
    Friend WithEvents HumidityUnitProperty As BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor15 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor17 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor18 As Network.Win.NumericPropertyEditor
    Friend WithEvents lblAllowNull As System.Windows.Forms.Label
    Friend WithEvents bpeAllowNull As Network.Win.BooleanPropertyEditor
    Friend WithEvents EnumPropertyEditor12 As Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor1 As Network.Win.EnumPropertyEditor
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor18 As Network.Win.BooleanPropertyEditor
    Friend WithEvents epeEditDateTimeRegisters As Network.Win.EnumPropertyEditor
    Friend WithEvents epeEditDateTimeFormats As Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor13 As Network.Win.EnumPropertyEditor
End Class
End Namespace
