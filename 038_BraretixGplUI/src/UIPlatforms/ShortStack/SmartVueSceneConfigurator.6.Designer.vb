Namespace UIPlatforms.ShortStack
Partial Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart6()
        Dim Node1 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Node2 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Node3 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Node4 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override3 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Node5 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override4 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Override5 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Node6 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override6 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Node7 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override7 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Node8 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override8 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Override9 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmartVueSceneConfigurator))
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("TreePopup")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddSpecialScene")
        Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddCustomScene")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSubMenu")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
        Dim PopupMenuTool4 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddRegister")
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCondition")
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cut")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddSubMenu")
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumeration")
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddCondition")
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim PopupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddRegister")
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValueRegister")
        Dim ButtonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddDelayRegister")
        Dim PopupMenuTool6 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddIconRegister")
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumRegister")
        Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValidityRegister")
        Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValueRegister")
        Dim ButtonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddValidityRegister")
        Dim ButtonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddEnumRegister")
        Dim ButtonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AddDelayRegister")
        Dim PopupMenuTool7 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddSpecialScene")
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplaySpaceTemp")
        Dim ButtonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayRelativeHumidity")
        Dim ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayCO2")
        Dim ButtonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HardwareInfo")
        Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustContrast")
        Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustMotionSensitivity")
        Dim ButtonTool30 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateSpaceTemp")
        Dim ButtonTool31 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateHumidity")
        Dim ButtonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateCO2")
        Dim ButtonTool33 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSubnetId")
        Dim ButtonTool34 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditDateTime")
        Dim ButtonTool35 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PasswordValidation")
        Dim ButtonTool36 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("WirelessCommissioning")
        Dim ButtonTool37 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
        Dim ButtonTool38 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayRelativeHumidity")
        Dim ButtonTool39 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplaySpaceTemp")
        Dim ButtonTool40 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PasswordValidation")
        Dim ButtonTool41 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool42 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HardwareInfo")
        Dim PopupMenuTool8 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddCustomScene")
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool43 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NormalDisplay")
        Dim ButtonTool44 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditValue")
        Dim ButtonTool45 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayEditValue")
        Dim ButtonTool46 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ChangeRegister")
        Dim ButtonTool47 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectStringEnumeration")
        Dim ButtonTool48 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectValueEnumeration")
        Dim ButtonTool49 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectGroupEnumeration")
        Dim ButtonTool50 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NormalDisplay")
        Dim ButtonTool51 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditValue")
        Dim ButtonTool52 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayEditValue")
        Dim ButtonTool53 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ChangeRegister")
        Dim ButtonTool54 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectStringEnumeration")
        Dim ButtonTool55 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectValueEnumeration")
        Dim ButtonTool56 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectGroupEnumeration")
        Dim ButtonTool57 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSubnetId")
        Dim ButtonTool58 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustContrast")
        Dim ButtonTool59 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EcoVueIconRegister")
        Dim PopupMenuTool9 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("AddIconRegister")
        Dim ButtonTool60 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EcoVueIconRegister")
        Dim ButtonTool61 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OccupancyIconRegister")
        Dim ButtonTool62 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FanSpeedIconRegister")
        Dim ButtonTool63 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TemperatureIconRegister")
        Dim ButtonTool64 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HvacModeIconRegister")
        Dim ButtonTool65 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlarmIconRegister")
        Dim ButtonTool66 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LightIconRegister")
        Dim ButtonTool67 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BlindIconRegister")
        Dim ButtonTool68 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClockIconRegister")
        Dim ButtonTool69 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UnitIconRegister")
        Dim ButtonTool70 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FanSpeedIconRegister")
        Dim ButtonTool71 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HvacModeIconRegister")
        Dim ButtonTool72 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LightIconRegister")
        Dim ButtonTool73 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("OccupancyIconRegister")
        Dim ButtonTool74 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TemperatureIconRegister")
        Dim ButtonTool75 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AlarmIconRegister")
        Dim ButtonTool76 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("BlindIconRegister")
        Dim ButtonTool77 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ClockIconRegister")
        Dim ButtonTool78 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UnitIconRegister")
        Dim ButtonTool79 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateSpaceTemp")
        Dim ButtonTool80 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
        Dim ButtonTool81 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditDateTime")
        Dim ButtonTool82 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateHumidity")
        Dim ButtonTool83 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DisplayCO2")
        Dim ButtonTool84 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CalibrateCO2")
        Dim ButtonTool85 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AdjustMotionSensitivity")
        Dim ButtonTool86 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("WirelessCommissioning")
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab9 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab10 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab11 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab12 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab13 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab14 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab15 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab16 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.utwMenu.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
        Me.utwMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utwMenu.HideSelection = False
        Me.utwMenu.ImageList = Me.imglstTreeNodes
        Me.utwMenu.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.utwMenu.Location = New System.Drawing.Point(0, 0)
        Me.utwMenu.Name = "utwMenu"
        Me.utwMenu.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        Node1.Key = "Scenes"
        Node1.LeftImages.Add("FullScreenHS.png")
        Override1.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance1.FontData.BoldAsString = "True"
        Appearance1.FontData.Name = "Tahoma"
        Override1.NodeAppearance = Appearance1
        Node1.Override = Override1
        Node1.Text = "Scenes"
        Node2.Key = "Conditions"
        Node2.LeftImages.Add(CType(resources.GetObject("UltraTreeNode2.LeftImages"), Object))
        Override2.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.FontData.Name = "Tahoma"
        Override2.NodeAppearance = Appearance2
        Node2.Override = Override2
        Node2.Text = "Conditions"
        Node3.Key = "Registers"
        Node3.LeftImages.Add(CType(resources.GetObject("UltraTreeNode3.LeftImages"), Object))
        Node4.Key = "StandardRegisters"
        Node4.LeftImages.Add(CType(resources.GetObject("UltraTreeNode4.LeftImages"), Object))
        Override3.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Node4.Override = Override3
        Node4.Text = "Local Values"
        Node5.Key = "SharedRegisters"
        Node5.LeftImages.Add(CType(resources.GetObject("UltraTreeNode5.LeftImages"), Object))
        Override4.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Node5.Override = Override4
        Node5.Text = "Global Values"
        Node3.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {Node4, Node5})
        Override5.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance3.FontData.BoldAsString = "True"
        Appearance3.FontData.Name = "Tahoma"
        Override5.NodeAppearance = Appearance3
        Node3.Override = Override5
        Node3.Text = "Values"
        Node6.Key = "Enumerations"
        Node6.LeftImages.Add(CType(resources.GetObject("UltraTreeNode6.LeftImages"), Object))
        Override6.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance4.FontData.BoldAsString = "True"
        Appearance4.FontData.Name = "Tahoma"
        Override6.NodeAppearance = Appearance4
        Node6.Override = Override6
        Node6.Text = "Enumerations"
        Node7.Key = "SharedOptions"
        Node7.LeftImages.Add(CType(resources.GetObject("UltraTreeNode8.LeftImages"), Object))
        Override7.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance5.FontData.BoldAsString = "True"
        Override7.NodeAppearance = Appearance5
        Node7.Override = Override7
        Node7.Text = "Global Options"
        Node8.Key = "CompilationErrors"
        Node8.LeftImages.Add("ErrorProvider.gif")
        Override8.LabelEdit = Infragistics.Win.DefaultableBoolean.[False]
        Appearance6.FontData.BoldAsString = "True"
        Override8.NodeAppearance = Appearance6
        Node8.Override = Override8
        Node8.Text = "Errors"
        Me.utwMenu.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {Node1, Node2, Node3, Node6, Node7, Node8})
        Override9.LabelEdit = Infragistics.Win.DefaultableBoolean.[True]
        Override9.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.utwMenu.Override = Override9
        Me.utwMenu.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
        Me.utwMenu.Size = New System.Drawing.Size(211, 466)
        Me.utwMenu.TabIndex = 0
        '
        'imglstTreeNodes
        '
        Me.imglstTreeNodes.ImageStream = CType(resources.GetObject("imglstTreeNodes.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstTreeNodes.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstTreeNodes.Images.SetKeyName(0, "FullScreenHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(1, "openHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(2, "OrganizerHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(3, "List_BulletsHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(4, "RepeatHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(5, "SmartVue QuickEdit.png")
        Me.imglstTreeNodes.Images.SetKeyName(6, "LegendHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(7, "OrgChartHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(8, "HtmlBalanceBracesHS.png")
        Me.imglstTreeNodes.Images.SetKeyName(9, "ErrorProvider.gif")
        Me.imglstTreeNodes.Images.SetKeyName(10, "SpaceTemp.png")
        Me.imglstTreeNodes.Images.SetKeyName(11, "Dew.png")
        Me.imglstTreeNodes.Images.SetKeyName(12, "CO2.png")
        Me.imglstTreeNodes.Images.SetKeyName(13, "MOTION.png")
        '
        '_SmartVueSceneConfigurator_Toolbars_Dock_Area_Left
        '
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Left"
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 474)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        Appearance7.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        ButtonTool1.SharedPropsInternal.AppearancesSmall.Appearance = Appearance7
        ButtonTool1.SharedPropsInternal.Caption = "Delete"
        Appearance8.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        ButtonTool2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance8
        ButtonTool2.SharedPropsInternal.Caption = "Cut"
        Appearance9.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        ButtonTool3.SharedPropsInternal.AppearancesSmall.Appearance = Appearance9
        ButtonTool3.SharedPropsInternal.Caption = "Copy"
        Appearance10.Image = CType(resources.GetObject("Appearance5.Image"), Object)
        ButtonTool4.SharedPropsInternal.AppearancesSmall.Appearance = Appearance10
        ButtonTool4.SharedPropsInternal.Caption = "Paste"
        PopupMenuTool1.SharedPropsInternal.Caption = "TreePopup"
        ButtonTool8.InstanceProps.IsFirstInGroup = True
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool2, PopupMenuTool3, ButtonTool5, ButtonTool6, PopupMenuTool4, ButtonTool7, ButtonTool8, ButtonTool9, ButtonTool10, ButtonTool11, ButtonTool12})
        Appearance11.Image = CType(resources.GetObject("Appearance6.Image"), Object)
        ButtonTool13.SharedPropsInternal.AppearancesSmall.Appearance = Appearance11
        ButtonTool13.SharedPropsInternal.Caption = "Add Sub Menu"
        Appearance12.Image = CType(resources.GetObject("Appearance7.Image"), Object)
        ButtonTool14.SharedPropsInternal.AppearancesSmall.Appearance = Appearance12
        ButtonTool14.SharedPropsInternal.Caption = "Add New Enumeration"
        Appearance13.Image = CType(resources.GetObject("Appearance8.Image"), Object)
        ButtonTool15.SharedPropsInternal.AppearancesSmall.Appearance = Appearance13
        ButtonTool15.SharedPropsInternal.Caption = "Add New Condition"
        Appearance14.Image = CType(resources.GetObject("Appearance9.Image"), Object)
        PopupMenuTool5.SharedPropsInternal.AppearancesSmall.Appearance = Appearance14
        PopupMenuTool5.SharedPropsInternal.Caption = "Add New Value"
        PopupMenuTool5.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool16, ButtonTool17, PopupMenuTool6, ButtonTool18, ButtonTool19})
        ButtonTool20.SharedPropsInternal.Caption = "Numeric Value"
        ButtonTool21.SharedPropsInternal.Caption = "Enumeration Validity Value"
        ButtonTool22.SharedPropsInternal.Caption = "Enumeration Value"
        ButtonTool23.SharedPropsInternal.Caption = "Delay Value"
        Appearance15.Image = CType(resources.GetObject("Appearance10.Image"), Object)
        PopupMenuTool7.SharedPropsInternal.AppearancesSmall.Appearance = Appearance15
        PopupMenuTool7.SharedPropsInternal.Caption = "Add Scene"
        ButtonTool28.InstanceProps.IsFirstInGroup = True
        ButtonTool37.InstanceProps.IsFirstInGroup = True
        PopupMenuTool7.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool24, ButtonTool25, ButtonTool26, ButtonTool27, ButtonTool28, ButtonTool29, ButtonTool30, ButtonTool31, ButtonTool32, ButtonTool33, ButtonTool34, ButtonTool35, ButtonTool36, ButtonTool37})
        ButtonTool38.SharedPropsInternal.Caption = "Display Relative  Humidity"
        ButtonTool39.SharedPropsInternal.Caption = "Display Space Temp"
        ButtonTool40.SharedPropsInternal.Caption = "Password Validation"
        Appearance16.Image = CType(resources.GetObject("Appearance11.Image"), Object)
        ButtonTool41.SharedPropsInternal.AppearancesSmall.Appearance = Appearance16
        ButtonTool41.SharedPropsInternal.Caption = "Rename"
        ButtonTool42.SharedPropsInternal.Caption = "Display Hardware Info"
        Appearance17.Image = CType(resources.GetObject("Appearance12.Image"), Object)
        PopupMenuTool8.SharedPropsInternal.AppearancesSmall.Appearance = Appearance17
        PopupMenuTool8.SharedPropsInternal.Caption = "Add Custom Scene"
        ButtonTool44.InstanceProps.IsFirstInGroup = True
        PopupMenuTool8.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool43, ButtonTool44, ButtonTool45, ButtonTool46, ButtonTool47, ButtonTool48, ButtonTool49})
        ButtonTool50.SharedPropsInternal.Caption = "Normal Display"
        ButtonTool51.SharedPropsInternal.Caption = "Edit Value"
        ButtonTool52.SharedPropsInternal.Caption = "Display and Edit Value"
        ButtonTool53.SharedPropsInternal.Caption = "Change Value"
        ButtonTool54.SharedPropsInternal.Caption = "Select String Enumeration"
        ButtonTool55.SharedPropsInternal.Caption = "Select Value Enumeration"
        ButtonTool56.SharedPropsInternal.Caption = "Select Icon Enumeration"
        ButtonTool57.SharedPropsInternal.Caption = "Edit Subnet ID"
        ButtonTool58.SharedPropsInternal.Caption = "Adjust Contrast"
        ButtonTool59.SharedPropsInternal.Caption = "EcoVue Value"
        PopupMenuTool9.SharedPropsInternal.Caption = "Icon Value"
        PopupMenuTool9.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool60, ButtonTool61, ButtonTool62, ButtonTool63, ButtonTool64, ButtonTool65, ButtonTool66, ButtonTool67, ButtonTool68, ButtonTool69})
        ButtonTool70.SharedPropsInternal.Caption = "FanSpeed Value"
        ButtonTool71.SharedPropsInternal.Caption = "HVAC Mode Value"
        ButtonTool72.SharedPropsInternal.Caption = "Light Value"
        ButtonTool73.SharedPropsInternal.Caption = "Occupancy Value"
        ButtonTool74.SharedPropsInternal.Caption = "Temperature Value"
        ButtonTool75.SharedPropsInternal.Caption = "Alarm Value"
        ButtonTool76.SharedPropsInternal.Caption = "Blind Value"
        ButtonTool77.SharedPropsInternal.Caption = "Clock Value"
        ButtonTool78.SharedPropsInternal.Caption = "Unit Value"
        ButtonTool79.SharedPropsInternal.Caption = "Calibrate Space Temp"
        ButtonTool80.SharedPropsInternal.Caption = "Up One Level"
        ButtonTool81.SharedPropsInternal.Caption = "Edit Date or Time"
        ButtonTool82.SharedPropsInternal.Caption = "Calibrate Humidity"
        ButtonTool83.SharedPropsInternal.Caption = "Display CO2"
        ButtonTool84.SharedPropsInternal.Caption = "Calibrate CO2"
        ButtonTool85.SharedPropsInternal.Caption = "Adjust Motion Sensitivity"
        ButtonTool86.SharedPropsInternal.Caption = "Wireless Commissioning"
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool4, PopupMenuTool1, ButtonTool13, ButtonTool14, ButtonTool15, PopupMenuTool5, ButtonTool20, ButtonTool21, ButtonTool22, ButtonTool23, PopupMenuTool7, ButtonTool38, ButtonTool39, ButtonTool40, ButtonTool41, ButtonTool42, PopupMenuTool8, ButtonTool50, ButtonTool51, ButtonTool52, ButtonTool53, ButtonTool54, ButtonTool55, ButtonTool56, ButtonTool57, ButtonTool58, ButtonTool59, PopupMenuTool9, ButtonTool70, ButtonTool71, ButtonTool72, ButtonTool73, ButtonTool74, ButtonTool75, ButtonTool76, ButtonTool77, ButtonTool78, ButtonTool79, ButtonTool80, ButtonTool81, ButtonTool82, ButtonTool83, ButtonTool84, ButtonTool85, ButtonTool86})
        '
        '_SmartVueSceneConfigurator_Toolbars_Dock_Area_Right
        '
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(775, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Right"
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 474)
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
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(775, 0)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        '_SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom
        '
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 474)
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Name = "_SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom"
        Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(775, 0)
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
        Me.SplitContainer1.Size = New System.Drawing.Size(211, 466)
        Me.SplitContainer1.SplitterDistance = 337
        Me.SplitContainer1.SplitterWidth = 8
        Me.SplitContainer1.TabIndex = 5
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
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
        Me.SplitContainer2.Size = New System.Drawing.Size(775, 466)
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
        Me.utabMain.Controls.Add(Me.uTabInputProps)
        Me.utabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utabMain.Location = New System.Drawing.Point(0, 0)
        Me.utabMain.Name = "utabMain"
        Me.utabMain.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utabMain.Size = New System.Drawing.Size(556, 466)
        Me.utabMain.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VisualStudio2005
        Me.utabMain.TabIndex = 0
        UltraTab1.TabPage = Me.utabpScene
        UltraTab1.Text = "tab1"
        UltraTab2.TabPage = Me.utabpSubMenu
        UltraTab2.Text = "tab2"
        UltraTab3.TabPage = Me.utabValueRegister
        UltraTab3.Text = "tab4"
        UltraTab4.TabPage = Me.utabEnumerations
        UltraTab4.Text = "tab5"
        UltraTab5.TabPage = Me.utabCompilationErrors
        UltraTab5.Text = "tab6"
        UltraTab6.TabPage = Me.utabConditions
        UltraTab6.Text = "tab7"
        UltraTab7.TabPage = Me.utabEnumRegister
        UltraTab7.Text = "tab8"
        UltraTab8.TabPage = Me.utabDelayRegister
        UltraTab8.Text = "tab9"
        UltraTab9.TabPage = Me.utabValidityRegister
        UltraTab9.Text = "tab10"
        UltraTab10.TabPage = Me.utabModuleOptions
        UltraTab10.Text = "tab11"
        UltraTab11.TabPage = Me.utabGeneralOptions
        UltraTab11.Text = "tab12"
        UltraTab12.TabPage = Me.utabAllRegisters
        UltraTab12.Text = "tab3"
        UltraTab13.TabPage = Me.utabAllConditions
        UltraTab13.Text = "tab13"
        UltraTab14.TabPage = Me.utabAllEnumerations
        UltraTab14.Text = "tab14"
        UltraTab15.TabPage = Me.utabAllScenes
        UltraTab15.Text = "tab15"
        UltraTab16.TabPage = Me.uTabInputProps
        UltraTab16.Text = "tab16"
        Me.utabMain.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6, UltraTab7, UltraTab8, UltraTab9, UltraTab10, UltraTab11, UltraTab12, UltraTab13, UltraTab14, UltraTab15, UltraTab16})
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(556, 466)
        '
        'imglstFanSpeed
        '
        Me.imglstFanSpeed.ImageStream = CType(resources.GetObject("imglstFanSpeed.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstFanSpeed.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstFanSpeed.Images.SetKeyName(0, "Fan Auto.bmp")
        Me.imglstFanSpeed.Images.SetKeyName(1, "Fan.bmp")
        Me.imglstFanSpeed.Images.SetKeyName(2, "Fan Speed Off.bmp")
        Me.imglstFanSpeed.Images.SetKeyName(3, "Fan Speed Low.bmp")
        Me.imglstFanSpeed.Images.SetKeyName(4, "Fan Speed Medium.bmp")
        Me.imglstFanSpeed.Images.SetKeyName(5, "Fan Speed High.bmp")
        '
        'imglstGreenLevel
        '
        Me.imglstGreenLevel.ImageStream = CType(resources.GetObject("imglstGreenLevel.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstGreenLevel.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstGreenLevel.Images.SetKeyName(0, "GreenLevel 1.bmp")
        Me.imglstGreenLevel.Images.SetKeyName(1, "GreenLevel 2.bmp")
        Me.imglstGreenLevel.Images.SetKeyName(2, "GreenLevel 3.bmp")
        Me.imglstGreenLevel.Images.SetKeyName(3, "GreenLevel 4.bmp")
        Me.imglstGreenLevel.Images.SetKeyName(4, "GreenLevel 5.bmp")
        '
        'imglstHvac
        '
        Me.imglstHvac.ImageStream = CType(resources.GetObject("imglstHvac.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstHvac.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstHvac.Images.SetKeyName(0, "Hvac Auto.bmp")
        Me.imglstHvac.Images.SetKeyName(1, "Hvac Warning.bmp")
        Me.imglstHvac.Images.SetKeyName(2, "Hvac Heating.bmp")
        Me.imglstHvac.Images.SetKeyName(3, "Hvac Cooling.bmp")
        Me.imglstHvac.Images.SetKeyName(4, "Hvac Humidify.bmp")
        Me.imglstHvac.Images.SetKeyName(5, "Hvac Dehumidify.bmp")
        '
        'imglstOccupancy
        '
        Me.imglstOccupancy.ImageStream = CType(resources.GetObject("imglstOccupancy.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstOccupancy.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstOccupancy.Images.SetKeyName(0, "House.bmp")
        Me.imglstOccupancy.Images.SetKeyName(1, "Sun.bmp")
        Me.imglstOccupancy.Images.SetKeyName(2, "Moon.bmp")
        Me.imglstOccupancy.Images.SetKeyName(3, "Person Inside.bmp")
        Me.imglstOccupancy.Images.SetKeyName(4, "Person Outside.bmp")
        '
        'imglstTemp
        '
        Me.imglstTemp.ImageStream = CType(resources.GetObject("imglstTemp.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstTemp.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstTemp.Images.SetKeyName(0, "House.bmp")
        Me.imglstTemp.Images.SetKeyName(1, "Arrow.bmp")
        Me.imglstTemp.Images.SetKeyName(2, "Thermomether inside.bmp")
        Me.imglstTemp.Images.SetKeyName(3, "Thermomether outside.bmp")
        '
        'imglstUnits
        '
        Me.imglstUnits.ImageStream = CType(resources.GetObject("imglstUnits.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstUnits.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstUnits.Images.SetKeyName(0, "Celcius.bmp")
        Me.imglstUnits.Images.SetKeyName(1, "Farenheight.bmp")
        Me.imglstUnits.Images.SetKeyName(2, "Centimeters.bmp")
        Me.imglstUnits.Images.SetKeyName(3, "Inches.bmp")
        Me.imglstUnits.Images.SetKeyName(4, "Liters per second.bmp")
        Me.imglstUnits.Images.SetKeyName(5, "Cubic meters per hour.bmp")
        Me.imglstUnits.Images.SetKeyName(6, "Cfm.bmp")
        Me.imglstUnits.Images.SetKeyName(7, "Inches of water.bmp")
        Me.imglstUnits.Images.SetKeyName(8, "Pascals.bmp")
        Me.imglstUnits.Images.SetKeyName(9, "Relative Humidity.bmp")
        Me.imglstUnits.Images.SetKeyName(10, "Percent.bmp")
        Me.imglstUnits.Images.SetKeyName(11, "Ppm.bmp")
        '
        'imglstSmartOthers
        '
        Me.imglstSmartOthers.ImageStream = CType(resources.GetObject("imglstSmartOthers.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstSmartOthers.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstSmartOthers.Images.SetKeyName(0, "Bell.bmp")
        Me.imglstSmartOthers.Images.SetKeyName(1, "Blind.bmp")
        Me.imglstSmartOthers.Images.SetKeyName(2, "Clock.bmp")
        Me.imglstSmartOthers.Images.SetKeyName(3, "Light.bmp")
        '
        'SmartVueSceneConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top)
        Me.Name = "SmartVueSceneConfigurator"
        Me.Size = New System.Drawing.Size(775, 474)
        Me.utabDisplayOrEdit.ResumeLayout(False)
        Me.utabDisplayOrEdit.PerformLayout()
        Me.FlowLayoutPanel.ResumeLayout(False)
        Me.pnlLimits.ResumeLayout(False)
        Me.utabPasswordValidation.ResumeLayout(False)
        Me.utabPasswordValidation.PerformLayout()
        CType(Me.NumericPropertyEditor14, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabChangeRegister.ResumeLayout(False)
        Me.utabChangeRegister.PerformLayout()
        CType(Me.NumericPropertyEditor13, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabShowHardwareInfo.ResumeLayout(False)
        Me.utabShowHardwareInfo.PerformLayout()
        Me.utabSelectStringEnum.ResumeLayout(False)
        Me.utabSelectStringEnum.PerformLayout()
        Me.utabSelectValueEnum.ResumeLayout(False)
        Me.utabSelectValueEnum.PerformLayout()
        Me.ObjectFlowLayoutPanel1.ResumeLayout(False)
        Me.opnlStringValueFilter.ResumeLayout(False)
        Me.utabSelectGroupEnum.ResumeLayout(False)
        Me.utabSelectGroupEnum.PerformLayout()
        Me.utabEditDateTime.ResumeLayout(False)
        Me.utabEditDateTime.PerformLayout()
        Me.utabpScene.ResumeLayout(False)
        Me.ogbIconsSelection.ResumeLayout(False)
        Me.ogbSceneParameters.ResumeLayout(False)
        CType(Me.utabFunction, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabFunction.ResumeLayout(False)
        Me.utabpSubMenu.ResumeLayout(False)
        Me.ogbSceneMenu.ResumeLayout(False)
        Me.ogbSceneMenu.PerformLayout()
        Me.utabValueRegister.ResumeLayout(False)
        Me.ogbValueRegister.ResumeLayout(False)
        CType(Me.npeDefault, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabEnumerations.ResumeLayout(False)
        Me.ogbEnumeration.ResumeLayout(False)
        CType(Me.npeStartBase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvEnumMembers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabCompilationErrors.ResumeLayout(False)
        Me.gbErrorList.ResumeLayout(False)
        CType(Me.dgvCompilationErrors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabConditions.ResumeLayout(False)
        Me.ogbConditions.ResumeLayout(False)
        Me.ogbConditions.PerformLayout()
        Me.utabEnumRegister.ResumeLayout(False)
        Me.ogbEnumRegister.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.npeIconStartBase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvIconMembers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabDelayRegister.ResumeLayout(False)
        Me.ogbDelayRegister.ResumeLayout(False)
        CType(Me.NumericPropertyEditor16, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabValidityRegister.ResumeLayout(False)
        Me.ogbValidityRegister.ResumeLayout(False)
        Me.utabModuleOptions.ResumeLayout(False)
        Me.ogbModuleOptions.ResumeLayout(False)
        Me.ogbModuleOptions.PerformLayout()
        CType(Me.npeCovMinSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeCovMaxSendTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeModuleMacAddress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabGeneralOptions.ResumeLayout(False)
        Me.ogbGeneralOptions.ResumeLayout(False)
        Me.utabAllRegisters.ResumeLayout(False)
        Me.gbAllRegisters.ResumeLayout(False)
        CType(Me.dgvAllRegisters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabAllConditions.ResumeLayout(False)
        Me.gbAllConditions.ResumeLayout(False)
        CType(Me.dgvAllConditions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabAllEnumerations.ResumeLayout(False)
        Me.gbAllEnumerations.ResumeLayout(False)
        CType(Me.dgvAllEnumerations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabAllScenes.ResumeLayout(False)
        Me.gbAllScenes.ResumeLayout(False)
        CType(Me.dgvAllScenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uTabInputProps.ResumeLayout(False)
        Me.ogbInputProps.ResumeLayout(False)
        CType(Me.utwMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.utabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utabMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
