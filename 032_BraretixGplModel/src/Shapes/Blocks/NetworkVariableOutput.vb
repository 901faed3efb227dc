' Wraps a network variable output as a composite block whose exported Input and Output each pass
' through a Conversion sub-block to or from an internal network-variable block. CreateBlocks,
' which both constructors run, builds that wiring and links the Index resource property of both
' internal blocks to the outer Index, so one resource assignment drives all three. Setting
' UnitConversion pushes its multiplier, divider and offset into the two Conversion blocks, and the
' input side receives mirrored values. The Conversion references and the conversion info are not
' serialized and live only on the running instance.
#Region "Imports"
Imports System.ComponentModel
Imports Braretix.Controls.Editors
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
#End Region

Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace Shapes.Blocks

#Region "Class NetworkVariableOutput"

    ''' <summary>
    ''' Block that represents a LonWorks Network Variable Output (NVO).
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <ContextualHelp(137)> _
    <SinglePlatformRequirement("Lon")> _
    Public Class NetworkVariableOutput
        Inherits NetworkVariable

#Region "Private Fields"
        ''' <summary>
        ''' Input-side scaler between the exported Input and the first internal block; set by
        ''' CreateBlocks and parameterised by AssignMeasurementUnitParameter.
        ''' </summary>
        <NonSerialized()> _
        Private m_InputConversionBloc As Conversion

        <NonSerialized()> _
        Private m_OutputConversionBloc As Conversion

        ''' <summary>
        ''' Stays Nothing until UnitConversion is assigned; while it is Nothing the Conversion
        ''' blocks keep their default parameters.
        ''' </summary>
        <NonSerialized()> _
        Private m_ConversionInfo As UnitConversionInfo

#End Region

#Region "Public Properties"

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Without a document the generic name is returned; otherwise the zero-based Index
                ' is shown one-based, so Index 0 gives "Network Variable Output 1".
                If Me.Document Is Nothing Then
                    Return "Network Variable Output"
                Else
                    Return "Network Variable Output " & (Me.Index + 1).ToString()
                End If
            End Get
        End Property

#End Region

#Region "Public Methods"

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("NetworkVariableOutput")
        End Function

#End Region

#Region "Overridden Properties"

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.NetworkVariableOutput
            End Get
        End Property

        Public Overrides ReadOnly Property ExtraInformation As String
            Get
                ' Returns the network variable type name of the assigned resource, or an empty
                ' string when no resource is assigned or the resource has no type.
                If Me.IndexProperty.Resource IsNot Nothing Then
                    Dim nvo = CType(Me.IndexProperty.Resource, NeuronChipNetworkVariableOutput)
                    If nvo.NvType IsNot Nothing Then
                        Return nvo.NvType.TypeName
                    End If
                End If
                Return String.Empty
            End Get
        End Property
#End Region

#Region "InputOutput Ports"

        <Browsable(False)> _
        Public ReadOnly Property InInput As ExportedInputPort
            Get
                ' Looks up the port by the "Input" name that CreateBlocks passes to
                ' CreateExportedInput, so the two names must stay in step.
                Return CType(Me.InputPorts("Input"), ExportedInputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutOutput As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Output"), ExportedOutputPort)
            End Get
        End Property

#End Region

#Region "Overridden Properties"
        <Browsable(False)> _
        Public Overrides ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                ' Fetches the property that CreateProperties registers under "Index"; the Index
                ' getter and setter in the base class go through this.
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get

        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property ResourceType As System.Type
            Get
                Return GetType(NeuronChipNetworkVariableOutput)
            End Get
        End Property
#End Region

#Region "Overridden Methods"

        ''' <summary>
        ''' The Index property is tied to the same resource type that ResourceType reports.
        ''' MeasurementSystem is added with Metric as both of its values.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            'Add a property for Index with an editor
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipNetworkVariableOutput)))
            'Set AllowCustomBlockCopy true so we get free copy of one literal 
            ' linked to the index property. V9 Block Migration 110 Network Input Variable
            Me.IndexProperty.AllowCustomBlockCopy = True
            Me.Properties.Add(New IntegerProperty("MeasurementSystem",
                              MeasurementSystem.Metric, MeasurementSystem.Metric))
        End Sub

        'Create the internal blocks
        Public Sub CreateBlocks()

            'Create the blocks
            'Fix wrongly display of the NVI and NVO shape
            Dim nvi As New NetworkVariableOutputInternal()
            ' Both internal blocks turn off their own resource management and link their
            ' IndexProperty to the outer one, so only the outer block claims a resource and the
            ' internal blocks follow its Index.
            Dim nvo As New NetworkVariableOutputInternal()



            'Disable automatic resource management
            CType(nvi, ISelfResourceManageable).ResourceManagementEnabled = False
            'Map the Index property on the block to the 
            'Internal Index property on the internal block.
            Me.IndexProperty.AddLinkedProperty(nvi.IndexProperty)

            'Disable automatic resource management
            CType(nvo, ISelfResourceManageable).ResourceManagementEnabled = False
            'Map the Index property on the block to the 
            'Internal Index property on the internal block.
            Me.IndexProperty.AddLinkedProperty(nvo.IndexProperty)

            ' Each call replaces the stored Conversion references with new blocks that have
            ' default parameters, so a UnitConversion set earlier is not reapplied to them.
            Me.m_InputConversionBloc = New Conversion()
            Me.m_OutputConversionBloc = New Conversion()

            'Create block IO
            Me.CreateExportedInput("Input", PortType.Numeric, New Point(84, 432))
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(804, 532))
            'Set the Output as primary
            Me.OutOutput.SetIsPrimary(True)
            ' Two separate chains are built: exported Input to input Conversion to the first
            ' internal block, and second internal block to output Conversion to exported Output.
            Block.CreateLink(InputPorts("Input"), m_InputConversionBloc.InputPorts("Input"))
            Block.CreateLink(m_InputConversionBloc.OutputPorts("Output"), nvi.InputPorts("Input"))
            Block.CreateLink(nvo.OutputPorts("Output"), m_OutputConversionBloc.InputPorts("Input"))
            Block.CreateLink(m_OutputConversionBloc.OutputPorts("Output"), OutputPorts("Output"))


            ' Both internal blocks are 156 wide, the same width the constructor gives the outer
            ' block.
            nvi.Bounds = New Rectangle(384, 408, 156, 48)
            nvi.Name = "Internal Network Variable Output"
            nvo.Bounds = New Rectangle(384, 508, 156, 48)
            nvo.Name = "Internal Network Variable Output"
            m_InputConversionBloc.Bounds = New Rectangle(228, 408, 96, 48)
            m_InputConversionBloc.Description = "InputConversion"
            m_OutputConversionBloc.Bounds = New Rectangle(600, 508, 96, 48)
            m_OutputConversionBloc.Description = "OutputConversion"
            'Add the elements to the shapes collections
            Me.Shapes.Add(nvi)
            Me.Shapes.Add(nvo)
            Me.Shapes.Add(m_InputConversionBloc)
            Me.Shapes.Add(m_OutputConversionBloc)

            ' The output stays linked and marked primary even though it is hidden.
            Me.OutOutput.Visible = False 'Hide the output.
        End Sub

#End Region

#Region "Public Methods"
        Public Sub New()
            'V9 Block Migration 110 Network Input Variable
            Me.CreateBlocks()
            ' Width is set after CreateBlocks and matches the internal network-variable blocks.
            Me.Width = 156

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' The Conversion fields are not serialized, so the internal blocks are rebuilt after
            ' base deserialization to give those fields live blocks again.
            Me.CreateBlocks()


        End Sub
        Public Overrides Function Clone() As Shape
            ' The new instance builds its own internal blocks through the public constructor, and
            ' CopyShapeProperties then carries the shape state over.
            Dim clonedShape As New NetworkVariableOutput
            MyBase.CopyShapeProperties(clonedShape)
            Return clonedShape
        End Function

#End Region

#Region "UnitConversion"
        ''' <summary>
        ''' Unit Conversion property for the block.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)> _
        Public Property UnitConversion() As UnitConversionInfo
            Get
                Return Me.m_ConversionInfo
            End Get
            Set(ByVal value As UnitConversionInfo)
                Me.m_ConversionInfo = value
                ' Every assignment re-pushes the values into the existing Conversion blocks.
                ' Assigning Nothing leaves their previous parameters in place.
                AssignMeasurementUnitParameter()
            End Set
        End Property

        'This method assign the divider, multiplier & Offset value of the Network Variable Input to the Conversion (input) 
        'Sub-Block depending on a particular measurement system
        Private Sub AssignMeasurementUnitParameter()
            ' Output side: Multiplier, Divider and Offset are copied as given, with the offset
            ' applied after. Input side: multiplier and divider are swapped and the offset is
            ' negated and applied before. For example, Multiplier 9, Divider 5 and Offset 32 give
            ' the output block 9, 5, 32 and the input block 5, 9, -32, which mirrors the output
            ' side.
            If Me.m_ConversionInfo IsNot Nothing Then
                If m_InputConversionBloc IsNot Nothing Then
                    m_InputConversionBloc.Multiplier = m_ConversionInfo.Divider
                    m_InputConversionBloc.Divider = m_ConversionInfo.Multiplier
                    m_InputConversionBloc.Offset = m_ConversionInfo.Offset * -1
                    m_InputConversionBloc.OffsetProcessing = OffsetProcessing.Before
                End If
                If m_OutputConversionBloc IsNot Nothing Then
                    m_OutputConversionBloc.Multiplier = m_ConversionInfo.Multiplier
                    m_OutputConversionBloc.Divider = m_ConversionInfo.Divider
                    m_OutputConversionBloc.Offset = m_ConversionInfo.Offset
                    m_OutputConversionBloc.OffsetProcessing = OffsetProcessing.After
                End If
            End If
        End Sub

#End Region
    End Class

#End Region

End Namespace
