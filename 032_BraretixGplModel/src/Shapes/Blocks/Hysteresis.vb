' Produces an on/off output with a dead band: it turns on when Input crosses SwitchOn, turns off
' when Input crosses SwitchOff, and keeps its last value while Input lies between them. Five
' comparators feed two Or gates and three Switch shapes. The final switch feeds its own output
' back into its Off input to hold the previous state. The Condition comparator (SwitchOn ≥
' SwitchOff) chooses between a direct mode, which is on above SwitchOn, and a reverse mode, which
' is on below SwitchOn, so the thresholds may be given in either order. CreateBlocks builds all of
' the wiring, and both constructors call it.
Imports System.Drawing
Imports Braretix.Gpl.Info
Namespace Shapes.Blocks

    ''' <summary>
    ''' Hysteresis Block
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(108)> _
    Public Class Hysteresis
        Inherits CompositeBlock

#Region "Properties"

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Hysteresis"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Hysteresis")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

#End Region

#Region "Constructor"
        Public Sub New()
            CreateBlocks()
            ' Only this constructor sets the width and marks the output as boolean.
            Me.Width = 120
            OutputPorts(0).Format = New BooleanFormat
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub
#End Region

#Region "Methods"

        'Create the blocks
        Public Sub CreateBlocks()

            'create internal shapes
            Dim ge1 As New GreaterOrEqual
            Dim le1 As New LessOrEqual
            ' switch1 drives the exported Output; its Off input is its own output, so when its
            ' Select is false it repeats its previous value.
            Dim switch1 As New Switch
            Dim or1 As New [Or]
            Dim ge2 As New GreaterOrEqual
            Dim le2 As New LessOrEqual
            Dim ge3 As New GreaterOrEqual
            Dim or2 As New [Or]
            ' switch2 supplies the new state once Input is outside the band: Input ≥ SwitchOn in
            ' direct mode, Input ≤ SwitchOn in reverse mode.
            Dim switch2 As New Switch
            ' switch3 reports whether Input is outside the band: in direct mode it passes or1
            ' (Input ≥ SwitchOn or Input ≤ SwitchOff), and in reverse mode it passes or2 (Input ≤
            ' SwitchOn or Input ≥ SwitchOff).
            Dim switch3 As New Switch

            'Create exported shapes
            Me.CreateExportedInput("Input", PortType.Numeric, New Point(36, 108), True)
            Me.CreateExportedInput("SwitchOn", PortType.Numeric, New Point(36, 168), True)
            Me.CreateExportedInput("SwitchOff", PortType.Numeric, New Point(36, 216), True)
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(828, 276), True)

            'Create links
            Block.CreateLink(ge1.OutputPorts("Output"), or1.InputPorts("Input1"))
            Block.CreateLink(ge1.OutputPorts("Output"), switch2.InputPorts("On"))
            Block.CreateLink(le1.OutputPorts("Output"), or1.InputPorts("Input2"))
            Block.CreateLink(switch1.OutputPorts("Output"), Me.OutputPorts("Output"))
            ' This self-link holds the output while Input stays inside the band; without it there
            ' would be no hysteresis.
            Block.CreateLink(switch1.OutputPorts("Output"), switch1.InputPorts("Off"))
            Block.CreateLink(or1.OutputPorts("Output"), switch3.InputPorts("On"))
            Block.CreateLink(ge2.OutputPorts("Output"), switch2.InputPorts("Select"))
            Block.CreateLink(ge2.OutputPorts("Output"), switch3.InputPorts("Select"))
            Block.CreateLink(le2.OutputPorts("Output"), or2.InputPorts("Input1"))
            Block.CreateLink(le2.OutputPorts("Output"), switch2.InputPorts("Off"))
            Block.CreateLink(ge3.OutputPorts("Output"), or2.InputPorts("Input2"))
            Block.CreateLink(or2.OutputPorts("Output"), switch3.InputPorts("Off"))
            Block.CreateLink(switch2.OutputPorts("Output"), switch1.InputPorts("On"))
            ' switch1 takes switch2's new state only when switch3 reports that Input is outside
            ' the band.
            Block.CreateLink(switch3.OutputPorts("Output"), switch1.InputPorts("Select"))
            Block.CreateLink(Me.InputPorts("Input"), ge1.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("Input"), le1.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("Input"), le2.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("Input"), ge3.InputPorts("Input1"))
            ' With SwitchOn 25 and SwitchOff 20, an Input of 26 sets the output true and an Input
            ' of 22 keeps it true through the feedback. An Input of 19 makes or1 true while OnDir
            ' is false, so the output becomes false.
            Block.CreateLink(Me.InputPorts("SwitchOn"), ge1.InputPorts("Input2"))
            ' Condition compares SwitchOn with SwitchOff; equal thresholds count as direct mode.
            Block.CreateLink(Me.InputPorts("SwitchOn"), ge2.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("SwitchOn"), le2.InputPorts("Input2"))
            Block.CreateLink(Me.InputPorts("SwitchOff"), le1.InputPorts("Input2"))
            Block.CreateLink(Me.InputPorts("SwitchOff"), ge2.InputPorts("Input2"))
            Block.CreateLink(Me.InputPorts("SwitchOff"), ge3.InputPorts("Input2"))

            'Set positions
            ge1.Bounds = New Rectangle(180, 84, 96, 61)
            ' The Dir comparators serve only direct mode and the Rev comparators serve only
            ' reverse mode.
            ge1.Name = "OnDir"
            le1.Bounds = New Rectangle(180, 156, 96, 61)
            le1.Name = "OffDir"
            switch1.Bounds = New Rectangle(696, 252, 96, 73)
            or1.Bounds = New Rectangle(312, 144, 96, 61)
            ge2.Bounds = New Rectangle(180, 264, 96, 61)
            ge2.Name = "Condition"
            le2.Bounds = New Rectangle(180, 384, 96, 61)
            le2.Name = "OnRev"
            ge3.Bounds = New Rectangle(180, 456, 96, 61)
            ge3.Name = "OffRev"
            or2.Bounds = New Rectangle(312, 444, 96, 61)
            switch2.Bounds = New Rectangle(504, 216, 96, 73)
            switch3.Bounds = New Rectangle(504, 312, 96, 73)

            'Add to collection
            Me.Shapes.Add(ge1)
            Me.Shapes.Add(le1)
            Me.Shapes.Add(switch1)
            Me.Shapes.Add(or1)
            Me.Shapes.Add(ge2)
            Me.Shapes.Add(le2)
            Me.Shapes.Add(ge3)
            Me.Shapes.Add(or2)
            Me.Shapes.Add(switch2)
            Me.Shapes.Add(switch3)
        End Sub

        ''' <summary>
        ''' The copy builds its own internal network in its constructor instead of sharing these
        ''' shapes.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim newhysteresis As New Hysteresis
            CopyShapeProperties(newhysteresis)
            Return newhysteresis
        End Function

#End Region

    End Class
End Namespace
