' Wraps an LNS network interface as a root entity owned by an LnsObjectServer. The name and query
' path are read from the LNS object. Renaming through this class is refused.
Imports Echelon.LNS
Imports Braretix.Shared.Runtime
Imports NLog


Namespace Lon.Lns

    Public Class LnsNetworkInterface
        Inherits RootEntity
        Implements ILnsEntity

        ''' <summary>
        ''' Return the name of the network interface
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Try
                    Return Me.m_LnsNetworkInterface.Name
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                ' Setting the name always throws, so the name can only be read.
                Throw New NotSupportedException("Cannot change the network interface name.")
            End Set
        End Property

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                If Me.Owner Is Nothing Then
                    Return String.Empty
                Else
                    ' Appends this interface's segment to the owner's path; with an empty owner
                    ' path the leading slash is trimmed.
                    Return String.Concat(Me.Owner.QueryPath, "/NetworkInterfaces:ProgrammaticName=""", Me.ProgrammaticName, """").TrimStart("/"c)
                End If
            End Get
        End Property

        Friend ReadOnly Property LnsNetworkInterface() As Echelon.LNS.Interop.LcaNetworkInterface
            Get
                Return Me.m_LnsNetworkInterface
            End Get
        End Property

        Private m_LnsNetworkInterface As Interop.LcaNetworkInterface

#Region "Constructor(s) / Finalizer(s)"
        Public Sub New(ByVal owner As LnsObjectServer, ByVal lnsNetworkInterface As Interop.LcaNetworkInterface)
            MyBase.New(owner)
            ' Keeps the LNS object. The Name and LnsNetworkInterface properties read from it.
            Me.m_LnsNetworkInterface = lnsNetworkInterface
        End Sub
#End Region

    End Class

End Namespace
