' Describes a binding operation between two network variables, each named by a device and index.
' Source and destination are fixed at construction. The add variant also carries the binding
' parameters to apply.
Namespace Lon
    Public MustInherit Class NetworkVariableBindingAction
        Private m_SourceIdentifier As NetworkVariableIdentifier
        Private m_DestinationIdentifier As NetworkVariableIdentifier

        Public ReadOnly Property SourceIdentifier() As NetworkVariableIdentifier
            Get
                Return m_SourceIdentifier
            End Get
        End Property

        Public ReadOnly Property DestinationIdentifier() As NetworkVariableIdentifier
            Get
                Return m_DestinationIdentifier
            End Get
        End Property

        Public Sub New(ByVal sourceIdentifier As NetworkVariableIdentifier, ByVal destinationIdentifier As NetworkVariableIdentifier)
            Me.m_SourceIdentifier = sourceIdentifier
            Me.m_DestinationIdentifier = destinationIdentifier
        End Sub
    End Class

    ''' <summary>
    ''' The Parameters value is stored as given and only exposed read-only; this class does nothing
    ''' else with it.
    ''' </summary>
    Public Class AddNetworkVariableBindingAction
        Inherits NetworkVariableBindingAction

        Private m_Parameters As NetworkVariableBindingInfo

        Public ReadOnly Property Parameters() As NetworkVariableBindingInfo
            Get
                Return m_Parameters
            End Get
        End Property

        Public Sub New(ByVal sourceIdentifier As NetworkVariableIdentifier, ByVal destinationIdentifier As NetworkVariableIdentifier, ByVal parameters As NetworkVariableBindingInfo)
            MyBase.New(sourceIdentifier, destinationIdentifier)
            m_Parameters = parameters
        End Sub

    End Class
End Namespace
