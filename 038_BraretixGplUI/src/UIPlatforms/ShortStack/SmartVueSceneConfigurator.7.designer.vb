Namespace UIPlatforms.ShortStack
Partial Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents utwMenu As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents utabMain As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utabpScene As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents imglstFanSpeed As System.Windows.Forms.ImageList
    Friend WithEvents imglstGreenLevel As System.Windows.Forms.ImageList
    Friend WithEvents imglstHvac As System.Windows.Forms.ImageList
    Friend WithEvents imglstOccupancy As System.Windows.Forms.ImageList
    Friend WithEvents imglstTemp As System.Windows.Forms.ImageList
    Friend WithEvents imglstUnits As System.Windows.Forms.ImageList
    Friend WithEvents imglstSmartOthers As System.Windows.Forms.ImageList
    Friend WithEvents utabpSubMenu As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraPopupControlContainer1 As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents utabFunction As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage2 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utabDisplayOrEdit As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabPasswordValidation As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabChangeRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabShowHardwareInfo As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabSelectStringEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabValueRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabEnumerations As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabCompilationErrors As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents gbErrorList As System.Windows.Forms.GroupBox
    Friend WithEvents utabConditions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ogbConditions As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents ogbValueRegister As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeDefault As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents utabEnumRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ogbEnumRegister As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents utabDelayRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ogbDelayRegister As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents utabValidityRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ogbValidityRegister As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bpeDisplay As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ogbEnumeration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents dgvEnumMembers As System.Windows.Forms.DataGridView
    Friend WithEvents ogbSceneParameters As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents lblBlinkTextSection As System.Windows.Forms.Label
    Friend WithEvents bpeBlinkValue As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents bpeBlinkText As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ogbSceneMenu As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents utabSelectValueEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utabSelectGroupEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tpeEditSceneText As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents tpeEditedSceneText As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents tpeSelectValueText As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents tpeSelectIconRegisterText As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents utabModuleOptions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ogbModuleOptions As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeModuleMacAddress As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents TextPropertyEditor5 As Braretix.Network.Win.TextPropertyEditor
End Class
End Namespace
