' Defines a timer block backed by two limited resource properties. Index ties the block to an
' InternalTimerResource. PersistentValueIndex has an Enabled flag that the Persist setting reads
' and writes. The display name comes from the assigned resource when the block sits in a document,
' and from the resource type otherwise. The ports are one numeric input and two numeric outputs,
' of which Number starts hidden; StartValue is a plain field outside the Properties collection.
Imports System.ComponentModel
Imports Braretix.Gpl.Info.Help
Imports Braretix.Gpl.Model.Configuration


Namespace Shapes.Blocks

    <System.Serializable(), SinglePlatformRequirement("Debug")> Public Class InternalTimer
        Inherits Block
        Implements ILimitedResource, IPersistentValue

#Region " Private members "

        ''' <summary>
        ''' Backs StartValue; it starts at 0 on a new timer and isn't managed by the index or
        ''' persist accessors.
        ''' </summary>
        Private m_StartValue As Integer

        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True 'Auto properties by default


#End Region

#Region " Public members "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Both checks are needed: outside a document, or before a resource is assigned,
                ' the generic display name for InternalTimerResource is used. The DirectCast
                ' relies on the resource being an InternalTimerResource, which matches the type
                ' CreateProperties gives Index.
                If (Me.Document IsNot Nothing) AndAlso (IndexProperty.Resource IsNot Nothing) Then
                    Return DirectCast(IndexProperty.Resource, Braretix.Gpl.Model.Configuration.InternalTimerResource).GetDefaultNameToDisplay()
                Else
                    Return Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(GetType(InternalTimerResource))
                End If
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutputOutput() As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return DirectCast(Me.OutputPorts("Number"), OutputPort)
            End Get
        End Property

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property


        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return DirectCast(MyBase.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Stored in IndexProperty's Value and converted with CType on read.
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CType(IndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty
            Get
                Return DirectCast(MyBase.Properties("PersistentValueIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Read-only: the index is whatever the PersistentValueIndex entry holds.
        ''' </summary>
        Public ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
            Get
                Return CType(PersistentValueIndexProperty.Value, Integer)
            End Get
        End Property

        Public Property StartValue() As Integer
            Get
                Return Me.m_StartValue
            End Get
            Set(ByVal value As Integer)
                Me.m_StartValue = value
            End Set
        End Property

        ''' <summary>
        ''' There is no separate flag: Persist is the Enabled state of PersistentValueIndexProperty,
        ''' so setting it toggles that property.
        ''' </summary>
        <Browsable(False), DCDescription("InternalTimer_Persist_DescriptionAttribute"), DCCategory("General_CategoryAttribute_Design"), DefaultValue(False)> Public Property Persist() As Boolean Implements IPersistentValue.Persist
            Get
                Return Me.PersistentValueIndexProperty.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.PersistentValueIndexProperty.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' The class lists only ILimitedResource and IPersistentValue, so ISelfResourceManageable
        ''' must come in through one of them. Being private, this property is reached only through
        ''' that interface.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(InternalTimerResource)
            End Get
        End Property


#End Region

#Region " Constructor "

        Public Sub New()

            MyBase.New()

            'A block must start with its ports
            CreatePorts()

            ' Only new timers get width 108; the deserializing constructor doesn't set a width.
            Me.Width = 108

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

            'A block must start with its ports
            CreatePorts()

        End Sub

#End Region

#Region " Private methods "

        Protected Overrides Sub CreateProperties()

            ' Uses ResourceType, so the Index entry and the ILimitedResource.ResourceType answer
            ' name the same type.
            MyBase.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
            ' This entry is tied to PersistentValueResource, a different type from Index, and
            ' Persist works on its Enabled flag.
            MyBase.Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(PersistentValueResource), False, True))

        End Sub

        Private Sub CreatePorts()

            ' Number must be added before NumberOutput is read, since the accessor looks the port
            ' up by name.
            MyBase.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))
            MyBase.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            MyBase.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))


            ' hide by default the output number
            NumberOutput.Visible = False
        End Sub

#End Region

#Region " Public methods "

        ''' <summary>
        ''' The new timer builds its own ports. The shared shape properties and the start value are
        ''' copied.
        ''' </summary>
        Public Overrides Function Clone() As Shape

            Dim copy As New InternalTimer()
            MyBase.CopyShapeProperties(copy)
            'The start value is the block's own field
            copy.StartValue = Me.StartValue

            Return copy

        End Function

#End Region
    End Class

End Namespace
