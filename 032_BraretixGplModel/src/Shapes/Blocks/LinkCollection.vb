Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Shapes.Links
Imports Braretix.Gpl.Model.Shapes.Points
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    ''' <summary>
    ''' A collection of Link objects.
    ''' </summary>
    <Serializable()> _
    Public Class LinkCollection
        Inherits PowerList(Of Link)

#Region " Constructor / Destructors "

        ''' <summary>
        ''' Create a new empty instance of LinkCollection
        ''' </summary>
        Public Sub New()
            ' Make sure the legacy sort algorithm is always used so that 
            ' the object->index serialization still works (for backward
            ' compatibility).
            Me.UseLegacySortAlgorithm = True
        End Sub

        ''' <summary>
        ''' The public constructor does not run on load, so this one must set the same flag.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Same sort algorithm as the public constructor.
            Me.UseLegacySortAlgorithm = True
        End Sub

#End Region

#Region " Public Member Functions "

        ''' <summary>
        ''' Find if the specified link is already in the collection.
        ''' </summary>
        ''' <param name="fromPort">The outputport of the link.</param>
        ''' <param name="toPort">The inputport of the link.</param>
        ''' <returns>True if specified link is already in the collection, False otherwise.</returns>
        Public Function Contains(ByVal fromPort As IOutputPort, ByVal toPort As IInputPort) As Boolean
            ' Matches both ports by reference, not by equality.
            For Each link As Link In Me
                If link.FromPort Is fromPort AndAlso link.ToPort Is toPort Then
                    Return True
                End If
            Next
            Return False
        End Function 'Contains

        ''' <summary>
        ''' Sort the link collection by Toport Priority.
        ''' </summary>
        ''' <remarks>Used for back annotation in desktop simulator.</remarks>
        Public Sub SortByPriority()
            ' Sorts ascending by ToPort.Priority and then reverses, so the highest priority comes
            ' first: priorities 1, 3, 2 end as 3, 2, 1. Equal priorities come out in reverse of
            ' their sorted order.
            Me.Sort(New Comparison(Of Link)(AddressOf OnSortLinksByPriority))
            Me.Reverse()
        End Sub

        Private Function OnSortLinksByPriority(ByVal leftLink As Link, ByVal rightLink As Link) As Integer
            ' Comparer.Default compares through IComparable. A Nothing priority sorts lowest, and
            ' priorities of mixed types throw.
            Return System.Collections.Comparer.[Default].Compare(leftLink.ToPort.Priority, rightLink.ToPort.Priority)
        End Function

#End Region

#Region " Properties "
        Public ReadOnly Property NumberOfPhysicalOutputConnections() As Integer
            Get
                Dim result As Integer
                For Each link As Link In Me
                    ' Counts links whose source is not an exported input and whose target is not
                    ' an exported output.
                    If Not TypeOf link.ToPort Is ExportedOutputPort AndAlso Not TypeOf link.FromPort Is ExportedInputPort Then
                        result += 1
                    End If
                Next link
                Return result
            End Get
        End Property

        Public ReadOnly Property NumberOfPhysicalInputConnections() As Integer
            Get
                Dim result As Integer
                For Each link As Link In Me
                    ' Counts links whose source is not an exported input and whose target is not
                    ' an exported output.
                    If Not TypeOf link.FromPort Is ExportedInputPort AndAlso Not TypeOf link.ToPort Is ExportedOutputPort Then
                        result += 1
                    End If
                Next link
                Return result
            End Get
        End Property

#End Region

#Region " ISerializable override "

        ''' <summary>
        ''' Get a list of links which should be serialized to serialize the current list.
        ''' </summary>
        ''' <returns>A list containing all the serializable items.</returns>
        ''' <remarks>Overriden to take into account the dependency between links and exported
        ''' ports inside a composite block.</remarks>
        Protected Overrides Function GetObjectsToSerialize() As Link()
            Dim result As New List(Of Link)
            For Each link As Link In Me

                ' A link leaving an exported input, or entering an exported output, is saved only
                ' when that port's block is UserCustomizable. All other links are always saved.
                If Not TypeOf link.FromPort Is ExportedInputPort OrElse link.FromPort.Block.UserCustomizable Then

                    If Not TypeOf link.ToPort Is ExportedOutputPort OrElse link.ToPort.Block.UserCustomizable Then
                        result.Add(link)
                    End If

                End If

            Next link

            Return result.ToArray()
        End Function

        Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            ' Make sure we remove from this collection any invalid link (e.g. link involving
            ' a wrong exported port clone).
            For i As Integer = Me.Count - 1 To 0 Step -1
                ' Walks backwards so RemoveAt does not shift the indices still to be visited.
                If Me(i).IsInvalid Then
                    Me.RemoveAt(i)
                End If
            Next i
        End Sub

#End Region

    End Class
End Namespace
