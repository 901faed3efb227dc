' A Windows Forms editor window built on ObjectForm, holding the controls for a smart sensor
' module's settings: panels, bit-field editors, a checked list, text boxes for a two-line welcome
' message, and fan-speed and HVAC-mode buttons. The constructor relies on the designer's
' InitializeComponent to create and arrange these controls, and Dispose releases them through the
' components container. Three private fields keep a resource, a loading flag and a UI platform for
' use by the class's other members.
#Region " Imports "

Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Win

Imports Infragistics.Win.UltraWinToolbars

#End Region

Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SmartSensorModuleConfiguration
    Inherits ObjectForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is released only on an explicit Dispose call (disposing is
        ' True), not from a finalizer. The Nothing check covers forms whose designer code created
        ' no container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not components existed, so ObjectForm always gets to
        ' release its own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls. Each field stays Nothing until
    ''' InitializeComponent assigns it.
    ''' </summary>
    Friend WithEvents objHvacMode3 As Braretix.Network.Win.ObjectPanel
    Friend WithEvents objHvacMode1 As Braretix.Network.Win.ObjectPanel
    Friend WithEvents objHvacMode2 As Braretix.Network.Win.ObjectPanel
    Friend WithEvents pnlHvacMode As Braretix.Network.Win.ObjectPanel
    Friend WithEvents chklstCustom As System.Windows.Forms.CheckedListBox
    Friend WithEvents ogbCustomValues As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents UltraTabPageControl4 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents UltraTabPageControl7 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents veCustomDescription As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents btnFanSpeed As System.Windows.Forms.Button
    Friend WithEvents btnHvacMode As System.Windows.Forms.Button
    Friend WithEvents gbScrollingDisplay As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents bfeDisplayFlag15 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeDisplayFlag14 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeDisplayFlag10 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents gbStaticDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents bfeHomePageFlag15 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHomePageFlag14 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHomePageFlag10 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtWelcomeMessageTop As System.Windows.Forms.TextBox
    Friend WithEvents txtWelcomeMessageBottom As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents bfeUseSiTempUnit As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeHomePageFlag3 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents FlowLayoutPanel2 As Braretix.Network.Win.ObjectFlowLayoutPanel
    Friend WithEvents bfeDisplayFlag7 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeDisplayFlag8 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents bfeDisplayFlag9 As Braretix.Network.Win.Lon.BitFieldEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider

#Region " Private Members "

    ''' <summary>
    ''' The constructor leaves these three fields at their defaults: Nothing for the two object
    ''' fields and False for m_Loading.
    ''' </summary>
    Private m_Resource As NeuronChipSmartSensorModuleResource
    Private m_Loading As Boolean

    Private m_UIPlatform As NeuronChipUIPlatform

#End Region

#Region " Constructors "


    ''' <summary>
    ''' InitializeComponent must run first, because every control field is Nothing until it does.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

End Class
End Namespace
