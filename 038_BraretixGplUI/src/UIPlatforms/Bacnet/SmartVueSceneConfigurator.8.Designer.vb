Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Network.Win
Imports Infragistics.Win.UltraWinEditors

Namespace UIPlatforms.Bacnet
    Partial Public Class SmartVueSceneConfigurator
        Inherits Braretix.Win.Controls.ScalableUserControl


        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.  Do not modify it
        'using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponentPart8()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmartVueSceneConfigurator))
            Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(559, 464)
            Me.imglstFanSpeed.ImageStream = CType(resources.GetObject("imglstFanSpeed.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglstFanSpeed.TransparentColor = System.Drawing.Color.Transparent
            Me.imglstFanSpeed.Images.SetKeyName(0, "Fan Auto.bmp")
            Me.imglstFanSpeed.Images.SetKeyName(1, "Fan.bmp")
            Me.imglstFanSpeed.Images.SetKeyName(2, "Fan Speed Off.bmp")
            Me.imglstFanSpeed.Images.SetKeyName(3, "Fan Speed Low.bmp")
            Me.imglstFanSpeed.Images.SetKeyName(4, "Fan Speed Medium.bmp")
            Me.imglstFanSpeed.Images.SetKeyName(5, "Fan Speed High.bmp")
            Me.imglstGreenLevel.ImageStream = CType(resources.GetObject("imglstGreenLevel.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglstGreenLevel.TransparentColor = System.Drawing.Color.Transparent
            Me.imglstGreenLevel.Images.SetKeyName(0, "GreenLevel 1.bmp")
            Me.imglstGreenLevel.Images.SetKeyName(1, "GreenLevel 2.bmp")
            Me.imglstGreenLevel.Images.SetKeyName(2, "GreenLevel 3.bmp")
            Me.imglstGreenLevel.Images.SetKeyName(3, "GreenLevel 4.bmp")
            Me.imglstGreenLevel.Images.SetKeyName(4, "GreenLevel 5.bmp")
            Me.imglstHvac.ImageStream = CType(resources.GetObject("imglstHvac.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglstHvac.TransparentColor = System.Drawing.Color.Transparent
            Me.imglstHvac.Images.SetKeyName(0, "Hvac Auto.bmp")
            Me.imglstHvac.Images.SetKeyName(1, "Hvac Warning.bmp")
            Me.imglstHvac.Images.SetKeyName(2, "Hvac Heating.bmp")
            Me.imglstHvac.Images.SetKeyName(3, "Hvac Cooling.bmp")
            Me.imglstHvac.Images.SetKeyName(4, "Hvac Humidify.bmp")
            Me.imglstHvac.Images.SetKeyName(5, "Hvac Dehumidify.bmp")
            Me.imglstOccupancy.ImageStream = CType(resources.GetObject("imglstOccupancy.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglstOccupancy.TransparentColor = System.Drawing.Color.Transparent
            Me.imglstOccupancy.Images.SetKeyName(0, "House.bmp")
            Me.imglstOccupancy.Images.SetKeyName(1, "Sun.bmp")
            Me.imglstOccupancy.Images.SetKeyName(2, "Moon.bmp")
            Me.imglstOccupancy.Images.SetKeyName(3, "Person Inside.bmp")
            Me.imglstOccupancy.Images.SetKeyName(4, "Person Outside.bmp")
            Me.imglstTemp.ImageStream = CType(resources.GetObject("imglstTemp.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglstTemp.TransparentColor = System.Drawing.Color.Transparent
            Me.imglstTemp.Images.SetKeyName(0, "House.bmp")
            Me.imglstTemp.Images.SetKeyName(1, "Arrow.bmp")
            Me.imglstTemp.Images.SetKeyName(2, "Thermomether inside.bmp")
            Me.imglstTemp.Images.SetKeyName(3, "Thermomether outside.bmp")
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
            Me.imglstSmartOthers.ImageStream = CType(resources.GetObject("imglstSmartOthers.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imglstSmartOthers.TransparentColor = System.Drawing.Color.Transparent
            Me.imglstSmartOthers.Images.SetKeyName(0, "Bell.bmp")
            Me.imglstSmartOthers.Images.SetKeyName(1, "Blind.bmp")
            Me.imglstSmartOthers.Images.SetKeyName(2, "Clock.bmp")
            Me.imglstSmartOthers.Images.SetKeyName(3, "Light.bmp")
            '
            'BacnetUnitPropertyEditor2
            '
            Me.BacnetUnitPropertyEditor2.AutoResizePropertyNameInContainer = True
            Me.BacnetUnitPropertyEditor2.BackColor = System.Drawing.Color.Transparent
            Me.BacnetUnitPropertyEditor2.BindingSourceIndicatorPosition = Braretix.Network.Win.PropertyEditorBindingSourceIndicatorPosition.DoNotDisplay
            Me.BacnetUnitPropertyEditor2.EditionBackColor = System.Drawing.Color.Empty
            Me.BacnetUnitPropertyEditor2.EditionForeColor = System.Drawing.Color.Empty
            Me.BacnetUnitPropertyEditor2.Location = New System.Drawing.Point(19, 49)
            Me.BacnetUnitPropertyEditor2.Name = "BacnetUnitPropertyEditor2"
            Me.BacnetUnitPropertyEditor2.ObjectQuery = "ModuleObjects/Elements(1)/ObjectUnit"
            Me.BacnetUnitPropertyEditor2.PropertyName = "Object unit:"
            Me.BacnetUnitPropertyEditor2.Size = New System.Drawing.Size(408, 25)
            Me.BacnetUnitPropertyEditor2.TabIndex = 62
            Me.BacnetUnitPropertyEditor2.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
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
            Me.Size = New System.Drawing.Size(778, 464)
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
            CType(Me.npeValueRegisterWritePriority, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.npeEnumRegisterWritePriority, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.npeIconStartBase, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dgvIconMembers, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utabDelayRegister.ResumeLayout(False)
            Me.ogbDelayRegister.ResumeLayout(False)
            CType(Me.npeDelayRegisterWritePriority, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor16, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utabValidityRegister.ResumeLayout(False)
            Me.ogbValidityRegister.ResumeLayout(False)
            CType(Me.npeValidityRegisterWritePriority, System.ComponentModel.ISupportInitialize).EndInit()
            Me.utabModuleOptions.ResumeLayout(False)
            Me.ogbModuleOptions.ResumeLayout(False)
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
            Me.uTabSpaceTempProps.ResumeLayout(False)
            Me.ogbSpaceTempAlarms.ResumeLayout(False)
            Me.ogbSpaceTempProps.ResumeLayout(False)
            CType(Me.NumericPropertyEditor10, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor11, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor12, System.ComponentModel.ISupportInitialize).EndInit()
            Me.uTabHumidityProps.ResumeLayout(False)
            Me.ogbHumidityAlarms.ResumeLayout(False)
            Me.ogbHumidityProps.ResumeLayout(False)
            CType(Me.NumericPropertyEditor15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor17, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor18, System.ComponentModel.ISupportInitialize).EndInit()
            Me.uTabCO2Props.ResumeLayout(False)
            Me.ogbCO2Alarms.ResumeLayout(False)
            Me.ogbCO2Props.ResumeLayout(False)
            CType(Me.NumericPropertyEditor1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor3, System.ComponentModel.ISupportInitialize).EndInit()
            Me.uTabOccupancyProps.ResumeLayout(False)
            Me.ogbOccupancyAlarms.ResumeLayout(False)
            Me.ogbOccupancyProps.ResumeLayout(False)
            CType(Me.NumericPropertyEditor7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.NumericPropertyEditor5, System.ComponentModel.ISupportInitialize).EndInit()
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
