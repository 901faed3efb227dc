' Picks the index a block should use for a resource type. On top of the base slot search, it adds
' a mode that prefers a free existing resource and a mode that searches with configured resources
' included. AutoIncrementToNextResource takes the first in-range available index at or after
' startIndex whose resource is neither configured nor tied to a block. Failing that, it falls back
' to the slot search and, with RollOver, to eligible indexes below startIndex. Eligibility depends
' on PresumedConfiguredResourceTypes and BlockAssociationPredicate, both set by the caller.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms


Namespace CodeLibrary
    ''' <summary>Automatically increments the index used by a block.</summary>
    Public Class AdvancedAutoIncrementHelper
        Inherits BasicAutoIncrementHelper
        Implements IBlockAssociationDriven

        ''' <summary>
        ''' Types listed here count as configured without asking the resource; matching uses the
        ''' exact runtime type, so subclasses are not covered.
        ''' </summary>
        Private _PresumedConfiguredResourceTypes As New List(Of Type)

        Public ReadOnly Property PresumedConfiguredResourceTypes As List(Of Type)
            Get
                Return _PresumedConfiguredResourceTypes
            End Get
        End Property

        ''' <summary>
        ''' When set, this fully replaces the default test, which treats a resource as taken if any
        ''' of its users is a Block.
        ''' </summary>
        Public Property BlockAssociationPredicate As Predicate(Of ResourceUsageInfo) Implements IBlockAssociationDriven.BlockAssociationPredicate


        ''' <summary>Creates a new <see cref="AdvancedAutoIncrementHelper" /> associated with a given project.</summary>
        ''' <param name="project">The project.</param>
        Public Sub New(ByVal project As Project)
            MyBase.New(project)
        End Sub


        Public Overrides Function AutoIncrement(ByVal mode As AutoIncrementMode, ByVal resourceType As Type, ByVal startIndex As Integer,
                                                ByVal minIndex As Integer, ByVal maxIndex As Integer) As Integer
            Select Case mode
                Case AutoIncrementMode.None
                    Return startIndex
                Case AutoIncrementMode.ToNextSlot
                    Return AutoIncrementToNextSlot(resourceType, startIndex, minIndex, maxIndex)
                Case AutoIncrementMode.ToNextResource
                    Return AutoIncrementToNextResource(resourceType, startIndex, minIndex, maxIndex)
                Case AutoIncrementMode.ToNew
                    Return AutoIncrementToNewResource(resourceType, startIndex, minIndex, maxIndex)
                Case Else
                    ' None returns startIndex without any range check, and a value outside the
                    ' four listed modes throws.
                    Throw New ArgumentException(String.Format("Unsupported auto increment mode ({0})", mode), "mode")
            End Select
        End Function


        ''' <summary>Increments the index to old or to new resource.</summary>
        ''' <returns>The index associated with a new or unused resource.</returns>
        ''' <param name="resourceType">The type of the resource.</param>
        ''' <param name="startIndex">The index from which the incrementation begins.</param>
        ''' <param name="minIndex">The minimum index value, or -1.</param>
        ''' <param name="maxIndex">The maximum index value, or <see cref="int.MaxValue" />.</param>
        ''' <exception cref="ArgumentException"><paramref name="minIndex" /> is greater than <paramref name="maxIndex" />.</exception>
        Protected Function AutoIncrementToNextResource(ByVal resourceType As Type, ByVal startIndex As Integer, ByVal minIndex As Integer,
                                                       ByVal maxIndex As Integer, Optional ByVal options As AutoIncrementToNextResourceOptions = Nothing) As Integer
            If options Is Nothing Then options = AutoIncrementToNextResourceOptions.Default

            ValidateIndexRange(minIndex, maxIndex)

            Dim adjustedMinIndex As Integer = Math.Max(0, minIndex)
            ' adjustedMinIndex is at least 0, so startIndex becomes at least 0 too; e.g.
            ' startIndex -3 with minIndex -1 becomes 0.
            startIndex = SaturateIndex(startIndex, adjustedMinIndex, maxIndex)

            resourceType = Braretix.Gpl.Model.Platforms.Platform.ResolveInheritedTypeSurrogate(Project.DevicePlatform, resourceType)

            Dim indexes As List(Of Integer) = Me.Project.ResourceManager.GetAvailableResourceIndexes(resourceType)

            ' SkipWhile and TakeWhile stop at the first element failing their test, so they only
            ' filter the range correctly on sorted indexes.
            indexes.Sort()

            If minIndex > -1 Then
                indexes = indexes.SkipWhile(Function(i) i < minIndex).ToList
            End If

            If maxIndex <> Integer.MaxValue Then
                indexes = indexes.TakeWhile(Function(i) i <= maxIndex).ToList
            End If

            ' E.g. available [0, 2, 5, 7] with startIndex 4 splits into [0, 2] and [5, 7], so 5 is
            ' tried first and 0 only during roll-over.
            Dim startIndexCandidates As List(Of Integer) = indexes.TakeWhile(Function(i) i < startIndex).ToList
            Dim remainingCandidates As List(Of Integer) = indexes.Skip(startIndexCandidates.Count).ToList
            Dim startIndexResult As Integer = GetFirstEligibleResourceIndex(resourceType, remainingCandidates)

            If startIndexResult <> -1 Then
                Return startIndexResult
            End If

            Dim errorState As NoMoreResourceAvailableException = Nothing
            Dim autoIncrementToNextSlotResult As Integer = -1

            If Not options.Strict Then
                Try
                    ' With RollOver the slot search keeps the range minimum and may wrap below
                    ' startIndex; without it the minimum becomes startIndex. Its
                    ' NoMoreResourceAvailableException is held back so earlier candidates can
                    ' still be tried.
                    autoIncrementToNextSlotResult = AutoIncrementToNextSlot(resourceType, startIndex, If(options.RollOver, minIndex, startIndex), maxIndex)
                Catch ex As NoMoreResourceAvailableException
                    errorState = ex
                End Try
            End If

            ' startIndex is at least 0, so the -1 left when Strict skips the slot search always
            ' counts as below it, and with RollOver the earlier candidates are then tried. A slot
            ' result that wrapped below startIndex also yields to a free existing resource there.
            If options.RollOver AndAlso (errorState IsNot Nothing OrElse autoIncrementToNextSlotResult < startIndex) Then
                Dim startIndexResult2 As Integer = GetFirstEligibleResourceIndex(resourceType, startIndexCandidates)

                If startIndexResult2 <> -1 Then
                    Return startIndexResult2
                End If
            End If

            If errorState IsNot Nothing Then
                Throw errorState
            End If

            If autoIncrementToNextSlotResult <> -1 Then
                Return autoIncrementToNextSlotResult
            End If

            ' Reached when no candidate qualified and the slot search produced no index, as
            ' happens in strict mode.
            Throw New NoMoreResourceAvailableException(resourceType, String.Format("No more resource available for the type '{0}", ResourceManager.GetResourceDisplayName(resourceType)))
        End Function

        ''' <summary>
        ''' Returns the first index, in list order, whose resource exists, is not configured and is
        ''' not associated with a block, or -1 when none qualifies.
        ''' </summary>
        Private Function GetFirstEligibleResourceIndex(resourceType As Type, indexes As List(Of Integer)) As Integer
            For Each i In indexes
                Dim resource As ResourceUsageInfo = Me.Project.ResourceManager.GetResourceInfo(resourceType, i)

                If resource IsNot Nothing AndAlso Not IsConfigured(resource) AndAlso Not CType(Me, IBlockAssociationDriven).IsAssociatedWithBlock(resource) Then
                    Return resource.Index
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' Has no declared return type, so it returns Object: True for presumed types, IsConfigured
        ''' for a ConfigurableResource, and an empty Boolean? for any other resource.
        ''' </summary>
        Private Function IsConfigured(ByVal resource As ResourceUsageInfo)
            If PresumedConfiguredResourceTypes.Contains(resource.GetType) Then
                Return True
            Else
                Dim configurableResource As ConfigurableResource = TryCast(resource, ConfigurableResource)
                Return If(configurableResource Is Nothing, New Boolean?, configurableResource.IsConfigured)
            End If
        End Function

        ''' <summary>
        ''' A private interface implementation, which is why callers reach it through a cast to
        ''' IBlockAssociationDriven.
        ''' </summary>
        Private Function IBlockAssociationDriven_IsAssociatedWithBlock(ByVal resource As ResourceUsageInfo) As Boolean Implements IBlockAssociationDriven.IsAssociatedWithBlock
            If BlockAssociationPredicate IsNot Nothing Then Return BlockAssociationPredicate.Invoke(resource)

            Return resource.ResourceUsers.Any(Function(i) TypeOf i.User Is Block)
        End Function


        ''' <summary>Increments the index to a new resource.</summary>
        ''' <returns>The index associated with a new resource.</returns>
        ''' <param name="resourceType">The type of the resource.</param>
        ''' <param name="startIndex">The index from which the incrementation begins.</param>
        ''' <param name="minIndex">The minimum index value, or -1.</param>
        ''' <param name="maxIndex">The maximum index value, or <see cref="int.MaxValue" />.</param>
        ''' <exception cref="NoMoreResourceAvailableException">No new resource available for the devices type.</exception>
        ''' <exception cref="ArgumentException"><paramref name="minIndex" /> is greater than <paramref name="maxIndex" />.</exception>
        Protected Function AutoIncrementToNewResource(ByVal resourceType As Type, ByVal startIndex As Integer, ByVal minIndex As Integer,
                                                      ByVal maxIndex As Integer) As Integer
            ' Differs from the slot mode only by passing includeConfigured as True to
            ' GetNextIndex.
            Return GetNextIndex(resourceType, True, startIndex, minIndex, maxIndex)
        End Function

        Protected Class AutoIncrementToNextResourceOptions
            ''' <summary>
            ''' One shared, settable instance, so changing its properties changes every call that
            ''' passes no options.
            ''' </summary>
            Private Shared _Default As New AutoIncrementToNextResourceOptions

            Public Shared ReadOnly Property [Default] As AutoIncrementToNextResourceOptions
                Get
                    Return _Default
                End Get
            End Property


            Public Property RollOver As Boolean = True

            ''' <summary>
            ''' When True, the slot-search fallback is skipped, so only available resources passing
            ''' the eligibility test can be returned.
            ''' </summary>
            Public Property [Strict] As Boolean = False

        End Class
    End Class

End Namespace
