' Wraps an LNS interop channel as an Entity, passing its name straight through to the interop
' object and exposing that object to the assembly through LnsInteropChannel.
Namespace Lon.Lns

    Public Class LnsChannel
        Inherits Entity
        Implements ILnsEntity

#Region " Lons Object Implementation "

        ''' <summary>
        ''' No local copy is kept: every read and write goes to the wrapped LcaChannel.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Return m_LnsChannel.Name
            End Get
            Set(ByVal value As String)
                m_LnsChannel.Name = value
            End Set
        End Property

#End Region

        Private m_LnsChannel As Echelon.LNS.Interop.LcaChannel

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                Return String.Empty
            End Get
        End Property

        Friend ReadOnly Property LnsInteropChannel() As Echelon.LNS.Interop.LcaChannel
            Get
                Return m_LnsChannel
            End Get
        End Property

        ''' <summary>
        ''' The interop channel is stored as given, and Name depends on it being set.
        ''' </summary>
        Public Sub New(ByVal owner As LnsNetwork, ByVal lnsChannel As Echelon.LNS.Interop.LcaChannel)
            MyBase.New(owner)
            Me.m_LnsChannel = lnsChannel
        End Sub
    End Class

End Namespace
