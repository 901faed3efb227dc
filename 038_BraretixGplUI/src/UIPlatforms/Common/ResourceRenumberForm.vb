' Lets the user give new display numbers to a set of resources, grouped by resource type, in a
' selectable tree grid whose only editable column is the new number. SetResources fills a sorted
' row table and a number-to-index table before the form loads, and loading builds the toolbar and
' the rows. The toolbar actions either clear new numbers or fill them in sequence for the selected
' rows of each type, after asking for a start number. On validation, the entries become per-type
' maps from old index to new index, which are checked for duplicates, the manager's renumbering
' rules and relations. The caller can read the same maps through GetIndexMappingByResourceTypes.
' ExplicitMode changes the new-number cell from free text to a drop-down of numbers already in use
' for that type, so edits become swaps.
Option Strict On
Option Explicit On
Option Infer On

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Win.Forms
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model

Namespace UIPlatforms.Common

  Public Class ResourceRenumberForm
    Inherits GenericSelectionForm

#Region " Const ............................................................. "

    Private Const RenumberResourceTitle As String = "Renumber"
    Private Const ApplyActionKey As String = "Apply"
    Private Const ApplyActionText As String = "Apply"
    ''' <summary>
    ''' Key of the editable column; the same key finds that column for cell updates, edit mode, the
    ''' drop-down builder and value-change handling.
    ''' </summary>
    Private Const NewIndexColumnName As String = "newNumber"

#End Region


#Region " Local Classes ...................................................."

    ''' <summary>
    ''' One grid row: a resource with its current display number, its type's display name and the
    ''' pending new number typed or picked by the user. Number and NewNumber are strings because
    ''' they are bound straight to grid cells; callers convert them with CInt after checking
    ''' IsNumeric.
    ''' </summary>
    Private Class IndexItem
      Private m_Resource As ResourceUsageInfo
      Private m_Number As String
      Private m_NewNumber As String
      Private m_Type As String
      ''' <summary>
      ''' Holds the row's tree selection across RefreshList, which rebuilds every node.
      ''' </summary>
      Public Property Selected As Boolean

      Public ReadOnly Property Resource As ResourceUsageInfo
        Get
          Return m_Resource
        End Get
      End Property

      Public ReadOnly Property Number As String
        Get
          Return m_Number
        End Get
      End Property

      Public ReadOnly Property Type As String
        Get
          Return m_Type
        End Get
      End Property

      Public ReadOnly Property Name As String
        Get
          Return Resource.Name
        End Get
      End Property

      Public Property NewNumber As String
        Get
          Return m_NewNumber
        End Get
        Set(ByVal Value As String)
          ' Null becomes empty and spaces are trimmed, so an empty NewNumber always means no
          ' change and IsNumeric checks see no padding.
          m_NewNumber = If(String.IsNullOrEmpty(Value), String.Empty, Value.Trim)
        End Set
      End Property


      Public ReadOnly Property Description As String
        Get
          Return Resource.Description
        End Get
      End Property

      ''' <summary>
      ''' Empty means no change and is not an error; any other text that IsNumeric rejects, such as
      ''' "7a", marks the row invalid and fails validation.
      ''' </summary>
      Public ReadOnly Property IsInError As Boolean
        Get
          Return (Not String.IsNullOrEmpty(m_NewNumber) AndAlso Not IsNumeric(m_NewNumber))
        End Get
      End Property

      Public Sub New(ByVal resource As ResourceUsageInfo)
        m_Resource = resource
        m_Type = ResourceManager.GetResourceDisplayName(resource.GetType())
        ' SetResources records which Index sits behind this display number in m_NumberToIndex.
        m_Number = resource.GetIndexToDisplay().ToString()
        m_NewNumber = String.Empty
      End Sub


      Public Sub UpdateContent()
        ' The new number becomes current only when it is numeric, so an empty or invalid entry
        ' keeps the old number.
        m_Number = If(IsNumeric(m_NewNumber), m_NewNumber, m_Number)
      End Sub

    End Class
    ''' <summary>
    ''' Declared as flags, but GetMappingStatus registers a single value per entry and uses each
    ''' value as its own dictionary key.
    ''' </summary>
    <Flags()>
    Private Enum MappingStatus
      Closed = 0
      OpenToNewItem = 1
      OpenToExistingItem = 2
      ''' <summary>
      ''' Assigned when a resource that is the target of an ownership relation would move to a free
      ''' number; IsIndexMappingValid refuses it.
      ''' </summary>
      OpenToNewModule = 4
    End Enum

#End Region

#Region " Properties ......................................................."

    ''' <summary>
    ''' Every row, keyed by GetItemKey (type name plus zero-padded current number), so enumeration
    ''' groups rows by type name and orders them by number within a type.
    ''' </summary>
    Private m_Items As New SortedDictionary(Of String, IndexItem)
    ''' <summary>
    ''' The list shown in the grid; WithEvents lets its Inserted and Removed events add and remove
    ''' tree nodes.
    ''' </summary>
    Private WithEvents m_SelectableReferenceables As PowerList(Of IndexItem)

    Private WithEvents m_HelpProvider As New Braretix.Win.Forms.HelpProvider 'Help provider instance
    ''' <summary>
    ''' False: new numbers are typed freely and auto-numbering skips numbers already claimed. True:
    ''' new numbers are picked from the current numbers of the same type, so changes are swaps.
    ''' </summary>
    Public Property ExplicitMode As Boolean

#Region " Imp ISelectionObjectProvider "

    Private ReadOnly Property Items As SortedDictionary(Of String, IndexItem)
      Get
        Return m_Items
      End Get
    End Property

    Protected Overrides ReadOnly Property SelectableObjects As IList(Of Object)
      Get
        ' Wraps the typed list so the base form can read it as a list of objects.
        Return New GenericListElementInheritedTypeProxy(Of IndexItem, Object)(SelectableReferenceables)
      End Get
    End Property

    Private Property SelectableReferenceables As PowerList(Of IndexItem)
      Get
        ' Created on first use so loading and refreshing never meet a null list.
        If (m_SelectableReferenceables Is Nothing) Then
          m_SelectableReferenceables = New PowerList(Of IndexItem)
        End If
        Return m_SelectableReferenceables
      End Get
      Set(value As PowerList(Of IndexItem))
        m_SelectableReferenceables = value
      End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads or any action runs: display names, platform index limits,
    ''' relations and index-in-use checks all come from it.
    ''' </summary>
    Public Property ResourceManager As ResourceManager

#End Region

#End Region

#Region " construction ..................................................."

    ''' <summary>
    ''' Columns are defined here so they exist before Form_OnLoad fills the rows; multiple selection
    ''' lets the toolbar actions work on several rows at once.
    ''' </summary>
    Public Sub New()
      MyBase.Text = ResourceRenumberForm.RenumberResourceTitle
      InitializeColumns()
      MyBase.MultipleSelect = True
    End Sub

    Private Sub InitializeColumns()
      Dim columnDefinition As New ObjectSelectionColumnDefinition("name") With {.Text = "Name", .PreferedWidth = 140}
      columnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IndexItem), "Name"))
      ColumnDefinitions.Add(columnDefinition)

      columnDefinition = New ObjectSelectionColumnDefinition("description") With {.Text = "Description", .PreferedWidth = 100}
      columnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IndexItem), "Description"))
      ColumnDefinitions.Add(columnDefinition)

      columnDefinition = New ObjectSelectionColumnDefinition("type") With {.Text = "Type", .PreferedWidth = 100}
      columnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IndexItem), "Type"))
      ColumnDefinitions.Add(columnDefinition)

      columnDefinition = New ObjectSelectionColumnDefinition("number") With {.Text = "Current Number", .PreferedWidth = 120}
      columnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IndexItem), "Number"))
      ColumnDefinitions.Add(columnDefinition)

      columnDefinition = New ObjectSelectionColumnDefinition(NewIndexColumnName) With {.Text = "New Number", .PreferedWidth = 80}
      columnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IndexItem), "NewNumber"))
      ColumnDefinitions.Add(columnDefinition)
      ' Only the new-number column is registered as editable; the other four columns are read-only
      ' views of the item.
      AddEditableColumnKeys(NewIndexColumnName)
    End Sub

    ''' <summary>
    ''' Builds one toolbar button, places it on the toolbar keyed "Main" and registers the handler
    ''' in Actions under the tool's key.
    ''' </summary>
    Private Function CreateActionTool(ByVal name As String,
                                      ByVal displayName As String,
                                      ByVal toolTipText As String,
                                      ByVal imageName As String,
                                      ByVal address As Action) As ButtonTool
      Dim tool As New Infragistics.Win.UltraWinToolbars.ButtonTool(name)

      tool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage(imageName)
      tool.SharedProps.Caption = displayName
      tool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText

      Toolbars.Tools.Add(tool)
      Toolbars.Toolbars("Main").Tools.AddTool(name)

      Actions.Add(name, address)
      tool.SharedProps.ToolTipText = toolTipText

      Return tool
    End Function

    ''' <summary>
    ''' Shows the help button and opens the given keyword as a topic id inside the application's
    ''' help file.
    ''' </summary>
    Public Sub ConfigureHelp(ByVal helpKeywordTopicId As String)
      'Set the Help node
      m_HelpProvider.SetHelpKeyword(Me, helpKeywordTopicId)
      m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
      m_HelpProvider.ShowHelpOnHelpButtonClicked = True
      m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath() 'Namespace of the help document
      HelpButton = True
    End Sub

    ''' <summary>
    ''' Order matters: the tools exist before the toolbar is shown, and RefreshList creates the rows
    ''' before any node is put into edit mode. The first row's new-number cell then opens for typing
    ''' right away.
    ''' </summary>
    Protected Overrides Sub Form_OnLoad(sender As Object, e As EventArgs)
      MyBase.Form_OnLoad(sender, e)
      CreateActionTools()
      MyBase.Toolbars.Visible = True 'Display the toolbar
      MyBase.LabelSelectionCount.Visible = False 'Hide this element
      RefreshList()
      If (SelectableReferenceables.Count > 0) Then
        'set the default editor
        SetNodeOnEditMode(MyBase.GetObjectNode(SelectableReferenceables(0)))
      End If
    End Sub

    ''' <summary>
    ''' Distinct resource types among the selected rows, in order of first appearance; selected
    ''' objects that are not IndexItem are skipped.
    ''' </summary>
    Private Function GetSelectedResourceTypes() As List(Of Type)
      Dim result As New List(Of Type)
      Dim selectedItems As IEnumerable(Of Object) = MyBase.GetTreeSelectedObjects()
      For Each selectedObject As Object In selectedItems
        Dim resource As IndexItem = TryCast(selectedObject, IndexItem)
        If ((resource IsNot Nothing) AndAlso (Not result.Contains(resource.Resource.GetType()))) Then
          result.Add(resource.Resource.GetType())
        End If
      Next
      Return result
    End Function

    Private Sub CreateActionTools()
      CreateActionTool("AutoAssignNumberKey", "Set Number(s)", "Set new number(s) of selected item(s).", "AssignNumbers", AddressOf OnAssignNumbers)
      CreateActionTool("ClearNumberKey", "Clear Number(s)", "Clear new number(s) of selected item(s).", "ClearLarge", AddressOf OnClearNumbers)
    End Sub

    ''' <summary>
    ''' Commits any open cell edit first, so its value reaches the item before the number is
    ''' cleared. The cleared value is then pushed into each selected row's cell.
    ''' </summary>
    Private Sub OnClearNumbers()
      EndCellEditIfApplicable()
      Dim Selecteditems As IEnumerable(Of Object) = MyBase.GetTreeSelectedObjects()
      For Each element In Selecteditems
        DirectCast(element, IndexItem).NewNumber = String.Empty
        UpdateItemNode(DirectCast(element, IndexItem))
      Next
    End Sub

    ''' <summary>
    ''' For each selected type, only the selected rows of that type are numbered. All rows of the
    ''' type are passed along so the unselected rows' numbers are taken into account.
    ''' </summary>
    Private Sub OnAssignNumbers()
      EndCellEditIfApplicable()
      Dim types As List(Of Type) = GetSelectedResourceTypes()
      For Each t In types
        SetNumbersOnSingleResourceType(GetSingleTypeItems(t))
      Next
    End Sub

    ''' <summary>
    ''' Reaches the tree control through the first row's node, ends an open edit without cancelling
    ''' it and clears the active cell. DoEvents lets the resulting value-changed handling update the
    ''' item before the caller reads new numbers.
    ''' </summary>
    Private Sub EndCellEditIfApplicable()

      Dim node As UltraTreeNode = Me.GetObjectNode(Me.Items.Values(0))
      If ((Not node Is Nothing) AndAlso (Not node.Control.ActiveCell Is Nothing)) Then
        If (node.Control.ActiveCell.IsInEditMode) Then
          node.Control.ActiveCell.EndEdit(False)
          Application.DoEvents()
        End If
        node.Control.ActiveCell = Nothing
        Application.DoEvents()
      End If
    End Sub

    ''' <summary>
    ''' Selected rows of one type, ordered by current number, which is the order auto-numbering
    ''' fills them in. Two rows with the same current number would keep only the later one.
    ''' </summary>
    Private Function GetSelectedItemsByType(ByVal type As Type) As List(Of IndexItem)
      Dim selecteditems As SortedDictionary(Of Integer, IndexItem) = New SortedDictionary(Of Integer, IndexItem)
      For Each obj In Me.GetTreeSelectedObjects()
        Dim element As IndexItem = DirectCast(obj, IndexItem)
        If (element.Resource.GetType() Is type) Then
          selecteditems(CInt(element.Number)) = DirectCast(obj, IndexItem)
        End If
      Next
      Return selecteditems.Values.ToList
    End Function

    ''' <summary>
    ''' Example with ExplicitMode off, platform indexes 0..9 and an unselected row of the type
    ''' already set to new number 3: the range is 1..10 and 3 is excluded. If the user enters 2,
    ''' three selected rows get 2, 4 and 5. A value past the maximum leaves the row's new number
    ''' empty.
    ''' </summary>
    Private Sub SetNumbersOnSingleResourceType(ByVal items As List(Of IndexItem))
      If ((items Is Nothing) OrElse (items.Count = 0)) Then
        Return
      End If
      Dim type As Type = items(0).Resource.GetType
      Dim selectedItems = GetSelectedItemsByType(type)
      Dim minnumber As Integer
      Dim maxnumber As Integer
      ' In explicit mode the list holds the current numbers not claimed by unselected rows, and
      ' GetNextNewValue steps to the next number in it. The selected rows therefore take those
      ' free current numbers upwards from the start number.
      Dim excludedvalues As List(Of Integer) = GetSingleTypeReferenceValues(selectedItems, items, minnumber, maxnumber, Not Me.ExplicitMode)
      Dim startnumber As Integer = 1
      Dim currenttitle As String = String.Format("Enter Number Value for {0}", ResourceManager.GetResourceDisplayName(type))
      ' False means the user cancelled, and every row is left unchanged.
      If (GetStartNumber(currenttitle, "Start number:", excludedvalues, GetBaseValue(selectedItems), minnumber, maxnumber, Not Me.ExplicitMode, startnumber)) Then
        ' Stepped back by one because GetNextNewValue starts at the value after the one passed, so
        ' the entered number itself is the first candidate.
        startnumber = startnumber - 1
        For Each element In selectedItems
          startnumber = GetNextNewValue(startnumber, excludedvalues, maxnumber, Not Me.ExplicitMode)
          ' Numbers outside 1..maxnumber become empty rather than being clamped.
          element.NewNumber = CStr(If((startnumber > 0 And startnumber <= maxnumber), CObj(startnumber), String.Empty))
          UpdateItemNode(element)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Pushes an item's new number into its grid cell. In explicit mode the cell's combo list is
    ''' cut down to that one value and selected; CreateCellComboDropDownList rebuilds the full list
    ''' whenever the cell enters edit mode.
    ''' </summary>
    Private Sub UpdateItemNode(ByVal item As IndexItem)
      Dim node As UltraTreeNode = GetObjectNode(item)
      Dim column = MyBase.GetColumn(NewIndexColumnName)
      If (Me.ExplicitMode) Then
        Dim listcomboitem As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem(item.NewNumber, item.NewNumber)
        With CType(node.Cells.Item(column).EditorComponent, Infragistics.Win.UltraWinEditors.UltraComboEditor)
          .ValueList.ValueListItems.Clear()
          .ValueList.ValueListItems.Add(listcomboitem)
        End With
        node.Cells.Item(column).Value = listcomboitem
      Else
        node.Cells.Item(column).Value = item.NewNumber
      End If
    End Sub

    ''' <summary>
    ''' With isListOfValuesExcluded False (explicit mode) a picker limited to referenceValues is
    ''' shown, and result is set only on OK. With True the user is asked for any integer in
    ''' minNumber..maxNumber, with defaultValue preset.
    ''' </summary>
    Private Function GetStartNumber(ByVal title As String,
                                    ByVal inputName As String,
                                    ByVal referenceValues As List(Of Integer),
                                    ByVal defaultValue As Integer,
                                    ByVal minNumber As Integer,
                                    ByVal maxNumber As Integer,
                                    ByVal isListOfValuesExcluded As Boolean,
                                    ByRef result As Integer) As Boolean
      If (Not isListOfValuesExcluded) Then
        Using dialog As New InputDialog

          dialog.Text = title
          dialog.lblInput.Text = inputName
          dialog.Values = referenceValues.ToArray()
          If (dialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            result = dialog.Value
            Return True
          Else
            Return False
          End If
        End Using
      Else
        Return Braretix.Win.Forms.InputDialog.GetData(Of Integer)(title, inputName, minNumber, maxNumber, result, defaultValue, False)
      End If
    End Function

    ''' <summary>
    ''' Returns the first number after currentvalue that is outside referenceValues (exclude mode)
    ''' or inside it (include mode), stopping once it passes bound; callers must treat a result
    ''' above bound as no number left. For example, 2 with excluded {3,4} gives 5, and 3 with
    ''' included {3,7} gives 7.
    ''' </summary>
    Private Function GetNextNewValue(ByVal currentvalue As Integer, ByVal referenceValues As List(Of Integer), ByVal bound As Integer, ByVal isValuesExcluded As Boolean) As Integer
      Dim number As Integer = currentvalue + 1
      If (isValuesExcluded) Then
        While (referenceValues.Contains(number))
          number += 1
          If (number > bound) Then Exit While
        End While
      Else
        While (Not referenceValues.Contains(number))
          number += 1
          If (number > bound) Then Exit While
        End While
      End If
      Return number
    End Function

    ''' <summary>
    ''' All rows of one type, ordered by resource Index.
    ''' </summary>
    Private Function GetSingleTypeItems(ByVal type As Type) As List(Of IndexItem)
      Dim items As SortedDictionary(Of Integer, IndexItem) = New SortedDictionary(Of Integer, IndexItem)
      For Each element As IndexItem In Me.Items.Values
        If (element.Resource.GetType() Is type) Then
          items(element.Resource.Index) = element
        End If
      Next
      Return items.Values.ToList()
    End Function

    ''' <summary>
    ''' New numbers already claimed by the type's unselected rows, so auto-numbering does not hand
    ''' them out again; empty or non-numeric entries are ignored.
    ''' </summary>
    Private Function GetExcludedValues(ByVal selectedItems As List(Of IndexItem), ByVal items As List(Of IndexItem)) As List(Of Integer)
      Dim excludedValues As New List(Of Integer)
      For Each element As IndexItem In items
        If ((Not selectedItems.Contains(element)) AndAlso IsNumeric(element.NewNumber)) Then excludedValues.Add(CInt(element.NewNumber))
      Next
      Return excludedValues
    End Function

    ''' <summary>
    ''' Default start number offered in non-explicit mode: the platform's minimum index for the type
    ''' plus one. In explicit mode it is the smallest selected index plus one.
    ''' </summary>
    Private Function GetBaseValue(ByVal selectedItems As List(Of IndexItem)) As Integer
      Dim minvalue As Integer
      Dim result As Integer
      If (selectedItems Is Nothing OrElse selectedItems.Count = 0) Then Return 0
      If (Not Me.ExplicitMode) Then
        result = (Me.ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(selectedItems(0).Resource.GetType()) + 1)
      Else
        minvalue = Integer.MaxValue
        For Each element As IndexItem In selectedItems
          minvalue = Math.Min(minvalue, element.Resource.Index)
        Next
        result = minvalue + 1
      End If
      Return result
    End Function

    ''' <summary>
    ''' In exclude mode (ExplicitMode off) the range comes from the platform's index limits plus
    ''' one, and the list holds the numbers to skip. In include mode the list holds the type's
    ''' current numbers not claimed by unselected rows, and min and max span that list. With no such
    ''' numbers, min stays Integer.MaxValue and max stays Integer.MinValue.
    ''' </summary>
    Private Function GetSingleTypeReferenceValues(ByVal selecteditems As List(Of IndexItem),
                                             ByVal items As List(Of IndexItem),
                                             ByRef minNumber As Integer,
                                             ByRef maxNumber As Integer,
                                             ByVal isValuesExcluded As Boolean) As List(Of Integer)
      Dim excludedNumbers As List(Of Integer) = GetExcludedValues(selecteditems, items)
      Dim includedNumbers As New List(Of Integer)
      If (Not isValuesExcluded) Then
        maxNumber = Integer.MinValue
        minNumber = Integer.MaxValue
        For Each element As IndexItem In items
          If (Not excludedNumbers.Contains(CInt(element.Number))) Then
            includedNumbers.Add(CInt(element.Number))
            maxNumber = Math.Max(maxNumber, CInt(element.Number))
            minNumber = Math.Min(minNumber, CInt(element.Number))
          End If
        Next
      Else
        minNumber = ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(items(0).Resource.GetType()) + 1
        maxNumber = ResourceManager.Project.DevicePlatform.GetResourceMaximumIndex(items(0).Resource.GetType()) + 1
        ' The claimed numbers are returned as they are, as the numbers to skip.
        includedNumbers = excludedNumbers
      End If
      Return includedNumbers
    End Function

    ''' <summary>
    ''' Records each row's tree selection before clearing the list. The list's Removed and Inserted
    ''' events then drop and rebuild every node, and Add restores the saved selection.
    ''' </summary>
    Private Sub RefreshList()
      If (SelectableReferenceables.Count > 0) Then
        For Each element As IndexItem In Items.Values
          Dim node As UltraTreeNode = GetObjectNode(element)
          element.Selected = ((Not node Is Nothing) AndAlso node.Selected)
        Next
      End If
      SelectableReferenceables.Clear()
      For Each element As IndexItem In Items.Values
        SelectableReferenceables.Add(element)
      Next
      InitializeCellEditMode()
    End Sub
    ''' <summary>
    ''' In explicit mode every row gets its own drop-down-list combo holding only its current new
    ''' number, so cells can differ; the column's editor is reassigned on each pass.
    ''' </summary>
    Private Sub InitializeCellEditMode()
      Dim column = MyBase.GetColumn(NewIndexColumnName)
      column.AllowCellEdit = AllowCellEdit.CellEditUsingEditor
      If (Me.ExplicitMode) Then
        For Each element As IndexItem In Items.Values
          Dim combo As New Infragistics.Win.UltraWinEditors.UltraComboEditor
          combo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
          combo.ValueList = New Infragistics.Win.ValueList()
          column.EditorComponent = combo

          Dim node As UltraTreeNode = GetObjectNode(element)
          node.Cells.Item(column).AllowEdit = AllowCellEdit.CellEditUsingEditor
          node.Cells.Item(column).EditorComponent = combo
          combo.ValueList.ValueListItems.Add(element.NewNumber, element.NewNumber)
          node.Cells(column).Value = combo.ValueList.ValueListItems(0)
        Next
      End If
    End Sub

    ''' <summary>
    ''' For each type, maps each resource's current Index to its target index: the index behind the
    ''' new number when one is set, otherwise the index behind the current number. Targets come from
    ''' GetIndexFromNumber, so choosing another row's current number yields that row's index.
    ''' </summary>
    Public Function GetIndexMappingByResourceTypes() As Dictionary(Of Type, Dictionary(Of Integer, Integer))
      Dim result As New Dictionary(Of Type, Dictionary(Of Integer, Integer))
      For Each item As IndexItem In m_Items.Values
        If (Not result.ContainsKey(item.Resource.GetType())) Then result.Item(item.Resource.GetType()) = New Dictionary(Of Integer, Integer)
        If (IsNumeric(item.NewNumber)) Then
          result.Item(item.Resource.GetType())(item.Resource.Index) = GetIndexFromNumber(item.Resource, CInt(item.NewNumber))
        Else
          result.Item(item.Resource.GetType())(item.Resource.Index) = GetIndexFromNumber(item.Resource, CInt(item.Number))
        End If
      Next
      Return result
    End Function
    ''' <summary>
    ''' Keyed like m_Items; maps a type and display number to the Index of the resource that held
    ''' that number when SetResources ran.
    ''' </summary>
    Private m_NumberToIndex As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Example: if a resource of type T with Index 4 was shown as number 5, number 5 of T resolves
    ''' to 4. A number that no resource held, such as 8, falls back to 8 - 1 = 7.
    ''' </summary>
    Private Function GetIndexFromNumber(resource As ResourceUsageInfo, newNumber As Integer) As Integer
      Dim key As String = GetItemKey(resource.GetType.Name, newNumber)
      If (m_NumberToIndex.ContainsKey(key)) Then
        Return m_NumberToIndex(key)
      Else
        Return newNumber - 1
      End If
    End Function


#Region " Event Handlers ..................................................."

    ''' <summary>
    ''' List changes drive the tree nodes, so the grid mirrors SelectableReferenceables.
    ''' </summary>
    Private Sub OnDeviceInfoInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IndexItem)) Handles m_SelectableReferenceables.Inserted
      Add(e.Element)
    End Sub

    Private Sub OnDeviceInfoRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IndexItem)) Handles m_SelectableReferenceables.Removed
      Remove(e.Element)
    End Sub

    ''' <summary>
    ''' Re-posts itself to the form's thread when called from another thread, so node changes happen
    ''' only on the form's thread.
    ''' </summary>
    Private Sub Remove(ByVal referenceable As IndexItem)
      If (InvokeRequired) Then
        BeginInvoke(New Action(Of Object)(Sub(d)
                                       Remove(CType(d, IndexItem))
                                     End Sub), referenceable)
      Else
        MyBase.RemoveObjectNode(referenceable)
      End If
    End Sub

    Private Sub Add(ByVal item As IndexItem)
      If (InvokeRequired) Then
        BeginInvoke(New Action(Of Object)(Sub(d)
                                       Add(CType(d, IndexItem))
                                     End Sub), item)
      Else
        ' Items the base form rejects as selectable get no node. Tag links each node back to its
        ' item for value changes and for the drop-down builder.
        If (Not MyBase.IsObjectSelectable(item)) Then Return
        Dim node = MyBase.InsertObjectNode(item)
        node.Tag = item
        node.Selected = item.Selected
      End If
    End Sub

    ''' <summary>
    ''' Copies edits of the new-number cell into the item through Tag; the setter trims the text and
    ''' turns null into empty. Other columns are ignored, and no base handling runs.
    ''' </summary>
    Protected Overrides Sub OnCellValueChanged(sender As Object, e As CellValueChangedEventArgs)
      If (e.Column.Key = NewIndexColumnName) Then
        CType(e.Node.Tag, IndexItem).NewNumber = CStr(e.CurrentValue)
      End If
    End Sub

#End Region

    ''' <summary>
    ''' Must run before the form loads. A later resource with the same type name and display number
    ''' replaces the earlier one in both tables.
    ''' </summary>
    Public Sub SetResources(values As List(Of ResourceUsageInfo))
      For Each element As ResourceUsageInfo In values
        Dim insertedElement As IndexItem = New IndexItem(element)
        Dim key As String = GetItemKey(element.GetType.Name, CInt(insertedElement.Number))
        m_Items(key) = insertedElement
        m_NumberToIndex(key) = element.Index
      Next
    End Sub

    ''' <summary>
    ''' Pads the number to ten digits so string order matches numeric order. For example, type "Foo"
    ''' and 12 give "Foo.0000000012", which sorts before "Foo.0000000100".
    ''' </summary>
    Private Function GetItemKey(ByVal typeName As String, ByVal number As Integer) As String
      Return String.Format("{0}.{1:0000000000}", typeName, number)
    End Function

    ''' <summary>
    ''' Base checks come first; the renumbering checks can show dialogs, so they run only when the
    ''' base accepts.
    ''' </summary>
    Protected Overrides Function IsDataValid() As Boolean
      If (Not MyBase.IsDataValid()) Then Return False
      Return IsIndexMappingValid()
    End Function

    ''' <summary>
    ''' Any failure is thrown inside the Try, reported in one stop message box and returned as
    ''' False; only the overwrite question returns False without an exception. Checks run in this
    ''' order: non-numeric entries, then per type the duplicate targets and the manager's
    ''' renumbering check, then moves onto free or used numbers.
    ''' </summary>
    Private Function IsIndexMappingValid() As Boolean
      Dim mapping As Dictionary(Of Type, Dictionary(Of Integer, Integer)) = GetIndexMappingByResourceTypes()
      Dim resourcesByType As New Dictionary(Of Type, List(Of ResourceUsageInfo))
      Try
        'Checking for error
        For Each item As IndexItem In Items.Values
          ' A single non-numeric new number fails the whole form.
          If (item.IsInError) Then Throw New InvalidCastException("The new number must be a number")
          If (Not resourcesByType.ContainsKey(item.Resource.GetType)) Then resourcesByType(item.Resource.GetType) = New List(Of ResourceUsageInfo)
          resourcesByType(item.Resource.GetType).Add(item.Resource)
        Next

        For Each Type As Type In mapping.Keys
          'Unique Mapping Validation
          MappingUniquenessValidation(Type, mapping(Type))

          'Gap Validation
          Dim resourceCollection As New ResourceRenumberInfoColllection(New ResourceRenumberInfo() {})
          Dim resourceToIndex As Dictionary(Of Integer, Integer) = mapping(Type)
          ' Every resource of the type must appear in the mapping under its current Index.
          For Each resource In resourcesByType(Type)
            If (Not resourceToIndex.ContainsKey(resource.Index)) Then Throw New KeyNotFoundException(String.Format("the resource '{0}' is not found in index mapping!", resource.GetDefaultNameToDisplay))
            ' The target index is turned back into a number by adding one.
            resourceCollection.Add(New ResourceRenumberInfo(resource, resourceToIndex(resource.Index) + 1))
          Next
          ' The first row's resource supplies the manager; any exception it throws lands in the
          ' Catch below.
          Items(Items.Keys(0)).Resource.ResourceManager.ValidateResourcesRenumbering(resourceCollection)
        Next

        Dim statusMapping As Dictionary(Of MappingStatus, Dictionary(Of Type, List(Of Integer))) = GetMappingStatus(mapping)

        ' Moving an owned resource to a free number is refused outright. Moving onto a number used
        ' outside this list only needs the user's consent, because that resource's configuration
        ' is lost.
        If (statusMapping.ContainsKey(MappingStatus.OpenToNewModule)) Then
          Dim singular As Boolean = statusMapping(MappingStatus.OpenToNewModule).Count = 1
          Throw New Exception(String.Format("The following resource number{2} can only be swaped between existing resources:{0}{0}{1}",
                                            Environment.NewLine,
                                            GetResourceDisplayNames(statusMapping(MappingStatus.OpenToNewModule)),
                                            If(singular, "", "s")))

        ElseIf (statusMapping.ContainsKey(MappingStatus.OpenToExistingItem) AndAlso (statusMapping(MappingStatus.OpenToExistingItem).Count > 0)) Then
          Dim singular As Boolean = statusMapping(MappingStatus.OpenToExistingItem).Count = 1
          Dim by As String = If(singular, String.Empty, "s")
          Dim do_ As String = If(singular, "is", "are")
          Dim es As String = If(singular, "its", "their")
          ' Answering No fails validation, so the form stays open.
          If (MessageBox.Show(String.Format("The new number{2} that {3} being requested {3} already in use:{0}{0}{1}{0}{0}{4} configuration will be lost, would you like to continue?",
                                            Environment.NewLine,
                                            GetResourceDisplayNames(statusMapping(MappingStatus.OpenToExistingItem)),
                                            by, do_, es),
                                            ApplicationInformation.ApplicationName,
                                            MessageBoxButtons.YesNo,
                                            MessageBoxIcon.Information) = Windows.Forms.DialogResult.No) Then Return False
        End If
      Catch ex As Exception
        MessageBox.Show(ex.Message,
                        ApplicationInformation.ApplicationName,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Stop)
        Return False
      End Try
      Return True
    End Function


    ''' <summary>
    ''' Lists at most three types, each with at most ten numbers followed by "...", and appends
    ''' "..." when any further type follows. Indexes are shown as numbers by adding one, so indexes
    ''' 0 and 4 print as "1, 5".
    ''' </summary>
    Private Function GetResourceDisplayNames(ByVal status As Dictionary(Of Type, List(Of Integer))) As String
      Dim result As String = String.Empty
      Dim index As Integer = 0

      Dim numbers As New List(Of String)
      For Each element As KeyValuePair(Of Type, List(Of Integer)) In status
        If (index >= 3) Then
          result = String.Format("{0}{1}{2}", result, "...", Environment.NewLine)
          Exit For
        End If
        If (element.Value.Count > 0) Then
          For Each number In element.Value
            If (numbers.Count >= 10) Then
              numbers.Add("...")
              Exit For
            End If
            numbers.Add(CStr(number + 1))
          Next
          result = String.Format("{0}{1} {2};{3}", result, ResourceManager.GetResourceDisplayName(element.Key), String.Join(", ", numbers.ToArray()), Environment.NewLine)
          numbers.Clear()
          index += 1
        End If
      Next
      Return (result)
    End Function


    ''' <summary>
    ''' Display names of the given types, joined by semicolons.
    ''' </summary>
    Private Function GetResourceDisplayNames(ByVal types As List(Of Type)) As String
      Dim displayNames As New List(Of String)
      For Each type As Type In types
        displayNames.Add(ResourceManager.GetResourceDisplayName(type))
      Next
      Return String.Join(";", displayNames.ToArray())
    End Function

    ''' <summary>
    ''' A target index that is itself a key of the same type's mapping is a swap within the list and
    ''' gets no status. Otherwise the target is classed as held by another resource
    ''' (OpenToExistingItem), free while the moving resource is the ToResource of an ownership
    ''' relation (OpenToNewModule), or simply free (OpenToNewItem). For example, {4→7, 7→4}
    ''' registers nothing, while {4→9} with index 9 unused registers 9 as OpenToNewItem.
    ''' </summary>
    Private Function GetMappingStatus(resourceIndexMapping As Dictionary(Of Type, Dictionary(Of Integer, Integer))) As Dictionary(Of MappingStatus, Dictionary(Of Type, List(Of Integer)))
      Dim result As New Dictionary(Of MappingStatus, Dictionary(Of Type, List(Of Integer)))
      For Each type In resourceIndexMapping.Keys
        For Each resource In resourceIndexMapping(type)
          Dim index As Integer = resource.Value
          Dim containedByRelation As Boolean = Me.ResourceManager.Relations.Any(Function(relation) ((relation.ToResource.GetType Is type) AndAlso (relation.ToResource.Index = resource.Key AndAlso relation.IsOwnershipRelation)))
          If (Not (resourceIndexMapping(type).ContainsKey(index))) Then
            If (ResourceManager.IsResourceIndexUsed(type, index, True)) Then
              RegisterStatus(MappingStatus.OpenToExistingItem, type, index, result)
            Else
              RegisterStatus(If(containedByRelation, MappingStatus.OpenToNewModule, MappingStatus.OpenToNewItem), type, index, result)
            End If
          End If
        Next
      Next
      Return result
    End Function

    ''' <summary>
    ''' Adds an index under a status and a type, creating the inner containers on first use and
    ''' ignoring duplicates.
    ''' </summary>
    Private Sub RegisterStatus(ByVal item As MappingStatus,
                               ByVal type As Type,
                               ByVal index As Integer,
                               ByVal result As Dictionary(Of MappingStatus, Dictionary(Of Type, List(Of Integer))))

      If (Not result.ContainsKey(item)) Then result.Add(item, New Dictionary(Of Type, List(Of Integer)))
      If (Not result(item).ContainsKey(type)) Then result(item).Add(type, New List(Of Integer))
      If (Not result(item)(type).Contains(index)) Then result(item)(type).Add(index)
    End Sub


    ''' <summary>
    ''' Resources of all rows, in key order.
    ''' </summary>
    Private Function GetResources() As List(Of ResourceUsageInfo)
      Dim result As New List(Of ResourceUsageInfo)
      For Each element As IndexItem In Items.Values
        result.Add(element.Resource)
      Next
      Return result
    End Function


    ''' <summary>
    ''' Throws on the first target index claimed by two resources of the type; values maps each
    ''' target to the first old index that claimed it. Shown numbers come from the resource now at
    ''' that index when one exists, otherwise the index plus one. The message names the contested
    ''' target when the first claimant kept its own index, and the current resource's number
    ''' otherwise.
    ''' </summary>
    Private Sub MappingUniquenessValidation(ByVal resourceType As Type, ByVal mapping As Dictionary(Of Integer, Integer))
      Dim values As New Dictionary(Of Integer, Integer)
      Dim resourceTypeName As String = ResourceManager.GetResourceDisplayName(resourceType)
      For Each element In mapping
        If (values.ContainsKey(element.Value)) Then
          Dim mapFrom = element.Value + 1
          Dim mapTo = element.Key + 1
          If (ResourceManager.IsResourceIndexUsed(resourceType, element.Value, True)) Then
            mapFrom = ResourceManager.GetResourceInfo(resourceType, element.Value, True).GetIndexToDisplay
          End If

          If (ResourceManager.IsResourceIndexUsed(resourceType, element.Key, True)) Then
            mapTo = ResourceManager.GetResourceInfo(resourceType, element.Key, True).GetIndexToDisplay
          End If
          Throw New Exception(String.Format("More than one '{0}' cannot be assigned the same resource number '{1}'.", resourceTypeName, If(element.Value <> values(element.Value), mapTo, mapFrom)))
        End If
        values.Add(element.Value, element.Key)
      Next
    End Sub

#End Region

#Region " Overriden Methodes "


    ''' <summary>
    ''' Only selected nodes are opened for editing when the base form updates a node.
    ''' </summary>
    Protected Overrides Sub UpdateNode(node As UltraTreeNode)
      If (node.Selected) Then SetNodeOnEditMode(node)
    End Sub

    ''' <summary>
    ''' Opens the node's new-number cell for editing unless it already is; DoEvents lets the edit
    ''' begin before control returns.
    ''' </summary>
    Private Sub SetNodeOnEditMode(ByVal node As UltraTreeNode)
      MyBase.InitializeFocusOn = False
      Dim column = MyBase.GetColumn(NewIndexColumnName)
      Dim cell As UltraTreeNodeCell = node.Cells.Item(column)
      If (Not cell.IsInEditMode) Then
        cell.BeginEdit()
        Application.DoEvents()
      End If
    End Sub

    Protected Overrides Sub treeView_DoubleClick(sender As Object, e As EventArgs)
      ' Disable double-click action Disabling avoids conflict with the 'Apply action'.
    End Sub

    ''' <summary>
    ''' In explicit mode the drop-down is rebuilt each time the new-number cell opens, so it
    ''' reflects numbers picked in other rows since it was last built.
    ''' </summary>
    Protected Overrides Sub TreeView_BeforeCellEnterEditMode(sender As Object, e As Infragistics.Win.UltraWinTree.BeforeCellEnterEditModeEventArgs)
      MyBase.TreeView_BeforeCellEnterEditMode(sender, e)
      If (Me.ExplicitMode) Then
        If (e.Column.Key = NewIndexColumnName) Then
          CreateCellComboDropDownList(e)
        End If
      End If
    End Sub

    ''' <summary>
    ''' The drop-down offers a blank entry plus the current numbers of the row's type not already
    ''' taken as a new number of that type. The row's own new number is added back so its present
    ''' choice stays selectable.
    ''' Sorting by integer key puts the blank, under key 0, first.
    ''' </summary>
    Private Sub CreateCellComboDropDownList(ByVal e As Infragistics.Win.UltraWinTree.BeforeCellEnterEditModeEventArgs)
      Dim resource As IndexItem = CType(e.Node.Tag, IndexItem)
      If (resource Is Nothing) Then Return
      Dim typeItems As List(Of IndexItem) = GetSingleTypeItems(resource.Resource.GetType())
      Dim values As New List(Of String)(typeItems.Select(Function(i) i.Number))
      For Each element As IndexItem In typeItems
        If ((Not String.IsNullOrEmpty(element.NewNumber)) AndAlso (values.Contains(element.NewNumber))) Then values.Remove(element.NewNumber)
      Next
      Dim sortedValues As SortedDictionary(Of Integer, Infragistics.Win.ValueListItem) = New SortedDictionary(Of Integer, Infragistics.Win.ValueListItem)
      sortedValues.Add(0, New Infragistics.Win.ValueListItem("", ""))
      For Each value As String In values
        sortedValues.Add(CInt(value), New Infragistics.Win.ValueListItem(value, value))
      Next
      Dim listcomboitem As Infragistics.Win.ValueListItem = sortedValues(0)
      If (Not String.IsNullOrEmpty(resource.NewNumber)) Then
        listcomboitem = New Infragistics.Win.ValueListItem(resource.NewNumber, resource.NewNumber)
        sortedValues.Add(CInt(resource.NewNumber), listcomboitem)
      End If

      Dim valuelist As New Infragistics.Win.ValueList()
      valuelist.ValueListItems.AddRange(sortedValues.Values.ToArray())

      CType(e.Cell.EditorComponent, Infragistics.Win.UltraWinEditors.UltraComboEditor).ValueList = valuelist
      ' Preselects the row's current choice, or the blank entry when it has none.
      e.Cell.Value = listcomboitem
    End Sub

#End Region

  End Class

End Namespace
