Partial Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart6()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeNode1 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeNode8 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeNode3 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim UltraTreeNode4 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override3 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim UltraTreeNode2 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override4 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Override5 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeNode9 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override6 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeNode13 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim UltraTreeNode14 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim UltraTreeNode15 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim UltraTreeNode16 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim UltraTreeNode17 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override7 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeNode10 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override8 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeNode11 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()
        Dim Override9 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Override10 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPSmartVueSceneConfigurator))
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("TreePopup")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddSpecialScene")
        Dim PopupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddCustomScene")
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSubMenu")
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
        Dim PopupMenuTool4 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddRegister")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCondition")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim ButtonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSubMenu")
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCondition")
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddRegister")
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool33 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValueRegister")
        Dim ButtonTool34 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddDelayRegister")
        Dim PopupMenuTool6 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddIconRegister")
        Dim ButtonTool35 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumRegister")
        Dim ButtonTool36 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValidityRegister")
        Dim ButtonTool37 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValueRegister")
        Dim ButtonTool38 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValidityRegister")
        Dim ButtonTool39 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumRegister")
        Dim ButtonTool40 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddDelayRegister")
        Dim PopupMenuTool8 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddSpecialScene")
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool46 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplaySpaceTemp")
        Dim ButtonTool47 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayRelativeHumidity")
        Dim ButtonTool48 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayCO2")
        Dim ButtonTool49 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HardwareInfo")
        Dim ButtonTool50 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustContrast")
        Dim ButtonTool51 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustMotionSensitivity")
        Dim ButtonTool52 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateSpaceTemp")
        Dim ButtonTool53 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateHumidity")
        Dim ButtonTool54 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateCO2")
        Dim ButtonTool55 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditBaudRate")
        Dim ButtonTool56 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditMacAddress")
        Dim ButtonTool57 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSubnetId")
        Dim ButtonTool58 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditDateTime")
        Dim ButtonTool59 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PasswordValidation")
        Dim ButtonTool60 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("WirelessCommissioning")
        Dim ButtonTool61 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditMacAddress")
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayRelativeHumidity")
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplaySpaceTemp")
        Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PasswordValidation")
        Dim ButtonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HardwareInfo")
        Dim PopupMenuTool19 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddCustomScene")
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NormalDisplay")
        Dim ButtonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditValue")
        Dim ButtonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayEditValue")
        Dim ButtonTool41 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ChangeRegister")
        Dim ButtonTool42 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectStringEnumeration")
        Dim ButtonTool43 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectValueEnumeration")
        Dim ButtonTool44 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectGroupEnumeration")
        Dim ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NormalDisplay")
        Dim ButtonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditValue")
        Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayEditValue")
        Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ChangeRegister")
        Dim ButtonTool30 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectStringEnumeration")
        Dim ButtonTool31 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectValueEnumeration")
        Dim ButtonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectGroupEnumeration")
        Dim ButtonTool45 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSubnetId")
        Dim ButtonTool62 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustContrast")
        Dim ButtonTool63 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditBaudRate")
        Dim ButtonTool64 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EcoVueIconRegister")
        Dim PopupMenuTool7 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddIconRegister")
        Dim ButtonTool65 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EcoVueIconRegister")
        Dim ButtonTool66 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OccupancyIconRegister")
        Dim ButtonTool67 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FanSpeedIconRegister")
        Dim ButtonTool68 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TemperatureIconRegister")
        Dim ButtonTool69 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HvacModeIconRegister")
        Dim ButtonTool70 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlarmIconRegister")
        Dim ButtonTool71 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LightIconRegister")
        Dim ButtonTool72 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BlindIconRegister")
        Dim ButtonTool73 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClockIconRegister")
        Dim ButtonTool74 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UnitIconRegister")
        Dim ButtonTool76 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FanSpeedIconRegister")
        Dim ButtonTool77 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HvacModeIconRegister")
        Dim ButtonTool78 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LightIconRegister")
        Dim ButtonTool79 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OccupancyIconRegister")
        Dim ButtonTool80 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TemperatureIconRegister")
        Dim ButtonTool81 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlarmIconRegister")
        Dim ButtonTool82 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BlindIconRegister")
        Dim ButtonTool83 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClockIconRegister")
        Dim ButtonTool85 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UnitIconRegister")
        Dim ButtonTool86 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateSpaceTemp")
        Dim ButtonTool87 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
        Dim ButtonTool88 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditDateTime")
        Dim ButtonTool89 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateHumidity")
        Dim ButtonTool90 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateCO2")
        Dim ButtonTool91 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustMotionSensitivity")
        Dim ButtonTool92 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayCO2")
        Dim ButtonTool93 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("WirelessCommissioning")
        Me.utabDynamicUI.Size = New System.Drawing.Size(559, 464)
        Me.TextPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.TextPropertyEditor6.BackColor = System.Drawing.Color.Transparent
        Me.TextPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.TextPropertyEditor6.EditionBackColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor6.EditionForeColor = System.Drawing.Color.Empty
        Me.TextPropertyEditor6.Location = New System.Drawing.Point(18, 22)
        Me.TextPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.TextPropertyEditor6.MaxLength = 32
        Me.TextPropertyEditor6.Name = "TextPropertyEditor6"
        Me.TextPropertyEditor6.ObjectQuery = "ObjectName"
        Me.TextPropertyEditor6.PropertyName = "Object name:"
        Me.TextPropertyEditor6.Size = New System.Drawing.Size(395, 25)
        Me.TextPropertyEditor6.TabIndex = 61
        Me.BacnetUnitPropertyEditor2.AutoResizePropertyNameInContainer = True
        Me.BacnetUnitPropertyEditor2.BackColor = System.Drawing.Color.Transparent
        Me.BacnetUnitPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.BacnetUnitPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
        Me.BacnetUnitPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
        Me.BacnetUnitPropertyEditor2.Location = New System.Drawing.Point(19, 49)
        Me.BacnetUnitPropertyEditor2.Name = "BacnetUnitPropertyEditor2"
        Me.BacnetUnitPropertyEditor2.ObjectQuery = "ObjectUnit"
        Me.BacnetUnitPropertyEditor2.PropertyName = "Object unit:"
        Me.BacnetUnitPropertyEditor2.Size = New System.Drawing.Size(408, 25)
        Me.BacnetUnitPropertyEditor2.TabIndex = 62
        Me.BacnetUnitPropertyEditor2.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        Me.NumericPropertyEditor6.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor6.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor6.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor6.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor6.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor6.Location = New System.Drawing.Point(18, 104)
        Me.NumericPropertyEditor6.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor6.MaximumValue = 65535.0R
        Me.NumericPropertyEditor6.MinimumValue = 0.0R
        Me.NumericPropertyEditor6.Name = "NumericPropertyEditor6"
        Me.NumericPropertyEditor6.ObjectQuery = "CovPeriod"
        Me.NumericPropertyEditor6.PropertyName = "COV max send time:"
        Me.NumericPropertyEditor6.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor6.TabIndex = 64
        Me.NumericPropertyEditor6.UnitsChangeable = False
        Me.NumericPropertyEditor4.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor4.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor4.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor4.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor4.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor4.Location = New System.Drawing.Point(18, 131)
        Me.NumericPropertyEditor4.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor4.MaximumValue = 3.4028234663852886E+38R
        Me.NumericPropertyEditor4.MinimumValue = -3.4028234663852886E+38R
        Me.NumericPropertyEditor4.Name = "NumericPropertyEditor4"
        Me.NumericPropertyEditor4.ObjectQuery = "CovIncrement"
        Me.NumericPropertyEditor4.PropertyName = "COV increment:"
        Me.NumericPropertyEditor4.RangeVisible = False
        Me.NumericPropertyEditor4.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor4.TabIndex = 65
        Me.NumericPropertyEditor4.UnitsChangeable = False
        Me.NumericPropertyEditor5.AutoResizePropertyNameInContainer = True
        Me.NumericPropertyEditor5.BackColor = System.Drawing.Color.Transparent
        Me.NumericPropertyEditor5.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.NumericPropertyEditor5.EditionBackColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor5.EditionForeColor = System.Drawing.Color.Empty
        Me.NumericPropertyEditor5.Location = New System.Drawing.Point(18, 77)
        Me.NumericPropertyEditor5.Margin = New System.Windows.Forms.Padding(6, 1, 3, 1)
        Me.NumericPropertyEditor5.MaximumValue = 65535.0R
        Me.NumericPropertyEditor5.MinimumValue = 0.0R
        Me.NumericPropertyEditor5.Name = "NumericPropertyEditor5"
        Me.NumericPropertyEditor5.ObjectQuery = "CovMinSendTime"
        Me.NumericPropertyEditor5.PropertyName = "COV min send time:"
        Me.NumericPropertyEditor5.Size = New System.Drawing.Size(395, 25)
        Me.NumericPropertyEditor5.TabIndex = 63
        Me.NumericPropertyEditor5.UnitsChangeable = False
        Me.utwMenu.AllowDrop = True
        Appearance1.FontData.Name = "Tahoma"
        Me.utwMenu.Appearance = Appearance1
        Me.utmMain.SetContextMenuUltra(Me.utwMenu, "TreePopup")
        Me.utwMenu.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.Windows7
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
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.FontData.Name = "Tahoma"
        Override1.NodeAppearance = Appearance2
        UltraTreeNode1.Override = Override1
        UltraTreeNode1.Text = "Scenes"
        UltraTreeNode8.Key = "Conditions"
        UltraTreeNode8.LeftImages.Add(CType(resources.GetObject("UltraTreeNode2.LeftImages"), Object))
        Override2.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance3.FontData.BoldAsString = "True"
        Appearance3.FontData.Name = "Tahoma"
        Override2.NodeAppearance = Appearance3
        UltraTreeNode8.Override = Override2
        UltraTreeNode8.Text = "Conditions"
        UltraTreeNode3.Key = "Registers"
        UltraTreeNode3.LeftImages.Add(CType(resources.GetObject("UltraTreeNode3.LeftImages"), Object))
        UltraTreeNode4.Key = "StandardRegisters"
        UltraTreeNode4.LeftImages.Add(CType(resources.GetObject("UltraTreeNode4.LeftImages"), Object))
        Override3.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        UltraTreeNode4.Override = Override3
        UltraTreeNode4.Text = "Local Values"
        UltraTreeNode2.Key = "SharedRegisters"
        UltraTreeNode2.LeftImages.Add(CType(resources.GetObject("UltraTreeNode5.LeftImages"), Object))
        Override4.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        UltraTreeNode2.Override = Override4
        UltraTreeNode2.Text = "Global Values"
        UltraTreeNode3.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {UltraTreeNode4, UltraTreeNode2})
        Override5.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance4.FontData.BoldAsString = "True"
        Appearance4.FontData.Name = "Tahoma"
        Override5.NodeAppearance = Appearance4
        UltraTreeNode3.Override = Override5
        UltraTreeNode3.Text = "Values"
        UltraTreeNode9.Key = "Enumerations"
        UltraTreeNode9.LeftImages.Add(CType(resources.GetObject("UltraTreeNode6.LeftImages"), Object))
        Override6.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance5.FontData.BoldAsString = "True"
        Appearance5.FontData.Name = "Tahoma"
        Override6.NodeAppearance = Appearance5
        UltraTreeNode9.Override = Override6
        UltraTreeNode9.Text = "Enumerations"
        UltraTreeNode13.Key = "ModuleOptions"
        UltraTreeNode13.LeftImages.Add(CType(resources.GetObject("UltraTreeNode7.LeftImages"), Object))
        UltraTreeNode14.Key = "SpaceTempProps"
        UltraTreeNode14.LeftImages.Add("SpaceTemp.png")
        UltraTreeNode14.Override = Override4
        UltraTreeNode14.Text = "Space Temp"
        UltraTreeNode15.Key = "HumidityProps"
        UltraTreeNode15.LeftImages.Add("Dew.png")
        UltraTreeNode15.Override = Override4
        UltraTreeNode15.Text = "Humidity"
        UltraTreeNode16.Key = "CO2Props"
        UltraTreeNode16.LeftImages.Add("Cloud.png")
        UltraTreeNode16.Override = Override4
        UltraTreeNode16.Text = "CO2"
        UltraTreeNode17.Key = "OccupancyProps"
        UltraTreeNode17.LeftImages.Add("Eye.png")
        UltraTreeNode17.Override = Override4
        UltraTreeNode17.Text = "Motion"
        UltraTreeNode13.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {UltraTreeNode14, UltraTreeNode15, UltraTreeNode16, UltraTreeNode17})
        Override7.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance6.FontData.BoldAsString = "True"
        Override7.NodeAppearance = Appearance6
        UltraTreeNode13.Override = Override7
        UltraTreeNode13.Text = "Options"
        UltraTreeNode10.Key = "SharedOptions"
        UltraTreeNode10.LeftImages.Add(CType(resources.GetObject("UltraTreeNode12.LeftImages"), Object))
        Override8.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance7.FontData.BoldAsString = "True"
        Override8.NodeAppearance = Appearance7
        UltraTreeNode10.Override = Override8
        UltraTreeNode10.Text = "Global Options"
        UltraTreeNode11.Key = "CompilationErrors"
        UltraTreeNode11.LeftImages.Add("ErrorProvider.gif")
        Override9.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance17.FontData.BoldAsString = "True"
        Override9.NodeAppearance = Appearance17
        UltraTreeNode11.Override = Override9
        UltraTreeNode11.Text = "Errors"
        Me.utwMenu.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {UltraTreeNode1, UltraTreeNode8, UltraTreeNode3, UltraTreeNode9, UltraTreeNode13, UltraTreeNode10, UltraTreeNode11})
        Override10.LabelEdit = Infragistics.Win.DefaultableBoolean.[True]
        Override10.SelectionType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag
        Me.utwMenu.Override = Override10
        Me.utwMenu.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        Me.utwMenu.Size = New System.Drawing.Size(211, 464)
        Me.utwMenu.TabIndex = 0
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
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Left"
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 464)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.SettingsKey = "SmartVueSceneConfigurator.utmMain"
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        Appearance8.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        ButtonTool1.SharedPropsInternal.AppearancesSmall.Appearance = Appearance8
        ButtonTool1.SharedPropsInternal.Caption = "Delete"
        Appearance9.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        ButtonTool2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance9
        ButtonTool2.SharedPropsInternal.Caption = "Cut"
        Appearance10.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        ButtonTool3.SharedPropsInternal.AppearancesSmall.Appearance = Appearance10
        ButtonTool3.SharedPropsInternal.Caption = "Copy"
        Appearance11.Image = CType(resources.GetObject("Appearance5.Image"), Object)
        ButtonTool4.SharedPropsInternal.AppearancesSmall.Appearance = Appearance11
        ButtonTool4.SharedPropsInternal.Caption = "Paste"
        PopupMenuTool1.SharedPropsInternal.Caption = "TreePopup"
        ButtonTool10.InstanceProps.IsFirstInGroup = True
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool2, PopupMenuTool5, ButtonTool8, ButtonTool7, PopupMenuTool4, ButtonTool5, ButtonTool10, ButtonTool11, ButtonTool12, ButtonTool6, ButtonTool9})
        Appearance12.Image = CType(resources.GetObject("Appearance6.Image"), Object)
        ButtonTool23.SharedPropsInternal.AppearancesSmall.Appearance = Appearance12
        ButtonTool23.SharedPropsInternal.Caption = "Add Sub Menu"
        Appearance13.Image = CType(resources.GetObject("Appearance7.Image"), Object)
        ButtonTool24.SharedPropsInternal.AppearancesSmall.Appearance = Appearance13
        ButtonTool24.SharedPropsInternal.Caption = "Add New Enumeration"
        Appearance14.Image = CType(resources.GetObject("Appearance8.Image"), Object)
        ButtonTool25.SharedPropsInternal.AppearancesSmall.Appearance = Appearance14
        ButtonTool25.SharedPropsInternal.Caption = "Add New Condition"
        Appearance15.Image = CType(resources.GetObject("Appearance9.Image"), Object)
        PopupMenuTool3.SharedPropsInternal.AppearancesSmall.Appearance = Appearance15
        PopupMenuTool3.SharedPropsInternal.Caption = "Add New Value"
        PopupMenuTool3.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool33, ButtonTool34, PopupMenuTool6, ButtonTool35, ButtonTool36})
        ButtonTool37.SharedPropsInternal.Caption = "Numeric Value"
        ButtonTool38.SharedPropsInternal.Caption = "Enumeration Validity Value"
        ButtonTool39.SharedPropsInternal.Caption = "Enumeration Value"
        ButtonTool40.SharedPropsInternal.Caption = "Delay Value"
        Appearance16.Image = CType(resources.GetObject("Appearance10.Image"), Object)
        PopupMenuTool8.SharedPropsInternal.AppearancesSmall.Appearance = Appearance16
        PopupMenuTool8.SharedPropsInternal.Caption = "Add Scene"
        ButtonTool50.InstanceProps.IsFirstInGroup = True
        ButtonTool61.InstanceProps.IsFirstInGroup = True
        PopupMenuTool8.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool46, ButtonTool47, ButtonTool48, ButtonTool49, ButtonTool50, ButtonTool51, ButtonTool52, ButtonTool53, ButtonTool54, ButtonTool55, ButtonTool56, ButtonTool57, ButtonTool58, ButtonTool59, ButtonTool60, ButtonTool61})
        ButtonTool13.SharedPropsInternal.Caption = "Edit MAC Address"
        ButtonTool14.SharedPropsInternal.Caption = "Display Relative  Humidity"
        ButtonTool15.SharedPropsInternal.Caption = "Display Space Temp"
        ButtonTool16.SharedPropsInternal.Caption = "Password Validation"
        Appearance18.Image = CType(resources.GetObject("Appearance11.Image"), Object)
        ButtonTool17.SharedPropsInternal.AppearancesSmall.Appearance = Appearance18
        ButtonTool17.SharedPropsInternal.Caption = "Rename"
        ButtonTool18.SharedPropsInternal.Caption = "Display Hardware Info"
        Appearance19.Image = CType(resources.GetObject("Appearance12.Image"), Object)
        PopupMenuTool19.SharedPropsInternal.AppearancesSmall.Appearance = Appearance19
        PopupMenuTool19.SharedPropsInternal.Caption = "Add Custom Scene"
        ButtonTool21.InstanceProps.IsFirstInGroup = True
        PopupMenuTool19.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool20, ButtonTool21, ButtonTool22, ButtonTool41, ButtonTool42, ButtonTool43, ButtonTool44})
        ButtonTool26.SharedPropsInternal.Caption = "Normal Display"
        ButtonTool27.SharedPropsInternal.Caption = "Edit Value"
        ButtonTool28.SharedPropsInternal.Caption = "Display and Edit Value"
        ButtonTool29.SharedPropsInternal.Caption = "Change Value"
        ButtonTool30.SharedPropsInternal.Caption = "Select String Enumeration"
        ButtonTool31.SharedPropsInternal.Caption = "Select Value Enumeration"
        ButtonTool32.SharedPropsInternal.Caption = "Select Icon Enumeration"
        ButtonTool45.SharedPropsInternal.Caption = "Edit Subnet ID"
        ButtonTool62.SharedPropsInternal.Caption = "Adjust Contrast"
        ButtonTool63.SharedPropsInternal.Caption = "Edit Baud Rate"
        ButtonTool64.SharedPropsInternal.Caption = "EcoVue Value"
        PopupMenuTool7.SharedPropsInternal.Caption = "Icon Value"
        PopupMenuTool7.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool65, ButtonTool66, ButtonTool67, ButtonTool68, ButtonTool69, ButtonTool70, ButtonTool71, ButtonTool72, ButtonTool73, ButtonTool74})
        ButtonTool76.SharedPropsInternal.Caption = "FanSpeed Value"
        ButtonTool77.SharedPropsInternal.Caption = "HVAC Mode Value"
        ButtonTool78.SharedPropsInternal.Caption = "Light Value"
        ButtonTool79.SharedPropsInternal.Caption = "Occupancy Value"
        ButtonTool80.SharedPropsInternal.Caption = "Temperature Value"
        ButtonTool81.SharedPropsInternal.Caption = "Alarm Value"
        ButtonTool82.SharedPropsInternal.Caption = "Blind Value"
        ButtonTool83.SharedPropsInternal.Caption = "Clock Value"
        ButtonTool85.SharedPropsInternal.Caption = "Unit Value"
        ButtonTool86.SharedPropsInternal.Caption = "Calibrate Space Temp"
        ButtonTool87.SharedPropsInternal.Caption = "Up One Level"
        ButtonTool88.SharedPropsInternal.Caption = "Edit Date or Time"
        ButtonTool89.SharedPropsInternal.Caption = "Calibrate Humidity"
        ButtonTool90.SharedPropsInternal.Caption = "Calibrate CO2"
        ButtonTool91.SharedPropsInternal.Caption = "Adjust Motion Sensitivity"
        ButtonTool92.SharedPropsInternal.Caption = "Display CO2"
        ButtonTool93.SharedPropsInternal.Caption = "Wireless Commissioning"
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool4, PopupMenuTool1, ButtonTool23, ButtonTool24, ButtonTool25, PopupMenuTool3, ButtonTool37, ButtonTool38, ButtonTool39, ButtonTool40, PopupMenuTool8, ButtonTool13, ButtonTool14, ButtonTool15, ButtonTool16, ButtonTool17, ButtonTool18, PopupMenuTool19, ButtonTool26, ButtonTool27, ButtonTool28, ButtonTool29, ButtonTool30, ButtonTool31, ButtonTool32, ButtonTool45, ButtonTool62, ButtonTool63, ButtonTool64, PopupMenuTool7, ButtonTool76, ButtonTool77, ButtonTool78, ButtonTool79, ButtonTool80, ButtonTool81, ButtonTool82, ButtonTool83, ButtonTool85, ButtonTool86, ButtonTool87, ButtonTool88, ButtonTool89, ButtonTool90, ButtonTool91, ButtonTool92, ButtonTool93})
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(778, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Right"
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 464)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Top"
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(778, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 464)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom"
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(778, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.Panel1.Controls.Add(Me.utwMenu)
        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Size = New System.Drawing.Size(211, 464)
        Me.SplitContainer1.SplitterDistance = 337
        Me.SplitContainer1.SplitterWidth = 8
        Me.SplitContainer1.TabIndex = 5
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer1)
        Me.SplitContainer2.Panel1MinSize = 200
        Me.SplitContainer2.Panel2.Controls.Add(Me.utabMain)
        Me.SplitContainer2.Panel2MinSize = 125
        Me.SplitContainer2.Size = New System.Drawing.Size(778, 464)
        Me.SplitContainer2.SplitterDistance = 211
        Me.SplitContainer2.SplitterWidth = 8
        Me.SplitContainer2.TabIndex = 10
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
        Me.utabMain.Controls.Add(Me.utabGeneralOptions)
        Me.utabMain.Controls.Add(Me.utabAllRegisters)
        Me.utabMain.Controls.Add(Me.utabAllConditions)
        Me.utabMain.Controls.Add(Me.utabAllEnumerations)
        Me.utabMain.Controls.Add(Me.utabAllScenes)
        Me.utabMain.Controls.Add(Me.utabDynamicUI)
        Me.utabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utabMain.Location = New System.Drawing.Point(0, 0)
        Me.utabMain.Name = "utabMain"
        Me.utabMain.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utabMain.Size = New System.Drawing.Size(559, 464)
        Me.utabMain.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VistaTabStrip
        Me.utabMain.TabIndex = 0
    End Sub
End Class
