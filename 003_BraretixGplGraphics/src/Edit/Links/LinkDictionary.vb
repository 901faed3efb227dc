' Keeps ordered lists of links in step with related state. ShortestPathCollection holds region
' rectangles sorted ascending by PathLength and re-sorts an element whenever it reports a
' PathLength change. LinkDictionary keeps a parallel list of each graphical link's LogicLink at
' the same index. When it is built to link blocks, it also wires added links into their ports and
' parent blocks, and unwires them on removal. LinkSelectDictionary uses that list to mark links
' selected and report selection changes to the GlobalManager, grouping those reports while Manual
' is set.
Imports Braretix.Gpl.Graphics.Edit.Events
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Edit.Links.Regions

Namespace Edit.Links
    ' Liste ordonnée des connexions avec tri par longueur de chemin
    Public Class ShortestPathCollection
        Inherits Braretix.Shared.Collections.PowerList(Of RegionRectangle)

        ''' <summary>
        ''' True only while OnPropertyChanged moves an element, so the Inserted and Removed handlers
        ''' neither detach nor re-attach its PropertyChanged handler during the move.
        ''' </summary>
        Private m_IsManual As Boolean

        Public Sub New()
            MyBase.New()
            m_IsManual = False
        End Sub

        ''' <summary>
        ''' Insère un élément dans la liste trié par ordre croissant par rapport à Rectangle.PathLength
        ''' </summary>
        ''' <param name="value">Element à insérer</param>
        Public Sub InsertBySort(ByVal value As RegionRectangle)
            Dim path As Integer = value.PathLength

            ' The new element goes before the first element whose PathLength is equal or greater,
            ' so ties put the newest first: inserting 5 into lengths 3,5,8 gives 3,5(new),5,8.
            For Each rect As RegionRectangle In Me
                If rect.PathLength >= path Then
                    Insert(IndexOf(rect), value)
                    ' Leaving right after Insert means the loop never continues over the list it
                    ' just changed.
                    Exit Sub
                End If
            Next
            ' Reached when the list is empty or every element is shorter, so the value is
            ' appended.
            Add(value)
        End Sub

        Public Sub OnPropertyChanged(ByVal sender As Object, ByVal e As Model.PropertyChangedEventArgs)
            Dim link As RegionRectangle = CType(sender, RegionRectangle)
            Dim propName As String = e.PropertyName
            ' Other property names are ignored and do not change the order.
            If propName = "PathLength" Then
                ' The element is removed and re-inserted at its sorted position without changing
                ' its subscription. If it was not in the list, it is simply inserted.
                m_IsManual = True
                If Contains(link) Then
                    Remove(link)
                End If
                InsertBySort(link)
                m_IsManual = False
            End If
        End Sub

        Private Sub ShortestPathCollection_Inserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of RegionRectangle)) Handles MyBase.Inserted
            If Not m_IsManual Then
                ' Each element added from outside gets subscribed, so its later PathLength changes
                ' re-sort it.
                AddHandler e.Element.PropertyChanged, AddressOf OnPropertyChanged
            End If
        End Sub

        Private Sub ShortestPathCollection_Removed(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of RegionRectangle)) Handles MyBase.Removed
            If Not m_IsManual Then
                RemoveHandler e.Element.PropertyChanged, AddressOf OnPropertyChanged
            End If
        End Sub
    End Class

    ' Liste ordonnée et selection des connexions
    Public Class LinkSelectDictionary
        Inherits LinkDictionary

        Private m_Manual As Boolean ' true si modifié par code (ex: InitComponents); false si modifié par l'utilisateur via l'interface
        Private m_GlobalManager As GlobalManager
        Private m_Added As Boolean
        Private m_Removed As Boolean

        Public Property Manual() As Boolean
            Get
                Return m_Manual
            End Get
            Set(ByVal value As Boolean)
                ' Turning Manual off sends one combined notification saying whether anything was
                ' added or removed while it was on. Turning it on clears both flags. Setting the
                ' same value again sends nothing.
                If Manual Then
                    If value = False Then
                        Me.GlobalManager.OnSelectedLinksChanged(Me, New SelectionChangedEventArgs(m_Added, m_Removed, Count))
                    End If
                Else
                    If value = True Then
                        m_Removed = False
                        m_Added = False
                    End If
                End If

                m_Manual = value
            End Set
        End Property

        Public Property GlobalManager() As GlobalManager
            Get
                Return m_GlobalManager
            End Get
            Protected Set(ByVal Value As GlobalManager)
                m_GlobalManager = Value
            End Set
        End Property

        Private Sub LinkSelectDictionary_Inserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Shapes.Ports.Link)) Handles MyBase.Inserted
            ' Membership in this list and the link's Selected flag change together.
            e.Element.Selected = True
            m_Added = True
            ' The add is still recorded in m_Added, so a Manual batch reports it when Manual is
            ' turned off.
            If Manual OrElse GlobalManager.IsUpdating Then
                Return
            End If
            Me.GlobalManager.OnSelectedLinksChanged(sender, New SelectionChangedEventArgs(True, False, Count))
        End Sub

        Private Sub LinkSelectDictionary_Removed(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Shapes.Ports.Link)) Handles MyBase.Removed
            e.Element.Selected = False
            m_Removed = True
            If Manual OrElse GlobalManager.IsUpdating Then
                Return
            End If
            Me.GlobalManager.OnSelectedLinksChanged(sender, New SelectionChangedEventArgs(False, True, Count))
        End Sub

        Public Sub New(ByVal value As GlobalManager)
            ' A null manager and False mean the base class never wires or unwires ports and blocks
            ' for this list; it only tracks order and logic links.
            MyBase.New(Nothing, False)
            m_Added = False
            m_Removed = False
            Me.GlobalManager = value
        End Sub

        Public Overloads Sub ClearItems()
            ' An empty list sends no notification.
            If Count = 0 Then
                Return
            End If
            Dim isManual As Boolean = Manual
            ' Clearing in Manual mode stops each removal from notifying. If Manual was off before,
            ' restoring it sends a single notification with removed set to true.
            Manual = True
            Clear()
            Manual = isManual
        End Sub
    End Class
    ' Liste des connexions ordonnée
    Public Class LinkDictionary
        Inherits Braretix.Shared.Collections.PowerList(Of Shapes.Ports.Link)

        ''' <summary>
        ''' Kept index-aligned with the base list: item i here is the LogicLink of graphical link i.
        ''' </summary>
        Private m_LogicLinkDictionary As Braretix.Shared.Collections.PowerList(Of Model.Shapes.Blocks.Link)
        ''' <summary>
        ''' Set during BringToFront and SendToBack so the remove and re-add only reorder. Ports and
        ''' blocks are not unwired or rewired, and the link is not disposed.
        ''' </summary>
        Private m_IsManual As Boolean
        Private m_IsLinkToBlock As Boolean

        Private m_GlobalManager As GlobalManager

        Public ReadOnly Property IsManual() As Boolean
            Get
                Return m_IsManual
            End Get
        End Property

        Public Sub New(ByVal manager As GlobalManager, ByVal isLinkToBlock As Boolean)
            MyBase.New()

            m_LogicLinkDictionary = New Braretix.Shared.Collections.PowerList(Of Model.Shapes.Blocks.Link)()

            m_IsManual = False

            m_IsLinkToBlock = False

            m_GlobalManager = manager
            m_IsLinkToBlock = isLinkToBlock
        End Sub

        ''' <summary>
        ''' Looks up by logic link, using the parallel list.
        ''' </summary>
        Public Overloads Function Contains(ByVal value As Model.Shapes.Blocks.Link) As Boolean
            Return m_LogicLinkDictionary.Contains(value)
        End Function

        ''' <summary>
        ''' Returns the logic link at the same position as the graphical link at Index.
        ''' </summary>
        Public Function Keys(ByVal Index As Integer) As Model.Shapes.Blocks.Link
            Return m_LogicLinkDictionary.Item(Index)
        End Function

        ''' <summary>
        ''' Moves the link to the end, for example a,b,c becomes b,c,a.
        ''' </summary>
        Public Sub BringToFront(ByVal value As Shapes.Ports.Link)
            If value Is Nothing OrElse Not Contains(value) Then Exit Sub
            m_IsManual = True
            Remove(value)
            Add(value)
            m_IsManual = False
        End Sub

        ''' <summary>
        ''' Moves the link to index 0, for example a,b,c with c becomes c,a,b.
        ''' </summary>
        Public Sub SendToBack(ByVal value As Shapes.Ports.Link)
            If value Is Nothing OrElse Not Contains(value) Then Exit Sub
            m_IsManual = True
            Remove(value)
            Insert(0, value)
            m_IsManual = False
        End Sub

        Public Overloads Sub Remove(ByVal value As Model.Shapes.Blocks.Link)
            ' Uses the index alignment: the logic link's position selects the graphical link to
            ' remove.
            MyBase.Remove(Me.Item(m_LogicLinkDictionary.IndexOf(value)))
        End Sub

        Private Sub LinkDictionary_Inserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Shapes.Ports.Link)) Handles MyBase.Inserted
            Dim link As Shapes.Ports.Link = e.Element
            ' The index is read after insertion, so the logic link lands at the matching position.
            Dim index As Integer = Me.IndexOf(link)

            m_LogicLinkDictionary.Insert(index, link.LogicLink)
            ' The parallel list is always updated; wiring happens only for block-linking lists
            ' outside a reorder.
            If Not m_IsLinkToBlock OrElse m_IsManual Then
                Exit Sub
            End If

            ' The link is registered with both parent blocks and both ports' link lists, then the
            ' manager is flagged to refresh links.
            DirectCast(link.InputPort.Parent, Shapes.Blocks.Block).AddLink(link)

            DirectCast(link.OutputPort.Parent, Shapes.Blocks.Block).AddLink(link)

            link.InputPort.Links.Add(link)

            link.OutputPort.Links.Add(link)

            m_GlobalManager.IsLinkNeedUpdate = True
        End Sub

        Private Sub LinkDictionary_Removed(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of Shapes.Ports.Link)) Handles MyBase.Removed
            Dim link As Shapes.Ports.Link = e.Element

            m_LogicLinkDictionary.Remove(link.LogicLink)
            If Not m_IsLinkToBlock OrElse m_IsManual Then
                Exit Sub
            End If

            ' Unwiring is done only when the input port still has a parent.
            If link.InputPort IsNot Nothing AndAlso link.InputPort.Parent IsNot Nothing Then

                Dim outPort As OutputPort = DirectCast(link.OutputPort, OutputPort)
                Try
                    ' If the output port has no manager, or its manager does not free the link,
                    ' the fields along the link's path are marked Unoccupied directly. Exceptions
                    ' here are swallowed so the unwiring below still runs.
                    If outPort.Manager Is Nothing OrElse Not outPort.Manager.FreeLink(link) Then
                        m_GlobalManager.Fields.UpdateAvailability(link.Path, Fields.Availability.Unoccupied)
                    End If
                Catch ex As Exception
                End Try

                DirectCast(link.InputPort.Parent, Shapes.Blocks.Block).RemoveLink(link)

                DirectCast(link.OutputPort.Parent, Shapes.Blocks.Block).RemoveLink(link)

                link.InputPort.Links.Remove(link)

                Dim linkPort As OutputPort = CType(link.OutputPort, OutputPort)
                linkPort.Links.Remove(link)
                ' clear la value car si connexions multiples une est effacée, la valeur affichée à l'OutputPort
                ' doit permttre de changer la priorité de la 2° connexion
                If linkPort.Links.Count = 0 Then
                    linkPort.Value = String.Empty
                End If
            End If
            ' The link is disposed on every removal except a manual reorder, after it has been
            ' detached.
            link.Dispose()
        End Sub

        Private Sub PrintStatus(ByVal isInserted As Boolean, ByVal e As Shapes.Ports.Link)
            If TypeOf (Me) Is LinkSelectDictionary Then
                Dim linkCount As Integer = Me.Count
                Dim logicLinkCount As Integer = m_LogicLinkDictionary.Count
            End If
        End Sub
    End Class
End Namespace
