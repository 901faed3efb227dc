' Builds a composite Lon block whose exported numeric outputs are fed by an inner
' NetworkVariableInputInternal. The Output, HiSel, LowSel, Sum and Avg values each pass through
' their own Conversion block, while Com Failure, Update and the subnet and node ids are linked
' straight through. The outer Index is linked to the inner block's Index, and the inner block's
' own resource management is off. UnitConversion writes its parameters only to the Output
' conversion, which carries linked properties of the other four. ShowOrHidePorts marks fan-in and
' high/low-select outputs program-only when the Neuron Chip platform reports that the indexed
' resource lacks that ability.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix

Namespace Shapes.Blocks

    <SinglePlatformRequirement("Lon")>
    <Serializable(), ContextualHelp(136)> Public Class NetworkVariableInput
        Inherits NetworkVariable

#Region " Fields "

        ''' <summary>
        ''' The five conversions are not serialized. CreateBlocks rebuilds them in both
        ''' constructors, so they are set once construction finishes.
        ''' </summary>
        <NonSerialized()> Private m_OutputConversion As Conversion
        <NonSerialized()> Private m_HiSelConversion As Conversion
        <NonSerialized()> Private m_LowSelConversion As Conversion
        <NonSerialized()> Private m_SumConversion As Conversion
        <NonSerialized()> Private m_AverageConversion As Conversion

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
            CreateBlocks()
            ' Width is set only for new blocks. The deserializing constructor leaves it to
            ' MyBase.New(info, context).
            Me.Width = 156
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, _
                          context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' This runs after the base restore, so a deserialized block also gets its inner
            ' blocks, links and exported ports.
            CreateBlocks()
        End Sub

#End Region

#Region " Block Base Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                If Me.Document IsNot Nothing Then
                    ' Index is zero-based, so index 0 displays as "Network Variable Input 1".
                    ' Without a document, the number is left off.
                    Return "Network Variable Input " & (Me.Index + 1)
                Else
                    Return "Network Variable Input"
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return GetBlockImage("NetworkVariableInput")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.NetworkVariableInput
            End Get
        End Property

        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                ' Returns an empty string when no resource is assigned or the resource has no
                ' NvType. Otherwise it returns the type name of the resource, read as a
                ' NeuronChipNetworkVariableInput.
                If Me.IndexProperty.Resource IsNot Nothing Then
                    Dim NVInput As NeuronChipNetworkVariableInput = CType(Me.IndexProperty.Resource, NeuronChipNetworkVariableInput)
                    If NVInput.NvType IsNot Nothing Then
                        Return NVInput.NvType.TypeName
                    End If
                End If
                Return String.Empty
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property OutOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("Output"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property ComFailureOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("Com Failure"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property UpdateOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("Update"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property HiSelOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("HiSel"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property HiSelSubnetIdOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("HiSel Subnet Id"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property HiSelNodeIdOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("HiSel Node Id"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property LowSelOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("LowSel"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property LowSelSubnetIdOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("LowSel Subnet Id"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property LowSelNodeIdOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("LowSel Node Id"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property SumOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("Sum"), ExportedOutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property AverageOutput() As ExportedOutputPort
            Get
                Return CType(OutputPorts("Avg"), ExportedOutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Index
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' Index
        ''' </remarks>
        <System.ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                ' Returns the "Index" entry registered in CreateProperties. The inner block's
                ' index is linked to it in CreateBlocks.
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property ResourceType() As System.Type
            Get
                Return GetType(NeuronChipNetworkVariableInput)
            End Get
        End Property

        ''' <summary>
        ''' This field is not serialized, so after deserialization UnitConversion is Nothing until
        ''' it is assigned again.
        ''' </summary>
        <NonSerialized()> Private m_ConversionInfo As Platforms.UnitConversionInfo

        <System.ComponentModel.Browsable(False)>
        Public Property UnitConversion() As Platforms.UnitConversionInfo
            Get
                Return m_ConversionInfo
            End Get
            Set(ByVal value As Platforms.UnitConversionInfo)
                m_ConversionInfo = value
                ' Setting Nothing stores the Nothing but leaves the conversion blocks with their
                ' previous parameters, because AssignMeasurementUnitParameter skips that case.
                AssignMeasurementUnitParameter()
            End Set
        End Property

#End Region

#Region " Shape Overrides "

        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipNetworkVariableInput)))

            ' IndexProperty looks up the entry added on the line above, so this line must come
            ' after the Add.
            Me.IndexProperty().AllowCustomBlockCopy = True

            Properties.Add(New IntegerProperty("MeasurementSystem", 0, Network.Data.MeasurementSystem.Metric))

        End Sub

#End Region

#Region "Create Blocks"
        ''' <summary>
        ''' The conversions must exist and be linked before the exported ports are wired to them.
        ''' The hiding step runs last, once every exported port has been created.
        ''' </summary>
        Sub CreateBlocks()
            Dim NVInInternal As New NetworkVariableInputInternal()

            m_OutputConversion = New Conversion()
            m_HiSelConversion = New Conversion()
            m_LowSelConversion = New Conversion()
            m_SumConversion = New Conversion()
            m_AverageConversion = New Conversion()

            ' Registers the HiSel, LowSel, Sum and Avg conversions' Multiplier, Divider, Offset
            ' and OffsetProcessing as linked properties of the Output conversion.
            ' AssignMeasurementUnitParameter sets only m_OutputConversion, so within this class
            ' these links are the only route by which the other four conversions join the unit
            ' conversion.
            m_OutputConversion.MultiplierProperty.AddLinkedProperty(m_HiSelConversion.MultiplierProperty)
            m_OutputConversion.DividerProperty.AddLinkedProperty(m_HiSelConversion.DividerProperty)
            m_OutputConversion.OffsetProperty.AddLinkedProperty(m_HiSelConversion.OffsetProperty)
            m_OutputConversion.OffsetProcessingProperty.AddLinkedProperty(m_HiSelConversion.OffsetProcessingProperty)

            m_OutputConversion.MultiplierProperty.AddLinkedProperty(m_LowSelConversion.MultiplierProperty)
            m_OutputConversion.DividerProperty.AddLinkedProperty(m_LowSelConversion.DividerProperty)
            m_OutputConversion.OffsetProperty.AddLinkedProperty(m_LowSelConversion.OffsetProperty)
            m_OutputConversion.OffsetProcessingProperty.AddLinkedProperty(m_LowSelConversion.OffsetProcessingProperty)

            m_OutputConversion.MultiplierProperty.AddLinkedProperty(m_SumConversion.MultiplierProperty)
            m_OutputConversion.DividerProperty.AddLinkedProperty(m_SumConversion.DividerProperty)
            m_OutputConversion.OffsetProperty.AddLinkedProperty(m_SumConversion.OffsetProperty)
            m_OutputConversion.OffsetProcessingProperty.AddLinkedProperty(m_SumConversion.OffsetProcessingProperty)

            m_OutputConversion.MultiplierProperty.AddLinkedProperty(m_AverageConversion.MultiplierProperty)
            m_OutputConversion.DividerProperty.AddLinkedProperty(m_AverageConversion.DividerProperty)
            m_OutputConversion.OffsetProperty.AddLinkedProperty(m_AverageConversion.OffsetProperty)
            m_OutputConversion.OffsetProcessingProperty.AddLinkedProperty(m_AverageConversion.OffsetProcessingProperty)

            ' The inner block's index follows the outer block's through the link below, so its own
            ' resource handling is switched off and resource handling rests on this block's Index.
            CType(NVInInternal, ISelfResourceManageable).ResourceManagementEnabled = False

            Me.IndexProperty.AddLinkedProperty(NVInInternal.IndexProperty)

            ' Output must be created first, because SetPortsVisibility leaves only position 0
            ' shown. Each converted port's y coordinate is the vertical middle of its conversion
            ' block. For example, Output is at 60, which is 36 + 48 / 2, and Avg is at 396, which
            ' is 372 + 24.
            Me.CreateExportedOutput("Output", PortType.Numeric, New Drawing.Point(816, 60))
            Me.CreateExportedOutput("Com Failure", PortType.Numeric, New Drawing.Point(816, 192))
            Me.CreateExportedOutput("Update", PortType.Numeric, New Drawing.Point(816, 204))
            Me.CreateExportedOutput("HiSel", PortType.Numeric, New Drawing.Point(816, 108))
            Me.CreateExportedOutput("HiSel Subnet Id", PortType.Numeric, New Drawing.Point(816, 228))
            Me.CreateExportedOutput("HiSel Node Id", PortType.Numeric, New Drawing.Point(816, 240))
            Me.CreateExportedOutput("LowSel", PortType.Numeric, New Drawing.Point(816, 156))
            Me.CreateExportedOutput("LowSel Subnet Id", PortType.Numeric, New Drawing.Point(816, 264))
            Me.CreateExportedOutput("LowSel Node Id", PortType.Numeric, New Drawing.Point(816, 276))
            Me.CreateExportedOutput("Sum", PortType.Numeric, New Drawing.Point(816, 348))
            Me.CreateExportedOutput("Avg", PortType.Numeric, New Drawing.Point(816, 396))
            ' Output is flagged as the primary port among the eleven exported outputs.
            CType(Me.OutOutput, ExportedOutputPort).SetIsPrimary(True)

            ' Each converted value runs from the inner output to the Conversion Input, then from
            ' the Conversion Output to the exported port of the same name. The port names here
            ' must match the ones created on the inner block and above.
            Block.CreateLink(NVInInternal.OutputPorts("Avg"), m_AverageConversion.InputPorts("Input"))
            Block.CreateLink(m_AverageConversion.OutputPorts("Output"), Me.OutputPorts("Avg"))

            Block.CreateLink(NVInInternal.OutputPorts("Sum"), m_SumConversion.InputPorts("Input"))
            Block.CreateLink(m_SumConversion.OutputPorts("Output"), Me.OutputPorts("Sum"))

            ' Subnet and node ids are linked without a conversion, so the unit settings do not
            ' scale them.
            Block.CreateLink(NVInInternal.OutputPorts("LowSel Subnet Id"), Me.OutputPorts("LowSel Subnet Id"))
            Block.CreateLink(NVInInternal.OutputPorts("LowSel Node Id"), Me.OutputPorts("LowSel Node Id"))
            Block.CreateLink(NVInInternal.OutputPorts("LowSel"), m_LowSelConversion.InputPorts("Input"))
            Block.CreateLink(m_LowSelConversion.OutputPorts("Output"), Me.OutputPorts("LowSel"))

            Block.CreateLink(NVInInternal.OutputPorts("HiSel Subnet Id"), Me.OutputPorts("HiSel Subnet Id"))
            Block.CreateLink(NVInInternal.OutputPorts("HiSel Node Id"), Me.OutputPorts("HiSel Node Id"))
            Block.CreateLink(NVInInternal.OutputPorts("HiSel"), m_HiSelConversion.InputPorts("Input"))
            Block.CreateLink(m_HiSelConversion.OutputPorts("Output"), Me.OutputPorts("HiSel"))

            Block.CreateLink(NVInInternal.OutputPorts("Output"), m_OutputConversion.InputPorts("Input"))
            Block.CreateLink(m_OutputConversion.OutputPorts("Output"), Me.OutputPorts("Output"))

            ' Com Failure and Update also bypass the conversions and reach the exported ports
            ' unchanged.
            Block.CreateLink(NVInInternal.OutputPorts("Com Failure"), Me.OutputPorts("Com Failure"))
            Block.CreateLink(NVInInternal.OutputPorts("Update"), Me.OutputPorts("Update"))

            ' The inner block sits on the left at x 48. All conversions share a column at x 516,
            ' between it and the exported ports at x 816.
            NVInInternal.Bounds = New Drawing.Rectangle(48, 156, 192, 168)
            NVInInternal.Name = "Internal Network Variable Input"
            m_OutputConversion.Bounds = New Drawing.Rectangle(516, 36, 96, 48)
            ' The hex values &H54, &H84, &H144 and &H174 are 84, 132, 324 and 372. So Output,
            ' HiSel and LowSel stack 48 apart from y 36, and Sum and Avg stack from y 324.
            m_HiSelConversion.Bounds = New Drawing.Rectangle(516, &H54, 96, 48)
            m_LowSelConversion.Bounds = New Drawing.Rectangle(516, &H84, 96, 48)
            m_SumConversion.Bounds = New Drawing.Rectangle(516, &H144, 96, 48)
            m_AverageConversion.Bounds = New Drawing.Rectangle(516, &H174, 96, 48)

            Me.Shapes.Add(NVInInternal)
            Me.Shapes.Add(m_OutputConversion)
            Me.Shapes.Add(m_HiSelConversion)
            Me.Shapes.Add(m_LowSelConversion)
            Me.Shapes.Add(m_SumConversion)
            Me.Shapes.Add(m_AverageConversion)

            ' This runs last, when all eleven exported ports exist, so the hiding loop reaches
            ' every port except Output.
            SetPortsVisibility()

        End Sub

        Private Sub SetPortsVisibility()

            ' The loop starts at 1, so position 0, the first-created Output port, stays visible
            ' and the other ten are hidden.
            For i = 1 To Me.OutputPorts.Count - 1
                Me.OutputPorts(i).Visible = False
            Next

        End Sub
#End Region

#Region " Clone "

        Public Overrides Function Clone() As Shape
            ' The new instance builds its own inner blocks and links in its constructor.
            ' CopyShapeProperties then carries the properties over, and m_ConversionInfo is not
            ' touched here.
            Dim cl As NetworkVariableInput = New NetworkVariableInput()
            Me.CopyShapeProperties(cl)
            Return cl
        End Function

#End Region

#Region "On Property Changed"

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            ' Only a change of Index alters which resource's abilities apply, so only that
            ' property triggers the port refresh. The refresh runs before the base handler.
            If prop Is Me.IndexProperty Then
                ShowOrHidePorts()
            End If
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

#End Region

#Region "Ports visibility"

        Private Sub ShowOrHidePorts()
            ' With no project, or on another device platform, nothing changes, and the ports keep
            ' whatever program-only state they last had.
            If Me.Project IsNot Nothing AndAlso TypeOf (Me.Project.DevicePlatform) Is Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform Then
                Dim neuron As Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform = CType(Me.Project.DevicePlatform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform)

                ' Fan-in support decides Avg and Sum. For example, if CanResourceDoFanIn returns
                ' False for this index, both ports become program-only.
                Dim visible As Boolean = neuron.CanResourceDoFanIn(GetType(NeuronChipNetworkVariableInput), Me.Index)
                Me.AverageOutput.SetProgramOnly(Not visible)
                Me.SumOutput.SetProgramOnly(Not visible)

                ' The same variable is reused for high/low select, which governs all six HiSel and
                ' LowSel ports, the values and their ids together.
                visible = neuron.CanResourceDoHiLowSel(GetType(NeuronChipNetworkVariableInput), Me.Index)
                Me.HiSelOutput.SetProgramOnly(Not visible)
                Me.HiSelSubnetIdOutput.SetProgramOnly(Not visible)
                Me.HiSelNodeIdOutput.SetProgramOnly(Not visible)
                Me.LowSelOutput.SetProgramOnly(Not visible)
                Me.LowSelSubnetIdOutput.SetProgramOnly(Not visible)
                Me.LowSelNodeIdOutput.SetProgramOnly(Not visible)
            End If
        End Sub

        ''' <summary>
        ''' The refresh comes after the base handler, because a different document can bring a
        ''' different Project and device platform to check.
        ''' </summary>
        Protected Overrides Sub OnDocumentChanged(ByVal oldDocument As IDrawingDocument, ByVal newDocument As IDrawingDocument)
            MyBase.OnDocumentChanged(oldDocument, newDocument)
            ShowOrHidePorts()
        End Sub

        ''' <summary>
        ''' A platform switch can change whether the indexed resource supports fan-in or high/low
        ''' select, so the ports are re-evaluated.
        ''' </summary>
        Protected Overrides Sub OnDevicePlatformChanged(ByVal e As System.EventArgs)
            MyBase.OnDevicePlatformChanged(e)
            ShowOrHidePorts()
        End Sub

#End Region

#Region "Conversion Info"
        Private Sub AssignMeasurementUnitParameter()
            ' Skips when no conversion info is set, or before CreateBlocks has created
            ' m_OutputConversion.
            If m_ConversionInfo IsNot Nothing AndAlso m_OutputConversion IsNot Nothing Then
                m_OutputConversion.Multiplier = m_ConversionInfo.Multiplier
                m_OutputConversion.Divider = m_ConversionInfo.Divider
                m_OutputConversion.Offset = m_ConversionInfo.Offset
                ' OffsetProcessing is forced to After whatever the info holds. UnitConversionInfo
                ' supplies only the multiplier, divider and offset here.
                m_OutputConversion.OffsetProcessing = OffsetProcessing.After
            End If
        End Sub

#End Region

    End Class

End Namespace
