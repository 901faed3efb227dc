#Region " Imports "

Imports Braretix.Core.DragNDrop
Imports Braretix.Network.Data.LoadPattern.Constants
Imports Braretix.Shared.Logging

#End Region ' Imports

Namespace Shapes.Blocks

#Region " Comparator "

#Region " LessOrEqual "

  ''' <summary>
  ''' Less or Equal Block. Perform Input1 less or equal than Input2 mathematic comparison
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(83)>
  Public Class LessOrEqual

    Inherits Block

#Region "Const"
    ''' <summary>
    ''' Gets the programmatic name
    ''' </summary>
    ''' <value>A string value</value>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Less Or Equal"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      ' The image key matches the class name here, unlike LessThan and GreaterThan, which use
      ' "Less" and "Greater".
      Return GetBlockImage("LessOrEqual")
    End Function

    ''' <summary>
    ''' Gets the block category
    ''' </summary>
    ''' <value>A BlockCategory value</value>
    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        ' Comparator blocks take their colour from BlockAppearanceManager, which falls back to the
        ' "Processed" key shared with six other categories.
        Return BlockCategory.Comparator
      End Get
    End Property

#End Region ' Const

#Region "Constructor"
    ''' <summary>
    ''' Class Constructor
    ''' </summary>
    Public Sub New()
      ' Ports must exist first, since OutputPorts(0) below is the output added by CreatePorts.
      CreatePorts()
      Width = 120
      ' The output port is created as PortType.Numeric; only its Format is switched to
      ' BooleanFormat here.
      OutputPorts(0).Format = New BooleanFormat()
    End Sub

    ''' <summary>
    ''' Class deserialization constructor
    ''' </summary>
    ''' <param name="info">An instance of SerializationInfo, for internal .NET use</param>
    ''' <param name="context">An instance of StreamingContext, for internal .NET use</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
               ByVal context As System.Runtime.Serialization.StreamingContext)
      ' Base state is restored first, then the same ports are built again in the same order as in
      ' the public constructor.
      MyBase.New(info, context)
      ' Width and the output Format are not set on this path.
      CreatePorts()
    End Sub

    ''' <summary>
    ''' Add Input/Output ports to the block
    ''' </summary>
    Private Sub CreatePorts()
      ' Adding order fixes the operands, with Input1 added before Input2. With Input1 = 3 and
      ' Input2 = 5, the summary's Input1 <= Input2 gives true; swapping the two Add calls would
      ' give false. The last arguments here are 2 then 1.
      InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True, 2))
      InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True, 1))
      ' This is the only output added, which the constructor relies on when it uses
      ' OutputPorts(0).
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Clone the current block
    ''' </summary>
    ''' <returns>A new instance of the block</returns>
    Public Overrides Function Clone() As Shape
      ' The public constructor builds ports, width and output format before shape properties are
      ' copied onto the new block.
      Dim block As New LessOrEqual
      CopyShapeProperties(block)

      Return block
    End Function

#End Region

  End Class

#End Region

#Region " LessThan "

  ''' <summary>
  ''' Less Than Block. Perform Input1 less than Input2 mathematic comparison
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(84)>
  Public Class LessThan

    Inherits Block

#Region "Const"
    ''' <summary>
    ''' Gets the programmatic name
    ''' </summary>
    ''' <value>A string value</value>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Less Than"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      ' The image key is "Less", not the class name.
      Return GetBlockImage("Less")
    End Function

    ''' <summary>
    ''' Gets the block category
    ''' </summary>
    ''' <value>A BlockCategory value</value>
    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Comparator
      End Get
    End Property

#End Region ' Const

#Region "Constructor"
    ''' <summary>
    ''' Class Constructor
    ''' </summary>
    Public Sub New()
      CreatePorts()
      Width = 120
      OutputPorts(0).Format = New BooleanFormat()
    End Sub

    ''' <summary>
    ''' Class deserialization constructor
    ''' </summary>
    ''' <param name="info">An instance of SerializationInfo, for internal .NET use</param>
    ''' <param name="context">An instance of StreamingContext, for internal .NET use</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
               ByVal context As System.Runtime.Serialization.StreamingContext)
      ' As in LessOrEqual, ports are rebuilt after the base restore, and Width and Format are not
      ' set here.
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    ''' <summary>
    ''' Add Input/Output ports to the block
    ''' </summary>
    Private Sub CreatePorts()
      ' Same operand order and last arguments (2 then 1) as LessOrEqual; swapping the calls swaps
      ' the operands.
      InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True, 2))
      InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True, 1))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Clone the current block
    ''' </summary>
    ''' <returns>A new instance of the block</returns>
    Public Overrides Function Clone() As Shape
      ' A new LessThan is created so that its own constructor supplies the ports before properties
      ' are copied.
      Dim block As New LessThan
      CopyShapeProperties(block)

      Return block
    End Function

#End Region

  End Class

#End Region

#Region " GreaterOrEqual "

  ''' <summary>
  ''' Greater or Equal Block. Perform Input1 greater or equal than Input2 mathematic comparison
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(81)>
  Public Class GreaterOrEqual

    Inherits Block

#Region "Const"
    ''' <summary>
    ''' Gets the programmatic name
    ''' </summary>
    ''' <value>A string value</value>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Greater Or Equal"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      ' The image key matches the class name, as for LessOrEqual.
      Return GetBlockImage("GreaterOrEqual")
    End Function

    ''' <summary>
    ''' Gets the block category
    ''' </summary>
    ''' <value>A BlockCategory value</value>
    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Comparator
      End Get
    End Property

#End Region ' Const

#Region "Constructor"
    ''' <summary>
    ''' Class Constructor
    ''' </summary>
    Public Sub New()
      CreatePorts()
      Width = 120
      OutputPorts(0).Format = New BooleanFormat()
    End Sub

    ''' <summary>
    ''' Class deserialization constructor
    ''' </summary>
    ''' <param name="info">An instance of SerializationInfo, for internal .NET use</param>
    ''' <param name="context">An instance of StreamingContext, for internal .NET use</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
              ByVal context As System.Runtime.Serialization.StreamingContext)
      ' As in LessOrEqual, ports are rebuilt after the base restore, and Width and Format are not
      ' set here.
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    ''' <summary>
    ''' Add Input/Output ports to the block
    ''' </summary>
    Private Sub CreatePorts()
      ' Same operand order and last arguments (2 then 1) as the Less blocks.
      InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True, 2))
      InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True, 1))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Clone the current block
    ''' </summary>
    ''' <returns>A new instance of the block</returns>
    Public Overrides Function Clone() As Shape
      Dim block As New GreaterOrEqual
      CopyShapeProperties(block)

      Return block
    End Function
#End Region

  End Class

#End Region

#Region " GreaterThan "

  ''' <summary>
  ''' Greater Than Block. Perform Input1 greater than Input2 mathematic comparison
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(82)>
  Public Class GreaterThan

    Inherits Block

#Region "Const"
    ''' <summary>
    ''' Gets the programmatic name
    ''' </summary>
    ''' <value>A string value</value>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Greater Than"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      ' The image key is "Greater", not the class name.
      Return GetBlockImage("Greater")
    End Function

    ''' <summary>
    ''' Gets the block category
    ''' </summary>
    ''' <value>A BlockCategory value</value>
    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Comparator
      End Get
    End Property

#End Region ' Const

#Region "Constructor"
    ''' <summary>
    ''' Class Constructor
    ''' </summary>
    Public Sub New()
      CreatePorts()
      Width = 120
      OutputPorts(0).Format = New BooleanFormat()
    End Sub

    ''' <summary>
    ''' Class deserialization constructor
    ''' </summary>
    ''' <param name="info">An instance of SerializationInfo, for internal .NET use</param>
    ''' <param name="context">An instance of StreamingContext, for internal .NET use</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
             ByVal context As System.Runtime.Serialization.StreamingContext)
      ' As in LessOrEqual, ports are rebuilt after the base restore, and Width and Format are not
      ' set here.
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    ''' <summary>
    ''' Add Input/Output ports to the block
    ''' </summary>
    Private Sub CreatePorts()
      ' Same operand order and last arguments (2 then 1) as the other ordered comparators.
      InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True, 2))
      InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True, 1))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Clone the current block
    ''' </summary>
    ''' <returns>A new instance of the block</returns>
    Public Overrides Function Clone() As Shape
      Dim block As New GreaterThan
      CopyShapeProperties(block)

      Return block
    End Function
#End Region

  End Class

#End Region

#Region " NotEqual "

  ''' <summary>
  ''' NotEqual Block. Perform Input1 not equal than Input2 mathematic comparison
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(85)>
  Public Class NotEqual

    Inherits Block

#Region "Const"
    ''' <summary>
    ''' Gets the programmatic name
    ''' </summary>
    ''' <value>A string value</value>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Not Equal"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("NotEqual")
    End Function

    ''' <summary>
    ''' Gets the block category
    ''' </summary>
    ''' <value>A BlockCategory value</value>
    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Comparator
      End Get
    End Property

#End Region ' Const

#Region "Constructor"
    ''' <summary>
    ''' Class Constructor
    ''' </summary>
    Public Sub New()
      CreatePorts()
      Width = 120
      OutputPorts(0).Format = New BooleanFormat()
    End Sub

    ''' <summary>
    ''' Class deserialization constructor
    ''' </summary>
    ''' <param name="info">An instance of SerializationInfo, for internal .NET use</param>
    ''' <param name="context">An instance of StreamingContext, for internal .NET use</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
             ByVal context As System.Runtime.Serialization.StreamingContext)
      ' As in LessOrEqual, ports are rebuilt after the base restore, and Width and Format are not
      ' set here.
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    ''' <summary>
    ''' Add Input/Output ports to the block
    ''' </summary>
    Private Sub CreatePorts()
      ' Unlike the four ordered comparators, the last argument is 1 for Input1 and 2 for Input2.
      InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True, 1))
      InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True, 2))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Clone the current block
    ''' </summary>
    ''' <returns>A new instance of the block</returns>
    Public Overrides Function Clone() As Shape
      Dim block As New NotEqual
      CopyShapeProperties(block)

      Return block
    End Function
#End Region

  End Class

#End Region

#Region " Equal "

  ''' <summary>
  ''' Equal Block. Perform Input1 equal than Input2 mathematic comparison
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(80)>
  Public Class Equal

    Inherits Block

#Region "Const"
    ''' <summary>
    ''' Gets the programmatic name
    ''' </summary>
    ''' <value>A string value</value>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Equal"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("Equal")
    End Function

    ''' <summary>
    ''' Gets the block category
    ''' </summary>
    ''' <value>A BlockCategory value</value>
    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Comparator
      End Get
    End Property

    ''' <summary>
    ''' Among these comparators, only Equal returns False here, and only Equal's CreatePorts passes
    ''' no fifth argument to its inputs.
    ''' </summary>
    Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
      Get
        Return False
      End Get
    End Property


#End Region ' Const

#Region "Constructor"
    ''' <summary>
    ''' Class Constructor
    ''' </summary>
    Public Sub New()
      CreatePorts()
      Width = 120
      OutputPorts(0).Format = New BooleanFormat()
    End Sub

    ''' <summary>
    ''' Class deserialization constructor
    ''' </summary>
    ''' <param name="info">An instance of SerializationInfo, for internal .NET use</param>
    ''' <param name="context">An instance of StreamingContext, for internal .NET use</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
             ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' As in the other comparators, ports are rebuilt after the base restore, and Width and
      ' Format are not set here.
      CreatePorts()
    End Sub

    ''' <summary>
    ''' Add Input/Output ports to the block
    ''' </summary>
    Private Sub CreatePorts()
      ' No fifth argument is passed, unlike every other comparator in this file.
      InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True))
      InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Clone the current block
    ''' </summary>
    ''' <returns>A new instance of the block</returns>
    Public Overrides Function Clone() As Shape
      ' A new Equal is created so that its constructor supplies the ports and output format before
      ' properties are copied.
      Dim block As New Equal
      CopyShapeProperties(block)

      Return block
    End Function
#End Region

  End Class

#End Region

#End Region ' Comparator

End Namespace
