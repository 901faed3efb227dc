' Defines four Logic-category blocks, each with a numeric Output port. BitwiseAnd and BitwiseOr
' take ten numeric inputs, of which only the first two start visible. RightShift and LeftShift
' take an Input value and a Bits value. Every class builds its ports in CreatePorts, which both
' the parameterless and the deserializing constructor call. Clone makes a fresh instance through
' the parameterless constructor, so the ports exist before CopyShapeProperties fills in the
' properties. Within each pair, the classes differ only in class, name, help id and image.
Imports Braretix

Namespace Shapes.Blocks

    <Serializable(), ContextualHelp(678)> Public Class BitwiseAnd
        Inherits Block

#Region " Block Base Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Bitwise And"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return GetBlockImage("BitwiseAnd")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Logic
            End Get
        End Property

        ''' <summary>
        ''' Overridden to False, which opts this block out of the base's automatic input-port
        ''' priority assignment.
        ''' </summary>
        Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Ports are recreated after the base restores state, so a deserialized block has the
            ' same ten inputs and output as a new one.
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region

#Region " Shape Overrides "

        Private Sub CreatePorts()
            ' Order matters: the loop below addresses ports by position, so Input1 must stay at
            ' index 0 and Input2 at index 1. Only these first two get True as the fourth argument.
            InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True))
            InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True))
            InputPorts.Add(New InputPort(Me, "Input3", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input4", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input5", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input6", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input7", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input8", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input9", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input10", PortType.Numeric, False))
            ' Indices are zero-based, so 2 To 9 hides the eight ports Input3 to Input10 and leaves
            ' Input1 and Input2 shown. Inserting or reordering inputs above changes which ports
            ' get hidden.
            For i As Integer = 2 To 9
                InputPorts(i).Visible = False
            Next
            ' The output goes into OutputPorts, which the hiding loop never touches, so it stays
            ' visible.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

#End Region

#Region " Clone "

        Public Overloads Overrides Function Clone() As Shape
            ' The constructor supplies all eleven ports. CopyShapeProperties then copies the
            ' settings onto them.
            Dim cl As New BitwiseAnd()
            CopyShapeProperties(cl)
            Return cl
        End Function

#End Region

    End Class

    <Serializable(), ContextualHelp(683)> Public Class BitwiseOr
        Inherits Block

#Region " Block Base Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Bitwise Or"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return GetBlockImage("BitwiseOr")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Logic
            End Get
        End Property

        ''' <summary>
        ''' As in BitwiseAnd, this block opts out of automatic input-port priority assignment.
        ''' </summary>
        Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Rebuilds the ten inputs and the output after the base restore, matching a newly
            ' created block.
            CreatePorts()
        End Sub

#End Region

#Region " Shape Overrides "

        Private Sub CreatePorts()
            ' Input1 and Input2 must stay first, because the loop below hides ports by position
            ' and only these two get True as the fourth argument.
            InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True))
            InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True))
            InputPorts.Add(New InputPort(Me, "Input3", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input4", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input5", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input6", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input7", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input8", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input9", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "Input10", PortType.Numeric, False))
            ' This hides positions 2 to 9, which are Input3 to Input10, leaving two inputs shown
            ' exactly as in BitwiseAnd.
            For i As Integer = 2 To 9
                InputPorts(i).Visible = False
            Next
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

#End Region

#Region " Clone "

        Public Overloads Overrides Function Clone() As Shape
            ' The new instance already has its ports from the constructor. Only the properties are
            ' copied across.
            Dim cl As New BitwiseOr()
            CopyShapeProperties(cl)
            Return cl
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Bitwise right shift of an input value
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), ContextualHelp(599)> Public Class RightShift
        Inherits Block

#Region " Block Base Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Right Bit Shift"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return GetBlockImage("LogicShiftRight")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Logic
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The deserialized block gets its Input and Bits ports rebuilt here after the base
            ' restore.
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region

#Region " Shape Overrides "

        Private Sub CreatePorts()
            ' Unlike the bitwise blocks, this class keeps the base
            ' AllowInputPortPriorityAutoAssignation. It passes a trailing argument to each
            ' InputPort instead: 2 for Input, added first at position 0, and 1 for Bits at
            ' position 1.
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 2))
            InputPorts.Add(New InputPort(Me, "Bits", PortType.Numeric, True, 1))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

#End Region

#Region " Clone "

        Public Overloads Overrides Function Clone() As Shape
            ' Ports come from the constructor, then properties from CopyShapeProperties.
            Dim cl As New RightShift()
            CopyShapeProperties(cl)
            Return cl
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Bitwise left shift of an input value
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), ContextualHelp(629)> Public Class LeftShift
        Inherits Block

#Region " Block Base Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Left Bit Shift"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return GetBlockImage("LogicShiftLeft")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Logic
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Rebuilds the ports after the base restores state, as in RightShift.
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region

#Region " Shape Overrides "

        Private Sub CreatePorts()
            ' The port layout matches RightShift, including the trailing 2 and 1. Apart from the
            ' class itself, only the name, image and help id tell the two blocks apart, so mirror
            ' any port change in RightShift.
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 2))
            InputPorts.Add(New InputPort(Me, "Bits", PortType.Numeric, True, 1))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

#End Region

#Region " Clone "

        Public Overloads Overrides Function Clone() As Shape
            ' The parameterless constructor builds the ports, and CopyShapeProperties copies the
            ' settings.
            Dim cl As New LeftShift()
            CopyShapeProperties(cl)
            Return cl
        End Function

#End Region

    End Class

End Namespace
