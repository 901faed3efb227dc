Namespace UIPlatforms.NeuronChip
Partial Public Class SmartSensorModuleConfiguration
    Inherits Braretix.Network.Win.ObjectForm

    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents bfeDisplayFlag0 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeFanSpeedFlag7 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeFanSpeedFlag6 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeFanSpeedFlag5 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeFanSpeedFlag4 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeFanSpeedFlag3 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeFanSpeedFlag2 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_08 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_07 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_06 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_05 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_04 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_03 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_02 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_01 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_00 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents pnlCustom3 As System.Windows.Forms.Panel
    Friend WithEvents veCustomUnits As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veCustomNumberOfDecimals As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents bfeHvacModeFlag2_15 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag2_14 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag2_13 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag2_12 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag2_11 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents gbSpaceTemp As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents veComInputConfigOffset0 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbSetpoint As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bfeComInputConfigSetpointOffset1 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents veComInputConfigMinRange1 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veComInputConfigMaxRange1 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents gbDisplay As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bfeHvacModeFlag1_15 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_14 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_13 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_12 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_11 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_10 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHvacModeFlag1_09 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents veModuleType As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents utcBalancingInterface As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents utpKfactor As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl5 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl6 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents bfeHomePageFlag9 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _SmartSensorModuleConfiguration_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SmartSensorModuleConfiguration_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SmartSensorModuleConfiguration_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SmartSensorModuleConfiguration_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents objFanSpeed As Braretix.Network.Win.ObjectPanel
End Class
End Namespace
