' Represents an array node in the data tree whose children are its elements. When the first child
' is an unsigned char, the array is treated as a text string. Reading a string array concatenates
' each child's value. Writing one spreads a single input field over the children, one character
' per child, and fills the remaining children with empty values. Arrays of any other element type
' use the base behavior. Cloning copies the node and then each child under the new owner.
Imports Braretix.Shared.Properties

Namespace Lon.Drf

    Public Class ArrayTreeNode : Inherits TreeNodeBase : Implements IAggregatedPropertyProvider

#Region "Attributes"

        ''' <summary>
        ''' Element count fixed at construction and carried over by clones. CollectValue and
        ''' AssignValue return early when it is zero.
        ''' </summary>
        Private m_ElementCount As Integer

#End Region


#Region "Accessors"
        Public ReadOnly Property ElementCount As Integer
            Get
                Return m_ElementCount
            End Get
        End Property

        Public Overrides ReadOnly Property IsStructure() As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Only the first child's type is tested, so an array counts as a string whenever its first
        ''' element is an unsigned char.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As System.Type
            Get
                If Nodes.Count > 0 AndAlso Nodes(0).NodeInfo.Type = NodeType.UnsignedChar Then
                    Return GetType(String)
                End If
                Return MyBase.ValueType
            End Get
        End Property

        ''' <summary>
        ''' Uses the same first-child test as ValueType, so the node reports an aggregated property
        ''' exactly when its value type is String.
        ''' </summary>
        Public ReadOnly Property HasAggregatedProperty As Boolean Implements IAggregatedPropertyProvider.HasAggregatedProperty
            Get
                If Nodes.Count > 0 AndAlso Nodes(0).NodeInfo.Type = NodeType.UnsignedChar Then
                    Return True
                End If
                Return False
            End Get
        End Property
#End Region

#Region "Constructors"

        Public Sub New(parent As TreeNodeBase, nodeInfo As NodeInfo, elementCount As Integer)
            MyBase.New(parent, nodeInfo)
            m_ElementCount = elementCount
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' Each child is cloned with the new node as its owner, so the copied subtree hangs under
        ''' the clone and not under the original.
        ''' </summary>
        Friend Overrides Function InternalClone(owner As TreeNodeBase) As TreeNodeBase
            Dim node As New ArrayTreeNode(owner, NodeInfo, m_ElementCount)
            CopyProperties(node)

            'Clone children
            If Me.Nodes IsNot Nothing Then
                For Each child As TreeNodeBase In Me.Nodes
                    node.InternalAddNode(child.InternalClone(node))
                Next
            End If

            Return node
        End Function

        Protected Overrides Function CollectValue() As Object

            ' An empty string comes back for any element type when there are no elements or no
            ' child list, before the string check runs.
            If ElementCount = 0 OrElse Nodes Is Nothing Then Return String.Empty

            'For string type (array of unsigned char), collect all characters and concatenate them into a string.
            If Nodes(0).NodeInfo.Type <> NodeType.UnsignedChar Then Return MyBase.CollectValue()

            Dim text As String = String.Empty
            For Each element As TreeNodeBase In Nodes
                text &= element.Value
            Next
            Return text

        End Function

        ''' <summary>
        ''' For string arrays exactly one field is consumed from fields at currentFieldIndex, and
        ''' the index then advances by one. For example, field "ab" over four elements writes 'a',
        ''' 'b', empty, empty and moves the index from 0 to 1.
        ''' </summary>
        Protected Overrides Sub AssignValue(fields() As String, ByRef currentFieldIndex As Integer, isTransactionOwner As Boolean)
            'Update value
            Dim previousValue = GetValueReadIfNotRoot()
            If ElementCount = 0 OrElse Nodes Is Nothing Then Return


            'For string type (array of unsigned char), set each character from the string.
            If Nodes(0).NodeInfo.Type <> NodeType.UnsignedChar Then
                MyBase.AssignValue(fields, currentFieldIndex, isTransactionOwner)
                Return
            End If

            ' A transaction is opened only when this node owns it, so a caller that already holds
            ' one keeps control of the commit.
            If isTransactionOwner Then
                RawValueHolder.StartTransaction()
            End If
            ' The matching EndValueUpdate sits in Finally, so the update state closes even if a
            ' leaf throws. The commit and change event after the block are then skipped.
            BeginValueUpdate()
            Try
                Dim ci As Integer
                For Each element As TreeNodeBase In Nodes
                    If fields.Length > 0 AndAlso ci < fields(currentFieldIndex).Length Then
                        element.AssignValueLeaf(fields(currentFieldIndex)(ci))
                        ci += 1
                    Else
                        element.AssignValueLeaf(String.Empty)
                    End If
                Next
                currentFieldIndex += 1
            Finally
                EndValueUpdate()
            End Try

            If isTransactionOwner Then
                RawValueHolder.CommitTransaction()
            End If
            ' The old and new concatenated strings are compared, so the event fires once for the
            ' whole string and not once per character.
            If previousValue <> Value Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, previousValue, Value))
            End If

        End Sub
        ''' <summary>
        ''' Returns the node itself only for string arrays; otherwise it returns Nothing.
        ''' </summary>
        Public Function GetAggregatedProperty() As ObjectProperty Implements IAggregatedPropertyProvider.GetAggregatedProperty
            If HasAggregatedProperty Then
                Return Me
            End If
            Return Nothing
        End Function
#End Region

    End Class
End Namespace
