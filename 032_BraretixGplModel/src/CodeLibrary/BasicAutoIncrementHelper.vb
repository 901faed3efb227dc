Imports Braretix.Gpl.Model.Shapes.Blocks


Namespace CodeLibrary
    ''' <summary>Automatically increments the index used by a block.</summary>
    Public Class BasicAutoIncrementHelper
        Inherits AutoIncrementHelper


        ''' <summary>Creates a new <see cref="BasicAutoIncrementHelper" /> associated with a given project.</summary>
        ''' <param name="project">The project.</param>
        Public Sub New(ByVal project As Project)
            MyBase.New(project)
        End Sub

        ''' <summary>
        ''' Every mode other than None is handled as ToNextSlot. None returns startIndex without any
        ''' range check.
        ''' </summary>
        Public Overrides Function AutoIncrement(ByVal mode As AutoIncrementMode, ByVal resourceType As Type, ByVal startIndex As Integer, ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer
            If mode = AutoIncrementMode.None Then
                Return startIndex
            Else
                Return AutoIncrementToNextSlot(resourceType, startIndex, minIndex, maxIndex)
            End If
        End Function

        ''' <summary>Increments the index to the next available slot.</summary>
        ''' <returns>The index associated with an unused resource.</returns>
        ''' <param name="resourceType">The type of the resource.</param>
        ''' <param name="startIndex">The index from which the incrementation begins.</param>
        ''' <param name="minIndex">The minimum index value, or -1.</param>
        ''' <param name="maxIndex">The maximum index value, or <see cref="int.MaxValue" />.</param>
        ''' <exception cref="NoMoreResourceAvailableException">No new resource available for the devices type.</exception>
        ''' <exception cref="ArgumentException"><paramref name="minIndex" /> is greater than <paramref name="maxIndex" />.</exception>
        Protected Function AutoIncrementToNextSlot(ByVal resourceType As Type, ByVal startIndex As Integer, ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer
            ' includeConfigured is False here. A result beyond maxIndex makes the search wrap once
            ' to the indexes below startIndex.
            Return GetNextIndex(resourceType, False, startIndex, minIndex, maxIndex)
        End Function

    End Class
End Namespace
