Imports Echelon.LNS.Interop

Namespace Lon.Lns
    ''' <summary>
    ''' Defines a network channel.
    ''' </summary>
    Public Class LnsChannel
        Inherits Entity
        Implements ILnsEntity

        ''' <summary>
        ''' The wrapped LNS object. Name reads and writes it directly, with no local copy.
        ''' </summary>
        Private m_LnsChannel As LcaChannel

        ''' <summary>
        ''' Gets the name.
        ''' </summary>
        ''' <value>The name.</value>
        Public Overrides Property Name As String
            Get
                Return m_LnsChannel.Name
            End Get

            Set(value As String)
                ' Renames the LNS channel object itself.
                m_LnsChannel.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Gets The query path.
        ''' </summary>
        ''' <value>The query path.</value>
        Public Overrides ReadOnly Property QueryPath As String
            Get
                ' Always empty for a channel.
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Gets The LNS interop channel.
        ''' </summary>
        ''' <value>The LNS interop channel.</value>
        Friend ReadOnly Property LnsInteropChannel As LcaChannel
            Get
                Return m_LnsChannel
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="LnsChannel"/> class.
        ''' </summary>
        ''' <param name="owner">The owner.</param>
        ''' <param name="lnsChannel">The LNS channel.</param>
        Public Sub New(owner As LnsNetwork, lnsChannel As LcaChannel)
            MyBase.New(owner)

            ' lnsChannel is not checked here; Nothing makes Name throw on first use.
            m_LnsChannel = lnsChannel
        End Sub
    End Class
End Namespace
