' Defines a VAV-category block with no inputs and one numeric Flow output. Its Index property
' claims a NeuronChipVavFlowSensorResource through a LimitedResourceProperty. Index, IndexProperty
' and ResourceType together satisfy ILimitedResource. The private ResourceManagementEnabled flag
' satisfies ISelfResourceManageable, so an owner holding the block through that interface can
' switch its resource handling off. Both constructors build the Flow port, so new, deserialized
' and cloned instances all carry it.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix

Namespace Shapes.Blocks
    ''' <summary>
    ''' Flow Sensor Internal Block internal class
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), SinglePlatformRequirementAttribute("Debug"), SinglePlatformRequirementAttribute("Lon"), SinglePlatformRequirementAttribute("VAV")> Public Class FlowSensorInternal
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource

#Region " Block Base Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Flow Sensor Internal"
            End Get
        End Property

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property ResourceType As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(NeuronChipVavFlowSensorResource)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The key "Index" must match the name registered in CreateProperties, or this
                ' lookup will not find the resource property.
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <DCDescription("FlowSensorInternal_Index_DescriptionAttribute"), DCCategory("General_CategoryAttribute_Design"), ComponentModel.DefaultValue(0)> Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' CInt turns a Nothing value into 0, the same as the declared DefaultValue, so an
                ' unset index reads as 0.
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' This field is not serialized. VB runs field initializers in every constructor, so a
        ''' deserialized block starts with management enabled again instead of keeping an earlier
        ''' False.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property


        ''' <summary>
        ''' Flow
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property FlowOutput() As OutputPort
            Get
                Return CType(OutputPorts("Flow"), OutputPort)
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Ports are added after the base constructor restores state, which gives a
            ' deserialized block the same Flow port as a new one.
            CreatePorts()
        End Sub

#End Region

#Region " Shape Overrides "

        Protected Overrides Sub CreateProperties()
            ' The type passed here is the same as the one ResourceType reports, so the property
            ' and the interface describe one resource kind. Keep the two in step.
            Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipVavFlowSensorResource)))
        End Sub

        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Flow", PortType.Numeric, True))
        End Sub

#End Region

#Region " Clone "

        Public Overloads Overrides Function Clone() As Shape
            Dim cl As New FlowSensorInternal()
            ' The parameterless constructor has already built the Flow port. CopyShapeProperties
            ' then carries over the properties, including Index.
            CopyShapeProperties(cl)
            Return cl
        End Function

#End Region

    End Class

End Namespace
