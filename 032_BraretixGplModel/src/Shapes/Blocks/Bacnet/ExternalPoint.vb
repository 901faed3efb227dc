' Models a BACnet network-visible point block whose port layout depends on its resource's mode and
' access type. Both constructors rebuild the Priority, Input and Trigger inputs and the Output,
' Status and Update outputs by name, and the typed properties read those ports back through the
' same names. When the resource changes, UpdateContent passes it to UpdatePortsVisibility. That
' routine snapshots the block state, hides or shows the output and writing inputs for reader or
' broadcast configurations, and then restores the state. The resource also supplies the block's
' display name and its extra-information text.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace Shapes.Blocks.Bacnet

    ''' <summary>
    ''' A general purpose block that is visible on the network
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), SinglePlatformRequirement("Bacnet"), ContextualHelp(631)>
    Public Class ExternalPoint
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

        ''' <summary>
        ''' The width is set before the ports are created. The Status format is assigned again after
        ''' CreatePorts, and the Update output's boolean format is set only in this constructor.
        ''' </summary>
        Public Sub New()
            'define the size of the block
            Me.Width = 144
            'Create the ports
            Me.CreatePorts()

            StatusOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.NetworkValueStatus")
            UpdateOutput.Format = New BooleanFormat()
        End Sub

        ''' <summary>
        ''' After deserialization the ports are rebuilt, and CreatePorts reapplies the Status format
        ''' and the primary flag. The boolean format on Update is not reapplied on this path.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Not serialized, but the initializer runs in both constructors, so it starts as True
        ''' either way.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' The resource's display name is used only when the block is in a document and
                ' bound to a resource. Otherwise the generic display name of the external-point
                ' resource type is returned.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return DirectCast(IndexProperty.Resource, BacnetExternalPointResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(BacnetExternalPointResource))
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Variable
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("NetworkValue")
        End Function

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' This reads back the entry that CreateProperties registers under "Index".
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Get or set the value of the index.
        ''' </summary>
        ''' <value>The index value.  Ranges from -4194304 to 4194303</value>
        ''' <remarks></remarks>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Get the resource type.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetExternalPointResource)
            End Get
        End Property

        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                ' A private implementation, so the flag can be read or written only through
                ' ISelfResourceManageable.
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Get the Trigger input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TriggerInput As InputPort
            Get
                Return InputPorts("Trigger")
            End Get
        End Property

        ''' <summary>
        ''' Get the Priority input port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property PriorityInput As InputPort
            Get
                Return InputPorts("Priority")
            End Get
        End Property

        ''' <summary>
        ''' Get the Input input port
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InputInput As InputPort
            Get
                Return InputPorts("Input")
            End Get
        End Property

        ''' <summary>
        ''' Get the OutOutput output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutOutput As OutputPort
            Get
                ' The "Output" port is the block's primary output by default.
                ' UpdatePortsVisibility moves its primary status with reader mode.
                Return OutputPorts("Output")
            End Get
        End Property

        ''' <summary>
        ''' Get the Status property output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property StatusOutput As OutputPort
            Get
                Return OutputPorts("Status")
            End Get
        End Property

        ''' <summary>
        ''' Get the Update output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UpdateOutput As OutputPort
            Get
                Return OutputPorts("Update")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property ExtraInformation As String
            Get
                ' DirectCast of Nothing yields Nothing, so an unbound block falls through to the
                ' base text instead of failing. A bound block shows the description of its
                ' resource's point mode.
                Dim resource = DirectCast(IndexProperty.Resource, BacnetExternalPointResource)
                If resource IsNot Nothing Then
                    Return Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(ExternalPointMode), resource.NetworkPointMode.Value)
                Else
                    Return MyBase.ExtraInformation
                End If
            End Get
        End Property

        Protected Overrides Sub CreateProperties()
            ' The Index property is bound to BacnetExternalPointResource, the same type that
            ' ResourceType reports.
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetExternalPointResource)))
        End Sub

        ''' <summary>
        ''' Create the ports.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreatePorts()
            'Input ports
            Me.InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 1))
            ' The inputs are created with increasing numeric arguments (1, 2, 3) in the order
            ' Priority, Input, Trigger.
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 2))
            Me.InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, 3))

            'output ports
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Status", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))

            'Configure the ports
            PriorityInput.DefaultValue = New DefaultValueInfo(14.0)
            ' The Priority default of 14.0 has the Input port registered as a conditionally linked
            ' port.
            PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.InputInput)

            StatusOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.NetworkValueStatus")
            ' Output starts as primary, which matches the reader-mode layout that
            ' UpdatePortsVisibility produces.
            OutOutput.SetIsPrimary(True)
        End Sub

        ''' <summary>
        ''' Update the ports visibility given a resource
        ''' </summary>
        ''' <param name="resource">Resource used to update the ports visibility</param>
        ''' <remarks></remarks>
        Private Sub UpdatePortsVisibility(ByVal resource As BacnetExternalPointResource)
            'Update the port visibility
            If resource IsNot Nothing Then
                ' The snapshot is always taken here, unlike in the SmartVue block, and it is
                ' restored after all port changes have been made.
                Dim state As BlockState = New BlockState(Me)

                ' These two flags decide the whole port layout. Trigger and the Status and Update
                ' outputs are never changed by this routine.
                Dim isReadMode As Boolean = (resource.NetworkPointMode.Value = ExternalPointMode.Reader)
                ' Both the local and the global broadcast COV access types count as broadcast.
                Dim isBroadcastMode = (resource.AccessType.Value = ExternalPointAccessType.SendLocalBroadcastCOV OrElse resource.AccessType.Value = ExternalPointAccessType.SendGlobalBroadcastCOV)

                ' In reader mode, Output is primary, visible and not program-only. In any other
                ' mode it loses the primary flag, is hidden and becomes program-only.
                OutOutput.SetIsPrimary(isReadMode)
                OutOutput.SetProgramOnly(Not isReadMode)
                OutOutput.Visible = isReadMode

                ' Input and Priority are hidden in reader mode or for a broadcast access type. For
                ' example, a non-reader point with SendLocalBroadcastCOV hides Output, Input and
                ' Priority, which leaves only Trigger, Status and Update.
                InputInput.SetProgramOnly(isReadMode OrElse isBroadcastMode)
                InputInput.Visible = Not isReadMode AndAlso Not isBroadcastMode

                PriorityInput.SetProgramOnly(isReadMode OrElse isBroadcastMode)
                PriorityInput.Visible = Not isReadMode AndAlso Not isBroadcastMode

                ' The state captured before the changes is restored after them.
                state.Restore(Me)
            End If
        End Sub

        ''' <summary>
        ''' Create a copy of the shape.
        ''' </summary>
        ''' <returns>Return the shape clone.</returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            ' A new instance from the default constructor supplies the ports and formats before
            ' CopyShapeProperties is applied to it.
            Dim newClone As New ExternalPoint()
            Me.CopyShapeProperties(newClone)
            Return newClone
        End Function

#Region "IResourceDrivenContent Members"

        Private Sub IResourceDrivenContent_DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

        End Sub

        Private Sub IResourceDrivenContent_UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' The cast requires a BacnetExternalPointResource, or Nothing; a Nothing resource
            ' leaves the ports unchanged.
            UpdatePortsVisibility(CType(resource, BacnetExternalPointResource))
        End Sub

#End Region

    End Class

End Namespace
