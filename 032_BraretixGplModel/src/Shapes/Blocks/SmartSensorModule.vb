' Models a composite block whose nine fixed exported inputs feed an inner SmartSensorInput block,
' and whose exported outputs are rebuilt from a list of SmartSensorOutputInfo entries. Each of
' those outputs is wired from its own inner SmartSensorOutput block. CreateBlocks lays down the
' fixed part and clears all outputs, so every path that adds outputs (BuildContent, the
' deserialization constructor and Clone) adds them after it runs. Only output port names are
' persisted, as one "¤"-delimited string. A port visibility string, read after deserialization or
' taken at Clone, is held until the next BuildContent applies it once. BuildContent carries
' outgoing links and port formats across a rebuild by matching port names.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.CustomEnumerations.Lon
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

Namespace Shapes.Blocks

    <Serializable(), SinglePlatformRequirement("Lon"), SinglePlatformRequirement("SmartSensor"), ContextualHelp(138)> Public Class SmartSensorModule
        Inherits CompositeBlock
        Implements ISelfResourceManageable

#Region " Fields "

        ''' <summary>
        ''' Starts as True and is reachable only through the privately implemented
        ''' ISelfResourceManageable property.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Pending visibility string, filled from "OPV" after deserialization or by Clone, and
        ''' consumed and reset to Nothing by the next BuildContent.
        ''' </summary>
        <NonSerialized()>
        Private m_OutputPortsVisibility As String

        ''' <summary>
        ''' Outgoing links held back by a BuildContent call that got an empty output list while the
        ''' version-1 flag was set; the next BuildContent reconnects these instead of reading the
        ''' current ports.
        ''' </summary>
        <NonSerialized()>
        Private m_TemporaryOutgoingLinks As List(Of Link)

        ''' <summary>
        ''' While False, CreateBlocks makes every fixed input except Setpoint program-only; while
        ''' True, an empty BuildContent holds back existing links instead of dropping them.
        ''' </summary>
        <NonSerialized()>
        Private m_Version1HasBeenDeserialized As Boolean

#End Region

#Region " Shape Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "SmartSensor Module"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("SmartSensorInput")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property

#End Region

#Region " Properties "

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                ' Looks up the property registered under the name "Index" in CreateProperties.
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public Property Index() As Integer
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set
                Me.IndexProperty.Value = Value
            End Set
        End Property

#End Region

#Region " Interface Implementations "

        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

#End Region

#Region " Version overrides"

        Public Overrides ReadOnly Property Version As String
            Get
                Return "2"
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            ' The fixed inputs and the inner SmartSensorInput exist from construction; outputs
            ' appear only once BuildContent runs.
            Me.Width = 132
            Me.CreateBlocks()
        End Sub

#End Region

#Region " Serialization "

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' CreateBlocks clears OutputPorts, so the saved output names must be recreated after
            ' it; they come back by name only, as numeric ports, and no SmartSensorOutput blocks
            ' are added here.
            Me.CreateBlocks()
            Me.CreateDeserializedOutputs(info)
        End Sub


#Region " Methods "

        Protected Overrides Sub CreateProperties()
            ' Index is a limited resource drawn from NeuronChipSmartSensorModuleResource, and
            ' custom block copy is allowed for it.
            Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipSmartSensorModuleResource)))
            IndexProperty.AllowCustomBlockCopy = True
        End Sub

        ''' <summary>
        ''' Rebuilds the inner output blocks and exported outputs from outputs, keeping the links
        ''' and formats of ports whose names survive. Example: ports "Temp" and "Fan" are linked and
        ''' the new list has "Temp" and "Hum". The "Temp" link is recreated with its old format,
        ''' "Fan" and its link disappear, and "Hum" starts unlinked.
        ''' </summary>
        Public Sub BuildContent(outputs As List(Of SmartSensorOutputInfo))
            Dim connectionList = New List(Of Link)()
            Dim shouldPreserveOutgoingLinks = m_Version1HasBeenDeserialized AndAlso outputs.Count = 0

            If shouldPreserveOutgoingLinks Then
                m_TemporaryOutgoingLinks = New List(Of Link)()

                ' The links are held back for a later call; connectionList stays empty, so this
                ' call reconnects nothing.
                For Each outputPort In Me.OutputPorts
                    Dim outputPort2 As IOutputPort = CType(outputPort, IOutputPort)
                    m_TemporaryOutgoingLinks.AddRange(outputPort2.GetOutgoingLinks())
                Next
            ElseIf m_TemporaryOutgoingLinks IsNot Nothing Then
                connectionList = m_TemporaryOutgoingLinks
                m_TemporaryOutgoingLinks = Nothing
            Else
                For Each outputPort In Me.OutputPorts
                    Dim outputPort2 As IOutputPort = CType(outputPort, IOutputPort)
                    connectionList.AddRange(outputPort2.GetOutgoingLinks())
                Next
            End If

            ' Formats must be captured before CreateBlocks clears OutputPorts; Add throws if two
            ' ports share a name.
            Dim portFormatByPortName = New Dictionary(Of String, PortFormat)()

            For Each outputPort In Me.OutputPorts
                Dim outputPort2 As IOutputPort = CType(outputPort, IOutputPort)
                portFormatByPortName.Add(outputPort2.Name, outputPort2.Format)
            Next

            Me.CreateBlocks()
            ' Entry i (counting from 0) gets its exported output at (700, 100 + 60i) and its
            ' SmartSensorOutput block at x 500, 24 units higher; for the third entry that is y 220
            ' and y 196.
            Dim y = 100

            For Each output In outputs
                Dim exportedOutputPort = Me.CreateExportedOutput(output.OutputName, PortType.Numeric, New Point(700, y))

                ' HvacMode and FanSpeed outputs get standard enumeration formats, but the format
                ' restore below overrides these for any port name that existed before.
                If output.OutputType = SmartSensorOutputType.HvacMode Then
                    exportedOutputPort.Format = DrfEnumerationManager.Instance.GetEnumerationFormat(FileScope.Standard, ProgramIdInfo.Empty, "hvac_t")
                ElseIf output.OutputType = SmartSensorOutputType.FanSpeed Then
                    exportedOutputPort.Format = DrfEnumerationManager.Instance.GetEnumerationFormat(FileScope.Standard, ProgramIdInfo.Empty, "discrete_levels_t")
                End If

                Dim inputBlock = New SmartSensorOutput()
                inputBlock.Index = output.OutputIndex
                inputBlock.Name = output.OutputName
                inputBlock.Location = New Point(500, y - 24)
                Me.Shapes.Add(inputBlock)

                ' Override-type outputs are fed from the inner block's Override port, and all
                ' other types from its Out port.
                If output.OutputType = SmartSensorOutputType.Override Then
                    Dim linkCreateDeleteOperationContext = Block.CreateLink(inputBlock.OverrideOutput, exportedOutputPort)
                Else
                    Dim linkCreateDeleteOperationContext = Block.CreateLink(inputBlock.OutOutput, exportedOutputPort)
                End If

                y += 60
            Next

            ' Links are re-created by source port name onto their old targets; a link whose port
            ' name is no longer present is dropped.
            For Each outgoingLink In connectionList

                If Me.OutputPorts(outgoingLink.FromPort.Name) IsNot Nothing Then
                    Dim linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.OutputPorts(outgoingLink.FromPort.Name), IOutputPort), outgoingLink.ToPort)
                End If
            Next

            ' Restored formats replace the ones set in the loop above, so a port that keeps its
            ' name keeps its old format even if its output type changed.
            For Each outputPort In Me.OutputPorts
                Dim outputPort2 As IOutputPort = CType(outputPort, IOutputPort)
                If portFormatByPortName.ContainsKey(outputPort2.Name) Then outputPort2.Format = portFormatByPortName(outputPort2.Name)
            Next

            ' Applied only after all ports exist, then cleared so that later rebuilds do not
            ' reapply it.
            If Not String.IsNullOrEmpty(m_OutputPortsVisibility) Then
                ApplyVisibilityStringToPorts(m_OutputPortsVisibility, False)
                m_OutputPortsVisibility = Nothing
            End If
        End Sub

        Private Sub CreateBlocks()
            ' Output ports are cleared but input ports are not, so the fixed inputs are created
            ' only when Setpoint is missing and are reused and relinked on later calls.
            Me.Shapes.Clear()
            Me.OutputPorts.Clear()

            If Me.InputPorts("Setpoint") Is Nothing Then
                Me.CreateExportedInput("Setpoint", PortType.Numeric, New Point(100, 100))
                Me.CreateExportedInput("FanSpeed", PortType.Numeric, New Point(100, 112)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
                Me.CreateExportedInput("OccState", PortType.Numeric, New Point(100, 124)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
                Me.CreateExportedInput("HVACmode", PortType.Numeric, New Point(100, 136)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
                Me.CreateExportedInput("Custom1", PortType.Numeric, New Point(100, 148)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
                Me.CreateExportedInput("Custom2", PortType.Numeric, New Point(100, 160)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
                Me.CreateExportedInput("Custom3", PortType.Numeric, New Point(100, 172)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
                Me.CreateExportedInput("Custom4", PortType.Numeric, New Point(100, 184)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
                Me.CreateExportedInput("Custom5", PortType.Numeric, New Point(100, 196)).SetProgramOnly(Not m_Version1HasBeenDeserialized)
            End If

            ' The inner input block has resource management switched off and is fed Setpoint to
            ' InSetpoint, then FanSpeed through Custom5 in order to InCustom1 through InCustom8.
            Dim smartSensorInputsBlock = New SmartSensorInput()
            CType(smartSensorInputsBlock, ISelfResourceManageable).ResourceManagementEnabled = False
            smartSensorInputsBlock.Name = "SmartSensorInputs"
            smartSensorInputsBlock.Location = New Point(300, 76)
            Me.Shapes.Add(smartSensorInputsBlock)

            Dim linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("Setpoint"), IOutputPort), smartSensorInputsBlock.InSetpoint)

            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("FanSpeed"), IOutputPort), smartSensorInputsBlock.InCustom1)
            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("OccState"), IOutputPort), smartSensorInputsBlock.InCustom2)
            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("HVACmode"), IOutputPort), smartSensorInputsBlock.InCustom3)
            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("Custom1"), IOutputPort), smartSensorInputsBlock.InCustom4)
            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("Custom2"), IOutputPort), smartSensorInputsBlock.InCustom5)
            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("Custom3"), IOutputPort), smartSensorInputsBlock.InCustom6)
            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("Custom4"), IOutputPort), smartSensorInputsBlock.InCustom7)
            linkCreateDeleteOperationContext = Block.CreateLink(CType(Me.InputPorts("Custom5"), IOutputPort), smartSensorInputsBlock.InCustom8)
        End Sub

        ''' <summary>
        ''' The copy gets the source's visibility string and output names but no inner output blocks
        ''' or links; its visibility is applied at its first BuildContent.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim smartSensorModuleBlock = New SmartSensorModule()
            smartSensorModuleBlock.m_OutputPortsVisibility = Me.GetPortVisibilityString(False)
            smartSensorModuleBlock.CreateTemporaryOutputsFromModule(Me)
            Me.CopyShapeProperties(smartSensorModuleBlock)
            Return smartSensorModuleBlock
        End Function

        Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
            ' GetString throws when "OPV" is absent, so the empty catch lets a stream without a
            ' visibility string load with none.
            Try
                m_OutputPortsVisibility = info.GetString("OPV")
            Catch ex As Exception
            End Try

            MyBase.OnAfterDeserialization(info)
        End Sub

        ''' <summary>
        ''' Names are joined with a trailing "¤": ports "A" and "B" give "A¤B¤", and no ports give
        ''' an empty string.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            Dim outputs = String.Empty

            For Each outputPort As IOutputPort In Me.OutputPorts
                outputs &= outputPort.Name & "¤"
            Next

            info.AddValue("Outputs", outputs)
        End Sub

        Private Sub CreateDeserializedOutputs(info As SerializationInfo)
            ' RemoveEmptyEntries drops the empty piece after the trailing delimiter, so "A¤B¤"
            ' yields two outputs and an empty string yields none.
            Dim outputs = info.GetString("Outputs").Split(New Char() {"¤"c}, StringSplitOptions.RemoveEmptyEntries)

            For Each outputName As String In outputs
                CreateExportedOutput(outputName, PortType.Numeric)
            Next
        End Sub

        ''' <summary>
        ''' Copies port names only, as numeric exported outputs, without the inner blocks behind
        ''' them.
        ''' </summary>
        Private Sub CreateTemporaryOutputsFromModule(smartSensorModule As SmartSensorModule)

            For Each outputPort As IOutputPort In smartSensorModule.OutputPorts
                Me.CreateExportedOutput(outputPort.Name, PortType.Numeric)
            Next
        End Sub

#End Region

#End Region

    End Class

End Namespace
