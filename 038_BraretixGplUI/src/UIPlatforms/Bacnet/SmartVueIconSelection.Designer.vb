Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmartVueIconSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl1 remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.epeEcoVueIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeUnitIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeOccupancyIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeFanSpeedIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeTemperatureIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeHvacModeIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeClockIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeAlarmIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeBlindIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.epeLightIcons = New Braretix.Network.Win.EnumPropertyEditor()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.epeEcoVueIcons)
        Me.SplitContainer1.Panel1.Controls.Add(Me.epeUnitIcons)
        Me.SplitContainer1.Panel1.Controls.Add(Me.epeOccupancyIcons)
        Me.SplitContainer1.Panel1.Controls.Add(Me.epeFanSpeedIcons)
        Me.SplitContainer1.Panel1.Controls.Add(Me.epeTemperatureIcons)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.epeHvacModeIcons)
        Me.SplitContainer1.Panel2.Controls.Add(Me.epeClockIcons)
        Me.SplitContainer1.Panel2.Controls.Add(Me.epeAlarmIcons)
        Me.SplitContainer1.Panel2.Controls.Add(Me.epeBlindIcons)
        Me.SplitContainer1.Panel2.Controls.Add(Me.epeLightIcons)
        Me.SplitContainer1.Size = New System.Drawing.Size(555, 147)
        Me.SplitContainer1.SplitterDistance = 261
        Me.SplitContainer1.TabIndex = 56
        '
        'epeEcoVueIcons
        '
        Me.epeEcoVueIcons.AutoSizeEditingControl = False
        Me.epeEcoVueIcons.AutoSizePropertyName = False
        Me.epeEcoVueIcons.DesignEditingControlsLeftOffset = 75
        Me.epeEcoVueIcons.EditingControlWidth = 152
        Me.epeEcoVueIcons.Location = New System.Drawing.Point(3, 3)
        Me.epeEcoVueIcons.Name = "epeEcoVueIcons"
        Me.epeEcoVueIcons.ObjectQuery = "EcoVue"
        Me.epeEcoVueIcons.PropertyName = "Eco vue:"
        Me.epeEcoVueIcons.Size = New System.Drawing.Size(252, 25)
        Me.epeEcoVueIcons.TabIndex = 46
        '
        'epeUnitIcons
        '
        Me.epeUnitIcons.AutoSizeEditingControl = False
        Me.epeUnitIcons.AutoSizePropertyName = False
        Me.epeUnitIcons.DesignEditingControlsLeftOffset = 75
        Me.epeUnitIcons.EditingControlWidth = 152
        Me.epeUnitIcons.Location = New System.Drawing.Point(3, 31)
        Me.epeUnitIcons.Name = "epeUnitIcons"
        Me.epeUnitIcons.ObjectQuery = "UnitIcon"
        Me.epeUnitIcons.PropertyName = "Unit:"
        Me.epeUnitIcons.Size = New System.Drawing.Size(252, 25)
        Me.epeUnitIcons.TabIndex = 47
        '
        'epeOccupancyIcons
        '
        Me.epeOccupancyIcons.AutoSizeEditingControl = False
        Me.epeOccupancyIcons.AutoSizePropertyName = False
        Me.epeOccupancyIcons.DesignEditingControlsLeftOffset = 75
        Me.epeOccupancyIcons.EditingControlWidth = 152
        Me.epeOccupancyIcons.Location = New System.Drawing.Point(2, 58)
        Me.epeOccupancyIcons.Name = "epeOccupancyIcons"
        Me.epeOccupancyIcons.ObjectQuery = "Occupancy"
        Me.epeOccupancyIcons.PropertyName = "Occupancy:"
        Me.epeOccupancyIcons.Size = New System.Drawing.Size(253, 25)
        Me.epeOccupancyIcons.TabIndex = 48
        '
        'epeFanSpeedIcons
        '
        Me.epeFanSpeedIcons.AutoSizeEditingControl = False
        Me.epeFanSpeedIcons.AutoSizePropertyName = False
        Me.epeFanSpeedIcons.DesignEditingControlsLeftOffset = 75
        Me.epeFanSpeedIcons.EditingControlWidth = 152
        Me.epeFanSpeedIcons.Location = New System.Drawing.Point(3, 85)
        Me.epeFanSpeedIcons.Name = "epeFanSpeedIcons"
        Me.epeFanSpeedIcons.ObjectQuery = "FanSpeed"
        Me.epeFanSpeedIcons.PropertyName = "Fan speed:"
        Me.epeFanSpeedIcons.Size = New System.Drawing.Size(252, 25)
        Me.epeFanSpeedIcons.TabIndex = 49
        '
        'epeTemperatureIcons
        '
        Me.epeTemperatureIcons.AutoSizeEditingControl = False
        Me.epeTemperatureIcons.AutoSizePropertyName = False
        Me.epeTemperatureIcons.DesignEditingControlsLeftOffset = 75
        Me.epeTemperatureIcons.EditingControlWidth = 152
        Me.epeTemperatureIcons.Location = New System.Drawing.Point(2, 114)
        Me.epeTemperatureIcons.Name = "epeTemperatureIcons"
        Me.epeTemperatureIcons.ObjectQuery = "Temperature"
        Me.epeTemperatureIcons.PropertyName = "Temperature:"
        Me.epeTemperatureIcons.Size = New System.Drawing.Size(253, 25)
        Me.epeTemperatureIcons.TabIndex = 50
        '
        'epeHvacModeIcons
        '
        Me.epeHvacModeIcons.AutoSizeEditingControl = False
        Me.epeHvacModeIcons.AutoSizePropertyName = False
        Me.epeHvacModeIcons.DesignEditingControlsLeftOffset = 42
        Me.epeHvacModeIcons.EditingControlWidth = 212
        Me.epeHvacModeIcons.Location = New System.Drawing.Point(3, 3)
        Me.epeHvacModeIcons.Name = "epeHvacModeIcons"
        Me.epeHvacModeIcons.ObjectQuery = "HvacMode"
        Me.epeHvacModeIcons.PropertyName = "HVAC:"
        Me.epeHvacModeIcons.Size = New System.Drawing.Size(284, 25)
        Me.epeHvacModeIcons.TabIndex = 51
        '
        'epeClockIcons
        '
        Me.epeClockIcons.AutoSizeEditingControl = False
        Me.epeClockIcons.AutoSizePropertyName = False
        Me.epeClockIcons.DesignEditingControlsLeftOffset = 42
        Me.epeClockIcons.EditingControlWidth = 212
        Me.epeClockIcons.Location = New System.Drawing.Point(3, 114)
        Me.epeClockIcons.Name = "epeClockIcons"
        Me.epeClockIcons.ObjectQuery = "Clock"
        Me.epeClockIcons.PropertyName = "Clock:"
        Me.epeClockIcons.Size = New System.Drawing.Size(284, 25)
        Me.epeClockIcons.TabIndex = 55
        '
        'epeAlarmIcons
        '
        Me.epeAlarmIcons.AutoSizeEditingControl = False
        Me.epeAlarmIcons.AutoSizePropertyName = False
        Me.epeAlarmIcons.DesignEditingControlsLeftOffset = 42
        Me.epeAlarmIcons.EditingControlWidth = 212
        Me.epeAlarmIcons.Location = New System.Drawing.Point(3, 31)
        Me.epeAlarmIcons.Name = "epeAlarmIcons"
        Me.epeAlarmIcons.ObjectQuery = "Alarm"
        Me.epeAlarmIcons.PropertyName = "Alarm:"
        Me.epeAlarmIcons.Size = New System.Drawing.Size(284, 25)
        Me.epeAlarmIcons.TabIndex = 52
        '
        'epeBlindIcons
        '
        Me.epeBlindIcons.AutoSizeEditingControl = False
        Me.epeBlindIcons.AutoSizePropertyName = False
        Me.epeBlindIcons.DesignEditingControlsLeftOffset = 42
        Me.epeBlindIcons.EditingControlWidth = 212
        Me.epeBlindIcons.Location = New System.Drawing.Point(3, 85)
        Me.epeBlindIcons.Name = "epeBlindIcons"
        Me.epeBlindIcons.ObjectQuery = "Blind"
        Me.epeBlindIcons.PropertyName = "Blind:"
        Me.epeBlindIcons.Size = New System.Drawing.Size(284, 25)
        Me.epeBlindIcons.TabIndex = 54
        '
        'epeLightIcons
        '
        Me.epeLightIcons.AutoSizeEditingControl = False
        Me.epeLightIcons.AutoSizePropertyName = False
        Me.epeLightIcons.DesignEditingControlsLeftOffset = 42
        Me.epeLightIcons.EditingControlWidth = 212
        Me.epeLightIcons.Location = New System.Drawing.Point(3, 58)
        Me.epeLightIcons.Name = "epeLightIcons"
        Me.epeLightIcons.ObjectQuery = "Light"
        Me.epeLightIcons.PropertyName = "Light:"
        Me.epeLightIcons.Size = New System.Drawing.Size(284, 25)
        Me.epeLightIcons.TabIndex = 53
        '
        'SmartVueIconSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "SmartVueIconSelection"
        Me.Size = New System.Drawing.Size(555, 147)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents epeEcoVueIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeUnitIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeOccupancyIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeFanSpeedIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeTemperatureIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeHvacModeIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeClockIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeAlarmIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeBlindIcons As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeLightIcons As Braretix.Network.Win.EnumPropertyEditor

End Class
End Namespace
