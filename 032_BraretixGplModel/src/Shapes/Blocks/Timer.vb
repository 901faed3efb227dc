Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.XmlTools
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Service.Type
Imports Braretix.Network.Data

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents an internal Timer Block.
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(CH.Middleware.Timer_N)> _
    <SinglePlatformRequirement("Lon")> _
    Public Class Timer
        Inherits Block
        Implements IPersistentValue
        Implements ILimitedResource

#Region " Private variables "
        ''' <summary>
        ''' Not serialized. The initializer runs again in the deserialization constructor, so a
        ''' loaded timer always starts with resource management enabled.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
#End Region

#Region " Properties "
        ''' <summary>
        ''' Gets the overridenable programmatic name of the object.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Index is zero-based and shown one-based: Index 0 gives "Timer 1". Outside a
                ' document only the bare name is returned.
                Return If(Document IsNot Nothing, ("Timer " & CStr(Index + 1)), "Timer")
            End Get
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            Return GetBlockImage("Timer")
        End Function

        ''' <summary>
        ''' Gets the category of this Block.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

        ''' <summary>
        ''' Gets the <c>LimitedResourceProperty</c> associated with this object.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The "Index" key must match the key added in CreateProperties.
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets the resource index associated with this object.
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' Index has no field of its own. Reading and writing go through the Index property
                ' object, so it is stored with the other properties.
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether resource management is enabled or not.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the type of the resource associated with this object.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                ' Must name the same resource type that CreateProperties passes for the Index
                ' property.
                Return GetType(Configuration.NeuronChip.NeuronChipTimerResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets the Input InputPort of this Timer.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overridable ReadOnly Property InputInput() As InputPort
            Get
                ' Ports are looked up by name. "Input" and "Reset" must match the names added in
                ' CreatePorts.
                Return CType(InputPorts("Input"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the Reset InputPort of this Timer.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overridable ReadOnly Property ResetInput() As InputPort
            Get
                Return CType(InputPorts("Reset"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the <c>LimitedResourceProperty</c> associated with this object.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty
            Get
                Return CType(Properties("PersistentValueIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets the resource index associated with this object.
        ''' </summary>
        Friend ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
            Get
                Return CInt(PersistentValueIndexProperty.Value)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether the context block will generate persistent value management code.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        <ComponentModel.DefaultValue(False)>
        <CompilationTrigger()>
        Public Property Persist() As Boolean Implements IPersistentValue.Persist
            Get
                ' Persist has no field of its own. It is the Enabled flag of the
                ' PersistentValueIndex property, so toggling one toggles the other.
                Return PersistentValueIndexProperty.Enabled
            End Get
            Set(value As Boolean)
                PersistentValueIndexProperty.Enabled = value
            End Set
        End Property


#End Region

#Region " Constructor / Destructor "
        ''' <summary>
        ''' Creates a new instance of the TimerInternal object.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Ports are not serialized. Both constructors rebuild them here, so the
            ' deserialization constructor must keep the same call.
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            CreatePorts()
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Creates the block properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            ' Index and PersistentValueIndex draw from separate resource types: timer slots and
            ' persistent-value slots.
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.NeuronChip.NeuronChipTimerResource)))
            Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(Configuration.PersistentValueResource), False, True))
        End Sub

        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))
            InputPorts.Add(New InputPort(Me, "Reset", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
        End Sub

        ''' <summary>
        ''' Clones this Shape.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' Ports come from the new instance's constructor. Only the shape properties are copied
            ' across.
            Dim Shp As New Timer

            CopyShapeProperties(Shp)

            Return Shp
        End Function
#End Region

    End Class
End Namespace
