Namespace UIPlatforms.Bacnet
Partial Class SmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    Friend WithEvents BooleanPropertyEditor17 As Network.Win.BooleanPropertyEditor
    Friend WithEvents Label20 As Label
    Friend WithEvents epeEditDateTimeConditions As Network.Win.EnumPropertyEditor
    Friend WithEvents epeEditDateTimeTextSection As Network.Win.EnumPropertyEditor
    Friend WithEvents Label19 As Label
    Friend WithEvents BooleanPropertyEditor16 As Network.Win.BooleanPropertyEditor
    Friend WithEvents tpeEditDateTimeSceneText As Network.Win.TextPropertyEditor
    Friend WithEvents lblConfigureTimeSyncRecipient As LinkLabel
    Friend WithEvents lblTimeSync As Label
    Friend WithEvents ogbCO2Alarms As Network.Win.ObjectGroupBox
    Friend WithEvents CO2AnalogValueAlarmConfigurator As AnalogValueAlarmConfigurator
    Friend WithEvents ogbCO2Props As Network.Win.ObjectGroupBox
    Friend WithEvents TextPropertyEditor1 As Network.Win.TextPropertyEditor
    Friend WithEvents CO2UnitProperty As BacnetUnitPropertyEditor
    Friend WithEvents NumericPropertyEditor1 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor2 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor3 As Network.Win.NumericPropertyEditor
    Friend WithEvents ogbOccupancyAlarms As Network.Win.ObjectGroupBox
    Friend WithEvents ogbOccupancyProps As Network.Win.ObjectGroupBox
    Friend WithEvents TextPropertyEditor4 As Network.Win.TextPropertyEditor
    Friend WithEvents NumericPropertyEditor7 As Network.Win.NumericPropertyEditor
    Friend WithEvents NumericPropertyEditor9 As Network.Win.NumericPropertyEditor
    Friend WithEvents OccupancyBinaryValueAlarmConfigurator As BinaryValueAlarmConfigurator
    Friend WithEvents epeSmartVueModelType As Network.Win.EnumPropertyEditor
    Private WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Private WithEvents utabMain As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Private WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Private WithEvents utabpScene As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabpSubMenu As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents UltraPopupControlContainer1 As Infragistics.Win.Misc.UltraPopupControlContainer
    Private WithEvents utabFunction As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Private WithEvents UltraTabSharedControlsPage2 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Private WithEvents utabDisplayOrEdit As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabPasswordValidation As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabChangeRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabShowHardwareInfo As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabSelectStringEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabValueRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabEnumerations As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabCompilationErrors As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabConditions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabEnumRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabDelayRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabValidityRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabSelectValueEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabSelectGroupEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabModuleOptions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabGeneralOptions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllRegisters As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllConditions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllEnumerations As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllScenes As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents uTabSpaceTempProps As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents uTabHumidityProps As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabEditDateTime As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents uTabCO2Props As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents uTabOccupancyProps As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
End Class
End Namespace
