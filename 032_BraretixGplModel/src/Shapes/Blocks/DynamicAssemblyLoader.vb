' Defines a numeric block with a fixed AssemblyNumber input at index 0, a single Output, and
' further numeric inputs whose names come from the comma- or line-separated InputNames property.
' The constructors create the defaults, AssemblyNumber plus Input1, which match the InputNames
' default. CreateInputs rebuilds every input after index 0 whenever InputNames changes outside
' deserialization, and once more after deserialization. It snapshots the block in a BlockState
' first and restores it afterwards, so links and formats are re-attached by name to ports whose
' names survive the change.
#If True Then

Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

''' <summary>
''' Dynamic Assembly Loader block
''' </summary>
<SinglePlatformRequirement("DEBUG"), Serializable()> _
Public Class DynamicAssemblyLoader
    Inherits Block
    Implements IDynamicIOBlock

#Region "Properties"

    ''' <summary>
    ''' Delegates to the base unchanged; the attribute hides Name from the property grid.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides Property Name() As String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property


    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            Return "Dynamic Assembly Loader"
        End Get
    End Property

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.Custom
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
        Return Shape.GetBlockImage("CustomBlock")
    End Function

    <Browsable(False)> _
    Public ReadOnly Property InputNamesProperty() As StringProperty
        Get
            Return DirectCast(Me.Properties("InputNames"), StringProperty)
        End Get
    End Property


    <Description("The names of the ports to provide on the block. Separate names by a comma. This will create the inputs according to those names.")> _
    <DCCategory("General_CategoryAttribute_Design")> _
   <DefaultValue("Input1")> _
    Public Property InputNames() As String
        Get
            Return CStr(Me.InputNamesProperty.Value)
        End Get
        Set(ByVal value As String)
            Me.InputNamesProperty.Value = value
        End Set
    End Property

    Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        CreatePorts()
        Me.Width = 168


    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' Only the default ports exist here; OnAfterDeserialization later replaces the dynamic
        ' inputs with the names stored in InputNames.
        Me.CreatePorts()

    End Sub
    Private Sub CreatePorts()
        ' Create the input port
        Me.InputPorts.Add(New InputPort(Me, "AssemblyNumber", PortType.Numeric, True, 1))
        Me.InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, False, 2))

        ' Create the output port 
        Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
    End Sub
#End Region
    '****************************************************************************************************
    '                     Methods (Overrides)
    ' *************************************************************************************************

#Region "Methods Overrides"
    Protected Overrides Sub CreateProperties()
        'Create the Properties scrapes
        Me.Properties.Add(New StringProperty("InputNames", "Input1", "Input1"))

    End Sub
    Public Overrides Function Clone() As Shape
        Dim shape As New DynamicAssemblyLoader()
        Me.CopyShapeProperties(shape)
        Return shape
    End Function


    Protected Overrides Sub OnAfterDeserialization(ByVal info As System.Runtime.Serialization.SerializationInfo)
        MyBase.OnAfterDeserialization(info)
        CreateInputs()
    End Sub

    Public Function GetNumberOfConnectedDynamicInputs() As Integer
        Dim result As Integer
        ' Starts at 1 to skip AssemblyNumber; with no dynamic inputs the loop does not run and the
        ' result is 0.
        For i As Integer = 1 To InputPorts.Count - 1
            If DirectCast(InputPorts(i), InputPort).IsConnectedPhysically() Then
                result += 1
            End If
        Next
        Return result
    End Function

    Private Sub CreateInputs()
        ' Captured before any port is removed, so the links on the old inputs are recorded for the
        ' Restore call below.
        Dim state As New BlockState(Me)
        ' Removes from the end down to index 1 so the remaining indices stay valid and
        ' AssemblyNumber is kept.
        For i As Integer = InputPorts.Count - 1 To 1 Step -1
            InputPorts.RemoveAt(i)
        Next

        ' RemoveEmptyEntries drops empty segments, so an empty InputNames or one like ",," leaves
        ' only AssemblyNumber; a segment of spaces survives the split and is trimmed to an empty
        ' name.
        Dim inputNamesArray As String() = Me.InputNames.Split(New Char() {","c, ControlChars.Cr, ControlChars.Lf}, System.StringSplitOptions.RemoveEmptyEntries)
        ' The last constructor argument counts down from Length + 1: for "A,B,C" the ports get 4,
        ' 3 and 2.
        Dim index As Integer = inputNamesArray.Length + 1

        For Each str As String In inputNamesArray

            InputPorts.Add(New InputPort(Me, str.Trim(), PortType.Numeric, False, index))
            index -= 1
        Next

        'Restore state information
        state.Restore(Me)

    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.OnPropertyChanged(prop, oldValue, newValue)

        ' Skipped while Deserializing; OnAfterDeserialization rebuilds the inputs once the stored
        ' InputNames is available.
        If Not Deserializing AndAlso prop Is Me.InputNamesProperty Then
            Me.CreateInputs()
        End If
    End Sub


#End Region
End Class
End Namespace
#End If
