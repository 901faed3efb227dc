#Region " Imports "

Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization

#End Region

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represent an input port.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), DebuggerDisplay("Name: {DisplayName} Type:{Type} Visible:{Visible}")>
    Public Class InputPort
        Inherits Port
        Implements IInputPort

#Region " Fields "

        ''' <summary>
        ''' Only the priority is serialized here (as "Pri"). The default value, the
        ''' CanUseDefaultValue flag and the configuration are NonSerialized and come back empty
        ''' after loading.
        ''' </summary>
        <XmlElementName("Pri")> _
        Private m_Priority As Integer = 0
        <NonSerialized()> _
        Private m_DefaultValue As DefaultValueInfo
        <NonSerialized()> _
        Private m_CanUseDefaultValue As Boolean = False
        <NonSerialized()> _
        Private m_Configuration As InputPortConfiguration

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the port's priority.
        ''' </summary>
        ''' <value>The given priority value.</value>
        Public ReadOnly Property Priority As Integer Implements IInputPort.Priority
            Get
                ' 0 acts as "no priority": the collection sort places priority-0 inputs after all
                ' positive ones.
                Return m_Priority
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the input port's default value.
        ''' </summary>
        ''' <value>The <see cref="DefaultValueInfo"></see> or Nothing if not enabled.</value>
        Public Property DefaultValue As DefaultValueInfo Implements IInputPort.DefaultValue
            Get
                Return m_DefaultValue
            End Get
            Set(value As DefaultValueInfo)
                m_DefaultValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property Configuration As PortConfiguration
            Get
                If m_Configuration Is Nothing Then
                    ' Created lazily on first read; from then on HasConfiguration returns True.
                    m_Configuration = New InputPortConfiguration(Me)
                End If

                Return m_Configuration
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of <see cref="InputPort"></see> and specifies the type of data handled by the port.
        ''' </summary>
        ''' <param name="block">The target <see cref="Block"></see> from which creating this port.</param>
        ''' <param name="name">The name of the port.</param>
        ''' <param name="type">A value of <see cref="PortType"></see> that describes the data type handled by this port.</param>
        ''' <remarks></remarks>
        Public Sub New(block As Block, name As String, type As PortType)
            ' Defaults are mustBeConnected False, priority 0 and CanUseDefaultValue False.
            Me.New(block, name, type, False)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="InputPort"></see> and specifies
        ''' the type of data handled by the port and whether it must be connected or not.
        ''' </summary>
        ''' <param name="block">The target <see cref="Block"></see> from which creating this port.</param>
        ''' <param name="name">The name of the port.</param>
        ''' <param name="type">A value of <see cref="PortType"></see> that describes the data type handled by this port.</param>
        ''' <param name="mustBeConnected">Specifies wether the port must be connected for the document to be safely validated.</param>
        Public Sub New(block As Block, name As String, type As PortType, mustBeConnected As Boolean)
            ' Priority stays 0 and CanUseDefaultValue stays False.
            MyBase.New(block, name, type, mustBeConnected)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="InputPort"></see> and specifies
        ''' the type of data handled by the port, whether it must be connected or not
        ''' and its priority.
        ''' </summary>
        ''' <param name="block">The target <see cref="Block"></see> from which creating this port.</param>
        ''' <param name="name">The name of the port.</param>
        ''' <param name="type">A value of <see cref="PortType"></see> that describes the data type handled by this port.</param>
        ''' <param name="mustBeConnected">Specifies wether the port must be connected for the document to be safely validated.</param>
        ''' <param name="priority">An integer that represents the port's priority.</param>
        Public Sub New(block As Block, name As String, type As PortType, mustBeConnected As Boolean, priority As Integer)
            MyBase.New(block, name, type, mustBeConnected)
            m_Priority = priority
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="InputPort"></see> and specifies
        ''' the type of data handled by the port, whether it must be connected or not
        ''' its priority and if it can be replaced by a <see cref="DefaultValueInfo"></see>.
        ''' </summary>
        ''' <param name="block">The target <see cref="Block"></see> from which creating this port.</param>
        ''' <param name="name">The name of the port.</param>
        ''' <param name="type">A value of <see cref="PortType"></see> that describes the data type handled by this port.</param>
        ''' <param name="mustBeConnected">Specifies wether the port must be connected for the document to be safely validated.</param>
        ''' <param name="priority">An integer that represents the port's priority.</param>
        ''' <param name="canUseDefaultValue">Specifies wether a default value can replace this port.</param>
        Public Sub New(block As Block, name As String, type As PortType, mustBeConnected As Boolean, priority As Integer, canUseDefaultValue As Boolean)
            MyBase.New(block, name, type, mustBeConnected)
            m_Priority = priority
            m_CanUseDefaultValue = canUseDefaultValue
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="InputPort"/>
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
        ''' Gets the incoming link.
        ''' </summary>
        ''' <returns>The <see cref="Link"></see> that targets this port or Nothing.</returns>
        ''' <remarks></remarks>
        Public Function GetIncomingLink() As Link Implements IInputPort.GetIncomingLink
            ' Requires Block to be set; a port built with block Nothing (as Clone does) fails
            ' here. Links are matched by reference and the first match wins.
            For Each l As Link In Block.IncomingLinks
                If Object.ReferenceEquals(l.ToPort, Me) Then
                    Return l
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Tells wether an incoming link exists.
        ''' </summary>
        ''' <returns>True if an incoming link exists, False otherwise.</returns>
        ''' <remarks></remarks>
        Public Function IsConnected() As Boolean Implements IInputPort.IsConnected
            Return GetIncomingLink() IsNot Nothing
        End Function

        ''' <summary>
        ''' Tells wether the link that terminates on the port directly comes from a block.
        ''' </summary>
        ''' <returns>True if the directly linked block is physically connected.</returns>
        ''' <remarks></remarks>
        Public Function IsConnectedPhysically() As Boolean Implements IInputPort.IsConnectedPhysically
            'Initialize vars
            Dim link As Link = GetIncomingLink()

            'Exit early if link wasn't found
            If link Is Nothing Then
                Return False
            End If

            'Check for exported inputs, those don't count
            If TypeOf (link.FromPort) Is ExportedInputPort Then
                ' An exported input is a tunnel: follow it to the exported port's own incoming
                ' link. A chain of exports counts only if it ends at a real source.
                Return CType(link.FromPort, IInputPort).IsConnectedPhysically
            End If

            ' Any incoming link not coming from an exported input counts as physical.
            Return True
        End Function

        ''' <summary>
        ''' Defines wether this element needs a validation when transitioning into an external connection state.
        ''' </summary>
        ''' <returns>True if an external connection validation is needed, False otherwise.</returns>
        ''' <remarks></remarks>
        Public Overrides Function HasExternalConnections() As Boolean
            ' Port.Visible uses this, so a connected input always reports Visible True.
            Return Me.IsConnected
        End Function

        ''' <summary>
        ''' Changes the port's priority.
        ''' </summary>
        ''' <param name="priority">The new priority value.</param>
        ''' <remarks></remarks>
        Public Sub SetPriority(priority As Integer)
            ' Raises no PropertyChanged and does not re-sort any collection holding the port.
            m_Priority = priority
        End Sub

        ''' <summary>
        ''' Indicates wether this shall be hidden when defaut value is active.
        ''' </summary>
        ''' <returns>True when this input port must be hidden when a default value is active, false otherwise.</returns>
        Public Function CanUseDefaultValue() As Boolean Implements IInputPort.CanUseDefaultValue
            ' Set only by the six-argument constructor; CopyTo and Clone build ports without it,
            ' so copies return False.
            Return m_CanUseDefaultValue
        End Function

        Public Overrides Function CopyTo(block As Block) As IPort
            ' Carries name, type, MustBeConnected and priority only. Adding to the block's
            ' InputPorts raises PortAdded unless that collection is unbound.
            Dim copiedPort As New InputPort(block, Name, Type, MustBeConnected, Priority)
            block.InputPorts.Add(copiedPort)

            Return copiedPort
        End Function

        Public Overrides Function Clone() As IPort
            ' The clone has no block and is not added to any collection; CanUseDefaultValue is not
            ' carried over.
            Dim result As New InputPort(Nothing, Name, Type)

            If Me.Format IsNot Nothing Then
                result.Format = Me.Format.Clone
            End If

            If Me.DefaultValue IsNot Nothing Then
                result.DefaultValue = Me.DefaultValue.Clone
            End If

            result.SetIsPrimary(IsPrimary)
            result.SetMustBeConnected(MustBeConnected)
            result.SetPriority(Priority)
            result.SetProgramOnly(ProgramOnly)
            result.Visible = Visible

            Return result
        End Function

        Public Overrides Function HasConfiguration() As Boolean
            ' True only once Configuration has been read at least once.
            Return m_Configuration IsNot Nothing
        End Function

#End Region

#Region " Operators "

        ''' <summary>
        ''' The compilers select a block's port by comparing the IPort they are given with it.
        ''' </summary>
        Public Shared Operator =(ByVal port As IPort, ByVal other As InputPort) As Boolean
            Return port Is other
        End Operator

        Public Shared Operator <>(ByVal port As IPort, ByVal other As InputPort) As Boolean
            Return port IsNot other
        End Operator

#End Region

    End Class

End Namespace
