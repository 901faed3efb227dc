' Defines a block with one numeric ZeroCalib input and one numeric Pressure output. It has a
' limited resource property, Index, typed to NeuronChipVavPressureModuleResource. FlowSensor
' creates two of these in its inner diagram, switches their resource management off and links
' their Index to its own PressureIndex.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info.Help

Namespace Shapes.Blocks

    <System.Serializable()> <SinglePlatformRequirement("Debug")> <SinglePlatformRequirement("Lon")> <SinglePlatformRequirement("VAV")> Public Class PressureSensor
        Inherits Block

        Implements ISelfResourceManageable

#Region " Private members "

        ''' <summary>
        ''' Not saved, so each constructed instance starts with True; FlowSensor sets it to False on
        ''' its inner copies through ISelfResourceManageable.
        ''' </summary>
        <NonSerialized()> Dim m_ResourceManagementEnabled As Boolean = True ' Auto manage properties by default

#End Region

#Region " Public members "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Pressure Sensor"
            End Get
        End Property

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ResourceType() As System.Type
            Get
                ' Must stay the same type as the Index entry in CreateProperties and as
                ' FlowSensor.PressureResourceType.
                Return GetType(Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipVavPressureModuleResource)
            End Get
        End Property

#Region " Properties "

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Unlike DamperControl.Index, this property is not marked Browsable(False), so it appears
        ''' in the property grid.
        ''' </summary>
        <DCDescription("PressureSensor_Index_DescriptionAttribute")> <DCCategory("General_CategoryAttribute_Design")> <DefaultValue(0)> Public Property Index() As Integer
            Get
                Return CType(IndexProperty.Value, Integer)
            End Get
            Set(ByVal value As Integer)
                IndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Private, so it can only be set through an ISelfResourceManageable reference.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

#Region " Ports "

        <Browsable(False)>
        Public ReadOnly Property PressureOutput() As OutputPort
            Get
                Return DirectCast(OutputPorts("Pressure"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ZeroCalibInput() As InputPort
            Get
                Return DirectCast(InputPorts("ZeroCalib"), InputPort)
            End Get
        End Property

#End Region

#End Region

#Region " Constructor "

        Public Sub New()

            CreatePorts()

            Me.Width = 120

        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            ' Ports are rebuilt after the base restores state, so PressureOutput and
            ' ZeroCalibInput resolve on a loaded block.
            CreatePorts()

        End Sub

#End Region

#Region " Private methods "

        Protected Overrides Sub CreateProperties()

            Properties.Add(New LimitedResourceProperty("Index", GetType(Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipVavPressureModuleResource)))

        End Sub

        Private Sub CreatePorts()

            ' The accessors find ports by name, so the order of these two Add calls doesn't affect
            ' them.
            OutputPorts.Add(New OutputPort(Me, "Pressure", PortType.Numeric, False))
            InputPorts.Add(New InputPort(Me, "ZeroCalib", PortType.Numeric, False))

        End Sub

#End Region

#Region " Public methods "

        Public Overrides Function Clone() As Shape

            ' The constructor builds the ports, and CopyShapeProperties then brings over the
            ' shared shape state.
            Dim copy As New PressureSensor()

            CopyShapeProperties(copy)
            'The block has no other specific properties

            Return copy

        End Function

#End Region

    End Class

End Namespace
