' Arranges shapes into a left-to-right chain of columns linked through Previous and Next, and
' pairs free (unlinked) output ports of one column with free input ports of columns to its right,
' producing a list of CouplingPortHolder objects. The expected order is to build the columns, call
' Sort and InitializeGroup on the leftmost column so each column fills its per-block PortGroups
' and its flat Inputs and Outputs lists, then call GetCoupling. GetCoupling walks rightward
' through CreateCoupling, which decides how many ports each group contributes, pairs them through
' the AutoLinkManager, lets PortGroup.Exchange rearrange the pairs, and then drops ports whose
' Enabled flag is off. FillAvailablePorts and GetCouplingNumber walk the same chain to list or
' count free ports.
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Links
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports System.Drawing.Drawing2D
Namespace Edit.Links
    Public Class ShapeColumn : Inherits PartitionBase(Of Shape)
        ''' <summary>
        ''' Supplies the vertical sort comparison and creates coupling objects, so it must be set
        ''' before Sort or any coupling call.
        ''' </summary>
        Private _Application As AutoLinkManager
        ''' <summary>
        ''' List the column appends itself to when constructed; Remove takes the column out again
        ''' only when it had at least one neighbour.
        ''' </summary>
        Private _Holder As List(Of ShapeColumn)
        ''' <summary>
        ''' Neighbours in the chain: Nothing in Previous marks the leftmost column and Nothing in
        ''' Next marks the rightmost, and most methods recurse along these links.
        ''' </summary>
        Private _Previous As ShapeColumn
        Private _Next As ShapeColumn
        ''' <summary>
        ''' Per-block groups of free ports; InitializeGroup fills input groups only when a Previous
        ''' column exists and output groups only when a Next column exists.
        ''' </summary>
        Private _InputGroups As List(Of PortGroup)
        Private _OutputGroups As List(Of PortGroup)

        ''' <summary>
        ''' Flat lists holding the same ports as the groups, used for counts and pairing;
        ''' UpdatePortCollections removes entries whose Enabled flag is cleared.
        ''' </summary>
        Private _Inputs As List(Of Port)
        Private _Outputs As List(Of Port)
        Private _Subsystem As List(Of ShapeColumn)

#Region " Properties "

        Property Application As AutoLinkManager
            Get
                Return _Application
            End Get
            Set(value As AutoLinkManager)
                _Application = value
            End Set
        End Property

        Property Holder As List(Of ShapeColumn)
            Get
                Return _Holder
            End Get
            Set(value As List(Of ShapeColumn))
                _Holder = value
            End Set
        End Property

        Property Previous As ShapeColumn
            Get
                Return _Previous
            End Get
            Set(value As ShapeColumn)
                _Previous = value
            End Set
        End Property

        Property [Next] As ShapeColumn
            Get
                Return _Next
            End Get
            Set(value As ShapeColumn)
                _Next = value
            End Set
        End Property

        Property InputGroups As List(Of PortGroup)
            Get
                Return _InputGroups
            End Get
            Set(value As List(Of PortGroup))
                _InputGroups = value
            End Set
        End Property

        Property OutputGroups As List(Of PortGroup)
            Get
                Return _OutputGroups
            End Get
            Set(value As List(Of PortGroup))
                _OutputGroups = value
            End Set
        End Property

        Property Inputs As List(Of Port)
            Get
                Return _Inputs
            End Get
            Set(value As List(Of Port))
                _Inputs = value
            End Set
        End Property

        Property Outputs As List(Of Port)
            Get
                Return _Outputs
            End Get
            Set(value As List(Of Port))
                _Outputs = value
            End Set
        End Property

        Property Subsystem As List(Of ShapeColumn)
            Get
                Return _Subsystem
            End Get
            Set(value As List(Of ShapeColumn))
                _Subsystem = value
            End Set
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Starts with no owner shape and empty port lists, then appends itself to owner, so owner
        ''' must not be Nothing.
        ''' </summary>
        Sub New(owner As List(Of ShapeColumn), app As AutoLinkManager)
            MyBase.New(Nothing)
            InputGroups = New List(Of PortGroup)
            OutputGroups = New List(Of PortGroup)
            Inputs = New List(Of Port)
            Outputs = New List(Of Port)
            Subsystem = New List(Of ShapeColumn)
            Me.Application = app
            Me.Holder = owner
            owner.Add(Me)
        End Sub

        ''' <summary>
        ''' Bounds set here are what GetIntersectedItem tests.
        ''' </summary>
        Sub New(owner As List(Of ShapeColumn), app As AutoLinkManager, rect As Rectangle)
            Me.New(owner, app)
            Me.Bounds = rect
        End Sub

#End Region

#Region " Partition "

        Sub AdjustPartition()
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Maps ColumnType flags to actions, for example Removable|ExportToNext without extremity
        ''' flags gives Remove|ExportToNext, while Removable|ExportToPrevious|Extremity|ExtremeRight
        ''' reaches the empty branch and falls through to plain Remove; anything not Removable gives
        ''' None.
        ''' </summary>
        Private Function GetActionType(index As ColumnType) As ActionType
            If (index And ColumnType.Removable) > 0 Then
                If (index And ColumnType.ExportToNext) > 0 Then
                    If (index And ColumnType.Extremity) > 0 Then
                        Return ActionType.None
                    ElseIf (index And ColumnType.ExtremeLeft) > 0 Then
                    Else
                        Return ActionType.Remove Or ActionType.ExportToNext
                    End If
                ElseIf (index And ColumnType.ExportToPrevious) > 0 Then
                    If (index And ColumnType.ExtremeLeft) > 0 Then
                        Return ActionType.None
                    ElseIf (index And ColumnType.Extremity) > 0 Then
                    Else
                        Return ActionType.Remove Or ActionType.ExportToPrevious
                    End If
                End If

                Return ActionType.Remove
            Else
                Return ActionType.None
            End If
        End Function

        ''' <summary>
        ''' Recurses through Previous until a column has none and returns that column.
        ''' </summary>
        Function GetExtremeLeft() As ShapeColumn
            If Previous Is Nothing Then Return Me

            Return Previous.GetExtremeLeft()
        End Function

        Function GetExtremeRight() As ShapeColumn
            If [Next] Is Nothing Then Return Me

            Return [Next].GetExtremeRight()
        End Function

        ''' <summary>
        ''' Moves every shape into value, then empties this column; value must not be Nothing.
        ''' </summary>
        Protected Sub ExportTo(value As ShapeColumn)
            For Each item In Me.Items
                value.Items.Add(item)
            Next

            Me.Items.Clear()
        End Sub

        ''' <summary>
        ''' Empties the column and joins its neighbours to each other; a column with no neighbours
        ''' stays in Holder, and this column's own Previous and Next are left as they were.
        ''' </summary>
        Protected Sub Remove()
            Me.Items.Clear()
            Dim updatePreviousAndNext As Boolean
            If Me.Next IsNot Nothing Then
                Me.Next.Previous = Me.Previous
                updatePreviousAndNext = True
            End If

            If Me.Previous IsNot Nothing Then
                Me.Previous.Next = Me.Next
                updatePreviousAndNext = True
            End If

            If updatePreviousAndNext AndAlso Me.Holder.Contains(Me) Then
                Me.Holder.Remove(Me)
            End If
        End Sub

        ''' <summary>
        ''' hasInput becomes True when the column has a Previous and some block has an input port
        ''' without links; hasOutput is the same for outputs with a Next column.
        ''' </summary>
        Function GetColumnType() As ColumnType
            Dim hasOutput As Boolean
            Dim hasInput As Boolean
            Dim result As ColumnType = ColumnType.None

            For Each item In Me.Items
                Dim blk = TryCast(item, Block)
                If blk IsNot Nothing Then
                    If Me.Previous IsNot Nothing Then
                        For Each port In blk.InputPorts
                            If Me.Previous IsNot Nothing AndAlso (hasInput OrElse port.Links.Count = 0) Then
                                hasInput = True
                                Exit For
                            End If
                        Next
                    End If

                    If Me.Next IsNot Nothing Then
                        For Each port In blk.OutputPorts
                            If Me.Next IsNot Nothing AndAlso (hasOutput OrElse port.Links.Count = 0) Then
                                hasOutput = True
                                Exit For
                            End If
                        Next
                    End If

                    If hasOutput AndAlso hasInput Then Exit For
                End If
            Next

            ' A column is Removable unless it has both. Example: a middle column whose only block
            ' has one free input and all outputs linked gives Removable|ExportToNext.
            If Not (hasInput And hasOutput) Then
                result = ColumnType.Removable
                result = result Or IIf(hasInput, ColumnType.ExportToNext, ColumnType.None)
                result = result Or IIf(hasOutput, ColumnType.ExportToPrevious, ColumnType.None)
            End If

            ' Extremity is always set together with ExtremeLeft or ExtremeRight, and both sides
            ' are set when the column is alone.
            result = result Or IIf(Me.Previous Is Nothing, ColumnType.Extremity Or ColumnType.ExtremeLeft, ColumnType.None)
            result = result Or IIf(Me.Next Is Nothing, ColumnType.Extremity Or ColumnType.ExtremeRight, ColumnType.None)

            Return result
        End Function

        ''' <summary>
        ''' Orders shapes with the manager's vertical comparison, then recurses rightward, so a call
        ''' on the leftmost column sorts the whole chain.
        ''' </summary>
        Sub Sort()
            Items.Sort(New Comparison(Of Shape)(AddressOf Application.OnSortMembersVertical))
            If Me.Next IsNot Nothing Then Me.Next.Sort()
        End Sub

        ''' <summary>
        ''' Gathers free ports for every block with ports, then recurses rightward. The lists are
        ''' appended to without being cleared first.
        ''' </summary>
        Sub InitializeGroup()
            For Each current In Items
                Dim blk = TryCast(current, Block)
                If blk IsNot Nothing Then
                    If blk.OutputPorts.Count = 0 AndAlso blk.InputPorts.Count = 0 Then Continue For
                    If blk.InputPorts.Count > 0 AndAlso Me.Previous IsNot Nothing Then
                        AddPorts(blk, blk.InputPorts, InputGroups, Inputs)
                    End If

                    If blk.OutputPorts.Count > 0 AndAlso Me.Next IsNot Nothing Then
                        AddPorts(blk, blk.OutputPorts, OutputGroups, Outputs)
                    End If
                End If
            Next

            If Me.Next IsNot Nothing Then Me.Next.InitializeGroup()
        End Sub

        ''' <summary>
        ''' Builds one PortGroup per block from its ports that have no links, marks each such port
        ''' Enabled and mirrors it into list; a block with no free port adds no group.
        ''' </summary>
        Private Sub AddPorts(block As Block, items As List(Of Port), groups As List(Of PortGroup), list As List(Of Port))
            Dim pString = New PortGroup(block)

            For Each port In items
                If port.Links.Count = 0 Then
                    pString.Items.Add(port)
                    list.Add(port)
                    port.Enabled = True
                End If
            Next

            If pString.Items.Count > 0 Then groups.Add(pString)
        End Sub

        ''' <summary>
        ''' Me is the receiving column and output is the column whose free outputs feed Me's free
        ''' inputs; nothing is paired unless both lists are non-empty.
        ''' </summary>
        Sub CreateCoupling(output As ShapeColumn, items As List(Of CouplingPortHolder(Of Port)), biDirection As Boolean)
            If output IsNot Nothing AndAlso Inputs.Count <> 0 AndAlso output.Outputs.Count <> 0 Then
                ' The shorter side sets how many pairs are made. For example, 3 outputs against 5
                ' inputs gives diff -2, so 3 picks are spread over Me's input groups and paired
                ' with all 3 outputs; with equal counts every output group offers all its ports.
                Dim diff = output.Outputs.Count - Inputs.Count
                If diff < 0 Then
                    DistributeCouplingByGroup(output.Outputs.Count, InputGroups)
                    FillCoupling(output.Outputs, Me.InputGroups, items)
                ElseIf diff = 0 Then
                    For Each group In output.OutputGroups
                        group.DistributeCoupling(group.Items.Count)
                    Next

                    FillCoupling(Me.Inputs, output.OutputGroups, items)
                Else
                    DistributeCouplingByGroup(Me.Inputs.Count, output.OutputGroups)
                    FillCoupling(Me.Inputs, output.OutputGroups, items)
                End If

                ' Both sides drop ports no longer Enabled and reset group distribution counts to
                ' zero, so later passes only see ports still free.
                output.UpdatePortCollections(False)
                Me.UpdatePortCollections(True)

                ' Inputs left unpaired are offered to columns further left.
                If biDirection AndAlso Me.Inputs.Count > 0 Then
                    CreateCouplingInPreviousColumns(items)
                End If
            End If

            ' Runs even when this column paired nothing, so a bidirectional pass always reaches
            ' the rightmost column.
            If biDirection AndAlso Me.Next IsNot Nothing Then Me.Next.CreateCoupling(Me, items, biDirection)
        End Sub

        ''' <summary>
        ''' Walks left from the column two steps back, skipping Previous because it was just paired,
        ''' and stops once Me has no free inputs; each attempt uses biDirection False so it does not
        ''' recurse rightward.
        ''' </summary>
        Private Sub CreateCouplingInPreviousColumns(items As List(Of CouplingPortHolder(Of Port)))
            If Me.Previous Is Nothing Then Return

            Dim column = Me.Previous.Previous
            Do While column IsNot Nothing AndAlso Me.Inputs.Count > 0
                If column.Outputs.Count > 0 Then CreateCoupling(column, items, False)
                column = column.Previous
            Loop
        End Sub

        ''' <summary>
        ''' Spreads totalPortNumber over groups in rounds with quota max(1, trunc(remaining /
        ''' available groups)). Example: 5 over 2 groups gives quota 2; if 4 are placed, 1 remains
        ''' and the quota becomes max(1, trunc(1/2)) = 1. The loop ends when nothing remains or a
        ''' round places nothing. groups is non-empty here because a port only enters a flat list
        ''' together with its group.
        ''' </summary>
        Private Sub DistributeCouplingByGroup(totalPortNumber As Integer, groups As List(Of PortGroup))
            Dim groupNumberPerGroup = CInt(Math.Max(1, Math.Truncate((totalPortNumber / groups.Count))))
            Dim distributionNumber = 1
            Dim availableGroupNumber = groups.Count
            Do While (totalPortNumber > 0 AndAlso distributionNumber > 0)
                distributionNumber = DistributeCouplingNumber(groupNumberPerGroup, groups, availableGroupNumber)
                totalPortNumber -= distributionNumber
                groupNumberPerGroup = CInt(Math.Max(1, Math.Truncate((totalPortNumber / availableGroupNumber))))
            Loop
        End Sub

        ''' <summary>
        ''' Offers value to each group and sums what the groups report as taken; baseNumber drops by
        ''' one for each group whose DistributionNumber equals its item count, never below 1.
        ''' </summary>
        Private Function DistributeCouplingNumber(value As Integer, groups As List(Of PortGroup), ByRef baseNumber As Integer) As Integer
            Dim result = 0
            For Each group In groups
                result += group.DistributeCoupling(value)
                baseNumber = Math.Max(1, baseNumber - IIf(group.DistributionNumber = group.Items.Count, 1, 0))
            Next

            Return result
        End Function

        ''' <summary>
        ''' Collects the first DistributionNumber ports of each group, sorts them vertically and
        ''' pairs them against ports, then lets each group rearrange the pairs that touch it before
        ''' the pairs are appended to items.
        ''' </summary>
        Private Sub FillCoupling(ports As List(Of Port), groups As List(Of PortGroup), items As List(Of CouplingPortHolder(Of Port)))
            Dim group As New List(Of Port)

            For Each current In groups
                For i = 0 To current.DistributionNumber - 1
                    group.Add(current.Items(i))
                Next
            Next

            group.Sort(New Comparison(Of Port)(AddressOf Application.OnSortMembersVertical))
            Dim pToTr As New List(Of CouplingPortHolder(Of Port))
            FillCoupling(group, ports, pToTr)

            For Each current In groups
                current.Exchange(Application, pToTr)
            Next

            For Each current In pToTr
                items.Add(current)
            Next
        End Sub

        Private Sub FillCoupling(group1 As List(Of Port), group2 As List(Of Port), output As List(Of CouplingPortHolder(Of Port)))
            ' p1 is the shorter list; on a tie p1 is group2. Which list is shorter therefore
            ' decides argument order in GetCouplingObject.
            Dim p1 As List(Of Port) = IIf(group1.Count < group2.Count, group1, group2)
            Dim p2 As List(Of Port) = IIf(group1.Count < group2.Count, group2, group1)
            Dim remaining As New List(Of Port)
            Dim couplingTmp As New List(Of CouplingPortHolder(Of Port))

            For i = 0 To p1.Count - 1
                couplingTmp.Add(Me.Application.GetCouplingObject(p1(i), p2(i)))
            Next

            ' Ports of the longer list beyond p1.Count stay unpaired. Example: 4 against 3 gives 3
            ' pairs and 1 port in remaining.
            For i = p1.Count To p2.Count - 1
                remaining.Add(p2(i))
            Next

            If remaining.Count > 0 Then
                ' Working from the last pair back, each pair may swap with a remaining port; the
                ' first refusal stops the loop, and remaining is re-sorted after each successful
                ' exchange.
                For i = couplingTmp.Count - 1 To 0 Step -1
                    If Not couplingTmp(i).ExchangeOptimal(remaining) Then Exit For
                    remaining.Sort(New Comparison(Of Port)(AddressOf Application.OnSortMembersVertical))
                Next
            End If

            For Each current In couplingTmp
                output.Add(current)
            Next
        End Sub

        ''' <summary>
        ''' Always starts from the leftmost column and needs it to have a Next column, since
        ''' left.Next is used directly.
        ''' </summary>
        Function GetCoupling() As List(Of CouplingPortHolder(Of Port))
            Dim result As New List(Of CouplingPortHolder(Of Port))
            Dim left = Me.GetExtremeLeft()
            left.Next.CreateCoupling(left, result, True)

            Return result
        End Function

        ''' <summary>
        ''' Carries a running balance rightward: each column subtracts its free inputs and adds its
        ''' free outputs, and the last column only subtracts. Example from 0: outputs 3 gives 3,
        ''' then 2 inputs and 1 output gives 2, then a last column with 2 inputs returns 0.
        ''' </summary>
        Function GetCouplingNumber(outputNumber As Integer) As Integer
            Dim inputNumber = 0
            Dim totalPort = 0

            For Each item In Items
                Dim blk = TryCast(item, Block)
                If blk IsNot Nothing Then
                    For Each port In blk.InputPorts
                        If port.Links.Count = 0 Then inputNumber += 1
                    Next

                    For Each port In blk.OutputPorts
                        If port.Links.Count = 0 Then totalPort += 1
                    Next
                End If
            Next

            If Me.Next Is Nothing Then
                GetCouplingNumber = outputNumber - inputNumber
            Else
                GetCouplingNumber = Me.Next.GetCouplingNumber(outputNumber - inputNumber + totalPort)
            End If
        End Function

#End Region

        ''' <summary>
        ''' Returns the first column from here rightward whose bounds intersect value, or Nothing.
        ''' </summary>
        Function GetIntersectedItem(value As Rectangle) As ShapeColumn
            If Me.Bounds.IntersectsWith(value) Then Return Me

            If Me.Next IsNot Nothing Then
                Return Me.Next.GetIntersectedItem(value)
            End If

            Return Nothing
        End Function

        Sub UpdatePortCollections(input As Boolean)
            If input Then
                UpdateCollections(Inputs, InputGroups)
            Else
                UpdateCollections(Outputs, OutputGroups)
            End If
        End Sub

        ''' <summary>
        ''' Iterates backward so removals do not shift items not yet visited.
        ''' </summary>
        Private Sub UpdateCollections(ports As List(Of Port), groups As List(Of PortGroup))
            For i = ports.Count - 1 To 0 Step -1
                Dim port = ports(i)
                If Not port.Enabled Then ports.Remove(port)
            Next

            For Each current In groups
                current.UpdatePortsCollections()
            Next
        End Sub

        ''' <summary>
        ''' Call on the leftmost column: its free block inputs and the rightmost column's free block
        ''' outputs are added directly, because InitializeGroup keeps no inputs for a column without
        ''' Previous and no outputs for one without Next, so nothing is listed twice.
        ''' </summary>
        Friend Sub FillAvailablePorts(items As List(Of Port))

            If Me.Previous Is Nothing AndAlso Me.Items.Count > 0 Then
                For Each item In Me.Items
                    Dim blk = TryCast(item, Block)
                    If blk IsNot Nothing Then
                        For Each port In blk.InputPorts
                            If port.Links.Count = 0 Then
                                port.Enabled = True
                                items.Add(port)
                            End If
                        Next
                    End If
                Next
            End If

            For Each port In Me.Inputs
                If port.Enabled Then items.Add(port)
            Next


            For Each port In Me.Outputs
                If port.Enabled Then items.Add(port)
            Next
            If Me.Next IsNot Nothing Then
                Me.Next.FillAvailablePorts(items)
            Else
                If Me.Items.Count > 0 Then
                    For Each item In Me.Items
                        Dim blk = TryCast(item, Block)
                        If blk IsNot Nothing Then
                            For Each port In blk.OutputPorts
                                If port.Links.Count = 0 Then
                                    port.Enabled = True
                                    items.Add(port)
                                End If
                            Next
                        End If
                    Next

                End If
            End If
        End Sub

        <Flags>
        Private Enum ActionType
            None = 0
            Remove = 1
            ExportToNext = 2
            ExportToPrevious = 4
        End Enum

    End Class

    ''' <summary>
    ''' Free ports of one block, bounded by that block's bounds; DistributionNumber says how many of
    ''' its first ports take part in the current pairing.
    ''' </summary>
    Public Class PortGroup : Inherits PartitionBase(Of Port)
        Sub New(owner As Shape)
            MyBase.New(owner)
            Bounds = owner.GetBounds
        End Sub

        Private m_Index As Integer = 0
        Property Index As Integer
            Get
                Return m_Index
            End Get
            Protected Set(value As Integer)
                m_Index = value
            End Set
        End Property

        ''' <summary>
        ''' Hands out ports in order, advancing Index until DistributionNumber is reached, then
        ''' returns Nothing.
        ''' </summary>
        Function GetAvailableShape() As Shape
            Dim result As Shape = Nothing
            If m_Index < Me.DistributionNumber Then
                result = Items(m_Index)
                m_Index += 1
            End If

            Return result
        End Function

        ''' <summary>
        ''' Drops disabled ports, walking backward, and resets DistributionNumber to 0 for the next
        ''' distribution.
        ''' </summary>
        Sub UpdatePortsCollections()
            For i = Items.Count - 1 To 0 Step -1
                Dim port = Items(i)
                If Not port.Enabled Then Items.Remove(port)
            Next
            DistributionNumber = 0
        End Sub

        ''' <summary>
        ''' Uses only the group's Enabled ports; pairs whose Owner or Target belongs to this group
        ''' are tried from last to first, the first refused ExchangeOptimal stops the loop, and the
        ''' candidates are re-sorted after each exchange.
        ''' </summary>
        Sub Exchange(app As AutoLinkManager, items As List(Of CouplingPortHolder(Of Port)))
            Dim group As New List(Of Port)
            For Each port In Me.Items
                If port.Enabled Then group.Add(port)
            Next
            If group.Count = 0 Then Return
            Dim itToSort As New List(Of CouplingPortHolder(Of Port))
            For Each item In items
                If Me.Items.Contains(item.Target) OrElse Me.Items.Contains(item.Owner) Then
                    itToSort.Add(item)
                End If
            Next

            For i = itToSort.Count - 1 To 0 Step -1
                If Not itToSort(i).ExchangeOptimal(group) Then Exit For
                group.Sort(New Comparison(Of Port)(AddressOf app.OnSortMembersVertical))
            Next

        End Sub
    End Class
    ''' <summary>
    ''' Holds a path as a point sequence together with an integer length.
    ''' </summary>
    Public Class Distance
        Public Sub New()
        End Sub
        Public Property Path As Point()
        Public Property Length As Integer
    End Class

End Namespace
