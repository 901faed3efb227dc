Imports System.ComponentModel
Imports Braretix.Gpl.UI.Common
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Win.Controls
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Network.Win

Partial Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()>
    Private Sub InitializeComponentPart7()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPSmartVueSceneConfigurator))
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab9 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab10 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab12 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab13 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab14 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab15 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab16 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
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
        UltraTab16.TabPage = Me.utabDynamicUI
        UltraTab16.Text = "tab16"
        Me.utabMain.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab4, UltraTab5, UltraTab6, UltraTab7, UltraTab8, UltraTab9, UltraTab10, UltraTab12, UltraTab3, UltraTab13, UltraTab14, UltraTab15, UltraTab16})
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(559, 464)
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
        'epeIncrement
        '
        Me.epeIncrement.AutoResizePropertyNameInContainer = true
        Me.epeIncrement.AutoSizeEditingControl = false
        Me.epeIncrement.AutoSizePropertyName = false
        Me.epeIncrement.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.Left
        Me.epeIncrement.DesignEditingControlsLeftOffset = 88
        Me.epeIncrement.EditingControlWidth = 85
        Me.epeIncrement.EditionBackColor = System.Drawing.Color.Empty
        Me.epeIncrement.EditionForeColor = System.Drawing.Color.Empty
        Me.epeIncrement.Location = New System.Drawing.Point(0, 80)
        Me.epeIncrement.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.epeIncrement.Name = "epeIncrement"
        Me.epeIncrement.ObjectQuery = "Increment"
        Me.epeIncrement.PropertyName = "Increment:"
        Me.epeIncrement.Size = New System.Drawing.Size(229, 25)
        Me.epeIncrement.TabIndex = 67
        '
        'IPSmartVueSceneConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._SmartVueSceneConfigurator_Toolbars_Dock_Area_Top)
        Me.Name = "IPSmartVueSceneConfigurator"
        Me.Size = New System.Drawing.Size(778, 464)
        Me.utabDisplayOrEdit.ResumeLayout(false)
        Me.utabDisplayOrEdit.PerformLayout
        Me.FlowLayoutPanel.ResumeLayout(false)
        Me.pnlLimits.ResumeLayout(false)
        Me.utabPasswordValidation.ResumeLayout(false)
        Me.utabPasswordValidation.PerformLayout
        CType(Me.NumericPropertyEditor14,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabChangeRegister.ResumeLayout(false)
        Me.utabChangeRegister.PerformLayout
        CType(Me.NumericPropertyEditor13,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabShowHardwareInfo.ResumeLayout(false)
        Me.utabShowHardwareInfo.PerformLayout
        Me.utabSelectStringEnum.ResumeLayout(false)
        Me.utabSelectStringEnum.PerformLayout
        Me.utabSelectValueEnum.ResumeLayout(false)
        Me.utabSelectValueEnum.PerformLayout
        Me.ObjectFlowLayoutPanel1.ResumeLayout(false)
        Me.opnlStringValueFilter.ResumeLayout(false)
        Me.utabSelectGroupEnum.ResumeLayout(false)
        Me.utabSelectGroupEnum.PerformLayout
        Me.utabEditDateTime.ResumeLayout(false)
        Me.utabEditDateTime.PerformLayout
        Me.utabpScene.ResumeLayout(false)
        Me.ogbIconsSelection.ResumeLayout(false)
        Me.ogbSceneParameters.ResumeLayout(false)
        CType(Me.utabFunction,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabFunction.ResumeLayout(false)
        Me.utabpSubMenu.ResumeLayout(false)
        Me.ogbSceneMenu.ResumeLayout(false)
        Me.ogbSceneMenu.PerformLayout
        Me.utabValueRegister.ResumeLayout(false)
        Me.ogbValueRegister.ResumeLayout(false)
        CType(Me.npeValueRegisterWritePriority,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.npeDefault,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabEnumerations.ResumeLayout(false)
        Me.ogbEnumeration.ResumeLayout(false)
        CType(Me.npeStartBase,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.dgvEnumMembers,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabCompilationErrors.ResumeLayout(false)
        Me.gbErrorList.ResumeLayout(false)
        CType(Me.dgvCompilationErrors,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabConditions.ResumeLayout(false)
        Me.ogbConditions.ResumeLayout(false)
        Me.ogbConditions.PerformLayout
        Me.utabEnumRegister.ResumeLayout(false)
        Me.ogbEnumRegister.ResumeLayout(false)
        Me.FlowLayoutPanel1.ResumeLayout(false)
        CType(Me.npeEnumRegisterWritePriority,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.npeIconStartBase,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.dgvIconMembers,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabDelayRegister.ResumeLayout(false)
        Me.ogbDelayRegister.ResumeLayout(false)
        CType(Me.npeDelayRegisterWritePriority,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.NumericPropertyEditor16,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabValidityRegister.ResumeLayout(false)
        Me.ogbValidityRegister.ResumeLayout(false)
        CType(Me.npeValidityRegisterWritePriority,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabGeneralOptions.ResumeLayout(false)
        Me.ogbGeneralOptions.ResumeLayout(false)
        Me.utabAllRegisters.ResumeLayout(false)
        Me.gbAllRegisters.ResumeLayout(false)
        CType(Me.dgvAllRegisters,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabAllConditions.ResumeLayout(false)
        Me.gbAllConditions.ResumeLayout(false)
        CType(Me.dgvAllConditions,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabAllEnumerations.ResumeLayout(false)
        Me.gbAllEnumerations.ResumeLayout(false)
        CType(Me.dgvAllEnumerations,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabAllScenes.ResumeLayout(false)
        Me.gbAllScenes.ResumeLayout(false)
        CType(Me.dgvAllScenes,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.NumericPropertyEditor6,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.NumericPropertyEditor4,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.NumericPropertyEditor5,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.utwMenu,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.utmMain,System.ComponentModel.ISupportInitialize).EndInit
        Me.SplitContainer1.Panel1.ResumeLayout(false)
        CType(Me.SplitContainer1,System.ComponentModel.ISupportInitialize).EndInit
        Me.SplitContainer1.ResumeLayout(false)
        Me.SplitContainer2.Panel1.ResumeLayout(false)
        Me.SplitContainer2.Panel2.ResumeLayout(false)
        CType(Me.SplitContainer2,System.ComponentModel.ISupportInitialize).EndInit
        Me.SplitContainer2.ResumeLayout(false)
        CType(Me.utabMain,System.ComponentModel.ISupportInitialize).EndInit
        Me.utabMain.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

End Class
