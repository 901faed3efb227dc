#Region " Imports "

Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.ComponentModel

#End Region

Namespace Shapes.Blocks

    ''' <summary>
    ''' A link that connect two port.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class Link
        Inherits SerializableObject

#Region " Fields "

        ''' <summary>
        ''' Both endpoints are NonSerialized. GetObjectData stores them as block plus port name, and
        ''' OnAfterDeserialization looks them up again.
        ''' </summary>
        <NonSerialized()> _
        Private m_FromPort As IOutputPort
        <NonSerialized()> _
        Private m_ToPort As IInputPort
        <NonSerialized()> _
        Private m_Tag As Object
        <NonSerialized()> _
        Private m_IsInvalid As Boolean

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the output port linked by the current link.
        ''' </summary>
        ''' <value>The output <see cref="IOutputPort"></see> used as the link source.</value>
        <Browsable(False)>
        Public ReadOnly Property FromPort() As IOutputPort
            Get
                Return m_FromPort
            End Get
        End Property

        ''' <summary>
        ''' Gets the input port linked by the current link.
        ''' </summary>
        ''' <value>The input <see cref="IInputPort"></see> used as the link destination.</value>
        <Browsable(False)>
        Public ReadOnly Property ToPort() As IInputPort
            Get
                Return m_ToPort
            End Get
        End Property

        ''' <summary>
        ''' Determines if the link is a physical connection.
        ''' </summary>
        ''' <value>True If the connection is physical, False otherwise.</value>
        <Browsable(False)>
        Public ReadOnly Property IsPhysicalConnection() As Boolean
            Get
                'Connection inside a shape are "tunnels" / exported ports and we need to consider this link as NOT physical.
                'Exported port get translated to a link where both their "Block" are the same one.
                If Object.ReferenceEquals(FromPort.Block, ToPort.Block) AndAlso TypeOf FromPort Is ExportedInputPort Then
                    Return False
                ElseIf TypeOf FromPort Is ExportedInputPort AndAlso Object.ReferenceEquals(ToPort.Block.Document, FromPort.Block) Then
                    Return False
                ElseIf TypeOf ToPort Is ExportedOutputPort AndAlso Object.ReferenceEquals(FromPort.Block.Document, ToPort.Block) Then
                    Return False
                End If

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the tag value.
        ''' </summary>
        ''' <value>The <see cref="System.Object"/> which represents the tag value.</value>
        <Browsable(False)>
        Public Property Tag() As Object
            Get
                Return m_Tag
            End Get
            Set(ByVal value As Object)
                m_Tag = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the link could not be restored to valid ports.
        ''' </summary>
        ''' <remarks></remarks>
        Friend ReadOnly Property IsInvalid() As Boolean
            Get
                ' Set only in OnAfterDeserialization, when an endpoint could not be resolved.
                Return m_IsInvalid
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of <see cref="Link"></see> with the given Input
        ''' and Output ports.
        ''' </summary>
        ''' <param name="fromPort">The output <see cref="IOutputPort"></see> to use as the link source.</param>
        ''' <param name="toPort">The input <see cref="IInputPort"></see> to use as the link destination.</param>
        Public Sub New(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort)
            MyBase.New()

            ' The ports are stored as given; the link is not added to either block's link lists
            ' here.
            m_FromPort = fromPort
            m_ToPort = toPort
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="Link"/>
        ''' from the serialized values of another instance.
        ''' </summary>
        ''' <param name="info">The object <see cref="SerializationInfo"></see> to deserialize with.</param>
        ''' <param name="context">The destination <see cref="StreamingContext"></see> to deserialize with</param>
        ''' <remarks></remarks>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Deletes the current <see cref="Link"/>.
        ''' </summary>
        Public Sub Delete()
            'Make sure we wasn't yet deleted before
            If m_FromPort IsNot Nothing Then
                ' The port references are kept after removal, so these checks only guard links
                ' whose ports were never resolved.
                m_FromPort.Block.OutgoingLinks.Remove(Me)
            End If

            If m_ToPort IsNot Nothing Then
                m_ToPort.Block.IncomingLinks.Remove(Me)
            End If
        End Sub

        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' Ports are saved by name only, so a port renamed before loading no longer resolves.
            ' FP_OUT and TP_IN record which collection to search on load.
            info.AddValue("FB", m_FromPort.Block, GetType(Block))
            info.AddValue("FP", m_FromPort.Name)
            info.AddValue("FP_OUT", IIf(TypeOf m_FromPort Is OutputPort OrElse TypeOf m_FromPort Is ExportedOutputPort, True, False), GetType(Boolean))

            info.AddValue("TB", m_ToPort.Block, GetType(Block))
            info.AddValue("TP", m_ToPort.Name)
            info.AddValue("TP_IN", IIf(TypeOf m_ToPort Is InputPort OrElse TypeOf m_ToPort Is ExportedInputPort, True, False), GetType(Boolean))
        End Sub

        ''' <summary>
        ''' Order matters: blocks are read first, then each port is looked up by name
        ''' (case-insensitive) in the collection the flag selects.
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            Dim fromBlock As Block = CType(info.GetValue("FB", GetType(Block)), Block)
            Dim toBlock As Block = CType(info.GetValue("TB", GetType(Block)), Block)

            Dim isFromOutput As Boolean = info.GetBoolean("FP_OUT")
            Dim isToInput As Boolean = info.GetBoolean("TP_IN")

            'Assign ports.
            If fromBlock IsNot Nothing Then
                If isFromOutput Then
                    m_FromPort = fromBlock.OutputPorts(info.GetString("FP"))
                Else
                    m_FromPort = fromBlock.InputPorts(info.GetString("FP"))
                End If

                ' When the name is missing and the block uses dynamic port creation, a Numeric
                ' port with the saved name is created and added, raising PortAdded if the
                ' collection is bound.
                If m_FromPort Is Nothing AndAlso TypeOf fromBlock Is IDynamicIOBlock AndAlso CType(fromBlock, IDynamicIOBlock).UseDynamicPortCreation Then
                    If isFromOutput Then
                        m_FromPort = New OutputPort(fromBlock, info.GetString("FP"), PortType.Numeric)
                        fromBlock.OutputPorts.Add(m_FromPort)
                    Else
                        m_FromPort = New InputPort(fromBlock, info.GetString("FP"), PortType.Numeric)
                        fromBlock.InputPorts.Add(m_FromPort)
                    End If
                End If
            End If

            If toBlock IsNot Nothing Then
                If isToInput Then
                    m_ToPort = toBlock.InputPorts(info.GetString("TP"))
                Else
                    m_ToPort = toBlock.OutputPorts(info.GetString("TP"))
                End If

                If m_ToPort Is Nothing AndAlso TypeOf toBlock Is IDynamicIOBlock AndAlso CType(toBlock, IDynamicIOBlock).UseDynamicPortCreation Then
                    If isToInput Then
                        m_ToPort = New InputPort(toBlock, info.GetString("TP"), PortType.Numeric)
                        toBlock.InputPorts.Add(m_ToPort)
                    Else
                        m_ToPort = New OutputPort(toBlock, info.GetString("TP"), PortType.Numeric)
                        toBlock.OutputPorts.Add(m_ToPort)
                    End If
                End If
            End If

            'Check if it's an invalid link
            If m_FromPort Is Nothing OrElse m_ToPort Is Nothing Then
                'Mark as invalid
                m_IsInvalid = True

                'Remove ourselves from upper and lower ports if block exists & oupur port exists
                If fromBlock IsNot Nothing Then
                    fromBlock.OutgoingLinks.Remove(Me)
                End If
                If toBlock IsNot Nothing Then
                    toBlock.IncomingLinks.Remove(Me)
                End If
            Else
                'Override possible error
                'Check for the false visibility
                If Not TypeOf m_FromPort Is ExportedInputPort Then
                    ' FastSetVisible sets the stored flag without events, so a linked port is
                    ' shown again after loading. Exported tunnel ends keep their saved visibility.
                    CType(m_FromPort, Port).FastSetVisible(True)
                End If
                If Not TypeOf m_ToPort Is ExportedOutputPort Then
                    CType(m_ToPort, Port).FastSetVisible(True)
                End If
            End If

            ' Blocks are notified even for invalid links and can check IsInvalid.
            If fromBlock IsNot Nothing Then
                fromBlock.NotifyOutgoingLinkDeserialized(Me)
            End If

            If toBlock IsNot Nothing Then
                toBlock.NotifyIncomingLinkDeserialized(Me)
            End If
        End Sub

#End Region

    End Class

End Namespace
