' Extends the WinForms list view with proportional column resizing, click-to-sort headers with
' arrow images, child controls laid over Details-view cells, and clickable text links in chosen
' cells. A ListViewSorter held in m_Sorter does the ordering. SortColumn sets its column and
' order, and both sorter properties keep it and the base control's sorter in step. Embedded
' controls and text links are kept in private lists keyed by item and column. WndProc moves the
' controls into their cells on paint and prunes link entries on item deletion, while the mouse
' handlers turn link hits into a hand cursor and the TextLinkClick event.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.ListView

Imports Braretix.Win.Controls
Imports Braretix.Shared.Runtime

Namespace Controls
''' <summary>
''' Carries the clicked link's item and column. Row is the item's Index read when the arguments are
''' built, so it does not follow a later re-sort.
''' </summary>
Public Class TextLinkClickEventArgs
    Inherits EventArgs
    Private m_Row As Integer
    Private m_Column As Integer
    Private m_Item As ListViewItem

    Public ReadOnly Property Row() As Integer
        Get
            Return m_Row
        End Get
    End Property
    Public ReadOnly Property Column() As Integer
        Get
            Return m_Column
        End Get
    End Property
    Public ReadOnly Property Item() As ListViewItem
        Get
            Return m_Item
        End Get
    End Property

    Public Sub New(ByVal item As ListViewItem, ByVal column As Integer)
        m_Row = item.Index
        m_Column = column
        m_Item = item
    End Sub
End Class
End Namespace

Namespace Controls
Public Class ListView
    Inherits System.Windows.Forms.ListView

    ''' <summary>
    ''' One embedded control with its cell, dock and padding. WndProc reads the cell bounds through
    ''' the stored item object, while GetEmbeddedControl matches on Row, the index given when the
    ''' control was added.
    ''' </summary>
    Private Structure EmbeddedControl
        Public Control As Control
        Public Column As Integer
        Public Row As Integer
        Public Dock As DockStyle
        Public Item As ListViewItem
        Public Padding As Padding
    End Structure

    ''' <summary>
    ''' Key for a text link. List.Contains compares both fields, so a match needs the same item
    ''' object and the same column index.
    ''' </summary>
    Private Structure TextLinkCoordinate
        Public item As ListViewItem
        Public column As Integer
    End Structure

    ''' <summary>
    ''' Client width seen on the previous resize. It stays zero until the first resize with columns,
    ''' and that first resize only records the width.
    ''' </summary>
    Private m_LastClientWidth As Integer
    ''' <summary>
    ''' Set while columns are being rescaled, so size changes raised by that work only update
    ''' m_LastClientWidth.
    ''' </summary>
    Private m_Resizing As Boolean
    Private m_AutoCheck As Boolean = True
    Private m_AutoSizeColumns As Boolean = True
    Private m_AutoSortColumns As Boolean
    Private m_Sorter As ListViewSorter
    Private m_LastSortOrder As ColumnSortOrder = ColumnSortOrder.Ascending
    ''' <summary>
    ''' -1 means no column has been sorted through SortColumn yet, so the first header click keeps
    ''' m_LastSortOrder, which starts as ascending.
    ''' </summary>
    Private m_LastColumnIndexSorted As Integer = -1
    Private m_SortImageList As ImageList
    Private m_EmbeddedControls As New List(Of EmbeddedControl)
    Private m_TextLinkCoordinates As New List(Of TextLinkCoordinate)

    ''' <summary>
    ''' Sorter saved by the outermost BeginUpdate and restored by the matching EndUpdate.
    ''' </summary>
    Private m_IComparer As IComparer = Nothing
    ''' <summary>
    ''' Nesting depth of BeginUpdate calls made through this class.
    ''' </summary>
    Private m_UpdateDepth As Integer

    <Category("Braretix")> _
    <Description("Defines whether the double clicked item is automatically checked (default windows behavior).")> _
    <DefaultValue(True)> _
    Public Property AutoCheck() As Boolean
        Get
            Return m_AutoCheck
        End Get
        Set(ByVal value As Boolean)
            m_AutoCheck = value
        End Set
    End Property

    <Category("Braretix")> _
    <Description("Specifies if the columns are automatically resized with the control.")> _
    <DefaultValue(True)> _
    Public Property AutoSizeColumns() As Boolean
        Get
            Return m_AutoSizeColumns
        End Get
        Set(ByVal value As Boolean)
            m_AutoSizeColumns = value
        End Set
    End Property

    <Category("Braretix")> _
    <Description("Specifies if the columns are automatically resized with the control.")> _
    <DefaultValue(False)> _
    Public Property AutoSortColumns() As Boolean
        Get
            Return m_AutoSortColumns
        End Get
        Set(ByVal value As Boolean)
            m_AutoSortColumns = value
            ' Attaches the internal sorter to the base control, which then orders its items
            ' through it.
            Me.ListViewItemSorter = m_Sorter
        End Set
    End Property

    <DefaultValue(System.Windows.Forms.View.LargeIcon)> _
    Public Shadows Property View() As View
        Get
            Return MyBase.View
        End Get
        Set(ByVal value As View)
            ' Embedded controls are shown only in Details view, since they are placed over subitem
            ' cells.
            For Each c As EmbeddedControl In m_EmbeddedControls
                c.Control.Visible = value = System.Windows.Forms.View.Details
            Next
            MyBase.View = value
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property ListViewItemSorter() As ListViewSorter
        Get
            Return CType(MyBase.ListViewItemSorter, ListViewSorter)
        End Get
        Set(ByVal value As ListViewSorter)
            ' Both sorter properties write the same pair, so SortColumn configures the sorter that
            ' the base control actually uses.
            MyBase.ListViewItemSorter = value
            m_Sorter = value
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ItemSorter() As ListViewSorter
        Get
            Return m_Sorter
        End Get
        Set(ByVal value As ListViewSorter)
            m_Sorter = value
            MyBase.ListViewItemSorter = value
        End Set
    End Property

    Public Event TextLinkClick(ByVal sender As Object, ByVal e As TextLinkClickEventArgs)

    Public Sub New()
        m_Sorter = New ListViewSorter()
    End Sub

    Protected Overridable Sub OnTextLinkClick(ByVal e As TextLinkClickEventArgs)
        RaiseEvent TextLinkClick(Me, e)
    End Sub

    Private Sub ListView_ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ClientSizeChanged
        Dim newWidth As Integer
        If Columns.Count Then
            ' Exit if the parent form is minimized
            If FindForm IsNot Nothing AndAlso FindForm.WindowState = FormWindowState.Minimized Then Return
            ' Exit if the columns are not autosized
            If Not m_AutoSizeColumns Then Return
            ' First time or resizing reentrancy
            If m_LastClientWidth = 0 Or m_Resizing Then
                m_LastClientWidth = ClientSize.Width
                Return
            End If

            ' Guarded so that the column width changes below cannot re-enter the scaling.
            m_Resizing = True
            MyBase.BeginUpdate()

            Dim colTotalWidth As Integer = 0
            For Each c As ColumnHeader In Columns
                colTotalWidth += c.Width
            Next

            ' Keeps the gap between the columns and the client edge fixed. Example: three columns
            ' of 100 (total 300), previous width 320 and new width 420 give newWidth 400; each
            ' column becomes 133 (rounded from 133.33), the sum is 399, and the last column is
            ' widened by 1 to 134.
            newWidth = ClientSize.Width - (m_LastClientWidth - colTotalWidth)

            Dim newcolTotalWidth As Integer = 0
            For i As Integer = 0 To Columns.Count - 1
                ' Scales each column by its share of the old total width.
                Columns(i).Width = CInt(Columns(i).Width / colTotalWidth * newWidth)
                newcolTotalWidth += Columns(i).Width
            Next
            ' Any rounding remainder goes to the last column, so the total matches newWidth
            ' exactly.
            If newcolTotalWidth <> newWidth Then
                With Columns(Columns.Count - 1)
                    .Width += newWidth - newcolTotalWidth
                End With
            End If

            m_LastClientWidth = ClientSize.Width

            MyBase.EndUpdate()
            m_Resizing = False
        End If
    End Sub

    ''' <summary>
    ''' Acts only when AutoSortColumns is set. Clicking the last sorted column flips its order.
    ''' Clicking another column sorts it in the last order used: after column 1 was sorted
    ''' descending, clicking column 3 sorts column 3 descending.
    ''' </summary>
    Private Sub ListView_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles Me.ColumnClick
        If Not m_AutoSortColumns Then Return
        Dim order As ColumnSortOrder
        If e.Column = m_LastColumnIndexSorted Then
            If m_LastSortOrder = ColumnSortOrder.Ascending Then
                order = ColumnSortOrder.Descending
            Else
                order = ColumnSortOrder.Ascending
            End If
        Else
            order = m_LastSortOrder
        End If
        SortColumn(e.Column, order, True)
    End Sub

    ''' <summary>
    ''' Raises TextLinkClick only when the click lands on a registered link cell, between the text
    ''' start given by GetTextLinkBoundsForSubItem and that start plus the measured text width.
    ''' Buttons other than the left one return before the base handler.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Return
        End If

        Dim item As ListViewItem = GetItemAt(e.X, e.Y)
        Dim subItem As ListViewItem.ListViewSubItem = Nothing
        If item IsNot Nothing Then
            subItem = item.GetSubItemAt(e.X, e.Y)
        End If

        If subItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(subItem.Text) Then
            Using g As System.Drawing.Graphics = CreateGraphics()
                Dim textSize As SizeF = g.MeasureString(subItem.Text, Font)
                Dim bounds As Rectangle = GetTextLinkBoundsForSubItem(item, subItem)

                Dim c As TextLinkCoordinate
                If e.Location.X >= bounds.X Then
                    If e.Location.X <= bounds.X + textSize.Width Then
                        c.item = item
                        c.column = item.SubItems.IndexOf(subItem)
                        If m_TextLinkCoordinates.Contains(c) Then
                            OnTextLinkClick(New TextLinkClickEventArgs(item, c.column))
                        End If
                    End If
                End If
            End Using
        End If
        MyBase.OnMouseClick(e)
    End Sub

    ''' <summary>
    ''' Applies the same hit test as OnMouseClick. It shows the hand cursor over link text and the
    ''' default cursor everywhere else, including blank space after short text in a link cell.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim item As ListViewItem = GetItemAt(e.X, e.Y)
        Dim subItem As ListViewItem.ListViewSubItem = Nothing
        If item IsNot Nothing Then
            subItem = item.GetSubItemAt(e.X, e.Y)
        End If

        If subItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(subItem.Text) Then
            Using g As System.Drawing.Graphics = CreateGraphics()
                Dim textSize As SizeF = g.MeasureString(subItem.Text, Font)
                Dim bounds As Rectangle = GetTextLinkBoundsForSubItem(item, subItem)

                Dim c As TextLinkCoordinate
                If e.Location.X >= bounds.X Then
                    If e.Location.X <= bounds.X + textSize.Width Then
                        c.item = item
                        c.column = item.SubItems.IndexOf(subItem)
                        If m_TextLinkCoordinates.Contains(c) Then
                            Cursor = Cursors.Hand
                        Else
                            Cursor = Cursors.Default
                        End If
                    Else
                        Cursor = Cursors.Default
                    End If
                Else
                    Cursor = Cursors.Default
                End If
            End Using
        Else
            Cursor = Cursors.Default
        End If
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Returns where a cell's text starts. Column 0's bounds begin at the row's left edge, so this
    ''' skips 2 pixels, plus 18 for a check box and the small image width. With check boxes and
    ''' 16-pixel images, the text is taken to start 36 pixels in. Other columns use their bounds
    ''' unchanged.
    ''' </summary>
    Private Function GetTextLinkBoundsForSubItem(ByVal item As ListViewItem, ByVal subItem As ListViewItem.ListViewSubItem) As Rectangle
        Dim r As Rectangle = subItem.Bounds
        If subItem Is item.SubItems(0) Then
            Dim offset As Integer = 2
            If CheckBoxes Then offset += 18
            If SmallImageList IsNot Nothing Then offset += SmallImageList.ImageSize.Width
            r.Offset(offset, 0)
            r.Width -= offset
        End If
        Return r
    End Function

    ''' <summary>
    ''' Resets any hand cursor that OnMouseMove left on.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        Cursor = Cursors.Default
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Sets the sorter's column and order, sorts, and records both for the next header click. It
    ''' calls the base BeginUpdate rather than the shadowed one, so the sorter stays attached while
    ''' Sort runs.
    ''' </summary>
    Public Sub SortColumn(ByVal columnIndex As Integer, ByVal order As ColumnSortOrder, ByVal displayImage As Boolean)
        m_Sorter.SortIndex = columnIndex
        m_Sorter.SortOrder = order

        MyBase.BeginUpdate()
        Sort()
        If displayImage Then
            ' Clears the arrow from every header before marking the sorted one.
            For Each col As ColumnHeader In Columns
                col.ImageKey = String.Empty
                col.TextAlign = col.TextAlign
            Next

            ' Without a small image list, one is created for the arrows. That also makes
            ' GetTextLinkBoundsForSubItem add its image width to column 0's text offset.
            If SmallImageList Is Nothing Then
                m_SortImageList = New ImageList()
                m_SortImageList.Images.Add("ListView_SortDown", GetDownImage())
                m_SortImageList.Images.Add("ListView_SortUp", GetUpImage())
                SmallImageList = m_SortImageList
            Else
                ' An existing list gets each arrow image added once, under fixed keys.
                If Not SmallImageList.Images.ContainsKey("ListView_SortDown") Then SmallImageList.Images.Add("ListView_SortDown", GetDownImage())
                If Not SmallImageList.Images.ContainsKey("ListView_SortUp") Then SmallImageList.Images.Add("ListView_SortUp", GetUpImage())
            End If
            ' Ascending shows the up arrow and descending shows the down arrow.
            Columns(columnIndex).ImageKey = CStr(IIf(order = ColumnSortOrder.Ascending, "ListView_SortUp", "ListView_SortDown"))
        End If
        m_LastColumnIndexSorted = columnIndex
        m_LastSortOrder = order

        MyBase.EndUpdate()
    End Sub

    Private Function GetDownImage() As Bitmap
        ' Uses a SortDownImage value registered for this control type when one exists, otherwise
        ' the built-in resource. GetUpImage does the same for the up arrow.
        Return CType(If(CustomizablePropertyManager.Exists(Me.GetType(), "SortDownImage"), CObj(CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "SortDownImage")), My.Resources.SortDown), Bitmap)
    End Function

    Private Function GetUpImage() As Bitmap
        Return CType(If(CustomizablePropertyManager.Exists(Me.GetType(), "SortUpImage"), CObj(CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "SortUpImage")), My.Resources.SortUp), Bitmap)
    End Function

    ''' <summary>
    ''' Adds a given control to the given coordinate in the ListView (zero-based)
    ''' </summary>
    ''' <param name="c">The control to add.</param>
    ''' <param name="row">The row.</param>
    ''' <param name="col">The column.</param>
    ''' <remarks>The control width and height will automatically fit the cell.</remarks>
    Public Sub AddEmbeddedControl(ByVal c As Control, ByVal row As Integer, ByVal col As Integer)
        ' Fills the whole cell, with no padding.
        AddEmbeddedControl(c, row, col, DockStyle.Fill, Nothing)
    End Sub

    Public Sub AddEmbeddedControl(ByVal c As Control, ByVal row As Integer, ByVal col As Integer, ByVal dock As DockStyle)
        AddEmbeddedControl(c, row, col, dock, Nothing)
    End Sub
    ''' <summary>
    ''' Checks the control for null and row and col against the upper limits, then records the cell
    ''' together with the row's item object. The control becomes a child of the list view, so it
    ''' draws over the cell, and WndProc sizes it on paint. Clicking the control selects its row.
    ''' </summary>
    Public Sub AddEmbeddedControl(ByVal c As Control, ByVal row As Integer, ByVal col As Integer, ByVal dock As DockStyle, ByVal padding As Padding)
        If c Is Nothing Then Throw New ArgumentNullException()
        If col >= Columns.Count OrElse row >= Items.Count Then Throw New ArgumentOutOfRangeException()

        Dim embedded As New EmbeddedControl

        embedded.Control = c
        embedded.Column = col
        embedded.Row = row
        embedded.Dock = dock
        embedded.Item = Items.Item(row)
        embedded.Padding = padding


        Me.m_EmbeddedControls.Add(embedded)

        AddHandler c.Click, AddressOf EmbeddedControl_Click

        Controls.Add(c)
    End Sub

    ''' <summary>
    ''' Removes the first entry for the control and detaches its handler and parent. A control that
    ''' was never added is ignored.
    ''' </summary>
    Public Sub RemoveEmbeddedControl(ByVal c As Control)
        If c Is Nothing Then Throw New ArgumentNullException()
        For i As Integer = 0 To m_EmbeddedControls.Count - 1
            If m_EmbeddedControls.Item(i).Control Is c Then
                RemoveHandler c.Click, AddressOf EmbeddedControl_Click
                Controls.Remove(c)
                m_EmbeddedControls.RemoveAt(i)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' The column comes first here. Returns the first control added at that row index and column,
    ''' or Nothing.
    ''' </summary>
    Public Function GetEmbeddedControl(ByVal col As Integer, ByVal row As Integer) As Control
        For Each c As EmbeddedControl In m_EmbeddedControls
            If c.Row = row AndAlso c.Column = col Then
                Return c.Control
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Casts the lookup result to T; Nothing passes through as Nothing.
    ''' </summary>
    Public Function GetEmbeddedControl(Of T As Control)(ByVal col As Integer, ByVal row As Integer) As T
        Return CType(GetEmbeddedControl(col, row), T)
    End Function

    ''' <summary>
    ''' Clicking an embedded control selects and focuses its row alone, as clicking the cell itself
    ''' would.
    ''' </summary>
    Private Sub EmbeddedControl_Click(ByVal sender As Object, ByVal e As EventArgs)
        For Each c As EmbeddedControl In m_EmbeddedControls
            If c.Control Is sender Then
                SelectedItems.Clear()
                c.Item.Selected = True
                FocusedItem = c.Item
            End If
        Next
    End Sub

    ''' <summary>
    ''' Registers a cell as a link, once only. The item must already be in the list and the column
    ''' within the current columns, otherwise ArgumentOutOfRangeException is thrown.
    ''' </summary>
    Public Sub AddTextLink(ByVal item As ListViewItem, ByVal column As Integer)
        If Not Items.Contains(item) OrElse column < 0 OrElse column >= Columns.Count Then
            Throw New ArgumentOutOfRangeException()
        End If
        Dim c As New TextLinkCoordinate()
        c.column = column
        c.item = item
        If Not m_TextLinkCoordinates.Contains(c) Then m_TextLinkCoordinates.Add(c)
    End Sub

    ''' <summary>
    ''' Uses the same checks as AddTextLink. Removing a cell that is not a link does nothing.
    ''' </summary>
    Public Sub RemoveTextLink(ByVal item As ListViewItem, ByVal column As Integer)
        If Not Items.Contains(item) OrElse column < 0 OrElse column >= Columns.Count Then
            Throw New ArgumentOutOfRangeException()
        End If
        Dim c As New TextLinkCoordinate()
        c.column = column
        c.item = item
        m_TextLinkCoordinates.Remove(c)
    End Sub

    ''' <summary>
    ''' Drops every link on the item without checking that the item is still in the list. WndProc
    ''' calls this when an item is deleted.
    ''' </summary>
    Public Sub RemoveTextLink(ByVal item As ListViewItem)
        'Loop backwards because we remove items from it
        For i As Integer = m_TextLinkCoordinates.Count - 1 To 0 Step -1
            If m_TextLinkCoordinates(i).item Is item Then
                m_TextLinkCoordinates.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs three jobs before the base control: it can suppress the default double-click handling,
    ''' keeps text links in step with item deletions, and lays out embedded controls during paint.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' When AutoCheck is off, message &H203 is treated as a double-click with its point in
        ' LParam. On an item, DoubleClick and MouseDoubleClick are raised here and the base
        ' handling is skipped.
        If m.Msg = &H203 AndAlso Not AutoCheck Then
            Dim wmpos As IntPtr = m.LParam
            Dim lvpos As New Point(wmpos.ToInt32())

            If HitTest(lvpos).Item IsNot Nothing Then
                OnDoubleClick(EventArgs.Empty)
                OnMouseDoubleClick(New MouseEventArgs(MouseButtons.Left, 2, lvpos.X, lvpos.Y, 0))
                Return
            End If
        End If

        Select Case m.Msg
            ' For &H1008, WParam is read as an item index, and that item's links are dropped when
            ' the index is in range. For &H1009, all links are cleared.
            Case &H1008
                Dim wmpos As IntPtr = m.WParam
                If wmpos.ToInt32() >= 0 Then
                    wmpos = m.WParam
                    If wmpos.ToInt32() < Items.Count Then
                        RemoveTextLink(Items(m.WParam.ToInt32()))
                    End If
                End If

            Case &H1009
                m_TextLinkCoordinates.Clear()
        End Select

        ' Layout happens only for message &HF in Details view with at least one embedded control.
        ' Every other message goes straight to the base.
        If m.Msg <> &HF OrElse View <> System.Windows.Forms.View.Details OrElse m_EmbeddedControls.Count = 0 Then
            MyBase.WndProc(m)
            Return
        End If

        For Each c As EmbeddedControl In m_EmbeddedControls
            Dim cord As Rectangle = c.Item.SubItems(c.Column).Bounds
            ' While a header is shown, a cell whose top lies within one font height of the client
            ' top is treated as under the header, for example scrolled up, and its control is
            ' hidden.
            If HeaderStyle <> ColumnHeaderStyle.None AndAlso CInt(cord.Top) < Font.Height Then
                c.Control.Visible = False
            Else
                c.Control.Visible = True
                ' Dock trims the cell rectangle to the control's own size on one side. Example: a
                ' 20-pixel-high cell and a 12-pixel control docked Bottom give a 12-pixel
                ' rectangle moved down 8.
                Select Case c.Dock
                    Case DockStyle.Fill
                        'Nothing to do
                    Case DockStyle.Top
                        cord.Height = c.Control.Height
                    Case DockStyle.Left
                        cord.Width = c.Control.Width
                    Case DockStyle.Bottom
                        cord.Offset(0, cord.Height - c.Control.Height)
                        cord.Height = c.Control.Height
                    Case DockStyle.Right
                        cord.Offset(cord.Width - c.Control.Width, 0)
                        cord.Width = c.Control.Width
                    Case DockStyle.None
                        cord.Size = c.Control.Size
                End Select

                ' Padding is applied only when it differs from the default value; it shrinks the
                ' rectangle inward.
                If Not c.Padding = Nothing Then
                    cord.Y += c.Padding.Top
                    cord.X += c.Padding.Left
                    cord.Width -= c.Padding.Horizontal
                    cord.Height -= c.Padding.Vertical
                End If

                c.Control.Bounds = cord
            End If
        Next

        ' Base painting runs after the controls are placed.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Supports nesting. The outermost call saves the current sorter, and every call detaches it,
    ''' so items added during the update are not sorted as each one arrives.
    ''' </summary>
    Public Shadows Sub BeginUpdate()
        MyBase.BeginUpdate()
        If m_UpdateDepth = 0 Then m_IComparer = MyBase.ListViewItemSorter
        m_UpdateDepth += 1
        MyBase.ListViewItemSorter = Nothing
    End Sub

    Public Shadows Sub EndUpdate()
        ' Setting the sorter back makes the base control sort the list once, when the outermost
        ' update ends.
        If m_UpdateDepth > 0 Then m_UpdateDepth -= 1
        If m_UpdateDepth = 0 Then MyBase.ListViewItemSorter = m_IComparer
        MyBase.EndUpdate()
    End Sub
End Class
End Namespace
