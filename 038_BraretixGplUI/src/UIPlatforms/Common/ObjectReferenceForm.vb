Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration

Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Shared.Collections
Imports Braretix.Network.Win
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Common
''' <summary>
''' Lists resources that the analysis finds unreferenced, lets the user select them, and deletes the
''' chosen ones through toolbar actions.
''' </summary>
Public Class ObjectReferenceForm
    Inherits GenericSelectionForm

    ''' <summary>
    ''' constant string that represent the form title which can change when analyze mode change
    ''' </summary>
    Private Const DefaultFormTitle As String = "Unused Resources"

    ''' <summary>
    ''' constant string that represent the action key (not displayed) for the delete action
    ''' </summary>
    Private Const DeleteActionKey As String = "Delete"

    ''' <summary>
    ''' constant string that represent the action text for the delete action
    ''' </summary>
    Private Const DeleteActionText As String = "Delete"

    ''' <summary>
    ''' constant string that represent the action key (not displayed) for the refresh action
    ''' </summary>
    Private Const RefreshActionKey As String = "Reevaluate"

    ''' <summary>
    ''' constant string that represent the action text for the refresh action
    ''' </summary>
    Private Const RefreshActionText As String = "Re-evaluate"

    ''' <summary>
    ''' create a new instance of this dialog box
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Without an analyzer, Form_OnLoad creates neither the Delete nor the Re-evaluate tool.
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' create a new instance of this dialog box
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal referenceAnalyzer As ReferenceAnalyzer)
        MyBase.New()
        Me.m_ObjectReferenceAnalyzer = referenceAnalyzer
        Me.Text = DefaultFormTitle
        Me.ConfigureHelp("33")

        Me.InitializeColumns()
        Me.MultipleSelect = True
        Me.DisableOKButton = True
    End Sub

    ''' <summary>
    ''' initialize columns and column from ReferenceableInfo
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeColumns()

        ' create column definition : Number
        Dim numberColumn As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("number") With {.Text = "Number", .PreferedWidth = 250}
        ' The member name must match a property of ReferenceableInfo, since binding is by name
        ' rather than by a compiled reference.
        numberColumn.BindingInfos.Add( _
         New ObjectSelectionColumnMemberBindingInfo(GetType(ReferenceableInfo), "Number"))
        Me.ColumnDefinitions.Add(numberColumn)

        ' create column definition : Name
        Dim nameColumn As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("name") With {.Text = "Name", .PreferedWidth = 250}
        nameColumn.BindingInfos.Add( _
         New ObjectSelectionColumnMemberBindingInfo(GetType(ReferenceableInfo), "Name"))
        Me.ColumnDefinitions.Add(nameColumn)

        ' create column definition : Description
        Dim descriptionColumn As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("description") With {.Text = "Description", .PreferedWidth = 350}
        descriptionColumn.BindingInfos.Add( _
         New ObjectSelectionColumnMemberBindingInfo(GetType(ReferenceableInfo), "Description"))
        Me.ColumnDefinitions.Add(descriptionColumn)

    End Sub

    ''' <summary>
    ''' Create all actions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateActionTools()

        ' Create delete tool
        Me.CreateActionTool(DeleteActionKey, DeleteActionText, "Delete", AddressOf DeleteSelectedReferenceables)

        ' Create synchronize tool
        Me.CreateActionTool(RefreshActionKey, RefreshActionText, "Synchronize", AddressOf RefreshList)
    End Sub

    ''' <summary>
    ''' Create action tool
    ''' </summary>
    ''' <param name="name">action key</param>
    ''' <param name="displayName">displayed name</param>
    ''' <param name="imageName">image name</param>
    ''' <param name="address">handler of the action</param>
    ''' <returns>generated tool button</returns>
    ''' <remarks></remarks>
    Private Function CreateActionTool(ByVal name As String, ByVal displayName As String, ByVal imageName As String, ByVal address As System.Action) As ButtonTool

        ' The same key names the tool, places it on the "Main" toolbar and maps its handler in
        ' Actions, so all three must use the one name.
        Dim tool As New ButtonTool(name)
        tool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage(imageName)
        tool.SharedProps.Caption = displayName
        tool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText
        Me.Toolbars.Tools.Add(tool)
        Me.Toolbars.Toolbars("Main").Tools.AddTool(name)
        'add refresh in action
        Me.Actions.Add(name, address)
        Return tool
    End Function

    ''' <summary>
    ''' create the select all/none 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateSelectionButton()

        ' The graphics object is only used to measure the caption. The button height is added for
        ' the check glyph, so a 90 px caption with 23 px buttons gives a 113 px wide box.
        Using graph As System.Drawing.Graphics = Me.CreateGraphics()
            Me.m_SelectionCheckBox = New CheckBox
            Me.m_SelectionCheckBox.Text = "Select All/None"
            Me.m_SelectionCheckBox.Location = New Point(Me.ButtonAdd.Location.X, Me.ButtonOk.Location.Y)
            Me.m_SelectionCheckBox.Size = New Size(CInt(graph.MeasureString("Select All/None", Me.m_SelectionCheckBox.Font).Width + Me.ButtonAdd.Height), Me.ButtonAdd.Height)

            Me.BottomPanel.Controls.Add(Me.m_SelectionCheckBox)
        End Using

        'Add the total numbers of items near the checkbox.
        Me.m_TotalNumberOfItemsLabel = New Label
        Me.m_TotalNumberOfItemsLabel.Text = ""
        Me.m_TotalNumberOfItemsLabel.AutoSize = True
        ' The total label sits just right of the checkbox, and RefreshList later places
        ' LabelSelectionCount after it.
        Me.m_TotalNumberOfItemsLabel.Location = New Point(Me.m_SelectionCheckBox.Left + Me.m_SelectionCheckBox.Width, Me.LabelSelectionCount.Top)

        Me.BottomPanel.Controls.Add(Me.m_TotalNumberOfItemsLabel)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Analyzer used for research in object reference
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private WithEvents m_ObjectReferenceAnalyzer As ReferenceAnalyzer

    ''' <summary>
    ''' output of search :  all non referenced objects
    ''' </summary>
    ''' <remarks></remarks>

    Private m_AnalyzeOutput As ReferenceAnalysisResult

    ''' <summary>
    ''' List of all the objects represented by the usage info objects.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private WithEvents m_SelectableReferenceables As PowerList(Of ReferenceableInfo)

    ''' <summary>
    ''' all unreferenced objects
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectableReferenceables() As PowerList(Of ReferenceableInfo)
        Get
            ' Created on first read. Assigning a new list moves the Inserted and Removed handlers
            ' to it, because the field is WithEvents.
            If Me.m_SelectableReferenceables Is Nothing Then
                Me.m_SelectableReferenceables = New PowerList(Of ReferenceableInfo)
            End If
            Return Me.m_SelectableReferenceables
        End Get
        Set(ByVal Value As PowerList(Of ReferenceableInfo))
            Me.m_SelectableReferenceables = Value
        End Set
    End Property

    ''' <summary>
    ''' convert all selectable referenceable to object list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Protected Overrides ReadOnly Property SelectableObjects() As System.Collections.Generic.IList(Of Object)
        Get
            Return New GenericListElementInheritedTypeProxy(Of ReferenceableInfo, Object)(Me.SelectableReferenceables)
        End Get
    End Property

    ''' <summary>
    ''' checkbox for refresh select
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents m_SelectionCheckBox As CheckBox

    ''' <summary>
    ''' help provider
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents m_HelpProvider As New Global.Braretix.Win.Forms.HelpProvider()

#End Region 'Properties

    Private m_TotalNumberOfItemsLabel As Label

#Region "Methods"

    ''' <summary>
    ''' dispose of the object-reference list
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        ' dispose of analyzer
        Me.m_ObjectReferenceAnalyzer = Nothing

        ' The analyzer reference is dropped before the base disposal runs.
        MyBase.Dispose(disposing)

    End Sub

    ''' <summary>
    ''' ConfigureHelp
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ConfigureHelp(ByVal helpKeywordTopicId As String)
        Me.m_HelpProvider.SetHelpKeyword(Me, helpKeywordTopicId)
        Me.m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
        Me.m_HelpProvider.ShowHelpOnHelpButtonClicked = True
        ' Set the help file
        Me.m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' Windows Forms shows the help button only when the minimize and maximize boxes are
        ' hidden.
        Me.HelpButton = True
    End Sub

    ''' <summary>
    ''' on form load : initialize all and display data
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Form_OnLoad(ByVal sender As Object, ByVal e As System.EventArgs)

        ' persist data into form
        MyBase.Form_OnLoad(sender, e)

        ' initialize form and toolsbar state
        If Not Me.m_ObjectReferenceAnalyzer Is Nothing Then
            ' application create the object-reference list 
            Me.CreateActionTools()

            ' The toolbar is shown only when its actions exist.
            Me.Toolbars.Visible = True
        End If

        Me.MultipleSelect = True

        'Add the select/none checkbox, it was hidden.
        'The order of the calls is important.
        Me.CreateSelectionButton()

        Me.Text = DefaultFormTitle

        ' This must come after CreateSelectionButton, because RefreshList uses the checkbox and
        ' the total label that it creates.
        Me.RefreshList()

    End Sub

    ''' <summary>
    ''' refresh object-reference
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshList()
        ' The analyzer must be set, since both the query and the filtering of results read its
        ' SelectedReferenceables.
        If Me.m_ObjectReferenceAnalyzer Is Nothing Then
            Return
        End If
        Dim query As New ReferenceAnalysisQuery()
        query.Options = New ReferenceAnalysisOptions()
        query.Options.Scope = ReferenceAnalysisScope.Global
        ' An item counts as used if it is reached anywhere in the project by a direct reference,
        ' an alias or a child reference.
        query.Options.Criterias = ReferenceAnalysisCriterias.All
        query.Referenceables = Me.m_ObjectReferenceAnalyzer.SelectedReferenceables
        Me.m_AnalyzeOutput = Me.m_ObjectReferenceAnalyzer.Analyze(query)

        ' clear outputreference list and unreferenced object list
        Me.SelectableReferenceables.Clear()

        ' clear filter
        Me.FilterText.Clear()

        ' deselect check box
        Me.m_SelectionCheckBox.Checked = False

        ' Only user-defined items are listed, and each Add raises Inserted, which adds the tree
        ' node.
        For Each referenceable As ReferenceableInfo In ReferenceAnalysisResultHelper.GetUnreferenced(Me.m_AnalyzeOutput, ReferenceType.Explicit, Me.m_ObjectReferenceAnalyzer.SelectedReferenceables)
            Me.SelectableReferenceables.Add(referenceable)
        Next

        UpdateTotalNumberOfItems()

    End Sub

    ''' <summary>
    ''' Update the totals and reposition the labels.
    ''' </summary>
    Private Sub UpdateTotalNumberOfItems()
        Me.m_TotalNumberOfItemsLabel.Text = String.Format(" {0} items ", Me.SelectableReferenceables.Count)
        ' The total label autosizes to its text, so " 7 items " and " 1234 items " differ in
        ' width, and the selection count is moved to follow it.
        Me.LabelSelectionCount.Location = New Point(Me.m_TotalNumberOfItemsLabel.Left + Me.m_TotalNumberOfItemsLabel.Width, Me.m_TotalNumberOfItemsLabel.Top)
    End Sub

    ''' <summary>
    ''' delete selected referenceables and remove corresponding linked objects
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteSelectedReferenceables()

        ' The warning covers only GUID references. When none apply, deletion proceeds with no
        ' confirmation.
        Dim selecteditems As IList(Of Object) = Me.GetTreeSelectedObjects(False)
        ' create ConfirmMessage
        Dim stringList As String = Me.GetWarningMessage(selecteditems)

        ' display message only if there are text to display
        If Not String.IsNullOrEmpty(stringList) Then
            Dim result As DialogResult = MessageBox.Show(String.Format("{1}{0}{0}Are you sure you want to delete the selected resources?", Environment.NewLine, stringList), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)

            ' Both No and Cancel abandon the whole deletion.
            Select Case result
                Case DialogResult.Yes
                    ' Proceed to delete
                Case Else
                    Return
            End Select
        End If

        ' delete the object
        For Each info As ReferenceableInfo In selecteditems
            ' if object is a resource usage delete it
            If TypeOf info.Item Is ResourceUsageInfo Then
                ' delete object itself
                CType(info.Item, ResourceUsageInfo).Delete()

                ' if it was selected, deselect the deleted object.
                If m_ObjectReferenceAnalyzer.SelectedReferenceables.Contains(info.Item) Then
                    ' Keeps a later Re-evaluate from analyzing an object that no longer exists.
                    m_ObjectReferenceAnalyzer.SelectedReferenceables.Remove(info.Item)
                End If
            End If

            ' delete infos object (delete in adapted table)
            Me.SelectableReferenceables.Remove(info)

        Next

        UpdateTotalNumberOfItems()
    End Sub

    ''' <summary>
    ''' create a string which can be displayed with the list of element which can be use by plugin
    ''' </summary>
    ''' <param name="selecteditems"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetWarningMessage(ByVal selecteditems As IList(Of Object)) As String

        ' Both lists are built from the same selection, so the objects and the places that may use
        ' them line up in a single sentence.
        Dim referenceables As String = Me.GetReferenceInfoDescriptionString(selecteditems, ReferenceType.All, AddressOf GetReferenceableDescription)
        Dim referenceTypes As String = Me.GetReferenceInfoDescriptionString(selecteditems, ReferenceType.All, AddressOf GetReferenceTypeDescription)

        ' create ConfirmMessage
        ' display message only if there are text to display
        If Not String.IsNullOrEmpty(referenceables) Then
            ' {1} lists the objects and {2} names the users, for example "may be used by A, B
            ' and/or C".
            Return String.Format("The following objects may be used by {2} in the current project:{0}   {1}", Environment.NewLine, referenceables, referenceTypes)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Each description may hold several comma-separated parts. Empty parts and repeats are
    ''' dropped, and first-seen order is kept. With no parts at all, the result is an empty string.
    ''' </summary>
    Private Function GetReferenceInfoDescriptionString(ByVal selecteditems As IList(Of Object), ByVal typeOfReference As ReferenceType, ByVal action As Func(Of ReferenceableInfo, Model.Configuration.ResourceType, String)) As String
        Dim referencedBy As String = String.Empty
        Dim lines As New List(Of String)
        For Each element As Object In selecteditems
            Dim referenceable As ReferenceableInfo = TryCast(element, ReferenceableInfo)
            If referenceable IsNot Nothing Then
                For Each referenceableDescription As String In action(referenceable, typeOfReference).Split(","c)
                    If Not String.IsNullOrEmpty(referenceableDescription) AndAlso Not lines.Contains(referenceableDescription) Then
                        lines.Add(referenceableDescription)
                    End If
                Next
            End If
        Next
        referencedBy = String.Join(", ", lines.ToArray)
        ' For A, B and C the join is "A, B, C". The last comma then becomes " and/or", giving "A,
        ' B and/or C". A single item is left as it is.
        If lines.Count > 1 Then
            referencedBy = String.Format("{0} and/or{1}", referencedBy.Substring(0, referencedBy.LastIndexOf(",")), referencedBy.Substring(referencedBy.LastIndexOf(",") + 1))
        End If
        Return referencedBy
    End Function

    ''' <summary>
    ''' Obtains the description of the referenceable
    ''' </summary>
    ''' <param name="referenceable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetReferenceableDescription(ByVal referenceable As ReferenceableInfo, ByVal resourceType As Model.Configuration.ResourceType) As String
        Return referenceable.GetReferenceableDescription(resourceType)
    End Function

    ''' <summary>
    ''' Obtains the description of the reference type
    ''' </summary>
    ''' <param name="referenceable"></param>
    ''' <param name="resourceType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetReferenceTypeDescription(ByVal referenceable As ReferenceableInfo, ByVal resourceType As Model.Configuration.ResourceType) As String
        Return referenceable.GetReferenceTypeDescription(resourceType)
    End Function

#Region "listing"

    ''' <summary>
    ''' handle insertion of selectable reference
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnDeviceInfoInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ReferenceableInfo)) Handles m_SelectableReferenceables.Inserted
        ' Keeps the tree in step with the list while RefreshList adds items.
        Me.Add(e.Element)
    End Sub

    ''' <summary>
    ''' handle removing of selectable reference
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnDeviceInfoRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ReferenceableInfo)) Handles m_SelectableReferenceables.Removed
        Me.Remove(e.Element)
    End Sub

    ''' <summary>
    ''' add a selectable referenceable to the selection list
    ''' </summary>
    ''' <param name="referenceable"></param>
    ''' <remarks></remarks>
    Protected Sub Add(ByVal referenceable As ReferenceableInfo)
        ' check if called within the right thread
        If Me.InvokeRequired Then
            ' The call is queued on the UI thread and returns at once, so the node appears later.
            Me.BeginInvoke(New Action(Of Object)(
                Sub(d)
                    Me.Add(CType(d, ReferenceableInfo))
                End Sub), New Object() {referenceable})
            Exit Sub
        End If

        ' Items the base class rejects as not selectable get no node.
        If Me.IsObjectSelectable(referenceable) Then
            Me.InsertObjectNode(referenceable)
        End If
    End Sub

    ''' <summary>
    ''' remove match referenceable from the selection list
    ''' </summary>
    ''' <param name="referenceable"></param>
    ''' <remarks></remarks>
    Protected Sub Remove(ByVal referenceable As ReferenceableInfo)
        ' check if called within the right thread
        If Me.InvokeRequired Then
            ' Queued on the UI thread, as in Add.
            Me.BeginInvoke(New Action(Of Object)(
                Sub(d)
                    Me.Remove(CType(d, ReferenceableInfo))
                End Sub), New Object() {referenceable})
            Exit Sub
        End If

        Me.RemoveObjectNode(referenceable)
    End Sub

#End Region 'listing

#End Region 'Methods

#Region "Events Handlers"

    ''' <summary>
    ''' refresh selection if select all/none checked is false
    ''' </summary>
    ''' <param name="selecting"></param>
    ''' <remarks></remarks>
    Private Sub RefreshSelection(ByVal selecting As Boolean)

        If selecting Then
            ' Selects every listed object, including any that were not given a node.
            Me.SetTreeSelectedObjects(Me.SelectableObjects.ToArray)
        Else
            Me.SetTreeSelectedObjects(New Object() {})
        End If
    End Sub

    ''' <summary>
    ''' Select/none is checked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SelectionCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SelectionCheckBox.CheckedChanged
        ' CheckedChanged fires only on a real change, so when RefreshList unchecks the box, the
        ' tree selection is cleared only if the box was checked.
        Me.RefreshSelection(Me.m_SelectionCheckBox.Checked)
    End Sub

#End Region 'Events Handlers
End Class
End Namespace
