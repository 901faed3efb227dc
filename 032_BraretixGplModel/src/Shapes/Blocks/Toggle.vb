' Flips a stored on/off state on each rising edge of the Toggle input and forces it to 0 while
' Reset is true. A main switch, kept in a field, chooses between the constant 0 (when Reset is
' true) and the output of an inner switch. On a rising edge the inner switch passes the negated
' current output; otherwise it passes the current output back unchanged. The main switch's output
' is also linked to the PersistentValueIndex resource property, and Persist turns that property's
' Enabled flag on or off. CreateProperties must have added that property before CreateBlocks runs,
' because CreateBlocks links the switch to it.
Imports System.Drawing
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks

    ''' <summary>
    ''' Toggle Block
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(117)> _
    Public Class Toggle
        Inherits CompositeBlock
        Implements IPersistentValue

#Region "Variables"

        ''' <summary>
        ''' This switch's output is the block's state and is the value linked for persistence; it is
        ''' not serialized, so CreateBlocks recreates it in each constructor.
        ''' </summary>
        <NonSerialized()> _
        Private m_SwitchToPersistValue As Switch
        ''' <summary>
        ''' This field is not serialized, and VB runs field initializers in every constructor, so it
        ''' also starts True after deserialization.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
#End Region

#Region "Properties"

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Toggle"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Toggle")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        <ComponentModel.Browsable(False)> _
        <ComponentModel.DefaultValue(False)> _
        <CompilationTrigger()> _
        Public Property Persist() As Boolean Implements IPersistentValue.Persist
            Get
                ' Persistence is on exactly when the resource property is enabled; there is no
                ' separate stored flag.
                Return Me.PersistentValueIndexProperty.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.PersistentValueIndexProperty.Enabled = value
            End Set
        End Property

        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty
            Get
                Return DirectCast(Me.Properties("PersistentValueIndex"), LimitedResourceProperty)
            End Get
        End Property

        Private ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
            Get
                ' The resource index is the property's value cast to Integer.
                Return CInt(Me.PersistentValueIndexProperty.Value)
            End Get
        End Property

        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

#Region "Constructor"
        Public Sub New()
            CreateBlocks()
            ' Only this constructor marks the output as boolean.
            OutputPorts(0).Format = New BooleanFormat
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub
#End Region

#Region "Methods"

        Protected Overrides Sub CreateProperties()
            ' Adds the property that PersistentValueIndexProperty finds by name and casts to
            ' LimitedResourceProperty, typed to PersistentValueResource resources.
            Me.Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(PersistentValueResource), False, True))
        End Sub

        'Create the blocks
        Public Sub CreateBlocks()

            ' The switch is created first because the next line links the property to its output
            ' port.
            m_SwitchToPersistValue = New Switch

            ' Ties the resource property to the main switch's first output port, whose value is
            ' the one kept for persistence.
            Me.PersistentValueIndexProperty.LinkToPortForPersistence(m_SwitchToPersistValue.OutputPorts(0))
            '
            'create internal shapes
            Dim risingedge1 As New RisingEdge
            Dim const1 As New InternalConstantNumeric
            Dim switch1 As New Switch
            Dim not1 As New [Not]
            '
            'Create exported shapes
            Me.CreateExportedInput("Toggle", PortType.Numeric, New Point(50, 250), True)
            Me.CreateExportedInput("Reset", PortType.Numeric, New Point(50, 330), True)
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(690, 290), True)
            '
            'Create links
            Block.CreateLink(Me.m_SwitchToPersistValue.OutputPorts("Output"), Me.OutputPorts("Output"))
            ' Feeding the state back into switch1's Off input makes the block hold its value when
            ' no edge arrives.
            Block.CreateLink(Me.m_SwitchToPersistValue.OutputPorts("Output"), switch1.InputPorts("Off"))
            ' switch1 passes the negated state on a rising edge, so each edge inverts the output.
            Block.CreateLink(Me.m_SwitchToPersistValue.OutputPorts("Output"), not1.InputPorts("Input"))

            ' Starting from 0 with Reset false, a 0→1 step on Toggle makes the edge true, switch1
            ' passes Not 0 = 1, and the output becomes 1. While Toggle stays high the edge is
            ' false, switch1 passes the 1 back, and the output stays 1.
            Block.CreateLink(risingedge1.OutputPorts("Output"), switch1.InputPorts("Select"))
            ' While Reset is true the main switch outputs const1, which is 0, overriding any
            ' toggle.
            Block.CreateLink(const1.OutputPorts("Output"), Me.m_SwitchToPersistValue.InputPorts("On"))
            Block.CreateLink(switch1.OutputPorts("Output"), Me.m_SwitchToPersistValue.InputPorts("Off"))
            Block.CreateLink(not1.OutputPorts("Output"), switch1.InputPorts("On"))

            Block.CreateLink(Me.InputPorts("Toggle"), risingedge1.InputPorts("Input"))
            ' Reset drives the main switch's Select, so it takes priority over the Toggle path.
            Block.CreateLink(Me.InputPorts("Reset"), Me.m_SwitchToPersistValue.InputPorts("Select"))
            '
            'Set positions
            Me.m_SwitchToPersistValue.Bounds = New Rectangle(510, 260, 100, 84)
            risingedge1.Bounds = New Rectangle(170, 230, 100, 50)
            const1.Bounds = New Rectangle(340, 250, 30, 18)
            const1.SingleValue = 0
            switch1.Bounds = New Rectangle(360, 100, 100, 84)
            not1.Bounds = New Rectangle(210, 60, 100, 50)
            '
            'Add to collection
            Me.Shapes.Add(Me.m_SwitchToPersistValue)
            Me.Shapes.Add(risingedge1)
            Me.Shapes.Add(const1)
            Me.Shapes.Add(switch1)
            Me.Shapes.Add(not1)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim newtoggle As New Toggle
            CopyShapeProperties(newtoggle)
            ' Persist is set explicitly on the copy so the persistence choice carries over along
            ' with the copied shape properties.
            newtoggle.Persist = Me.Persist
            Return newtoggle
        End Function

#End Region

    End Class
End Namespace
