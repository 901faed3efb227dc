' Lets the user pick an enum type from an assembly: each enum found becomes a list-view group
' holding one item per member, and the chosen group's type is exposed through SelectedItem.
' Loading either the running assembly or a browsed DLL clears the list and rebuilds it. Any
' selection change starts a timer, and its tick expands the selection to the whole group of the
' first selected item and drops items from other groups. OK or a double-click closes the form with
' DialogResult OK, but only once a type has been selected.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports RALNEZO.Win
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win

Public Class EnumerationPicker

    Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Model)

    Private m_ItemHighLightColor As Color = Color.AliceBlue
    Property ItemHighLightColor As Color
        Get
            Return m_ItemHighLightColor
        End Get
        Set(value As Color)
            m_ItemHighLightColor = value
        End Set
    End Property

    Private m_Application As SchedulerApplication
    Property Application As SchedulerApplication
        Get
            Return m_Application
        End Get
        Set(value As SchedulerApplication)
            m_Application = value
        End Set
    End Property

    Private m_Groups As UI.ListViewGroupList
    ''' <summary>Gets the Event Group</summary>
    ReadOnly Property Groups As UI.ListViewGroupList
        Get
            ' Created on first access, so the group list takes whatever highlight colour is set at
            ' that moment.
            If (m_Groups Is Nothing) Then m_Groups = New UI.ListViewGroupList(ItemHighLightColor)
            Return m_Groups
        End Get
    End Property

    Private m_SelectedItem As Type = Nothing
    Public Property SelectedItem As Type
        Get
            Return m_SelectedItem
        End Get
        Set(value As Type)
            m_SelectedItem = value
        End Set
    End Property

    Private m_Manual As Boolean = False
    Public Property Manual() As Boolean
        Get
            Return m_Manual
        End Get
        Set(value As Boolean)
            m_Manual = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the list from the enums declared in the assembly that is running this code.
    ''' </summary>
    Public Sub LoadAssemblies()
        ' Load default dll
        TextBoxAssembly.Text = My.Application.Info.AssemblyName
        Me.LoadAssembly(Assembly.GetExecutingAssembly())
    End Sub

    Public Sub LoadAssemblies(ByVal name As String)
        ' The text box shows only the part after the last backslash, for example "C:\libs\Foo.dll"
        ' gives "Foo.dll"; a name without a backslash gives -1 + 1 = 0, so the whole name is kept.
        Me.TextBoxAssembly.Text = name.Substring(name.LastIndexOf("\") + 1)
        ' LoadFrom throws on a missing or non-.NET file, which the Browse click logs.
        Me.LoadAssembly(Assembly.LoadFrom(name))
    End Sub

    Private Sub LoadAssembly(ByVal value As Assembly)
        Dim l_Items = Tool.[Enum].GetEnumsFromAssembly(value)

        ' Reset Items and Groups
        ListView1.Items.Clear()
        ' The shared group list and the control's own groups are both cleared, so no group from an
        ' earlier assembly is left over.
        Groups.Clear()
        Me.ListView1.Groups.Clear()

        ' One group per enum type, keyed by its full name; Tag keeps the Type so LoadMembers and
        ' ArrangeSelection can read it back.
        For Each Type In l_Items.Values
            Dim Group As New UI.ListViewGroup(Groups)
            Group.Key = Type.FullName
            Group.Tag = Type
            Group.Text = Type.Name

            ' Load Group
            Me.ListView1.Groups.Add(Group)

            ' Load Enum Member
            Me.LoadMembers(Group)
        Next
    End Sub

    Private Sub LoadMembers(ByVal group As UltraListViewGroup)
        Dim EnumType As Type = CType(group.Tag, Type)

        ' Each value of the sorted enum becomes an item whose text is the member name and whose
        ' sub-item values are its number and its display name.
        For Each [Enum] As System.Enum In Tool.[Enum].GetSortedValues(EnumType)
            Try
                Dim Item As New UltraListViewItem([Enum].ToString(), New String() {Convert.ToDouble([Enum]), Tool.[Enum].GetEnumDisplayName([Enum])})

                ' Add Item to ListView
                Me.ListView1.Items.Add(Item)
                ' Add Item to Group
                Item.Group = group
                Item.Appearance.Image = Me.Application.ValidListViewImage
            Catch err As System.Exception
                ' A failure is logged for that member only, and the loop goes on with the next
                ' one.
                Logger.Error("", err)
            End Try
        Next
    End Sub

#Region "Selection"
    ''' <summary>
    ''' Counts ticks since the last selection change; TimerSelectionOn resets it to zero.
    ''' </summary>
    Private TimerSelectionCount As Integer = 0

    Private Sub TimerSelectionOn()
        TimerSelectionCount = 0                      ' Reset timer
        TimerSelection.Enabled = True         ' Run timer
    End Sub

    Private Sub TimerSelection_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerSelection.Tick
        If TimerSelection.Enabled = True Then
            ' Any integer Mod 1 is 0, so the first tick switches the timer off and arranges the
            ' selection.
            TimerSelectionCount = (TimerSelectionCount + 1) Mod 1
            If TimerSelectionCount = 0 Then
                TimerSelection.Enabled = False
                If Me.ListView1.SelectedItems.Count > 0 Then
                    Me.ArrangeSelection(Me.ListView1.SelectedItems(0))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Manual stays True while this method changes the selection, so a nested call made during that
    ''' time does nothing.
    ''' </summary>
    Private Sub ArrangeSelection(ByVal item As UltraListViewItem)
        If Not Manual() Then
            Manual = True

            Dim listRemove As New List(Of UltraListViewItem)
            Try
                ' SelectedItem becomes the enum type of the item's group, or Nothing when that
                ' item is no longer selected.
                SelectedItem = CType(IIf(item.IsSelected, item.Group.Tag, Nothing), Type)
                If (Not SelectedItem Is Nothing) Then
                    CType(item.Group, UI.ListViewGroup).BackColor = ItemHighLightColor
                End If

                ' Selection Item
                For Each item2 As UltraListViewItem In Me.ListView1.SelectedItems
                    ' Unselect all items not in the same group
                    If Not item2.Group.Equals(item.Group) Then
                        listRemove.Add(item2)
                    End If
                Next

                ' Items to drop are collected first, because removing them while looping over
                ' SelectedItems would change the collection being enumerated.
                For Each item2 As UltraListViewItem In listRemove
                    Me.ListView1.SelectedItems.Remove(item2)
                Next

                For Each item2 As UltraListViewItem In Me.ListView1.Items
                    ' Select all items of the same group
                    If item2.Group.Equals(item.Group) AndAlso Not item2.IsSelected Then
                        Me.ListView1.SelectedItems.Add(item2)
                    End If
                Next
            Catch err As System.Exception
                Logger.Error("", err)
            End Try
            ' Cleared after the try block, so a logged error still leaves later selections able to
            ' run.
            Manual = False
        End If
    End Sub
#End Region

#Region "ListView"
    ''' <summary>
    ''' Every selection change, including those made by ArrangeSelection itself, restarts the wait
    ''' for the next tick.
    ''' </summary>
    Private Sub ListView1_ItemSelectionChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles ListView1.ItemSelectionChanged
        Me.TimerSelectionOn()
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListView1.DoubleClick
        ' A double-click closes the form only once a type has been chosen; otherwise the form
        ' stays open.
        If (Not Me.SelectedItem Is Nothing) Then
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub ListView1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListView1.MouseDown
        Me.SelectGroup(e.Location)

        ' End of mouse down event
    End Sub

    Private Sub SelectGroup(ByVal location As Point)
        ' GroupFromPoint gives Nothing when the click is not on a group.
        Dim group As UI.ListViewGroup = DirectCast(Me.ListView1.GroupFromPoint(location), UI.ListViewGroup)

        ' Clicking a group selects its first item when that item is not already selected; the
        ' selection-change timer then widens this to the whole group.
        If group IsNot Nothing AndAlso group.Items.Count > 0 Then
            Dim item As UltraListViewItem = group.Items(0)

            ' Check is the item is selected
            If Not item.IsSelected Then
                ' Unselect all UltraListViewItem
                Me.ListView1.SelectedItems.Clear()
                ' Select ListViewItem
                Me.ListView1.SelectedItems.Add(item)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only .dll files are offered, and a file that fails to load is logged, leaving the form open.
    ''' </summary>
    Private Sub BrowseClick(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBrowse.Click
        Using dialog As New OpenFileDialog()
            dialog.Filter = "Assembly File|*.dll"
            If dialog.ShowDialog() = DialogResult.OK Then
                Try
                    Me.LoadAssemblies(dialog.FileName)
                Catch err As System.Exception
                    Logger.Error("", err)
                End Try
            End If
        End Using
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Like the double-click, OK does nothing until a type is selected.
        If Not Me.SelectedItem Is Nothing Then
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Closes without setting DialogResult to OK, so SelectedItem should not be treated as a
        ' confirmed choice.
        Close()
    End Sub
End Class
