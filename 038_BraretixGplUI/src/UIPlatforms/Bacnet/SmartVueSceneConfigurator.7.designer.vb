Namespace UIPlatforms.Bacnet
    Partial Public Class SmartVueSceneConfigurator
        Inherits Braretix.Win.Controls.ScalableUserControl

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <DebuggerStepThrough()>
        Private Sub InitializeComponentPart7()
            Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim UltraTreeNode1 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim UltraTreeNode2 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim Override3 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim UltraTreeNode3 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim UltraTreeNode4 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim Override5 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim UltraTreeNode5 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim Override4 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim UltraTreeNode6 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim Override7 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim UltraTreeNode7 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim Override6 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim UltraTreeNode8 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
            Dim Override8 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim Override9 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
            Dim ButtonTool34 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
            Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmartVueSceneConfigurator))
            Dim ButtonTool35 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
            Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool36 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
            Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool37 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
            Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("TreePopup")
            Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddSpecialScene")
            Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddCustomScene")
            Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSubMenu")
            Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
            Dim PopupMenuTool4 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddRegister")
            Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCondition")
            Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
            Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
            Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
            Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
            Dim ButtonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
            Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSubMenu")
            Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
            Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCondition")
            Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim PopupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddRegister")
            Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValueRegister")
            Dim ButtonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddDelayRegister")
            Dim PopupMenuTool6 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddIconRegister")
            Dim ButtonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumRegister")
            Dim ButtonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValidityRegister")
            Dim ButtonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValueRegister")
            Dim ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValidityRegister")
            Dim ButtonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumRegister")
            Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddDelayRegister")
            Dim PopupMenuTool7 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddSpecialScene")
            Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplaySpaceTemp")
            Dim ButtonTool30 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayRelativeHumidity")
            Dim ButtonTool31 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayCO2")
            Dim ButtonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HardwareInfo")
            Dim ButtonTool33 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustContrast")
            Dim ButtonTool38 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustMotionSensitivity")
            Dim ButtonTool39 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateSpaceTemp")
            Dim ButtonTool40 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateHumidity")
            Dim ButtonTool41 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateCO2")
            Dim ButtonTool42 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditBaudRate")
            Dim ButtonTool43 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditMacAddress")
            Dim ButtonTool44 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSubnetId")
            Dim ButtonTool45 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditDateTime")
            Dim ButtonTool46 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PasswordValidation")
            Dim ButtonTool47 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("WirelessCommissioning")
            Dim ButtonTool48 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
            Dim ButtonTool49 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditMacAddress")
            Dim ButtonTool50 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayRelativeHumidity")
            Dim ButtonTool51 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplaySpaceTemp")
            Dim ButtonTool52 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PasswordValidation")
            Dim ButtonTool53 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
            Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool54 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HardwareInfo")
            Dim PopupMenuTool8 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddCustomScene")
            Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
            Dim ButtonTool55 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NormalDisplay")
            Dim ButtonTool56 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditValue")
            Dim ButtonTool57 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayEditValue")
            Dim ButtonTool58 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ChangeRegister")
            Dim ButtonTool59 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectStringEnumeration")
            Dim ButtonTool60 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectValueEnumeration")
            Dim ButtonTool61 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectGroupEnumeration")
            Dim ButtonTool62 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NormalDisplay")
            Dim ButtonTool63 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditValue")
            Dim ButtonTool64 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayEditValue")
            Dim ButtonTool65 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ChangeRegister")
            Dim ButtonTool66 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectStringEnumeration")
            Dim ButtonTool67 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectValueEnumeration")
            Dim ButtonTool68 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectGroupEnumeration")
            Dim ButtonTool69 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSubnetId")
            Dim ButtonTool70 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustContrast")
            Dim ButtonTool71 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditBaudRate")
            Dim ButtonTool72 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EcoVueIconRegister")
            Dim PopupMenuTool9 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddIconRegister")
            Dim ButtonTool73 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EcoVueIconRegister")
            Dim ButtonTool74 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OccupancyIconRegister")
            Dim ButtonTool75 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FanSpeedIconRegister")
            Dim ButtonTool76 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TemperatureIconRegister")
            Dim ButtonTool77 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HvacModeIconRegister")
            Dim ButtonTool78 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlarmIconRegister")
            Dim ButtonTool79 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LightIconRegister")
            Dim ButtonTool80 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BlindIconRegister")
            Dim ButtonTool81 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClockIconRegister")
            Dim ButtonTool82 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UnitIconRegister")
            Dim ButtonTool83 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FanSpeedIconRegister")
            Dim ButtonTool84 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HvacModeIconRegister")
            Dim ButtonTool85 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LightIconRegister")
            Dim ButtonTool86 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OccupancyIconRegister")
            Dim ButtonTool87 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TemperatureIconRegister")
            Dim ButtonTool88 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlarmIconRegister")
            Dim ButtonTool89 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BlindIconRegister")
            Dim ButtonTool90 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClockIconRegister")
            Dim ButtonTool91 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UnitIconRegister")
            Dim ButtonTool92 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateSpaceTemp")
            Dim ButtonTool93 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
            Dim ButtonTool94 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditDateTime")
            Dim ButtonTool95 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateHumidity")
            Dim ButtonTool96 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateCO2")
            Dim ButtonTool97 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustMotionSensitivity")
            Dim ButtonTool98 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayCO2")
            Dim ButtonTool99 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("WirelessCommissioning")
            Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab9 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab10 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab11 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab12 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab13 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab14 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab15 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab16 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab17 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab18 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            Dim UltraTab19 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
            '
            'NumericPropertyEditor4
            '
            Me.NumericPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            Me.NumericPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
            Me.NumericPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
            Me.NumericPropertyEditor4.Location = New System.Drawing.Point(18, 131)
            Me.NumericPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
            Me.NumericPropertyEditor4.MaximumValue = 3.4028234663852886E+38R
            Me.NumericPropertyEditor4.MinimumValue = -3.4028234663852886E+38R
            Me.NumericPropertyEditor4.Name = "NumericPropertyEditor4"
            Me.NumericPropertyEditor4.ObjectQuery = "ModuleObjects/Elements(1)/CovIncrement"
            Me.NumericPropertyEditor4.PropertyName = "COV increment:"
            Me.NumericPropertyEditor4.RangeVisible = False
            Me.NumericPropertyEditor4.Size = New System.Drawing.Size(395, 25)
            Me.NumericPropertyEditor4.TabIndex = 65
            Me.NumericPropertyEditor4.UnitsChangeable = False
            '
            'NumericPropertyEditor5
            '
            Me.NumericPropertyEditor5.AutoResizePropertyNameInContainer = True
            Me.NumericPropertyEditor5.BackColor = System.Drawing.Color.Transparent
            Me.NumericPropertyEditor5.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
            Me.NumericPropertyEditor5.EditionBackColor = System.Drawing.Color.Empty
            Me.NumericPropertyEditor5.EditionForeColor = System.Drawing.Color.Empty
            Me.NumericPropertyEditor5.Location = New System.Drawing.Point(18, 77)
            Me.NumericPropertyEditor5.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
            Me.NumericPropertyEditor5.MaximumValue = 65535.0R
            Me.NumericPropertyEditor5.MinimumValue = 0R
            Me.NumericPropertyEditor5.Name = "NumericPropertyEditor5"
            Me.NumericPropertyEditor5.ObjectQuery = "ModuleObjects/Elements(1)/CovMinSendTime"
            Me.NumericPropertyEditor5.PropertyName = "COV min send time:"
            Me.NumericPropertyEditor5.Size = New System.Drawing.Size(395, 25)
            Me.NumericPropertyEditor5.TabIndex = 63
            Me.NumericPropertyEditor5.UnitsChangeable = False
            '
            'utwMenu
            '
            Me.utwMenu.AllowDrop = True
            Appearance1.FontData.Name = "Tahoma"
            Me.utwMenu.Appearance = Appearance1
            Me.utmMain.SetContextMenuUltra(Me.utwMenu, "TreePopup")
            Me.utwMenu.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
            Me.utwMenu.Dock = System.Windows.Forms.DockStyle.Fill
            Me.utwMenu.HideSelection = False
            Me.utwMenu.ImageList = Me.imglstNodes
            Me.utwMenu.ImageTransparentColor = System.Drawing.Color.Transparent
            Me.utwMenu.Location = New System.Drawing.Point(0, 0)
            Me.utwMenu.Name = "utwMenu"
            Me.utwMenu.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
            UltraTreeNode1.Key = "Scenes"
            UltraTreeNode1.LeftImages.Add("FullScreenHS.png")
            Override1.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            Appearance3.FontData.BoldAsString = "True"
            Appearance3.FontData.Name = "Tahoma"
            Override1.NodeAppearance = Appearance3
            UltraTreeNode1.Override = Override1
            UltraTreeNode1.Text = "Scenes"
            UltraTreeNode2.Key = "Conditions"
            UltraTreeNode2.LeftImages.Add(CType(resources.GetObject("UltraTreeNode2.LeftImages"), Object))
            Override3.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            Appearance5.FontData.BoldAsString = "True"
            Appearance5.FontData.Name = "Tahoma"
            Override3.NodeAppearance = Appearance5
            UltraTreeNode2.Override = Override3
            UltraTreeNode2.Text = "Conditions"
            UltraTreeNode3.Key = "Registers"
            UltraTreeNode3.LeftImages.Add(CType(resources.GetObject("UltraTreeNode3.LeftImages"), Object))
            UltraTreeNode4.Key = "StandardRegisters"
            UltraTreeNode4.LeftImages.Add(CType(resources.GetObject("UltraTreeNode4.LeftImages"), Object))
            Override5.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            UltraTreeNode4.Override = Override5
            UltraTreeNode4.Text = "Local Values"
            UltraTreeNode5.Key = "SharedRegisters"
            UltraTreeNode5.LeftImages.Add(CType(resources.GetObject("UltraTreeNode5.LeftImages"), Object))
            Override4.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            UltraTreeNode5.Override = Override4
            UltraTreeNode5.Text = "Global Values"
            UltraTreeNode3.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {UltraTreeNode4, UltraTreeNode5})
            Override2.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            Appearance7.FontData.BoldAsString = "True"
            Appearance7.FontData.Name = "Tahoma"
            Override2.NodeAppearance = Appearance7
            UltraTreeNode3.Override = Override2
            UltraTreeNode3.Text = "Values"
            UltraTreeNode6.Key = "Enumerations"
            UltraTreeNode6.LeftImages.Add(CType(resources.GetObject("UltraTreeNode6.LeftImages"), Object))
            Override7.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            Appearance9.FontData.BoldAsString = "True"
            Appearance9.FontData.Name = "Tahoma"
            Override7.NodeAppearance = Appearance9
            UltraTreeNode6.Override = Override7
            UltraTreeNode6.Text = "Enumerations"
            UltraTreeNode7.Key = "SharedOptions"
            UltraTreeNode7.LeftImages.Add(CType(resources.GetObject("UltraTreeNode12.LeftImages"), Object))
            Override6.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            Appearance8.FontData.BoldAsString = "True"
            Override6.NodeAppearance = Appearance8
            UltraTreeNode7.Override = Override6
            UltraTreeNode7.Text = "Global Options"
            UltraTreeNode8.Key = "CompilationErrors"
            UltraTreeNode8.LeftImages.Add("ErrorProvider.gif")
            Override8.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
            Appearance4.FontData.BoldAsString = "True"
            Override8.NodeAppearance = Appearance4
            UltraTreeNode8.Override = Override8
            UltraTreeNode8.Text = "Errors"
            Me.utwMenu.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {UltraTreeNode1, UltraTreeNode2, UltraTreeNode3, UltraTreeNode6, UltraTreeNode7, UltraTreeNode8})
            Override9.LabelEdit = Infragistics.Win.DefaultableBoolean.[True]
            Override9.SelectionType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag
            Me.utwMenu.Override = Override9
            Me.utwMenu.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
            Me.utwMenu.Size = New System.Drawing.Size(211, 464)
            Me.utwMenu.TabIndex = 0
            '
            'imglstNodes
            '
            Me.imglstNodes.ImageStream = CType(resources.GetObject("imglstNodes.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglstNodes.TransparentColor = System.Drawing.Color.Transparent
            Me.imglstNodes.Images.SetKeyName(0, "FullScreenHS.png")
            Me.imglstNodes.Images.SetKeyName(1, "openHS.png")
            Me.imglstNodes.Images.SetKeyName(2, "OrganizerHS.png")
            Me.imglstNodes.Images.SetKeyName(3, "List_BulletsHS.png")
            Me.imglstNodes.Images.SetKeyName(4, "RepeatHS.png")
            Me.imglstNodes.Images.SetKeyName(5, "SmartVue QuickEdit.png")
            Me.imglstNodes.Images.SetKeyName(6, "LegendHS.png")
            Me.imglstNodes.Images.SetKeyName(7, "OrgChartHS.png")
            Me.imglstNodes.Images.SetKeyName(8, "HtmlBalanceBracesHS.png")
            Me.imglstNodes.Images.SetKeyName(9, "ErrorProvider.gif")
            Me.imglstNodes.Images.SetKeyName(10, "SpaceTemp.png")
            Me.imglstNodes.Images.SetKeyName(11, "Dew.png")
            Me.imglstNodes.Images.SetKeyName(12, "Cloud.png")
            Me.imglstNodes.Images.SetKeyName(13, "Eye.png")
            '
            '_SmartVueSceneConfigurator_Toolbars_Dock_Area_Left
            '
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Left"
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 464)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
            '
            'utmMain
            '
            Me.utmMain.DesignerFlags = 1
            Me.utmMain.DockWithinContainer = Me
            Me.utmMain.SettingsKey = "SmartVueSceneConfigurator.utmMain"
            Me.utmMain.ShowFullMenusDelay = 500
            Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
            Appearance2.Image = CType(resources.GetObject("Appearance2.Image"), Object)
            ButtonTool34.SharedPropsInternal.AppearancesSmall.Appearance = Appearance2
            ButtonTool34.SharedPropsInternal.Caption = "Delete"
            Appearance10.Image = CType(resources.GetObject("Appearance3.Image"), Object)
            ButtonTool35.SharedPropsInternal.AppearancesSmall.Appearance = Appearance10
            ButtonTool35.SharedPropsInternal.Caption = "Cut"
            Appearance11.Image = CType(resources.GetObject("Appearance4.Image"), Object)
            ButtonTool36.SharedPropsInternal.AppearancesSmall.Appearance = Appearance11
            ButtonTool36.SharedPropsInternal.Caption = "Copy"
            Appearance12.Image = CType(resources.GetObject("Appearance5.Image"), Object)
            ButtonTool37.SharedPropsInternal.AppearancesSmall.Appearance = Appearance12
            ButtonTool37.SharedPropsInternal.Caption = "Paste"
            PopupMenuTool1.SharedPropsInternal.Caption = "TreePopup"
            ButtonTool13.InstanceProps.IsFirstInGroup = True
            PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool2, PopupMenuTool3, ButtonTool10, ButtonTool11, PopupMenuTool4, ButtonTool12, ButtonTool13, ButtonTool14, ButtonTool15, ButtonTool16, ButtonTool17})
            Appearance13.Image = CType(resources.GetObject("Appearance6.Image"), Object)
            ButtonTool18.SharedPropsInternal.AppearancesSmall.Appearance = Appearance13
            ButtonTool18.SharedPropsInternal.Caption = "Add Sub Menu"
            Appearance14.Image = CType(resources.GetObject("Appearance7.Image"), Object)
            ButtonTool19.SharedPropsInternal.AppearancesSmall.Appearance = Appearance14
            ButtonTool19.SharedPropsInternal.Caption = "Add New Enumeration"
            Appearance15.Image = CType(resources.GetObject("Appearance8.Image"), Object)
            ButtonTool20.SharedPropsInternal.AppearancesSmall.Appearance = Appearance15
            ButtonTool20.SharedPropsInternal.Caption = "Add New Condition"
            Appearance16.Image = CType(resources.GetObject("Appearance9.Image"), Object)
            PopupMenuTool5.SharedPropsInternal.AppearancesSmall.Appearance = Appearance16
            PopupMenuTool5.SharedPropsInternal.Caption = "Add New Value"
            PopupMenuTool5.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool21, ButtonTool22, PopupMenuTool6, ButtonTool23, ButtonTool24})
            ButtonTool25.SharedPropsInternal.Caption = "Numeric Value"
            ButtonTool26.SharedPropsInternal.Caption = "Enumeration Validity Value"
            ButtonTool27.SharedPropsInternal.Caption = "Enumeration Value"
            ButtonTool28.SharedPropsInternal.Caption = "Delay Value"
            Appearance17.Image = CType(resources.GetObject("Appearance10.Image"), Object)
            PopupMenuTool7.SharedPropsInternal.AppearancesSmall.Appearance = Appearance17
            PopupMenuTool7.SharedPropsInternal.Caption = "Add Scene"
            ButtonTool33.InstanceProps.IsFirstInGroup = True
            ButtonTool48.InstanceProps.IsFirstInGroup = True
            PopupMenuTool7.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool29, ButtonTool30, ButtonTool31, ButtonTool32, ButtonTool33, ButtonTool38, ButtonTool39, ButtonTool40, ButtonTool41, ButtonTool42, ButtonTool43, ButtonTool44, ButtonTool45, ButtonTool46, ButtonTool47, ButtonTool48})
            ButtonTool49.SharedPropsInternal.Caption = "Edit MAC Address"
            ButtonTool50.SharedPropsInternal.Caption = "Display Relative  Humidity"
            ButtonTool51.SharedPropsInternal.Caption = "Display Space Temp"
            ButtonTool52.SharedPropsInternal.Caption = "Password Validation"
            Appearance18.Image = CType(resources.GetObject("Appearance11.Image"), Object)
            ButtonTool53.SharedPropsInternal.AppearancesSmall.Appearance = Appearance18
            ButtonTool53.SharedPropsInternal.Caption = "Rename"
            ButtonTool54.SharedPropsInternal.Caption = "Display Hardware Info"
            Appearance19.Image = CType(resources.GetObject("Appearance12.Image"), Object)
            PopupMenuTool8.SharedPropsInternal.AppearancesSmall.Appearance = Appearance19
            PopupMenuTool8.SharedPropsInternal.Caption = "Add Custom Scene"
            ButtonTool56.InstanceProps.IsFirstInGroup = True
            PopupMenuTool8.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool55, ButtonTool56, ButtonTool57, ButtonTool58, ButtonTool59, ButtonTool60, ButtonTool61})
            ButtonTool62.SharedPropsInternal.Caption = "Normal Display"
            ButtonTool63.SharedPropsInternal.Caption = "Edit Value"
            ButtonTool64.SharedPropsInternal.Caption = "Display and Edit Value"
            ButtonTool65.SharedPropsInternal.Caption = "Change Value"
            ButtonTool66.SharedPropsInternal.Caption = "Select String Enumeration"
            ButtonTool67.SharedPropsInternal.Caption = "Select Value Enumeration"
            ButtonTool68.SharedPropsInternal.Caption = "Select Icon Enumeration"
            ButtonTool69.SharedPropsInternal.Caption = "Edit Subnet ID"
            ButtonTool70.SharedPropsInternal.Caption = "Adjust Contrast"
            ButtonTool71.SharedPropsInternal.Caption = "Edit Baud Rate"
            ButtonTool72.SharedPropsInternal.Caption = "EcoVue Value"
            PopupMenuTool9.SharedPropsInternal.Caption = "Icon Value"
            PopupMenuTool9.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool73, ButtonTool74, ButtonTool75, ButtonTool76, ButtonTool77, ButtonTool78, ButtonTool79, ButtonTool80, ButtonTool81, ButtonTool82})
            ButtonTool83.SharedPropsInternal.Caption = "FanSpeed Value"
            ButtonTool84.SharedPropsInternal.Caption = "HVAC Mode Value"
            ButtonTool85.SharedPropsInternal.Caption = "Light Value"
            ButtonTool86.SharedPropsInternal.Caption = "Occupancy Value"
            ButtonTool87.SharedPropsInternal.Caption = "Temperature Value"
            ButtonTool88.SharedPropsInternal.Caption = "Alarm Value"
            ButtonTool89.SharedPropsInternal.Caption = "Blind Value"
            ButtonTool90.SharedPropsInternal.Caption = "Clock Value"
            ButtonTool91.SharedPropsInternal.Caption = "Unit Value"
            ButtonTool92.SharedPropsInternal.Caption = "Calibrate Space Temp"
            ButtonTool93.SharedPropsInternal.Caption = "Up One Level"
            ButtonTool94.SharedPropsInternal.Caption = "Edit Date or Time"
            ButtonTool95.SharedPropsInternal.Caption = "Calibrate Humidity"
            ButtonTool96.SharedPropsInternal.Caption = "Calibrate CO2"
            ButtonTool97.SharedPropsInternal.Caption = "Adjust Motion Sensitivity"
            ButtonTool98.SharedPropsInternal.Caption = "Display CO2"
            ButtonTool99.SharedPropsInternal.Caption = "Wireless Commissioning"
            Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool34, ButtonTool35, ButtonTool36, ButtonTool37, PopupMenuTool1, ButtonTool18, ButtonTool19, ButtonTool20, PopupMenuTool5, ButtonTool25, ButtonTool26, ButtonTool27, ButtonTool28, PopupMenuTool7, ButtonTool49, ButtonTool50, ButtonTool51, ButtonTool52, ButtonTool53, ButtonTool54, PopupMenuTool8, ButtonTool62, ButtonTool63, ButtonTool64, ButtonTool65, ButtonTool66, ButtonTool67, ButtonTool68, ButtonTool69, ButtonTool70, ButtonTool71, ButtonTool72, PopupMenuTool9, ButtonTool83, ButtonTool84, ButtonTool85, ButtonTool86, ButtonTool87, ButtonTool88, ButtonTool89, ButtonTool90, ButtonTool91, ButtonTool92, ButtonTool93, ButtonTool94, ButtonTool95, ButtonTool96, ButtonTool97, ButtonTool98, ButtonTool99})
            '
            '_SmartVueSceneConfigurator_Toolbars_Dock_Area_Right
            '
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(778, 0)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Right"
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 464)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
            '
            '_SmartVueSceneConfigurator_Toolbars_Dock_Area_Top
            '
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Top"
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(778, 0)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
            '
            '_SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom
            '
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 464)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom"
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(778, 0)
            Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
            '
            'SplitContainer1
            '
            Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
            Me.SplitContainer1.Name = "SplitContainer1"
            Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
            '
            'SplitContainer1.Panel1
            '
            Me.SplitContainer1.Panel1.Controls.Add(Me.utwMenu)
            Me.SplitContainer1.Panel2Collapsed = True
            Me.SplitContainer1.Size = New System.Drawing.Size(211, 464)
            Me.SplitContainer1.SplitterDistance = 337
            Me.SplitContainer1.SplitterWidth = 8
            Me.SplitContainer1.TabIndex = 5
            '
            'SplitContainer2
            '
            Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
            Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
            Me.SplitContainer2.Name = "SplitContainer2"
            '
            'SplitContainer2.Panel1
            '
            Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer1)
            Me.SplitContainer2.Panel1MinSize = 200
            '
            'SplitContainer2.Panel2
            '
            Me.SplitContainer2.Panel2.Controls.Add(Me.utabMain)
            Me.SplitContainer2.Panel2MinSize = 125
            Me.SplitContainer2.Size = New System.Drawing.Size(778, 464)
            Me.SplitContainer2.SplitterDistance = 211
            Me.SplitContainer2.SplitterWidth = 8
            Me.SplitContainer2.TabIndex = 10
            '
            'utabMain
            '
            Me.utabMain.Controls.Add(Me.UltraTabSharedControlsPage1)
            Me.utabMain.Controls.Add(Me.utabpScene)
            Me.utabMain.Controls.Add(Me.utabpSubMenu)
            Me.utabMain.Controls.Add(Me.utabValueRegister)
            Me.utabMain.Controls.Add(Me.utabEnumerations)
            Me.utabMain.Controls.Add(Me.utabCompilationErrors)
            Me.utabMain.Controls.Add(Me.utabConditions)
            Me.utabMain.Controls.Add(Me.utabEnumRegister)
            Me.utabMain.Controls.Add(Me.utabDelayRegister)
            Me.utabMain.Controls.Add(Me.utabValidityRegister)
            Me.utabMain.Controls.Add(Me.utabModuleOptions)
            Me.utabMain.Controls.Add(Me.utabGeneralOptions)
            Me.utabMain.Controls.Add(Me.utabAllRegisters)
            Me.utabMain.Controls.Add(Me.utabAllConditions)
            Me.utabMain.Controls.Add(Me.utabAllEnumerations)
            Me.utabMain.Controls.Add(Me.utabAllScenes)
            Me.utabMain.Controls.Add(Me.uTabSpaceTempProps)
            Me.utabMain.Controls.Add(Me.uTabHumidityProps)
            Me.utabMain.Controls.Add(Me.uTabCO2Props)
            Me.utabMain.Controls.Add(Me.uTabOccupancyProps)
            Me.utabMain.Dock = System.Windows.Forms.DockStyle.Fill
            Me.utabMain.Location = New System.Drawing.Point(0, 0)
            Me.utabMain.Name = "utabMain"
            Me.utabMain.SharedControlsPage = Me.UltraTabSharedControlsPage1
            Me.utabMain.Size = New System.Drawing.Size(559, 464)
            Me.utabMain.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Wizard
            Me.utabMain.TabIndex = 0
            UltraTab1.TabPage = Me.utabpScene
            UltraTab1.Text = "tab1"
            UltraTab2.TabPage = Me.utabpSubMenu
            UltraTab2.Text = "tab2"
            UltraTab4.TabPage = Me.utabValueRegister
            UltraTab4.Text = "tab4"
            UltraTab5.TabPage = Me.utabEnumerations
            UltraTab5.Text = "tab5"
            UltraTab6.TabPage = Me.utabCompilationErrors
            UltraTab6.Text = "tab6"
            UltraTab7.TabPage = Me.utabConditions
            UltraTab7.Text = "tab7"
            UltraTab8.TabPage = Me.utabEnumRegister
            UltraTab8.Text = "tab8"
            UltraTab9.TabPage = Me.utabDelayRegister
            UltraTab9.Text = "tab9"
            UltraTab10.TabPage = Me.utabValidityRegister
            UltraTab10.Text = "tab10"
            UltraTab11.TabPage = Me.utabModuleOptions
            UltraTab11.Text = "tab11"
            UltraTab12.TabPage = Me.utabGeneralOptions
            UltraTab12.Text = "tab12"
            UltraTab3.TabPage = Me.utabAllRegisters
            UltraTab3.Text = "tab3"
            UltraTab13.TabPage = Me.utabAllConditions
            UltraTab13.Text = "tab13"
            UltraTab14.TabPage = Me.utabAllEnumerations
            UltraTab14.Text = "tab14"
            UltraTab15.TabPage = Me.utabAllScenes
            UltraTab15.Text = "tab15"
            UltraTab16.TabPage = Me.uTabSpaceTempProps
            UltraTab16.Text = "tab16"
            UltraTab17.TabPage = Me.uTabHumidityProps
            UltraTab17.Text = "tab17"
            UltraTab18.TabPage = Me.uTabCO2Props
            UltraTab18.Text = "tab18"
            UltraTab19.TabPage = Me.uTabOccupancyProps
            UltraTab19.Text = "tab19"
            Me.utabMain.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab4, UltraTab5, UltraTab6, UltraTab7, UltraTab8, UltraTab9, UltraTab10, UltraTab11, UltraTab12, UltraTab3, UltraTab13, UltraTab14, UltraTab15, UltraTab16, UltraTab17, UltraTab18, UltraTab19})
            '
            'UltraTabSharedControlsPage1
            '
            Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
            Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"

        End Sub
    End Class
End Namespace
