Namespace UIPlatforms.Formats
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EngineeringUnitsFormat
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.peUnits = New Braretix.Gpl.UI.UIPlatforms.Bacnet.BacnetUnitPropertyEditor()
        Me.SuspendLayout()
        '
        'peUnits
        '
        Me.peUnits.EditingControlWidth = 270
        Me.peUnits.Location = New System.Drawing.Point(13, 11)
        Me.peUnits.MaximumUnitIdValue = 65535
        Me.peUnits.Name = "peUnits"
        Me.peUnits.PropertyName = "Units"
        Me.peUnits.Size = New System.Drawing.Size(341, 25)
        Me.peUnits.TabIndex = 11
        Me.peUnits.UnitsDisplayMode = Braretix.Gpl.UI.UIPlatforms.Bacnet.UnitNameModeDisplay.ShortName
        '
        'EngineeringUnitsFormat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.peUnits)
        Me.Name = "EngineeringUnitsFormat"
        Me.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.Size = New System.Drawing.Size(354, 70)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents peUnits As UIPlatforms.Bacnet.BacnetUnitPropertyEditor
End Class
End Namespace
