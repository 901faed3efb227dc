Namespace Utils
''' <summary>
''' Represents the arguments used when a network child node is being created under its parent node
''' </summary>
Public Class AddingNetworkObjectNodeEventArgs
    Inherits System.ComponentModel.CancelEventArgs

#Region "Private Members"

    Private m_Object As Network.Data.INetworkObject
    Private m_Node As Infragistics.Win.UltraWinTree.UltraTreeNode

#End Region

#Region "Construction"

    ''' <summary>
    ''' Cancel starts as False, and a handler sets it to True to cancel the add. Both values are
    ''' stored exactly as given, Nothing included.
    ''' </summary>
    Public Sub New(ByVal obj As Network.Data.INetworkObject, ByVal node As Infragistics.Win.UltraWinTree.UltraTreeNode)
        m_Object = obj
        m_Node = node
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property [Object]() As Network.Data.INetworkObject
        Get
            Return Me.m_Object
        End Get
    End Property

    Public ReadOnly Property Node() As Infragistics.Win.UltraWinTree.UltraTreeNode
        Get
            Return Me.m_Node
        End Get
    End Property

#End Region

End Class
End Namespace
