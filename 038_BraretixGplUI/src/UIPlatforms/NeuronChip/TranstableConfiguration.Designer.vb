Namespace UIPlatforms.NeuronChip
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TranstableConfiguration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.objPanel = New Braretix.Network.Win.ObjectPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbFinalsRange = New System.Windows.Forms.Label()
        Me.lbInputsRange = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.veFinal15 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput15 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal14 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput14 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal13 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput13 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal12 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput12 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal11 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput11 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal10 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput10 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal9 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput9 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal8 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput8 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal7 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput7 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal6 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput6 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal5 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput5 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal4 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput4 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal3 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput3 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal2 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput2 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal1 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput1 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veFinal0 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.veInput0 = New Braretix.Network.Win.Lon.ValueEditor()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.EToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.objPanel.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.veFinal15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veFinal0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.veInput0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'objPanel
        '
        Me.objPanel.Controls.Add(Me.Label2)
        Me.objPanel.Controls.Add(Me.lbFinalsRange)
        Me.objPanel.Controls.Add(Me.lbInputsRange)
        Me.objPanel.Controls.Add(Me.Label1)
        Me.objPanel.Controls.Add(Me.TableLayoutPanel1)
        Me.objPanel.Controls.Add(Me.MenuStrip1)
        Me.objPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objPanel.Location = New System.Drawing.Point(0, 0)
        Me.objPanel.Name = "objPanel"
        Me.objPanel.Size = New System.Drawing.Size(259, 446)
        Me.objPanel.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(149, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Output value"
        '
        'lbFinalsRange
        '
        Me.lbFinalsRange.AutoSize = True
        Me.lbFinalsRange.Location = New System.Drawing.Point(126, 26)
        Me.lbFinalsRange.Name = "lbFinalsRange"
        Me.lbFinalsRange.Size = New System.Drawing.Size(115, 13)
        Me.lbFinalsRange.TabIndex = 1
        Me.lbFinalsRange.Text = "[-83886.08 - 83886.07]"
        '
        'lbInputsRange
        '
        Me.lbInputsRange.Location = New System.Drawing.Point(12, 26)
        Me.lbInputsRange.Name = "lbInputsRange"
        Me.lbInputsRange.Size = New System.Drawing.Size(119, 13)
        Me.lbInputsRange.TabIndex = 1
        Me.lbInputsRange.Text = "[  4 - 20 milliAmps  ]"
        Me.lbInputsRange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(42, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Input value"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal15, 1, 15)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput15, 0, 15)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal14, 1, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput14, 0, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal13, 1, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput13, 0, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal12, 1, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput12, 0, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal11, 1, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput11, 0, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal10, 1, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput10, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal9, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput9, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal8, 1, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput8, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal7, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput7, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal6, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput6, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal5, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput5, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal4, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput4, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal3, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput3, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.veFinal0, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.veInput0, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(26, 44)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 16
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.25!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(221, 355)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'veFinal15
        '
        Me.veFinal15.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal15.EditorLeft = 1
        Me.veFinal15.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal15.FieldName = "FieldName: "
        Me.veFinal15.FieldNameVisible = False
        Me.veFinal15.Location = New System.Drawing.Point(115, 331)
        Me.veFinal15.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal15.Name = "veFinal15"
        Me.veFinal15.NumericFormat = "0.##"
        Me.veFinal15.ObjectQuery = "FinalValues/Elements(15)"
        Me.veFinal15.RangeVisible = False
        Me.veFinal15.Size = New System.Drawing.Size(100, 22)
        Me.veFinal15.TabIndex = 32
        Me.veFinal15.UnitsVisible = False
        '
        'veInput15
        '
        Me.veInput15.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput15.EditorLeft = 1
        Me.veInput15.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput15.FieldName = "FieldName: "
        Me.veInput15.FieldNameVisible = False
        Me.veInput15.Location = New System.Drawing.Point(5, 331)
        Me.veInput15.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput15.Name = "veInput15"
        Me.veInput15.ObjectQuery = "InputValues/Elements(15)"
        Me.veInput15.RangeVisible = False
        Me.veInput15.Size = New System.Drawing.Size(100, 22)
        Me.veInput15.TabIndex = 31
        Me.veInput15.UnitsVisible = False
        '
        'veFinal14
        '
        Me.veFinal14.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal14.EditorLeft = 1
        Me.veFinal14.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal14.FieldName = "FieldName: "
        Me.veFinal14.FieldNameVisible = False
        Me.veFinal14.Location = New System.Drawing.Point(115, 308)
        Me.veFinal14.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal14.Name = "veFinal14"
        Me.veFinal14.NumericFormat = "0.##"
        Me.veFinal14.ObjectQuery = "FinalValues/Elements(14)"
        Me.veFinal14.RangeVisible = False
        Me.veFinal14.Size = New System.Drawing.Size(100, 22)
        Me.veFinal14.TabIndex = 30
        Me.veFinal14.UnitsVisible = False
        '
        'veInput14
        '
        Me.veInput14.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput14.EditorLeft = 1
        Me.veInput14.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput14.FieldName = "FieldName: "
        Me.veInput14.FieldNameVisible = False
        Me.veInput14.Location = New System.Drawing.Point(5, 308)
        Me.veInput14.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput14.Name = "veInput14"
        Me.veInput14.ObjectQuery = "InputValues/Elements(14)"
        Me.veInput14.RangeVisible = False
        Me.veInput14.Size = New System.Drawing.Size(100, 22)
        Me.veInput14.TabIndex = 29
        Me.veInput14.UnitsVisible = False
        '
        'veFinal13
        '
        Me.veFinal13.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal13.EditorLeft = 1
        Me.veFinal13.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal13.FieldName = "FieldName: "
        Me.veFinal13.FieldNameVisible = False
        Me.veFinal13.Location = New System.Drawing.Point(115, 286)
        Me.veFinal13.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal13.Name = "veFinal13"
        Me.veFinal13.NumericFormat = "0.##"
        Me.veFinal13.ObjectQuery = "FinalValues/Elements(13)"
        Me.veFinal13.RangeVisible = False
        Me.veFinal13.Size = New System.Drawing.Size(100, 22)
        Me.veFinal13.TabIndex = 28
        Me.veFinal13.UnitsVisible = False
        '
        'veInput13
        '
        Me.veInput13.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput13.EditorLeft = 1
        Me.veInput13.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput13.FieldName = "FieldName: "
        Me.veInput13.FieldNameVisible = False
        Me.veInput13.Location = New System.Drawing.Point(5, 286)
        Me.veInput13.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput13.Name = "veInput13"
        Me.veInput13.ObjectQuery = "InputValues/Elements(13)"
        Me.veInput13.RangeVisible = False
        Me.veInput13.Size = New System.Drawing.Size(100, 22)
        Me.veInput13.TabIndex = 27
        Me.veInput13.UnitsVisible = False
        '
        'veFinal12
        '
        Me.veFinal12.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal12.EditorLeft = 1
        Me.veFinal12.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal12.FieldName = "FieldName: "
        Me.veFinal12.FieldNameVisible = False
        Me.veFinal12.Location = New System.Drawing.Point(115, 264)
        Me.veFinal12.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal12.Name = "veFinal12"
        Me.veFinal12.NumericFormat = "0.##"
        Me.veFinal12.ObjectQuery = "FinalValues/Elements(12)"
        Me.veFinal12.RangeVisible = False
        Me.veFinal12.Size = New System.Drawing.Size(100, 22)
        Me.veFinal12.TabIndex = 26
        Me.veFinal12.UnitsVisible = False
        '
        'veInput12
        '
        Me.veInput12.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput12.EditorLeft = 1
        Me.veInput12.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput12.FieldName = "FieldName: "
        Me.veInput12.FieldNameVisible = False
        Me.veInput12.Location = New System.Drawing.Point(5, 264)
        Me.veInput12.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput12.Name = "veInput12"
        Me.veInput12.ObjectQuery = "InputValues/Elements(12)"
        Me.veInput12.RangeVisible = False
        Me.veInput12.Size = New System.Drawing.Size(100, 22)
        Me.veInput12.TabIndex = 25
        Me.veInput12.UnitsVisible = False
        '
        'veFinal11
        '
        Me.veFinal11.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal11.EditorLeft = 1
        Me.veFinal11.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal11.FieldName = "FieldName: "
        Me.veFinal11.FieldNameVisible = False
        Me.veFinal11.Location = New System.Drawing.Point(115, 242)
        Me.veFinal11.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal11.Name = "veFinal11"
        Me.veFinal11.NumericFormat = "0.##"
        Me.veFinal11.ObjectQuery = "FinalValues/Elements(11)"
        Me.veFinal11.RangeVisible = False
        Me.veFinal11.Size = New System.Drawing.Size(100, 22)
        Me.veFinal11.TabIndex = 24
        Me.veFinal11.UnitsVisible = False
        '
        'veInput11
        '
        Me.veInput11.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput11.EditorLeft = 1
        Me.veInput11.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput11.FieldName = "FieldName: "
        Me.veInput11.FieldNameVisible = False
        Me.veInput11.Location = New System.Drawing.Point(5, 242)
        Me.veInput11.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput11.Name = "veInput11"
        Me.veInput11.ObjectQuery = "InputValues/Elements(11)"
        Me.veInput11.RangeVisible = False
        Me.veInput11.Size = New System.Drawing.Size(100, 22)
        Me.veInput11.TabIndex = 23
        Me.veInput11.UnitsVisible = False
        '
        'veFinal10
        '
        Me.veFinal10.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal10.EditorLeft = 1
        Me.veFinal10.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal10.FieldName = "FieldName: "
        Me.veFinal10.FieldNameVisible = False
        Me.veFinal10.Location = New System.Drawing.Point(115, 220)
        Me.veFinal10.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal10.Name = "veFinal10"
        Me.veFinal10.NumericFormat = "0.##"
        Me.veFinal10.ObjectQuery = "FinalValues/Elements(10)"
        Me.veFinal10.RangeVisible = False
        Me.veFinal10.Size = New System.Drawing.Size(100, 22)
        Me.veFinal10.TabIndex = 22
        Me.veFinal10.UnitsVisible = False
        '
        'veInput10
        '
        Me.veInput10.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput10.EditorLeft = 1
        Me.veInput10.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput10.FieldName = "FieldName: "
        Me.veInput10.FieldNameVisible = False
        Me.veInput10.Location = New System.Drawing.Point(5, 220)
        Me.veInput10.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput10.Name = "veInput10"
        Me.veInput10.ObjectQuery = "InputValues/Elements(10)"
        Me.veInput10.RangeVisible = False
        Me.veInput10.Size = New System.Drawing.Size(100, 22)
        Me.veInput10.TabIndex = 21
        Me.veInput10.UnitsVisible = False
        '
        'veFinal9
        '
        Me.veFinal9.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal9.EditorLeft = 1
        Me.veFinal9.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal9.FieldName = "FieldName: "
        Me.veFinal9.FieldNameVisible = False
        Me.veFinal9.Location = New System.Drawing.Point(115, 198)
        Me.veFinal9.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal9.Name = "veFinal9"
        Me.veFinal9.NumericFormat = "0.##"
        Me.veFinal9.ObjectQuery = "FinalValues/Elements(9)"
        Me.veFinal9.RangeVisible = False
        Me.veFinal9.Size = New System.Drawing.Size(100, 22)
        Me.veFinal9.TabIndex = 20
        Me.veFinal9.UnitsVisible = False
        '
        'veInput9
        '
        Me.veInput9.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput9.EditorLeft = 1
        Me.veInput9.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput9.FieldName = "FieldName: "
        Me.veInput9.FieldNameVisible = False
        Me.veInput9.Location = New System.Drawing.Point(5, 198)
        Me.veInput9.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput9.Name = "veInput9"
        Me.veInput9.ObjectQuery = "InputValues/Elements(9)"
        Me.veInput9.RangeVisible = False
        Me.veInput9.Size = New System.Drawing.Size(100, 22)
        Me.veInput9.TabIndex = 19
        Me.veInput9.UnitsVisible = False
        '
        'veFinal8
        '
        Me.veFinal8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal8.EditorLeft = 1
        Me.veFinal8.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal8.FieldName = "FieldName: "
        Me.veFinal8.FieldNameVisible = False
        Me.veFinal8.Location = New System.Drawing.Point(115, 176)
        Me.veFinal8.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal8.Name = "veFinal8"
        Me.veFinal8.NumericFormat = "0.##"
        Me.veFinal8.ObjectQuery = "FinalValues/Elements(8)"
        Me.veFinal8.RangeVisible = False
        Me.veFinal8.Size = New System.Drawing.Size(100, 22)
        Me.veFinal8.TabIndex = 18
        Me.veFinal8.UnitsVisible = False
        '
        'veInput8
        '
        Me.veInput8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput8.EditorLeft = 1
        Me.veInput8.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput8.FieldName = "FieldName: "
        Me.veInput8.FieldNameVisible = False
        Me.veInput8.Location = New System.Drawing.Point(5, 176)
        Me.veInput8.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput8.Name = "veInput8"
        Me.veInput8.ObjectQuery = "InputValues/Elements(8)"
        Me.veInput8.RangeVisible = False
        Me.veInput8.Size = New System.Drawing.Size(100, 22)
        Me.veInput8.TabIndex = 17
        Me.veInput8.UnitsVisible = False
        '
        'veFinal7
        '
        Me.veFinal7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal7.EditorLeft = 1
        Me.veFinal7.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal7.FieldName = "FieldName: "
        Me.veFinal7.FieldNameVisible = False
        Me.veFinal7.Location = New System.Drawing.Point(115, 154)
        Me.veFinal7.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal7.Name = "veFinal7"
        Me.veFinal7.NumericFormat = "0.##"
        Me.veFinal7.ObjectQuery = "FinalValues/Elements(7)"
        Me.veFinal7.RangeVisible = False
        Me.veFinal7.Size = New System.Drawing.Size(100, 22)
        Me.veFinal7.TabIndex = 16
        Me.veFinal7.UnitsVisible = False
        '
        'veInput7
        '
        Me.veInput7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput7.EditorLeft = 1
        Me.veInput7.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput7.FieldName = "FieldName: "
        Me.veInput7.FieldNameVisible = False
        Me.veInput7.Location = New System.Drawing.Point(5, 154)
        Me.veInput7.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput7.Name = "veInput7"
        Me.veInput7.ObjectQuery = "InputValues/Elements(7)"
        Me.veInput7.RangeVisible = False
        Me.veInput7.Size = New System.Drawing.Size(100, 22)
        Me.veInput7.TabIndex = 15
        Me.veInput7.UnitsVisible = False
        '
        'veFinal6
        '
        Me.veFinal6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal6.EditorLeft = 1
        Me.veFinal6.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal6.FieldName = "FieldName: "
        Me.veFinal6.FieldNameVisible = False
        Me.veFinal6.Location = New System.Drawing.Point(115, 132)
        Me.veFinal6.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal6.Name = "veFinal6"
        Me.veFinal6.NumericFormat = "0.##"
        Me.veFinal6.ObjectQuery = "FinalValues/Elements(6)"
        Me.veFinal6.RangeVisible = False
        Me.veFinal6.Size = New System.Drawing.Size(100, 22)
        Me.veFinal6.TabIndex = 14
        Me.veFinal6.UnitsVisible = False
        '
        'veInput6
        '
        Me.veInput6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput6.EditorLeft = 1
        Me.veInput6.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput6.FieldName = "FieldName: "
        Me.veInput6.FieldNameVisible = False
        Me.veInput6.Location = New System.Drawing.Point(5, 132)
        Me.veInput6.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput6.Name = "veInput6"
        Me.veInput6.ObjectQuery = "InputValues/Elements(6)"
        Me.veInput6.RangeVisible = False
        Me.veInput6.Size = New System.Drawing.Size(100, 22)
        Me.veInput6.TabIndex = 13
        Me.veInput6.UnitsVisible = False
        '
        'veFinal5
        '
        Me.veFinal5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal5.EditorLeft = 1
        Me.veFinal5.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal5.FieldName = "FieldName: "
        Me.veFinal5.FieldNameVisible = False
        Me.veFinal5.Location = New System.Drawing.Point(115, 110)
        Me.veFinal5.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal5.Name = "veFinal5"
        Me.veFinal5.NumericFormat = "0.##"
        Me.veFinal5.ObjectQuery = "FinalValues/Elements(5)"
        Me.veFinal5.RangeVisible = False
        Me.veFinal5.Size = New System.Drawing.Size(100, 22)
        Me.veFinal5.TabIndex = 12
        Me.veFinal5.UnitsVisible = False
        '
        'veInput5
        '
        Me.veInput5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput5.EditorLeft = 1
        Me.veInput5.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput5.FieldName = "FieldName: "
        Me.veInput5.FieldNameVisible = False
        Me.veInput5.Location = New System.Drawing.Point(5, 110)
        Me.veInput5.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput5.Name = "veInput5"
        Me.veInput5.ObjectQuery = "InputValues/Elements(5)"
        Me.veInput5.RangeVisible = False
        Me.veInput5.Size = New System.Drawing.Size(100, 22)
        Me.veInput5.TabIndex = 11
        Me.veInput5.UnitsVisible = False
        '
        'veFinal4
        '
        Me.veFinal4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal4.EditorLeft = 1
        Me.veFinal4.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal4.FieldName = "FieldName: "
        Me.veFinal4.FieldNameVisible = False
        Me.veFinal4.Location = New System.Drawing.Point(115, 88)
        Me.veFinal4.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal4.Name = "veFinal4"
        Me.veFinal4.NumericFormat = "0.##"
        Me.veFinal4.ObjectQuery = "FinalValues/Elements(4)"
        Me.veFinal4.RangeVisible = False
        Me.veFinal4.Size = New System.Drawing.Size(100, 22)
        Me.veFinal4.TabIndex = 10
        Me.veFinal4.UnitsVisible = False
        '
        'veInput4
        '
        Me.veInput4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput4.EditorLeft = 1
        Me.veInput4.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput4.FieldName = "FieldName: "
        Me.veInput4.FieldNameVisible = False
        Me.veInput4.Location = New System.Drawing.Point(5, 88)
        Me.veInput4.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput4.Name = "veInput4"
        Me.veInput4.ObjectQuery = "InputValues/Elements(4)"
        Me.veInput4.RangeVisible = False
        Me.veInput4.Size = New System.Drawing.Size(100, 22)
        Me.veInput4.TabIndex = 9
        Me.veInput4.UnitsVisible = False
        '
        'veFinal3
        '
        Me.veFinal3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal3.EditorLeft = 1
        Me.veFinal3.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal3.FieldName = "FieldName: "
        Me.veFinal3.FieldNameVisible = False
        Me.veFinal3.Location = New System.Drawing.Point(115, 66)
        Me.veFinal3.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal3.Name = "veFinal3"
        Me.veFinal3.NumericFormat = "0.##"
        Me.veFinal3.ObjectQuery = "FinalValues/Elements(3)"
        Me.veFinal3.RangeVisible = False
        Me.veFinal3.Size = New System.Drawing.Size(100, 22)
        Me.veFinal3.TabIndex = 8
        Me.veFinal3.UnitsVisible = False
        '
        'veInput3
        '
        Me.veInput3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput3.EditorLeft = 1
        Me.veInput3.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput3.FieldName = "FieldName: "
        Me.veInput3.FieldNameVisible = False
        Me.veInput3.Location = New System.Drawing.Point(5, 66)
        Me.veInput3.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput3.Name = "veInput3"
        Me.veInput3.ObjectQuery = "InputValues/Elements(3)"
        Me.veInput3.RangeVisible = False
        Me.veInput3.Size = New System.Drawing.Size(100, 22)
        Me.veInput3.TabIndex = 7
        Me.veInput3.UnitsVisible = False
        '
        'veFinal2
        '
        Me.veFinal2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal2.EditorLeft = 1
        Me.veFinal2.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal2.FieldName = "FieldName: "
        Me.veFinal2.FieldNameVisible = False
        Me.veFinal2.Location = New System.Drawing.Point(115, 44)
        Me.veFinal2.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal2.Name = "veFinal2"
        Me.veFinal2.NumericFormat = "0.##"
        Me.veFinal2.ObjectQuery = "FinalValues/Elements(2)"
        Me.veFinal2.RangeVisible = False
        Me.veFinal2.Size = New System.Drawing.Size(100, 22)
        Me.veFinal2.TabIndex = 6
        Me.veFinal2.UnitsVisible = False
        '
        'veInput2
        '
        Me.veInput2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput2.EditorLeft = 1
        Me.veInput2.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput2.FieldName = "FieldName: "
        Me.veInput2.FieldNameVisible = False
        Me.veInput2.Location = New System.Drawing.Point(5, 44)
        Me.veInput2.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput2.Name = "veInput2"
        Me.veInput2.ObjectQuery = "InputValues/Elements(2)"
        Me.veInput2.RangeVisible = False
        Me.veInput2.Size = New System.Drawing.Size(100, 22)
        Me.veInput2.TabIndex = 5
        Me.veInput2.UnitsVisible = False
        '
        'veFinal1
        '
        Me.veFinal1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal1.EditorLeft = 1
        Me.veFinal1.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal1.FieldName = "FieldName: "
        Me.veFinal1.FieldNameVisible = False
        Me.veFinal1.Location = New System.Drawing.Point(115, 22)
        Me.veFinal1.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal1.Name = "veFinal1"
        Me.veFinal1.NumericFormat = "0.##"
        Me.veFinal1.ObjectQuery = "FinalValues/Elements(1)"
        Me.veFinal1.RangeVisible = False
        Me.veFinal1.Size = New System.Drawing.Size(100, 22)
        Me.veFinal1.TabIndex = 4
        Me.veFinal1.UnitsVisible = False
        '
        'veInput1
        '
        Me.veInput1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput1.EditorLeft = 1
        Me.veInput1.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput1.FieldName = "FieldName: "
        Me.veInput1.FieldNameVisible = False
        Me.veInput1.Location = New System.Drawing.Point(5, 22)
        Me.veInput1.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput1.Name = "veInput1"
        Me.veInput1.ObjectQuery = "InputValues/Elements(1)"
        Me.veInput1.RangeVisible = False
        Me.veInput1.Size = New System.Drawing.Size(100, 22)
        Me.veInput1.TabIndex = 3
        Me.veInput1.UnitsVisible = False
        '
        'veFinal0
        '
        Me.veFinal0.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veFinal0.EditorLeft = 1
        Me.veFinal0.EditorSize = New System.Drawing.Size(80, 20)
        Me.veFinal0.FieldName = "FieldName: "
        Me.veFinal0.FieldNameVisible = False
        Me.veFinal0.Location = New System.Drawing.Point(115, 0)
        Me.veFinal0.Margin = New System.Windows.Forms.Padding(0)
        Me.veFinal0.Name = "veFinal0"
        Me.veFinal0.NumericFormat = "0.##"
        Me.veFinal0.ObjectQuery = "FinalValues/Elements(0)"
        Me.veFinal0.RangeVisible = False
        Me.veFinal0.Size = New System.Drawing.Size(100, 22)
        Me.veFinal0.TabIndex = 2
        Me.veFinal0.UnitsVisible = False
        '
        'veInput0
        '
        Me.veInput0.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.veInput0.EditorLeft = 1
        Me.veInput0.EditorSize = New System.Drawing.Size(80, 20)
        Me.veInput0.FieldName = "FieldName: "
        Me.veInput0.FieldNameVisible = False
        Me.veInput0.Location = New System.Drawing.Point(5, 0)
        Me.veInput0.Margin = New System.Windows.Forms.Padding(0)
        Me.veInput0.Name = "veInput0"
        Me.veInput0.ObjectQuery = "InputValues/Elements(0)"
        Me.veInput0.RangeVisible = False
        Me.veInput0.Size = New System.Drawing.Size(100, 22)
        Me.veInput0.TabIndex = 1
        Me.veInput0.UnitsVisible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(259, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        Me.MenuStrip1.Visible = False
        '
        'EToolStripMenuItem
        '
        Me.EToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyTableToolStripMenuItem, Me.PasteTableToolStripMenuItem})
        Me.EToolStripMenuItem.Name = "EToolStripMenuItem"
        Me.EToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.EToolStripMenuItem.Text = "&Edit"
        '
        'CopyTableToolStripMenuItem
        '
        Me.CopyTableToolStripMenuItem.Name = "CopyTableToolStripMenuItem"
        Me.CopyTableToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.CopyTableToolStripMenuItem.Text = "Copy Table"
        '
        'PasteTableToolStripMenuItem
        '
        Me.PasteTableToolStripMenuItem.Name = "PasteTableToolStripMenuItem"
        Me.PasteTableToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.PasteTableToolStripMenuItem.Text = "Paste Table"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 401)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(259, 45)
        Me.Panel2.TabIndex = 8
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(93, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(174, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'TranstableConfiguration
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(259, 446)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.objPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "133")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TranstableConfiguration"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Trans Table Configuration"
        Me.objPanel.ResumeLayout(False)
        Me.objPanel.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.veFinal15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veFinal0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.veInput0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents veInput0 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal15 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput15 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal14 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput14 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal13 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput13 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal12 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput12 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal11 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput11 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal10 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput10 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal9 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput9 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal8 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput8 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal7 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput7 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal6 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput6 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal5 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput5 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal4 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput4 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal3 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput3 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal2 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput2 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal1 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veInput1 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents veFinal0 As Braretix.Network.Win.Lon.ValueEditor
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbFinalsRange As System.Windows.Forms.Label
    Friend WithEvents lbInputsRange As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents EToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
