' Manages an UltraListView of SpecialDayEventItem entries for a SchedulerApplication, and leaves
' item display, status, creation and property editing to subclasses through the MustOverride
' members. Each item's Value holds its 1-based position, and the main column sorts ascending on
' it. AddItem, ResetIndex and ExchnageItemPositions therefore keep the order by rewriting Value
' with sorting switched off and then re-sorting. List view events and application editing requests
' become selection broadcasts through PropertyChanged, and become copy, paste, delete and new-item
' actions that share the application's SavedItems list. The number of items is capped by
' NumberMaximumOfItems.
Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Items.Opeartions
Imports Braretix.Scheduler.Utils
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Controls
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinSchedule
Imports NLog

Namespace UI.Managers
    Public MustInherit Class ListViewManager : Implements IControlManager, IDisposable

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.UI)

        Private WithEvents m_Application As SchedulerApplication
        Private WithEvents m_ListView As UltraListView
        ''' <summary>
        ''' Upper bound checked by AddItem, AddItems and PasteSavedItems; it defaults to zero, in
        ''' which case every add is refused with a warning until a value is set.
        ''' </summary>
        Private m_NumberMaximumOfItems As Integer
        Private m_Disposed As Boolean
        ''' <summary>
        ''' Set when the list view loses focus and cleared by each selection broadcast, so MouseDown
        ''' only rebroadcasts the selection after focus has left and come back.
        ''' </summary>
        Private m_ListViewFocuseUsed As Boolean = False
        Private m_DataInPage As DataInPage
        Public Property DataInPage As DataInPage Implements IControlManager.DataInPage
            Get
                Return Me.m_DataInPage
            End Get
            Set(value As DataInPage)
                Me.m_DataInPage = value
            End Set
        End Property

        Public Property Disposed As Boolean
            Get
                Return Me.m_Disposed
            End Get
            Protected Set(value As Boolean)
                Me.m_Disposed = value
            End Set
        End Property
        Public Property Application As SchedulerApplication
            Get
                Return Me.m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                Me.m_Application = value
                ' Setting a non-null application runs the subclass Initialization at once; the
                ' constructor sets Application before ListView, so Initialization runs while
                ' ListView is still Nothing.
                If value IsNot Nothing Then Me.Initialization()
            End Set
        End Property

        Public Property ListView As UltraListView
            Get
                Return Me.m_ListView
            End Get
            Protected Set(value As UltraListView)
                Me.m_ListView = value
            End Set
        End Property
        Public Property NumberMaximumOfItems As Integer
            Get
                Return Me.m_NumberMaximumOfItems
            End Get
            Set(value As Integer)
                Me.m_NumberMaximumOfItems = value
            End Set

        End Property

        Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)
        Public MustOverride Property Focused As Boolean Implements IControlManager.Focused

        Public Sub New(ByVal owner As SchedulerApplication, ByVal value As UltraListView)
            MyBase.New()
            Me.Application = owner
            Me.ListView = value
        End Sub
        Public Sub AddItems(ByVal items As List(Of SpecialDayEventItem))
            ' Items are added one at a time against the live count, so with a maximum of 10, eight
            ' existing items and three new ones, two are added and the warning is shown once for
            ' the third before the loop stops.
            Dim numberOfItemsToAdd As Integer = Me.ListView.Items.Count

            For Each item As SpecialDayEventItem In items
                If Me.ListView.Items.Count < Me.NumberMaximumOfItems Then
                    Me.AddItem(item, False)
                Else
                    MessageBox.Show(String.Format("Cannot add a new Special Event: The maximum number of Special Events is limited to {0}.", NumberMaximumOfItems), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit For
                End If


            Next


            ' AddItem clears the selection on every call, so the selection is rebuilt afterwards
            ' from the items that actually made it into the list and is then broadcast once.
            Me.ListView.SelectedItems.Clear()

            For Each Item As SpecialDayEventItem In items
                If Me.ListView.Items.Contains(Item) Then Me.ListView.SelectedItems.Add(Item)
            Next

            Me.UpdateSelectionDays()

        End Sub

        Public Sub AddItem(ByVal item As SpecialDayEventItem, ByVal selected As Boolean)
            ' Guard that shows the limit warning and adds nothing; AddItems relies on it too,
            ' because it checks the same limit before each call.
            If Me.ListView.Items.Count >= Me.NumberMaximumOfItems Then
                MessageBox.Show(String.Format("Cannot add a new Special Event: The maximum number of Special Events is limited to {0}.", NumberMaximumOfItems), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Me.ListView.SelectedItems.Clear()
            ' The position is taken before the item is added, so with three items the new one gets
            ' Value 4 and sorts to the end.
            item.Value = Me.GetNewIndex()
            item.Appearance.Image = Me.Application.ValidListViewImage
            Me.ListView.Items.Add(item)
            If selected Then
                Me.ListView.SelectedItems.Add(item)
                Me.ShowItem(item)
            End If

            ' Description and status are set after the item joins the list, so SetItemStatus
            ' overrides can see it among ListView.Items.
            item.SetDescription()
            Me.SetItemStatus(item)
        End Sub
        Public Function GetNewIndex() As Integer
            ' Values are 1-based positions, unlike the 0-based Item.Index used by the move logic.
            Return Me.ListView.Items.Count + 1
        End Function
        Private Sub m_ListView_DoubleClick(sender As Object, e As System.EventArgs) Handles m_ListView.DoubleClick
            If Me.ListView.SelectedItems.Count = 1 Then
                Me.ShowItem(Me.ListView.SelectedItems(0))
                Me.ShowProperties()
            End If

            ' Runs even when zero or several items are selected, so listeners always get the
            ' current selection after a double click.
            Me.UpdateSelectionDays()
        End Sub

        Private Sub m_ListView_ItemSelectionChanged(sender As Object, e As ItemSelectionChangedEventArgs) Handles m_ListView.ItemSelectionChanged
            If Me.ListView.SelectedItems.Count = 1 Then Me.ShowItem(Me.ListView.SelectedItems(0))
            Me.UpdateSelectionDays()
            ' Listeners receive the "ItemSelection" list from UpdateSelectionDays first and this
            ' "ItemSelectionChanged" notice second.
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, Me.ListView.SelectedItems.Count, 1, "ItemSelectionChanged"))
        End Sub
        Private Sub UpdateSelectionDays()
            ' A separate list is built so listeners get a snapshot rather than the control's live
            ' SelectedItems collection.
            Dim listOfSelectedDays As New List(Of SpecialDayEventItem)
            For Each Item As SpecialDayEventItem In Me.ListView.SelectedItems
                listOfSelectedDays.Add(Item)
            Next
            Me.m_ListViewFocuseUsed = False
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, listOfSelectedDays, Nothing, "ItemSelection"))
        End Sub
        Private Sub m_ListView_LostFocus(sender As Object, e As System.EventArgs) Handles m_ListView.LostFocus
            Me.m_ListViewFocuseUsed = True
        End Sub
        Private Sub m_ListView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles m_ListView.MouseDown
            Dim item As SpecialDayEventItem = Me.m_ListView.ItemFromPoint(e.Location)
            ' A click on empty space announces that nothing is selected and clears the selection.
            If item Is Nothing Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, Nothing, Nothing, "ListViewNoItemSelected"))
                Me.m_ListView.SelectedItems.Clear()
            ElseIf e.Button = MouseButtons.Right Then

                ' A right click on an item that is not selected makes it the selection, or adds it
                ' when Ctrl is held, so a context menu acts on the clicked item; a right click
                ' inside the existing selection keeps it unchanged.
                If Not Me.m_ListView.SelectedItems.Contains(item) Then

                    If Not My.Computer.Keyboard.CtrlKeyDown Then Me.m_ListView.SelectedItems.Clear()
                    Me.m_ListView.SelectedItems.Add(item)
                End If
            End If
            If Me.m_ListViewFocuseUsed Then Me.UpdateSelectionDays()
        End Sub
        Public Function GetSpecialDayEventItems() As List(Of SpecialDayEventItem)
            Dim listOfAllDays As New List(Of SpecialDayEventItem)
            ' Returns the items in the list view's current, sorted order.
            For Each Item As SpecialDayEventItem In Me.ListView.Items
                listOfAllDays.Add(Item)
            Next
            Return listOfAllDays
        End Function
        Public Sub Clear()
            Me.ListView.Items.Clear()
        End Sub
        Private Sub m_Application_EditingRequest(sender As Object, e As EditingRequestArgs) Handles m_Application.EditingRequest

            ' Only requests from this list view or from any UltraMonthViewMulti are handled, and
            ' only while the subclass reports focus, so several managers listening to the same
            ' application do not all act on one command.
            If e.Owner Is Me.ListView OrElse TypeOf e.Owner Is UltraMonthViewMulti Then
                If Me.Focused Then
                    Me.ListView.Select()
                    ' The command's item is converted to an EditMenu value by its string form, and
                    ' the list view takes focus before the action.
                    Dim item As EditMenu = Tool.[Enum].GetEnumValueByString(Of EditMenu)(e.Command.Item.ToString)

                    Select Case item
                        ' These commands, and any value not listed, are ignored here; Copy always
                        ' records a plain copy, with isCut False.
                        Case EditMenu.RenameItem, EditMenu.ChangeType, EditMenu.EditEnum
                            Return

                        Case EditMenu.Copy
                            Me.CopySelectedItems(False)
                            Return
                        Case EditMenu.NewItem
                            Me.CreateNewItem(Nothing)
                            Return
                        Case EditMenu.Delete
                            Me.RemoveSelectedItems()
                            Return
                        Case EditMenu.Paste
                            Me.PasteSavedItems()
                            Return
                    End Select


                End If
            End If

        End Sub

        Protected Sub RemoveSelectedItems()

            ' Walks backwards so removing an item does not shift the items still to be visited;
            ' afterwards ResetIndex renumbers the rest, turning Values 1,3,4 into 1,2,3.
            For index As Integer = Me.ListView.Items.Count - 1 To 0 Step -1
                Dim Item As SpecialDayEventItem = Me.ListView.Items(index)

                If Item.IsSelected Then
                    Me.ListView.Items.Remove(Item)
                End If
            Next
            Me.ResetIndex()
        End Sub

        Protected Sub CopySelectedItems(ByVal isCut As Boolean)

            ' Copying needs the platform's selected data object to be a Schedule or a Calendar;
            ' its owner index and type are stored with each saved item, and any other object
            ' leaves SavedItems untouched.
            If Me.Application.PlatForm.DataManager.SelectedDataObject IsNot Nothing Then

                Dim OwnerIndex As Integer
                Dim OwnerType As ControlType


                If TypeOf DirectCast(Me.Application.PlatForm.DataManager.SelectedDataObject, Object) Is Schedule Then
                    OwnerIndex = Me.Application.ScheduleManager.Schedule.Index
                    OwnerType = ControlType.ScheduleType

                ElseIf TypeOf DirectCast(Me.Application.PlatForm.DataManager.SelectedDataObject, Object) Is Calendar Then
                    OwnerIndex = Me.Application.CalendarManager.Calendar.Index
                    OwnerType = ControlType.CalendarType

                Else
                    Return
                End If


                ' The application's saved list is replaced, not appended to, and each entry keeps
                ' a copy for pasting plus the original item for later matching.
                Me.Application.SavedItems.Clear()
                For Each Item As SpecialDayEventItem In Me.ListView.SelectedItems
                    Dim SavedItem As SavedItem = New GenericSavedItem(Of ListViewManager, SpecialDayEventItem)(Me, Item.Copy, Item, OwnerType, OwnerIndex, isCut)
                    Me.Application.SavedItems.Add(SavedItem)
                Next

            End If

        End Sub
        Protected Sub PasteSavedItems()


            ' Only the first saved item's owner is checked, and that check decides whether every
            ' entry is treated as a list view item.
            If Me.Application.SavedItems.Count = 0 OrElse Not TypeOf (Me.Application.SavedItems(0).Owner) Is ListViewManager Then Return

            Dim ItemlistToAdd As New List(Of SpecialDayEventItem)

            For Each SavedItem As GenericSavedItem(Of ListViewManager, SpecialDayEventItem) In Me.Application.SavedItems
                ' Each paste copies the stored clone again, so pasting twice never puts the same
                ' instance into the list.
                ItemlistToAdd.Add(SavedItem.ClonedItem.Copy)
            Next


            ' Free slots are the maximum minus the current count; when the saved items were cut
            ' from this same manager, the count the application reports for it is added back, so
            ' with a maximum of 10, ten items and two cut here the result is 2 and the paste goes
            ' ahead.
            Dim NewItemsCount As Integer = Me.NumberMaximumOfItems - Me.ListView.Items.Count
            If Me.Application.SavedItems(0).IsCut AndAlso Me.Application.SavedItems(0).Owner Is Me Then NewItemsCount += Me.Application.GetSavedItemsCount(Me)
            ' The exception is thrown only when no slot is free; when some but not all fit,
            ' AddItems adds what fits and shows its warning.
            If NewItemsCount <= 0 Then Throw New ConstraintException(String.Format("Cannot paste the {0} saved items because the number maximum of the special day events is limited to {1}.", Me.Application.SavedItems.Count, Me.NumberMaximumOfItems))

            Me.Application.CutSavedItems()

            Me.AddItems(ItemlistToAdd)
        End Sub
        Public Sub CutSavedItems()
        End Sub
        Public Function GetSavedItemsCount() As Integer
            ' Returns zero unless the saved items came from this manager and the subclass accepts
            ' the first one as belonging to the same model data.
            If Me.Application.SavedItems.Count = 0 OrElse Me.Application.SavedItems(0).Owner IsNot Me OrElse Not Me.IsSameModelDataCombinaison(Me.Application.SavedItems(0)) Then Return 0

            Dim TotalNumberOfSavedItems As Integer = 0
            For Each SavedItem As GenericSavedItem(Of ListViewManager, SpecialDayEventItem) In Me.Application.SavedItems
                ' Originals are first counted by reference, as items still in this list.
                If Me.ListView.Items.Contains(SavedItem.OriginalItem) Then TotalNumberOfSavedItems += 1
            Next
            ' If no reference matches, each saved original is matched by IsSameItem against the
            ' current items and rebound to the matching instance, and every match found adds one.
            If TotalNumberOfSavedItems = 0 Then
                For Each SavedItem As GenericSavedItem(Of ListViewManager, SpecialDayEventItem) In Me.Application.SavedItems
                    For Each Item As SpecialDayEventItem In Me.ListView.Items
                        If Item.IsSameItem(SavedItem.OriginalItem) Then
                            SavedItem.OriginalItem = Item
                            TotalNumberOfSavedItems += 1
                        End If
                    Next
                Next
            End If


            Return TotalNumberOfSavedItems
        End Function
        Public Function IsControlOwner(ByVal ctrl As System.Windows.Forms.Control) As Boolean Implements IControlManager.IsControlOwner
            ' A control counts as owned only while this manager also reports focus.
            Return ctrl Is Me.m_ListView AndAlso Me.Focused
        End Function
        Private Sub m_Application_PropertyChanged(sender As Object, e As PropertyChangedArgs) Handles m_Application.PropertyChanged
            Select Case e.PropertyName
                ' A change of the application's "EventAgentKey" property makes the subclass
                ' refresh its appointment values.
                Case "EventAgentKey"
                    Me.UpdateAppointmentValues()
            End Select
        End Sub

        Protected Sub ResetIndex()
            Dim index As Integer = 1
            ' Parent layout is suspended and sorting switched off so rewriting Value does not
            ' re-sort the list in the middle of the loop.
            LayoutLogic.SuspendLayout(Me.ListView.Parent)

            Me.ListView.MainColumn.Sorting = Infragistics.Win.UltraWinListView.Sorting.None
            ' Renumbers 1..n in the current display order, closing gaps left by removals.
            For Each item As SpecialDayEventItem In Me.ListView.Items
                item.Value = index
                index += 1
            Next

            Me.ListView.MainColumn.Sorting = Infragistics.Win.UltraWinListView.Sorting.Ascending
            LayoutLogic.ResumeLayout(Me.ListView.Parent)
            ' After sorting is back on, the re-sort and DoEvents let the list show the new order
            ' at once.
            Me.ListView.Items.RefreshSort(True)
            Me.Application.DoEvents()
        End Sub
        Protected Sub MoveSelctedItems(ByVal value As ListViewMenu)
            Dim list As SortedDictionary(Of Integer, SpecialDayEventItem) = Me.GetSortedSelectedList(value)
            If Me.CanMove(value, list) Then
                ' Up swaps each selected item with the item above it (-1), and Down swaps it with
                ' the item below it (+1).
                Dim increment As Integer = CInt(IIf(value = ListViewMenu.UpItem, -1, 1))

                ' The sorted order handles the item at the leading edge first: with A..E and B, C
                ' selected, Down swaps C with D, then B with the item now at index 2, giving A, D,
                ' B, C, E.
                For Each Item As SpecialDayEventItem In list.Values
                    ' ExchnageItemPositions re-sorts after each swap, so Item.Index reflects the
                    ' new order for the next step.
                    Me.ExchnageItemPositions(Item, Me.ListView.Items(Item.Index + increment))
                Next
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, "", "", NameOf(MoveSelctedItems)))

            End If
        End Sub
        Public Function CanMove(ByVal value As ListViewMenu) As Boolean
            ' Moving needs focus; SwitchItems only requires exactly two selected items and is not
            ' checked further here.
            If Not Me.Focused Then Return False
            Select Case value
                Case ListViewMenu.UpItem, ListViewMenu.DownItem
                    Dim list As SortedDictionary(Of Integer, SpecialDayEventItem) = Me.GetSortedSelectedList(value)
                    Return Me.CanMove(value, list)

                Case ListViewMenu.SwitchItems
                    Return Me.ListView.SelectedItems.Count = 2
                Case Else
                    Return False
            End Select
        End Function
        Protected Function CanMove(ByVal value As ListViewMenu, ByVal list As SortedDictionary(Of Integer, SpecialDayEventItem)) As Boolean


            'VERIFY IF THERE IS NO ITEM SELECTED
            If list.Count = 0 Then Return False

            ' With the keys from GetSortedSelectedList, the lowest key is the topmost selected
            ' item for Up and the bottommost for Down; the check uses the entry that
            ' GetFirstItemInDictionary returns.
            If value = ListViewMenu.UpItem AndAlso RunTime.GetFirstItemInDictionary(Of Integer, SpecialDayEventItem)(list).Index = 0 Then Return False
            ' Down stops once that item sits on the last row, index Count - 1.
            If value = ListViewMenu.DownItem AndAlso RunTime.GetFirstItemInDictionary(Of Integer, SpecialDayEventItem)(list).Index >= Me.ListView.Items.Count - 1 Then Return False

            Return True
        End Function
        Public Function GetSortedSelectedList(ByVal value As ListViewMenu) As SortedDictionary(Of Integer, SpecialDayEventItem)
            Dim list As New SortedDictionary(Of Integer, SpecialDayEventItem)

            Select Case value
                Case ListViewMenu.UpItem
                    ' Up keys are the 0-based Index, so the list runs from top to bottom.
                    For Each item As SpecialDayEventItem In Me.ListView.SelectedItems
                        list.Add(item.Index, item)
                    Next

                Case ListViewMenu.DownItem
                    ' Down keys are Count minus Index, so the list runs from bottom to top: with 5
                    ' items and indices 1 and 3 selected, the keys are 4 and 2, and index 3 comes
                    ' first.
                    Dim maxIndex As Integer = Me.ListView.Items.Count
                    For Each item As SpecialDayEventItem In Me.ListView.SelectedItems
                        list.Add(maxIndex - item.Index, item)
                    Next
            End Select
            ' Any other menu value returns an empty list, which CanMove rejects.
            Return list

        End Function
        Protected Sub ExchnageItemPositions(ByVal item1 As SpecialDayEventItem, ByVal item2 As SpecialDayEventItem)
            ' Sorting is off during the swap so the list does not re-sort between the two
            ' assignments, and is then restored and refreshed so both items take their new rows.
            Dim tempValue As Object = item1.Value
            Me.ListView.MainColumn.Sorting = Infragistics.Win.UltraWinListView.Sorting.None
            item1.Value = item2.Value
            item2.Value = tempValue
            Me.ListView.MainColumn.Sorting = Infragistics.Win.UltraWinListView.Sorting.Ascending
            Me.ListView.Items.RefreshSort(True)
            Me.Application.DoEvents()
        End Sub

        Public Function SelectedItemsCount() As Integer Implements IControlManager.SelectedItemsCount
            Return Me.ListView.SelectedItems.Count
        End Function

        Protected MustOverride Sub Initialization()
        Protected MustOverride Sub SetItemStatus(ByVal value As SpecialDayEventItem)
        Protected MustOverride Sub ShowProperties()
        Protected MustOverride Sub ShowItem(ByVal value As SpecialDayEventItem)
        Protected MustOverride Sub CreateNewItem(ByVal value As ToolAttribute)
        Protected MustOverride Function IsSameModelDataCombinaison(ByVal value As GenericSavedItem(Of ListViewManager, SpecialDayEventItem)) As Boolean
        Protected MustOverride Sub UpdateAppointmentValues()
        Public MustOverride Sub UpdateToolButtonVisibilities()

#Region "Dispose Methods"

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If (Not Me.Disposed) Then

                If disposing Then
                    ' The manager disposes the list view it was given, so callers must not keep
                    ' using that control after Dispose.
                    RunTime.Dispose(Me.ListView)

                End If

            End If
            ' Marked disposed on every call, so later calls skip the cleanup.
            Me.Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        Public Sub UpdateItems(ByVal item As SpecialDayEventItem)
            ' Repaints the list view, then recomputes every item's status through
            ' UpdateDateStatus.
            Me.ListView.Refresh()
            Me.UpdateDateStatus()
        End Sub


        Public Sub UpdateDateStatus()

            ' Parent layout is suspended so per-item status changes are redrawn once at the end.
            LayoutLogic.SuspendLayout(Me.ListView.Parent)
            For Each item As SpecialDayEventItem In Me.ListView.Items
                Me.SetItemStatus(item)
            Next
            LayoutLogic.ResumeLayout(Me.ListView.Parent)

        End Sub

        Public Overridable Function GetItemsStatus() As ItemStats Implements IControlManager.GetItemsStatus
            ' Statuses are refreshed before they are read; the flags are then OR-combined, so one
            ' item flagged A and another flagged B give A Or B, and an empty list gives NoError.
            Me.UpdateDateStatus()
            Dim itemStatus As ItemStats = ItemStats.NoError
            For Each item As SpecialDayEventItem In Me.ListView.Items
                itemStatus = itemStatus Or item.DateStatus
            Next
            Return itemStatus

        End Function


    End Class
End Namespace
