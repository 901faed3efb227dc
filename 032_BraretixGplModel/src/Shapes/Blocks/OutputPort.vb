#Region " Imports "

Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization

#End Region

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents an output port.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), DebuggerDisplay("Name: {DisplayName} Type:{Type} Visible:{Visible}")>
    Public Class OutputPort
        Inherits Port
        Implements IOutputPort

#Region " Fields "

        ''' <summary>
        ''' InitialValue and Units are serialized. Persist, the persistent value index and the
        ''' configuration are NonSerialized.
        ''' </summary>
        <XmlElementName("IV")>
        Private m_InitialValue As Double
        <XmlElementName("Un")>
        Private m_Units As String
        <NonSerialized()>
        Private m_Persist As Boolean
        <NonSerialized()>
        Private m_PersistentValueIndex As Integer
        <NonSerialized()>
        Private m_Configuration As OutputPortConfiguration

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets or sets the port's initial value.
        ''' </summary>
        ''' <value>The port's initial value if port is persistent.</value>
        Public Property InitialValue As Double Implements IOutputPort.InitialValue
            Get
                Return m_InitialValue
            End Get
            Set(value As Double)
                ' Notifies only on change. NaN is never equal to itself, so assigning NaN notifies
                ' every time.
                If m_InitialValue <> value Then
                    Dim oldValue As Double = m_InitialValue
                    m_InitialValue = value

                    'Notify
                    OnPropertyChanged(New PropertyChangedEventArgs(Me, "InitialValue", oldValue, m_InitialValue))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Private, so it can only be reached through IOutputPort.
        ''' </summary>
        Private Property Persist As Boolean Implements IOutputPort.Persist
            Get
                Return m_Persist
            End Get
            Set(value As Boolean)
                m_Persist = value
            End Set
        End Property

        Private Property PersistentValueIndex As Integer Implements IOutputPort.PersistentValueIndex
            Get
                Return m_PersistentValueIndex
            End Get
            Set(value As Integer)
                m_PersistentValueIndex = value
            End Set
        End Property

        Public Overrides ReadOnly Property Configuration As PortConfiguration
            Get
                If m_Configuration Is Nothing Then
                    ' Created lazily on first read; from then on HasConfiguration returns True.
                    m_Configuration = New OutputPortConfiguration(Me)
                End If

                Return m_Configuration
            End Get
        End Property


#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of <see cref="OutputPort"/> and specifies the type of data handled by the port.
        ''' </summary>
        ''' <param name="block">The target <see cref="Block"></see> from which creating this port.</param>
        ''' <param name="name">The name of the port.</param>
        ''' <param name="type">A value of <see cref="PortType"></see> that describes the data type handled by this port.</param>
        ''' <remarks></remarks>
        Public Sub New(block As Block, name As String, type As PortType)
            Me.New(block, name, type, False)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="OutputPort"/> and specifies
        ''' the type of data handled by the port and whether it must be connected or not.
        ''' </summary>
        ''' <param name="block">The target <see cref="Block"></see> from which creating this port.</param>
        ''' <param name="name">The name of the port.</param>
        ''' <param name="type">A value of <see cref="PortType"></see> that describes the data type handled by this port.</param>
        ''' <param name="mustBeConnected">Specifies wether the port must be connected for the document to be safely validated.</param>
        Public Sub New(block As Block, name As String, type As PortType, mustBeConnected As Boolean)
            MyBase.New(block, name, type, mustBeConnected)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="OutputPort"/>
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
        ''' Gets outgoing links.
        ''' </summary>
        ''' <returns>A <see cref="LinkCollection"></see> containing the links emanating from this port.</returns>
        ''' <remarks></remarks>
        Public Function GetOutgoingLinks() As LinkCollection Implements IOutputPort.GetOutgoingLinks
            ' Returns a new collection on every call, empty when the port has no block. Links are
            ' matched by reference.
            Dim outgoingLinks As New LinkCollection()

            If Block IsNot Nothing Then
                For Each l As Link In Block.OutgoingLinks
                    If Object.ReferenceEquals(l.FromPort, Me) Then
                        outgoingLinks.Add(l)
                    End If
                Next
            End If

            Return outgoingLinks
        End Function

        ''' <summary>
        ''' Tells wether an outgoing link exists.
        ''' </summary>
        ''' <returns>True if an outgoing link exists, False otherwise.</returns>
        ''' <remarks></remarks>
        Public Function IsConnected() As Boolean Implements IOutputPort.IsConnected
            Return GetOutgoingLinks.Count > 0
        End Function

        ''' <summary>
        ''' GetS tells wether an outgoing link is physically connected.
        ''' </summary>
        ''' <returns>True if an outgoing link is physically connected, False otherwise.</returns>
        ''' <remarks></remarks>
        Public Function IsConnectedPhysically() As Boolean Implements IOutputPort.IsConnectedPhysically
            For Each l As Link In GetOutgoingLinks()
                ' A link into an exported output counts only if that exported port is itself
                ' physically connected further on; any other target counts at once.
                If TypeOf l.ToPort Is ExportedOutputPort Then
                    If CType(l.ToPort, IOutputPort).IsConnectedPhysically Then
                        Return True
                    End If
                Else
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Determines if this entitiy needs a validation when occuring an external connection state.
        ''' </summary>
        ''' <returns>True if a validation is needed or nothing otherwise.</returns>
        ''' <remarks></remarks>
        Public Overrides Function HasExternalConnections() As Boolean
            ' Port.Visible uses this, so an output with any outgoing link always reports Visible
            ' True.
            Return Me.IsConnected
        End Function

        Public Overrides Function CopyTo(block As Block) As IPort
            ' Carries name, type and MustBeConnected only; InitialValue, Units and Persist are not
            ' copied.
            Dim copiedPort As New OutputPort(block, Name, Type, MustBeConnected)
            block.OutputPorts.Add(copiedPort)

            Return copiedPort
        End Function

        Public Overrides Function Clone() As IPort
            ' The clone has no block. Persist is carried over, but InitialValue, Units and
            ' PersistentValueIndex are not.
            Dim result As New OutputPort(Nothing, Name, Type)

            If Me.Format IsNot Nothing Then
                result.Format = Me.Format.Clone
            End If

            result.Persist = Persist
            result.SetIsPrimary(IsPrimary)
            result.SetMustBeConnected(MustBeConnected)
            result.SetProgramOnly(ProgramOnly)
            result.Visible = Visible


            Return result
        End Function

        Public Overrides Function HasConfiguration() As Boolean
            Return m_Configuration IsNot Nothing
        End Function

#End Region

#Region " Operators "

        ''' <summary>
        ''' The compilers select a block's port by comparing the IPort they are given with it.
        ''' </summary>
        Public Shared Operator =(ByVal port As IPort, ByVal other As OutputPort) As Boolean
            Return port Is other
        End Operator

        Public Shared Operator <>(ByVal port As IPort, ByVal other As OutputPort) As Boolean
            Return port IsNot other
        End Operator

#End Region

    End Class

End Namespace
