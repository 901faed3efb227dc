' Describes the target of a link by subnet, node and network variable name and index. When built
' from a network, it also resolves the actual device variable. SubnetNodeId packs subnet and node
' into one integer, which NetworkVariableLinkCollection uses for sorting and duplicate checks.
Namespace Lon
    Public Class NetworkVariableLink
        Private m_SubnetId As Integer
        Private m_NodeId As Integer
        Private m_NetworkVariable As NetworkVariable
        Private m_NetworkVariableName As String
        Private m_NetworkVariableIndex As Integer

        Public Property SubnetId() As Integer
            Get
                Return m_SubnetId
            End Get
            Set(ByVal value As Integer)
                m_SubnetId = value
            End Set
        End Property

        Public Property NodeId() As Integer
            Get
                Return m_NodeId
            End Get
            Set(ByVal value As Integer)
                m_NodeId = value
            End Set
        End Property

        ''' <summary>
        ''' The subnet is shifted left 8 bits and the node is added, so subnet 3, node 5 gives 773;
        ''' the value is unique only while NodeId stays within 0 to 255.
        ''' </summary>
        Public ReadOnly Property SubnetNodeId() As Integer
            Get
                Return (SubnetId << 8) + NodeId
            End Get
        End Property

        ''' <summary>
        ''' The name of the resolved network variable takes precedence; the stored name is returned
        ''' only when no variable was resolved, so setting this property has no visible effect in
        ''' that case.
        ''' </summary>
        Public Property NetworkVariableName() As String
            Get
                If m_NetworkVariable IsNot Nothing Then Return m_NetworkVariable.Name
                Return m_NetworkVariableName
            End Get
            Set(ByVal value As String)
                m_NetworkVariableName = value
            End Set
        End Property

        Public Property NetworkVariableIndex() As Integer
            Get
                Return m_NetworkVariableIndex
            End Get
            Set(ByVal value As Integer)
                m_NetworkVariableIndex = value
            End Set
        End Property

        Public ReadOnly Property NetworkVariable() As NetworkVariable
            Get
                Return m_NetworkVariable
            End Get
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' The variable is looked up once, here. If no device has that subnet and node,
        ''' NetworkVariable stays Nothing, and later changes to SubnetId, NodeId or
        ''' NetworkVariableIndex do not look it up again.
        ''' </summary>
        Public Sub New(ByVal network As LonNetwork, ByVal subnetId As Integer, ByVal nodeId As Integer, ByVal networkVariableName As String, ByVal networkVariableIndex As Integer)
            m_SubnetId = subnetId
            m_NodeId = nodeId
            m_NetworkVariableName = networkVariableName
            m_NetworkVariableIndex = networkVariableIndex
            Dim dev As LonDevice = network.GetDeviceFromSubnetNodeId(subnetId, nodeId)
            If dev IsNot Nothing Then
                m_NetworkVariable = dev.GetNetworkVariableFromIndex(networkVariableIndex)
            End If
        End Sub

        ''' <summary>
        ''' Two links are equal when subnet, node and the stored name field match; the index and the
        ''' resolved variable are not compared.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not (TypeOf obj Is NetworkVariableLink) Then Return False
            Return DirectCast(obj, NetworkVariableLink).SubnetId = m_SubnetId And DirectCast(obj, NetworkVariableLink).NodeId = m_NodeId And DirectCast(obj, NetworkVariableLink).m_NetworkVariableName = m_NetworkVariableName
        End Function

        Public Shared Operator =(ByVal obj1 As NetworkVariableLink, ByVal obj2 As NetworkVariableLink) As Boolean
            Return obj1.Equals(obj2)
        End Operator

        Public Shared Operator <>(ByVal obj1 As NetworkVariableLink, ByVal obj2 As NetworkVariableLink) As Boolean
            Return Not obj1.Equals(obj2)
        End Operator

    End Class
End Namespace
