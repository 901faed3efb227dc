' Defines the shared base for variable blocks. Subclasses supply the Index property, the
' persistent value property and the resource type. This class builds the ports from a PortType
' chosen by the subclass constructor and maps Index and Persist onto those properties. Input and
' Output carry the given type, Mode is always numeric and hidden, and Output is the primary port.
Imports System.ComponentModel

Namespace Shapes.Blocks

    <Serializable(), SinglePlatformRequirement("Lon")>
    Public MustInherit Class Variable
        Inherits Block
        Implements ILimitedResource, IPersistentValue

#Region " Private members "

        ''' <summary>
        ''' Not saved; the initializer runs in both constructors, so every instance starts with
        ''' True.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True 'Auto properties by default

#End Region

#Region " Public members "

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Variable
            End Get
        End Property
#Region "Input Index, Resource & PersistentValue"
        ''' <summary>
        ''' Subclasses must return their Index entry; Index below reads and writes through it.
        ''' </summary>
        Public MustOverride ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty


        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CType(IndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public MustOverride ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType

        ''' <summary>
        ''' Private, so it is reached only through ISelfResourceManageable, which one of the
        ''' implemented interfaces must derive from.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

#Region "Outputs"

        <Browsable(False)>
        Public ReadOnly Property ModeOutput() As OutputPort
            Get
                Return DirectCast(MyBase.OutputPorts("Mode"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return DirectCast(MyBase.OutputPorts("Output"), OutputPort)
            End Get
        End Property

#End Region

#Region "Persiste Value"
        ' A redéfinir dans les classes derivés pour pouvoir changé le type des champs pour sortir les valeurs persistantes
        Protected MustOverride ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty

        ''' <summary>
        ''' Friend, so code outside the assembly reaches it only through IPersistentValue.
        ''' </summary>
        Friend ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
            Get
                Return CType(PersistentValueIndexProperty.Value, Integer)
            End Get
        End Property

        ''' <summary>
        ''' Persist has no backing field: it is the Enabled flag of the subclass's
        ''' PersistentValueIndexProperty.
        ''' </summary>
        <Browsable(False), DefaultValue(False), CompilationTrigger()>
        Public Property Persist() As Boolean Implements IPersistentValue.Persist
            Get
                Return Me.PersistentValueIndexProperty.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.PersistentValueIndexProperty.Enabled = value
            End Set
        End Property

#End Region

#End Region

#Region " Constructor "
        Protected Sub New(ByVal type As PortType)
            MyBase.New()

            'A block must start with its ports
            CreatePorts(type)
            ' Sets the Mode port's format to a BooleanFormat built from "MANUAL" and "AUTO". This
            ' must run after CreatePorts, because ModeOutput looks the port up by name.
            Me.ModeOutput.Format = New BooleanFormat("MANUAL", "AUTO")

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext, ByVal type As PortType)

            MyBase.New(info, context)

            'A block must start with its ports
            CreatePorts(type)

        End Sub

#End Region

#Region " Private methods "
        ''' <summary>
        ''' Input and Output both take the type passed in by the constructors, while Mode stays
        ''' numeric whatever the variable's type.
        ''' </summary>
        Private Sub CreatePorts(ByVal type As ValueType)

            MyBase.InputPorts.Add(New InputPort(Me, "Input", type))
            MyBase.OutputPorts.Add(New OutputPort(Me, "Output", type))
            MyBase.OutputPorts.Add(New OutputPort(Me, "Mode", PortType.Numeric))

            ' Both accessors find ports by name, so they run only after all three ports are added.
            OutOutput.SetIsPrimary(True)
            ModeOutput.Visible = False
        End Sub
#End Region

    End Class

End Namespace
