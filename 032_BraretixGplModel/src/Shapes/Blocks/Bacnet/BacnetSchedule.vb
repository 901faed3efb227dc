' Defines a diagram block bound to one BACnet schedule resource, with seven numeric output ports,
' four of them hidden. Construction creates the ports by name and then assigns occupancy, minute,
' boolean and reliability formats, while deserialization rebuilds only the ports. Afterwards
' OnPortFormatChanged keeps the current and next state formats equal while the block is in a
' project and not loading. A per-instance Static flag stops each mirrored copy from echoing back.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace Shapes.Blocks.Bacnet

    ''' <summary>
    ''' Block for a BACnet schedule resource; it exposes the current and next occupancy state, the
    ''' time to the next change and status outputs.
    ''' </summary>
    <Serializable(), _
    SinglePlatformRequirement("Bacnet"), _
    ContextualHelp(606)> _
    Public Class BacnetSchedule
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource

#Region " Fields "

        ''' <summary>
        ''' Not serialized, yet the deserialization constructor still runs this initializer, so a
        ''' loaded block has resource management enabled again.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region " Overridable properties "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Uses the assigned resource's name once the block is in a document and has a
                ' resource; otherwise the generic resource display name.
                If Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    ' Resource is only read when a document exists, because AndAlso
                    ' short-circuits. The cast throws unless the resource is a schedule resource,
                    ' which is the type CreateProperties gives the index property.
                    Return CType(Me.IndexProperty.Resource, BacnetScheduleResource).GetDefaultNameToDisplay()
                End If
                Return Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetScheduleResource))
            End Get
        End Property

#End Region

#Region "IndexProperty Property"
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' CInt turns a Nothing value into 0.
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                IndexProperty.Value = value
            End Set
        End Property


        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The lookup key has to equal the name passed in CreateProperties; a different
                ' property type there makes the cast throw.
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property


#End Region

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Scheduler")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                ' Hidden from property grids; the returned type matches the one given to the Index
                ' property, so both describe the same resource kind.
                Return GetType(BacnetScheduleResource)
            End Get
        End Property

        ''' <summary>
        ''' Private, so callers reach the flag only through the ISelfResourceManageable interface.
        ''' </summary>
        Private Property SelfResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#Region "CurrentStateOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property CurrentStateOutput() As OutputPort
            Get
                Return CType(OutputPorts("CurrentState"), OutputPort)
            End Get
        End Property

#End Region

#Region "NextStateOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property NextStateOutput() As OutputPort
            Get
                Return CType(OutputPorts("NextState"), OutputPort)
            End Get
        End Property

#End Region

#Region "TimeToNextStateOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property TimeToNextStateOutput() As OutputPort
            Get
                Return CType(OutputPorts("TimeToNextState"), OutputPort)
            End Get
        End Property
#End Region

#Region "NumberOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return CType(OutputPorts("Number"), OutputPort)
            End Get
        End Property
#End Region

#Region "OutOfServiceOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property OutOfServiceOutput() As OutputPort
            Get
                Return CType(OutputPorts("OutOfService"), OutputPort)
            End Get
        End Property
#End Region


#Region "FaultOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property FaultOutput() As OutputPort
            Get
                Return CType(OutputPorts("Fault"), OutputPort)
            End Get
        End Property
#End Region

#Region "ReliabilityOutput  Property"
        <Browsable(False)> _
        Public ReadOnly Property ReliabilityOutput() As OutputPort
            Get
                Return CType(OutputPorts("Reliability"), OutputPort)
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
            ' The output properties below resolve ports by name, so the ports are created before
            ' any format is set.
            CreatePorts()

            ' Both state outputs use the occupancy enumeration, and the time to the next state is
            ' in minutes.
            Width = 156
            ' Both state ports read the same enumeration key, so they start with matching formats
            ' before the mirroring in OnPortFormatChanged ever runs.
            CurrentStateOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Occupancy")
            NextStateOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Occupancy")
            TimeToNextStateOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.minutes)
            ' The status ports stay numeric. Formats are still assigned even though CreatePorts
            ' hides them: OutOfService and Fault read as booleans, and Reliability uses the
            ' standard reliability enumeration.
            OutOfServiceOutput.Format = New BooleanFormat()
            FaultOutput.Format = New BooleanFormat()
            ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' Only the ports are rebuilt here; the formats set by the parameterless constructor
            ' are not assigned in this path.
            CreatePorts()
        End Sub

#End Region

#Region "Port creation"

        Protected Overrides Sub CreateProperties()
            ' This is the block's only property, and Index, IndexProperty and ProgrammaticName all
            ' reach it through the name "Index".
            Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetScheduleResource)))
        End Sub

        ''' <summary>
        ''' Ports are looked up by name, so these names must match the output properties above.
        ''' </summary>
        Private Sub CreatePorts()

            ' Each name added here must match the string in its output property, or that
            ' property's lookup finds no port.
            OutputPorts.Add(New OutputPort(Me, "CurrentState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "NextState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TimeToNextState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

            ' CurrentState is the only port marked primary; the four hidden ports are the
            ' remaining status and number outputs.
            Me.CurrentStateOutput.SetIsPrimary(True)
            ' Number and the status outputs stay hidden; CurrentState is the primary output.
            NumberOutput.Visible = False
            OutOfServiceOutput.Visible = False
            FaultOutput.Visible = False
            ReliabilityOutput.Visible = False

        End Sub
#End Region

#Region "Cloning"
        Public Overrides Function Clone() As Shape
            Dim newBlock As New BacnetSchedule()
            CopyShapeProperties(newBlock)
            Return newBlock
        End Function
#End Region

        ''' <summary>
        ''' Keeps CurrentState and NextState in the same format: changing either copies it to the
        ''' other.
        ''' </summary>
        Protected Overrides Sub OnPortFormatChanged(e As PortFormatChangedEventArgs)
            ' Base handling runs first for every port, including ports that the mirroring below
            ' ignores.
            MyBase.OnPortFormatChanged(e)

            ' Static in an instance method is kept per block; it stops the copy from raising this
            ' handler again and copying back.
            Static InternalCall As Boolean = False

            ' Skipped outside a project and while loading, so stored formats are not overwritten
            ' by the copy.
            If (Not InternalCall AndAlso IsInsideProject AndAlso Not Me.Project.InDeserializationProcess) Then
                ' The flag is raised before the copy, so the event that the copy raises for the
                ' other port fails the check above.
                InternalCall = True

                ' Example: a user sets CurrentState's format, so this runs with e.Port being
                ' CurrentState. NextState gets the same format object, its own change event
                ' arrives while InternalCall is True and does nothing, and the flag then clears.
                ' Changes to Reliability or other ports match neither branch.
                If e.Port Is CurrentStateOutput Then
                    NextStateOutput.Format = e.Port.Format
                ElseIf e.Port Is NextStateOutput Then
                    CurrentStateOutput.Format = e.Port.Format
                End If

                ' Cleared so the next outside change to either state port is mirrored again.
                InternalCall = False
            End If
        End Sub

    End Class

End Namespace
