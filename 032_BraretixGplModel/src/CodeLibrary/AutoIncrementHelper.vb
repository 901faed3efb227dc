Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms


Namespace CodeLibrary
    ''' <summary>Provides capabilities to automatically increment the index associated with a block.</summary>
    Public MustInherit Class AutoIncrementHelper

        Private _Project As Project


        ''' <summary>Gets the project.</summary>
        ''' <returns>A <see cref="Project" />.</returns>
        Public ReadOnly Property Project As Project
            Get
                Return _Project
            End Get
        End Property


        ''' <summary>Creates a new <see cref="AutoIncrementHelper" /> instance for a specified project.</summary>
        ''' <param name="project">The project.</param>
        Public Sub New(ByVal project As Project)
            _Project = project
        End Sub


        ''' <summary>Increments the index.</summary>
        ''' <returns>The index associated with a resource.</returns>
        ''' <param name="mode">The auto increment mode.</param>
        ''' <param name="resourceType">The type of the resource.</param>
        ''' <param name="startIndex">The index from which the incrementation begins.</param>
        ''' <param name="minIndex">The minimum index value, or -1.</param>
        ''' <param name="maxIndex">The maximum index value, or <see cref="int.MaxValue" />.</param>
        ''' <exception cref="NoMoreResourceAvailableException">No new resource available for the devices type.</exception>
        ''' <exception cref="ArgumentException"><paramref name="minIndex" /> is greater than <paramref name="maxIndex" />.</exception>
        Public MustOverride Function AutoIncrement(ByVal mode As AutoIncrementMode, ByVal resourceType As Type, ByVal startIndex As Integer,
                                                   ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer

        ''' <summary>Increments the index.</summary>
        ''' <returns>The index associated with a resource.</returns>
        ''' <param name="mode">The auto increment mode.</param>
        ''' <param name="resourceType">The type of the resource.</param>
        ''' <param name="startIndex">The index from which the incrementation begins.</param>
        ''' <exception cref="NoMoreResourceAvailableException">No new resource available for the devices type.</exception>
        Public Function AutoIncrement(ByVal mode As AutoIncrementMode, ByVal resourceType As Type, ByVal startIndex As Integer) As Integer
            ' Integer.MinValue leaves the lower bound open, because bounds apply only when
            ' minIndex is above -1. It also always passes range validation.
            Return AutoIncrement(mode, resourceType, startIndex, Integer.MinValue, Integer.MaxValue)
        End Function


        ''' <summary>Increments the index to new resource considering the requested resource type not used.</summary>
        ''' <returns>The index associated with an unused resource.</returns>
        ''' <param name="resourceType">The type of the resource.</param>
        ''' <param name="includeConfigured">Value indicating whether configured resources are considered.</param>
        ''' <param name="startIndex">The index from which the incrementation begins.</param>
        ''' <param name="minIndex">The minimum index value, or -1.</param>
        ''' <param name="maxIndex">The maximum index value, or <see cref="int.MaxValue" />.</param>
        ''' <exception cref="NoMoreResourceAvailableException">No new resource available for the devices type.</exception>
        ''' <exception cref="ArgumentException"><paramref name="minIndex" /> is greater than <paramref name="maxIndex" />.</exception>
        Protected Function GetNextIndex(ByVal resourceType As Type, ByVal includeConfigured As Boolean, ByVal startIndex As Integer,
                                        ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer
            ' minIndex equal to maxIndex is a valid range.
            ValidateIndexRange(minIndex, maxIndex)

            ' A negative minIndex means no lower bound, but the search never starts below 0.
            Dim adjustedMinIndex As Integer = Math.Max(0, minIndex)
            startIndex = SaturateIndex(startIndex, adjustedMinIndex, maxIndex)

            resourceType = Platform.ResolveInheritedTypeSurrogate(Me.Project.DevicePlatform, resourceType)
            ' ResourceMode is a flag set, and only the AlwaysActive bit is tested.
            Dim isAlwaysActive As Boolean = (Me.Project.DevicePlatform.GetResourceMode(resourceType) And ResourceMode.AlwaysActive) = ResourceMode.AlwaysActive
            Dim nextIndex As Integer = Me.Project.ResourceManager.GetFirstResourceIndex(resourceType, isAlwaysActive, startIndex, includeConfigured)

            ' The lower bound is checked only when a minimum was given.
            If (maxIndex <> Integer.MaxValue AndAlso nextIndex > maxIndex) OrElse (minIndex > -1 AndAlso nextIndex < adjustedMinIndex) Then
                ' Wraps by retrying once from the lower bound up to startIndex - 1. Example: range
                ' 0 to 10, start 7 and first index found 12, so 0 to 6 is searched. The retry
                ' starts at its own minimum, so it cannot recurse again.
                If startIndex > adjustedMinIndex Then
                    Try
                        Return GetNextIndex(resourceType, includeConfigured, adjustedMinIndex, adjustedMinIndex, startIndex - 1)
                    Catch ex As NoMoreResourceAvailableException
                    End Try
                End If

                ' A failed wrap is swallowed, and the error reports the caller's original range.
                Throw New NoMoreResourceAvailableException(resourceType, String.Format("No more resource available for the type '{0}' within range ({1} to {2})", ResourceManager.GetResourceDisplayName(resourceType), minIndex, maxIndex))
            End If

            Return nextIndex
        End Function

        ''' <summary>Saturates the index within a specified range.</summary>
        ''' <returns>The saturated index.</returns>
        ''' <param name="index">The index to saturate.</param>
        ''' <param name="minIndex">The minimum index value, or -1.</param>
        ''' <param name="maxIndex">The maximum index value, or <see cref="int.MaxValue" />.</param>
        Protected Function SaturateIndex(ByVal index As Integer, ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer
            ' Example: min 2, max 5 and index 9 give 5. A min of -1 leaves the low end open.
            If minIndex > -1 Then
                index = Math.Max(index, minIndex)
            End If

            If maxIndex <> Integer.MaxValue Then
                index = Math.Min(index, maxIndex)
            End If

            Return index
        End Function

        ''' <summary>Ensures that an index range is valid.</summary>
        ''' <param name="minIndex">The minimum index value, or -1.</param>
        ''' <param name="maxIndex">The maximum index value, or <see cref="int.MaxValue" />.</param>
        ''' <exception cref="ArgumentException"><paramref name="minIndex" /> is greater than <paramref name="maxIndex" />.</exception>
        Protected Sub ValidateIndexRange(ByVal minIndex As Integer, ByVal maxIndex As Integer)
            If minIndex > maxIndex Then
                Throw New ArgumentException(String.Format("Invalid index range (Min={0}, Max={1})", minIndex, maxIndex))
            End If
        End Sub

    End Class
End Namespace
