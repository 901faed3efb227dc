' Event argument types for the editor's link handling and redraws: a batch of link requests, a
' redraw notice carrying a mouse-moving flag, and the remove-and-create sets produced when links
' move from one port to another. Each request is a LinkCreatingEventArgs pairing a logic input
' port with a logic output port.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Edit.Events
    Public Class LinksCreatingEventArgs
        Inherits System.EventArgs

        Public ReadOnly Property Links As System.Collections.Generic.List(Of LinkCreatingEventArgs)

        ''' <summary>
        ''' Stores the caller's list itself rather than a copy, so later changes to that list are
        ''' visible through Links.
        ''' </summary>
        Friend Sub New(ByVal list As System.Collections.Generic.List(Of LinkCreatingEventArgs))
            MyBase.New()
            Me.Links = New Generic.List(Of LinkCreatingEventArgs)
            Me.Links = list
        End Sub

        ''' <summary>
        ''' Wraps a single input and output pair as a one-item list.
        ''' </summary>
        Public Sub New(ByVal inputPort As IInputPort, ByVal outputPort As IOutputPort)
            MyBase.New()
            Me.Links = New System.Collections.Generic.List(Of LinkCreatingEventArgs)
            Me.Links = New Generic.List(Of LinkCreatingEventArgs)
            Me.Links.Add(New LinkCreatingEventArgs(inputPort, outputPort))
        End Sub

    End Class

    Public Class RedrawEventArgs
        Inherits System.EventArgs

#Region "Property"

        Private m_MouseMoving As Boolean = False

        Public Property MouseMoving As Boolean
            Get
                Return Me.m_MouseMoving
            End Get
            Protected Set(ByVal value As Boolean)
                Me.m_MouseMoving = value
            End Set
        End Property

#End Region

        Sub New(ByVal value As Boolean)
            MyBase.New()

            Me.m_MouseMoving = value
        End Sub
    End Class

    Public Class LinkReconnectedEventArgs
        Inherits System.EventArgs

#Region "Property"

        Public ReadOnly Property LinksToCreate As List(Of LinkCreatingEventArgs)

        Public ReadOnly Property LinksToRemove As List(Of Model.Shapes.Blocks.Link)

#End Region

#Region "Constructor"

        ''' <summary>
        ''' For every graphical link on the old port, schedules its logic link for removal and a
        ''' replacement that keeps the link's far end. When the old port is an InputPort, the new
        ''' port becomes the input and the link's output port is kept; otherwise the new port
        ''' becomes the output and the link's input port is kept. For example, two links on an input
        ''' port give two removals and two new links from their original outputs into the new port.
        ''' </summary>
        Public Sub New(ByVal oldPort As Shapes.Ports.Port, newPort As Shapes.Ports.Port, ByVal list As List(Of Shapes.Ports.Link))
            MyBase.New()

            Me.LinksToRemove = New Generic.List(Of Braretix.Gpl.Model.Shapes.Blocks.Link)
            Me.LinksToCreate = New Generic.List(Of LinkCreatingEventArgs)

            For Each link As Braretix.Gpl.Graphics.Shapes.Ports.Link In list
                Me.LinksToRemove.Add(link.LogicLink)
                If TypeOf oldPort Is Braretix.Gpl.Graphics.Shapes.Ports.InputPort Then
                    Me.LinksToCreate.Add(New LinkCreatingEventArgs(CType(newPort.LogicPort, IInputPort), CType(link.OutputPort.LogicPort, IOutputPort)))
                Else
                    Me.LinksToCreate.Add(New LinkCreatingEventArgs(CType(link.InputPort.LogicPort, IInputPort), CType(newPort.LogicPort, IOutputPort)))
                End If
            Next

        End Sub

#End Region

    End Class

End Namespace
