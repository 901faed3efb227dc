' Copies a selection of graphical objects and rebuilds the links among the copies. Shapes are
' cloned and exported ports are copied into a parent composite block. Each original is mapped to
' its copy in m_ObjectsMatch, and outgoing links whose target is also in the selection are
' collected in m_Links. Only after every object has been copied does CreateLinks translate each
' collected link through that map and connect the matching ports of the copies. All working fields
' are reset at the start of each call, so nothing carries over from one copy to the next.
Namespace Shapes

    ''' <summary>
    ''' Provides member to assist in copy-pasting of shapes in a document.
    ''' </summary>
    Public Class ShapeCopyHelper

        Private m_CopyResult As GraphicalObjectCollection
        Private m_ObjectsMatch As Dictionary(Of IGraphicalObject, IGraphicalObject)
        Private m_Links As List(Of Blocks.Link)
        Private m_ParentCompositeBlock As Blocks.CompositeBlock
        Private m_ObjectsToCopy As GraphicalObjectCollection

        Public Function CopyGraphicalObjects(ByVal objects As IEnumerable(Of IGraphicalObject)) As GraphicalObjectCollection
            Return CopyGraphicalObjects(objects, Nothing)
        End Function

        Public Function CopyGraphicalObjects(ByVal objects As IEnumerable(Of IGraphicalObject), ByVal parentCompositeBlock As Blocks.CompositeBlock) As GraphicalObjectCollection

            ' Without a parent from the caller, a new SimpleCompositeBlock receives the copied
            ' exported ports.
            If parentCompositeBlock Is Nothing Then
                m_ParentCompositeBlock = New Blocks.SimpleCompositeBlock
            Else
                m_ParentCompositeBlock = parentCompositeBlock
            End If

            m_CopyResult = New GraphicalObjectCollection
            m_ObjectsMatch = New Dictionary(Of IGraphicalObject, IGraphicalObject)
            m_Links = New List(Of Blocks.Link)

            'Copy shapes
            m_ObjectsToCopy = New GraphicalObjectCollection(objects)

            'Make sure exported ports are copied last, in order to avoid adding duplicate punched block links.
            Dim exportedPorts As New List(Of IGraphicalObject)
            ' Walking backwards lets RemoveAt run without skipping items, and Insert(0) keeps the
            ' original order: [A, P1, B, P2] leaves [A, B] to copy first and [P1, P2] to append.
            For i As Integer = m_ObjectsToCopy.Count - 1 To 0 Step -1
                Dim exportedPort = TryCast(m_ObjectsToCopy(i), Blocks.ExportedPort)
                If exportedPort IsNot Nothing Then
                    exportedPorts.Insert(0, exportedPort)
                    m_ObjectsToCopy.RemoveAt(i)
                End If
            Next
            m_ObjectsToCopy.SortByVerticalLocation(True)
            m_ObjectsToCopy.AddRange(exportedPorts)

            For Each obj In m_ObjectsToCopy
                CopyObject(obj)
            Next


            'Create links between shapes and return result
            CreateLinks()
            Return m_CopyResult
        End Function

        ''' <summary>
        ''' Objects that are neither a Shape nor an ExportedPort are skipped and get no entry in the
        ''' map.
        ''' </summary>
        Private Sub CopyObject(ByVal obj As IGraphicalObject)

            If TypeOf obj Is Shape Then
                CopyShape(DirectCast(obj, Shape))
            ElseIf TypeOf obj Is Blocks.ExportedPort Then
                CopyExportedPort(DirectCast(obj, Blocks.ExportedPort))
            End If

        End Sub

        Private Sub CopyShape(ByVal shape As Shape)
            Dim newShape = shape.Clone()
            ' Dictionary.Add throws if the same object appears twice in the input.
            m_ObjectsMatch.Add(shape, newShape)
            m_CopyResult.Add(newShape)

            If TypeOf shape Is Blocks.Block Then
                ' Only outgoing links are gathered, so each link is recorded once, from its source
                ' side.
                AddLinksToCopy(DirectCast(shape, Blocks.Block).OutgoingLinks)
            End If
        End Sub

        Private Sub CopyExportedPort(ByVal port As Blocks.ExportedPort)

            Dim newPort = DirectCast(port.CopyTo(m_ParentCompositeBlock), Blocks.ExportedPort)
            m_ObjectsMatch.Add(port, newPort)
            m_CopyResult.Add(newPort)

            If TypeOf port Is Blocks.ExportedInputPort Then
                AddLinksToCopy(DirectCast(port, Blocks.ExportedInputPort).GetOutgoingLinks)
            End If

        End Sub

        Private Sub AddLinksToCopy(ByVal links As IEnumerable(Of Blocks.Link))
            For Each link In links
                ' A link is kept only when its target is in the selection, either as the exported
                ' output port itself or as the block that owns the target port; links leaving the
                ' selection are dropped.
                Dim exportedPort = TryCast(link.ToPort, Blocks.ExportedOutputPort)
                If exportedPort IsNot Nothing AndAlso m_ObjectsToCopy.Contains(exportedPort) Then
                    m_Links.Add(link)
                ElseIf exportedPort Is Nothing AndAlso m_ObjectsToCopy.Contains(link.ToPort.Block) Then
                    m_Links.Add(link)
                End If
            Next
        End Sub

        Private Sub CreateLinks()
            For Each link In m_Links
                Dim fromPort As Blocks.Port = Nothing
                Dim toPort As Blocks.Port = Nothing

                'Find the corresponding exported port or corresponding block then get the correct output port
                If TypeOf link.FromPort Is Blocks.ExportedInputPort Then
                    ' An exported input port source maps straight to its copy. Otherwise the Else
                    ' branch finds the copy of the source block and takes its output port of the
                    ' same name.
                    fromPort = DirectCast(m_ObjectsMatch(link.FromPort), Blocks.Port)
                Else
                    fromPort = DirectCast(DirectCast(m_ObjectsMatch(link.FromPort.Block), Blocks.Block).OutputPorts(link.FromPort.Name), Blocks.Port)
                End If

                If TypeOf link.ToPort Is Blocks.ExportedOutputPort Then
                    toPort = DirectCast(m_ObjectsMatch(link.ToPort), Blocks.Port)
                Else
                    ' Input ports are likewise matched by name on the copy of the target block.
                    toPort = DirectCast(DirectCast(m_ObjectsMatch(link.ToPort.Block), Blocks.Block).InputPorts(link.ToPort.Name), Blocks.Port)
                End If


                'Create and add the links to their ports, creating the correct link type
                If fromPort IsNot Nothing AndAlso toPort IsNot Nothing Then
                    Blocks.Block.CreateLink(DirectCast(fromPort, Blocks.IOutputPort), DirectCast(toPort, Blocks.IInputPort))
                End If
            Next
        End Sub

    End Class

End Namespace
