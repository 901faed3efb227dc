Imports Braretix.Shared.Collections
Imports Model_Strings = Braretix.Gpl.Model.My.Resources.Model_Strings

Namespace CodeLibrary


    ''' <summary>
    ''' Base class of the code library collection
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class CodeLibraryNode
        Implements ICloneable

#Region "Fields"
        Private m_Parent As CodeLibraryNode
        Private m_Nodes As CodeLibraryNodeCollection
        Private m_Name As String
#End Region

#Region "Properties"

        ''' <summary>
        ''' Walks up the parents to the nearest CodeLibrary. A node not under a library gets
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property CodeLibrary() As CodeLibrary
            Get
                If TypeOf Me Is CodeLibrary Then
                    Return DirectCast(Me, CodeLibrary)
                Else
                    If Parent Is Nothing Then
                        Return Nothing
                    Else
                        Return Parent.CodeLibrary
                    End If
                End If
            End Get
        End Property


        ''' <summary>
        ''' Parent Code Library Node, can be Nothing if it is a root node.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Parent() As CodeLibraryNode
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Gets the collection of the parent of this node. If this node has no parent node, returns the collection of the Code Library root node.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ParentNodes() As CodeLibraryNodeCollection
            Get
                ' With no parent, CodeLibrary is non-Nothing only when this node is the library
                ' itself, so a root gets its own Nodes and any other detached node gets Nothing.
                If Parent IsNot Nothing Then
                    Return Parent.Nodes
                ElseIf CodeLibrary IsNot Nothing Then
                    Return CodeLibrary.Nodes
                End If
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' Child Code Library Nodes
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Nodes() As CodeLibraryNodeCollection
            Get
                ' Created on first use, and the handlers are hooked only once. Every insert and
                ' removal then passes through OnNodeInserted and OnNodeRemoved, which keep Parent
                ' in step with the collection.
                If m_Nodes Is Nothing Then
                    m_Nodes = New CodeLibraryNodeCollection()
                    AddHandler m_Nodes.Inserted, AddressOf OnNodeInserted
                    AddHandler m_Nodes.Removed, AddressOf OnNodeRemoved
                End If

                Return m_Nodes
            End Get
        End Property


        ''' <summary>
        ''' Name of the node
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' Path on disk of the folder represented by the node.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property Path() As String
            Get
                ' Built from the chain of names, e.g. library "C:\Lib", folder "A", child "B"
                ' gives "C:\Lib\A\B". IO.Path.Combine rejects a Nothing name.
                If Parent Is Nothing Then
                    Return m_Name
                Else
                    Return IO.Path.Combine(Parent.Path, m_Name)
                End If
            End Get
        End Property

#End Region

#Region "Constructor"

        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Instanciate a new CodeLibraryNode
        ''' </summary>
        ''' <param name="name"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal name As String)
            m_Name = name
        End Sub

        Friend Sub SetParentNode(ByVal parent As CodeLibraryNode)
            'we don't want parent to not be friend otherwise it will be available to project gui
            m_Parent = parent
            ' Runs after the field is set, also when it is cleared to Nothing, so overrides see
            ' the new parent.
            OnSetParentNode()
        End Sub

        Protected Overridable Sub OnSetParentNode()

        End Sub

#End Region

#Region "Event Handlers"

        Private Sub OnNodeInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CodeLibraryNode))

            ' The parent is set before notifying, so handlers see the node already attached.
            ' Outside a library no event is raised.
            e.Element.SetParentNode(Me)
            If Me.CodeLibrary IsNot Nothing Then
                Me.CodeLibrary.NotifyNodeAdded(e.Element, Me)
            End If

        End Sub

        Private Sub OnNodeRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CodeLibraryNode))

            ' The parent is cleared before notifying, so handlers must read the old parent from
            ' e.ParentNode.
            e.Element.SetParentNode(Nothing)
            If Me.CodeLibrary IsNot Nothing Then
                Me.CodeLibrary.NotifyNodeRemoved(e.Element, Me)
            End If

        End Sub

#End Region

#Region "Functions"
        ''' <summary>
        ''' Indicates whether the node has children nodes.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function HasChildren() As Boolean

            ' Reads the field directly so that the check does not create an empty collection.
            Return m_Nodes IsNot Nothing AndAlso m_Nodes.Count > 0

        End Function

#End Region

#Region "Overridable Methods"

        Public MustOverride Function Clone() As CodeLibraryNode
        Public MustOverride Function CopyTo(ByVal intoNode As CodeLibraryNode) As CodeLibraryNode

        ''' <summary>
        ''' Removes the node from its parent node.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Remove()
            If Parent IsNot Nothing Then
                Parent.Nodes.Remove(Me)
            Else
                ' With no parent, Me.CodeLibrary is non-Nothing only for a library itself, so any
                ' other detached node is left as is.
                If Me.CodeLibrary IsNot Nothing Then
                    Me.CodeLibrary.Nodes.Remove(Me)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Moves the node from its parent node to the specified parent node.
        ''' </summary>
        ''' <param name="newNode"></param>
        ''' <remarks></remarks>

        Public Overridable Sub MoveTo(ByVal newNode As CodeLibraryNode)
            ' Captured before Remove, because Remove clears Parent and Me.CodeLibrary would then
            ' be Nothing. A Nothing newNode means the library root.
            Dim library As CodeLibrary = Me.CodeLibrary

            Remove()

            If newNode Is Nothing Then
                library.Nodes.Add(Me)
            Else
                newNode.Nodes.Add(Me)
            End If
        End Sub

        ''' <summary>
        ''' Renames the node.
        ''' </summary>
        ''' <param name="newName">New name to assign to the node.</param>
        ''' <remarks></remarks>
        Public Overridable Sub Rename(ByVal newName As String)

            ' Changes the name in memory only; subclasses that own a file or folder rename it on
            ' disk first.
            Name = newName

        End Sub

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function

#End Region


    End Class


End Namespace
