' Presents the variable configuration (a variable manager, its groups, plain variables and live
' variables) as nodes of the object tree and handles editing them there. A node is built, then
' Initialize is called, which sets its actions, its rename and remove flags, and its icon; every
' child node is built the same way and gets the same live variable type. The add handlers put a
' new component into Collection and then select the node that appears for it. Other parts ask
' before deleting bound items, sort groups ahead of variables, and move groups to and from .gvx
' files through VariableComponentInfoHolder inside a tree batch update.
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Win.Runtime
Imports Braretix.Shared.Validation
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Serialization
Imports Braretix.Network.Win.MainContainer
Imports Braretix.Network.Win.Tooling

Namespace UIPlatforms.Common.Configuration.ObjectTree

''' <summary>
''' The tree orders this node's children through the Comparison property further down, which hands
''' back the overridable CompareDisplayableObjects.
''' </summary>
Public Class DisplayableVariableTreeContainer
    Inherits DisplayableTreeNodeContainer(Of IVariableComponent)
    Implements IDisplayableObjectSortComparisonProvider

    ''' <summary>
    ''' Backing field for Image. It stays Nothing until Initialize runs, and OnObjectPropertyChanged
    ''' sets it again when a group's BindingEnabled changes.
    ''' </summary>
    Private m_Image As Image

    ''' <summary>
    ''' The image the container sets from its variable component.
    ''' </summary>
    Public Overrides Property Image As Image
        Get
            Return m_Image
        End Get
        Set(value As Image)
            m_Image = value
        End Set
    End Property

    ''' <summary>
    ''' The type that "Add Live" creates. It is passed unchanged to every child container, so groups
    ''' at any depth create the same live variable type. It must have a public parameterless
    ''' constructor and must be a Variable for OnAddLiveVariable to work.
    ''' </summary>
    Private m_LiveVariableType As Type

    Public Sub New(ByVal parent As IDisplayableObject, ByVal treeNodeContainer As ITreeNodeContainer(Of IVariableComponent), ByVal displayName As String, ByVal liveVariableType As Type)
        MyBase.New(parent, treeNodeContainer, displayName)
        m_LiveVariableType = liveVariableType

        ' Only group nodes register BindingEnabled. OnObjectPropertyChanged matches the same
        ' property to switch the group's icon.
        If TypeOf Me.TreeNodeContainer Is VariableGroup Then
            RefreshTriggerProperties.Add(DirectCast(Me.TreeNodeContainer, VariableGroup).BindingEnabled)
        End If
    End Sub

    Public Overrides Sub Initialize()
        MyBase.Initialize()

        ' The base add and clear support is turned off because new elements come only through the
        ' actions inserted below.
        Me.SupportsElementAdd = False
        Me.SupportsElementClear = False

        ' Only manager and group nodes get these actions. They take indexes 0 to 4, ahead of any
        ' actions the base Initialize already put in Actions.
        If TypeOf TreeNodeContainer Is VariableManager OrElse TypeOf TreeNodeContainer Is VariableGroup Then
            Actions.Insert(0, New DisplayableObjectAction("AddVariable", "Add", ResourceImageManager.GetResourceImage("AddVariable"), AddressOf OnAddVariable))
            Actions.Insert(1, New DisplayableObjectAction("AddLiveVariable", "Add Live", ResourceImageManager.GetResourceImage("AddLiveVariable"), AddressOf OnAddLiveVariable))
            Actions.Insert(2, New DisplayableObjectAction("AddVariableGroup", "Add Group", ResourceImageManager.GetResourceImage("AddFolder"), AddressOf OnAddVariableGroup) With {.BeginGroup = True})

            Actions.Insert(3, New DisplayableObjectAction("ImportVariableGroupFromFile", "Import From File...", ResourceImageManager.GetResourceImage("ImportFromFile"), AddressOf OnImportVariableGroupFromFile) With {.BeginGroup = True})
            Actions.Insert(4, New DisplayableObjectAction("ExportVariableGroupToFile", "Export To File...", ResourceImageManager.GetResourceImage("ExportToFile"), AddressOf OnExportVariableGroupToFile))
            ' Actions that came from the base now start at index 5. The first of them opens a new
            ' group so it is set apart from "Export To File...". For example, if the base added 2
            ' actions, Count is 7 and Actions(5) gets BeginGroup.
            If Actions.Count > 5 Then
                Actions(5).BeginGroup = True
            End If
        End If

        ' Groups, live variables and plain variables can be renamed and removed. The manager is
        ' the root and can be neither. Any other type keeps the base defaults.
        If TypeOf TreeNodeContainer Is VariableGroup Then
            AllowRename = True
            SupportsRemove = True
        ElseIf TypeOf TreeNodeContainer Is ILiveVariable Then
            AllowRename = True
            SupportsRemove = True
        ElseIf TypeOf TreeNodeContainer Is Variable Then
            AllowRename = True
            SupportsRemove = True
        ElseIf TypeOf TreeNodeContainer Is VariableManager Then
            AllowRename = False
            SupportsRemove = False
        End If

        If TypeOf TreeNodeContainer Is IVariableComponent Then
            ' GetVariableComponentImage returns Nothing for a component type it does not know, and
            ' the node then has no image. The Folder image is used only when the container is not
            ' an IVariableComponent at all.
            m_Image = DisplayableVariableTreeContainer.GetVariableComponentImage(DirectCast(TreeNodeContainer, IVariableComponent))
        Else
            m_Image = ResourceImageManager.GetResourceImage("Folder")
        End If
    End Sub

    Protected Overrides Sub AddCollectionElementToDisplayableObjects(ByVal element As IVariableComponent)
        ' The child gets no display name and the same live variable type. It is initialized before
        ' it is added, so its actions, flags and image are ready when it shows up.
        Dim newTreeContainer As DisplayableVariableTreeContainer = New DisplayableVariableTreeContainer(Me, element, Nothing, m_LiveVariableType)
        newTreeContainer.Initialize()
        DisplayableObjects.Add(newTreeContainer)
    End Sub

    Private Sub OnAddVariable(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        ' The count taken before the add lets selection happen only when Collection.Add really
        ' produced a new displayable object, which is taken to be the last one.
        Dim oldCount As Integer = DisplayableObjects.Count

        Dim newVariable As Variable = New SimpleVariable
        Collection.Add(newVariable)

        If DisplayableObjects.Count > oldCount Then
            TreeManager.RequestSelection(DisplayableObjects(DisplayableObjects.Count - 1))
        End If
    End Sub

    Private Sub OnAddLiveVariable(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Dim oldCount As Integer = DisplayableObjects.Count

        ' Activator.CreateInstance returns Object, so the result is converted to Variable at run
        ' time. A type without a parameterless constructor, or one that is not a Variable, makes
        ' this call fail.
        Dim newVariable As Variable = Activator.CreateInstance(m_LiveVariableType)
        Collection.Add(newVariable)

        If DisplayableObjects.Count > oldCount Then
            TreeManager.RequestSelection(DisplayableObjects(DisplayableObjects.Count - 1))
        End If
    End Sub

    Private Sub OnAddVariableGroup(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        Dim oldCount As Integer = DisplayableObjects.Count

        Dim newGroup As VariableGroup = New VariableGroup

        Collection.Add(newGroup)

        If DisplayableObjects.Count > oldCount Then
            TreeManager.RequestSelection(DisplayableObjects(DisplayableObjects.Count - 1))
        End If
    End Sub

    Private Sub OnImportVariableGroupFromFile(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        ' The handler works on the node the action was invoked for (obj), not necessarily Me.
        ' Nodes that are not variable containers are ignored.
        If obj IsNot Nothing AndAlso TypeOf obj Is DisplayableVariableTreeContainer Then
            ImportVariableGroupFromFile(DirectCast(obj, DisplayableVariableTreeContainer))
        End If
    End Sub

    Private Sub OnExportVariableGroupToFile(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        If obj IsNot Nothing AndAlso TypeOf obj Is DisplayableVariableTreeContainer Then
            ExportVariableGroupToFile(DirectCast(obj, DisplayableVariableTreeContainer))
        End If
    End Sub

    Protected Overrides Sub OnObjectPropertyChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Only a change to a group's BindingEnabled matters here: the icon switches between
        ' BindableVariableGroup and Folder. It is updated before the base handling runs.
        If TypeOf TreeNodeContainer Is VariableGroup AndAlso e.Property Is DirectCast(TreeNodeContainer, VariableGroup).BindingEnabled Then
            m_Image = DisplayableVariableTreeContainer.GetVariableComponentImage(DirectCast(TreeNodeContainer, VariableGroup))
        End If

        MyBase.OnObjectPropertyChanged(sender, e)
    End Sub

    Protected Overrides Sub Delete(ByVal allowedToAskConfirmation As Boolean)
        ' Yes is the default, so a deletion goes ahead without a prompt when confirmation is not
        ' allowed or nothing is bound. The manager and other types never prompt.
        Dim continueAction As DialogResult = DialogResult.Yes

        If allowedToAskConfirmation Then
            If TypeOf TreeNodeContainer Is VariableGroup Then
                If VariableGroupBindingHelper.HasOutgoingBindingsChild(DirectCast(TreeNodeContainer, VariableGroup), True) Then
                    continueAction = MessageBox.Show(String.Format("The variable group ""{0}"" contains variables with outgoing bindings.{1}Deleting this group will also remove the bindings between these variables and the resources properties using them.{1}{1}Do you want to continue?", DirectCast(TreeNodeContainer, VariableGroup).Name.Value, Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If
            ElseIf TypeOf TreeNodeContainer Is Variable Then
                If DirectCast(TreeNodeContainer, Variable).IsBound Then
                    continueAction = MessageBox.Show(String.Format("The variable ""{0}"" contains outgoing bindings.{1}Deleting this variable will also remove the bindings between this variable and the resources properties using it.{1}{1}Do you want to continue?", DirectCast(TreeNodeContainer, Variable).Name.Value, Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If
            End If
        End If

        ' Answering No cancels the whole deletion, and the base Delete is not called.
        If continueAction = DialogResult.Yes Then
            MyBase.Delete(allowedToAskConfirmation)
        End If
    End Sub

#Region "IDisplayableObjectSortComparisonProvider Members"

    ''' <summary>
    ''' This is a private interface implementation. Derived classes change the ordering by
    ''' overriding CompareDisplayableObjects.
    ''' </summary>
    Private ReadOnly Property IDisplayableObjectSortComparisonProvider_Comparison() As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
        Get
            Return AddressOf CompareDisplayableObjects
        End Get
    End Property

    Protected Overridable Function CompareDisplayableObjects(ByVal obj1 As IDisplayableObject, ByVal obj2 As IDisplayableObject) As Integer
        Dim manager As DisplayableResourceManager = TreeManager
        Dim sortMode As DisplayableResourceSortMode = manager.SortMode

        ' During a batch update, or when SortMode is None, every pair is treated as equal.
        If Me.TreeManager.InBatchUpdate OrElse sortMode = DisplayableResourceSortMode.None Then
            Return 0
        End If

        Dim result As Integer

        ' Both objects must be DisplayableVariableTreeContainer nodes whose container is an
        ' IVariableComponent. Any other object makes this cast throw.
        Dim variableComponent1 As IVariableComponent = DirectCast(DirectCast(obj1, DisplayableVariableTreeContainer).TreeNodeContainer, IVariableComponent)
        Dim variableComponent2 As IVariableComponent = DirectCast(DirectCast(obj2, DisplayableVariableTreeContainer).TreeNodeContainer, IVariableComponent)

        ' Groups always come before non-groups; otherwise names are compared ordinally, ignoring
        ' case. For example, group "Zeta" against variable "alpha" gives -1, so the group comes
        ' first whatever the names are; "Alpha" against "beta" as two variables gives a negative
        ' result. Every sort mode other than None gives this same order.
        If TypeOf variableComponent1 Is VariableGroup AndAlso Not TypeOf variableComponent2 Is VariableGroup Then
            result = -1
        ElseIf Not TypeOf variableComponent1 Is VariableGroup AndAlso TypeOf variableComponent2 Is VariableGroup Then
            result = 1
        Else
            result = StringComparer.OrdinalIgnoreCase.Compare(variableComponent1.Name, variableComponent2.Name)
        End If

        Return result
    End Function

#End Region

#Region "Serialization"

    Private Sub ImportVariableGroupFromFile(ByVal obj As DisplayableVariableTreeContainer)
        ' The import target is the manager or group behind obj. Any other container throws
        ' ArgumentException before any dialog opens.
        If obj IsNot Nothing AndAlso obj.Container IsNot Nothing Then
            Dim targetManager As VariableManager = Nothing
            Dim targetGroup As VariableGroup = Nothing

            If TypeOf obj.Container Is VariableManager Then
                targetManager = DirectCast(obj.Container, VariableManager)
            ElseIf TypeOf obj.Container Is VariableGroup Then
                targetGroup = DirectCast(obj.Container, VariableGroup)
            Else
                Throw New ArgumentException("Invalid Object Type")
            End If

            ' GetImportFileName returns Nothing when the dialog is cancelled, and the import then
            ' stops without doing anything.
            Dim fileName As String = GetImportFileName()

            If fileName IsNot Nothing Then
                Try
                    ' The Finally block puts the default cursor back on every path, including the
                    ' early Returns and any caught exception.
                    Cursor.Current = Cursors.WaitCursor

                    Dim infoHolder As VariableComponentInfoHolder = VariableComponentInfoHolder.ReadVariableComponentInfoHolderFromFile(fileName)

                    ' A Nothing result from the reader is reported as an unreadable file, and
                    ' nothing is added.
                    If infoHolder Is Nothing Then
                        MessageBox.Show(String.Format("Unable to import the configuration variable group export file ""{0}"". The specified file may be invalid or corrupted.", fileName), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If

                    Dim duplicateList As List(Of IVariableComponent) = New List(Of IVariableComponent)

                    If targetManager IsNot Nothing Then
                        duplicateList = GetVariableComponentInfoHolderChildNodeDuplicates(targetManager.ChildNodes, infoHolder)
                    ElseIf targetGroup IsNot Nothing Then
                        duplicateList = GetVariableComponentInfoHolderChildNodeDuplicates(targetGroup.ChildNodes, infoHolder)
                    End If

                    ' One duplicate is named in the message; more than one are reported only by
                    ' count. Cancel stops the import before any component is added.
                    If duplicateList.Count = 1 Then
                        If MessageBox.Show(String.Format("There is already a configuration item named '{0}' in the destination. Do you still want to proceed with the importation (the new item will be renamed in the process)?", duplicateList(0).Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                            Return
                        End If
                    ElseIf duplicateList.Count > 1 Then
                        If MessageBox.Show(String.Format("There is already {0} items with the same name as the ones being imported in the destination. Do you still want to proceed with the importation (the new items will be renamed in the process)?", duplicateList.Count), ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                            Return
                        End If
                    End If

                    If targetManager IsNot Nothing Then
                        AddVariableComponentInfoHolderToChildNodes(obj, targetManager.ChildNodes, infoHolder)
                    ElseIf targetGroup IsNot Nothing Then
                        AddVariableComponentInfoHolderToChildNodes(obj, targetGroup.ChildNodes, infoHolder)
                    End If
                Catch ex As Exception
                    ' Any exception raised while reading or adding is shown to the user here and
                    ' is not passed on.
                    MessageBox.Show(String.Format("Unable to import the configuration variable group export file ""{0}"".{1}{1}{2}", fileName, Environment.NewLine, ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    Cursor.Current = Cursors.Default
                End Try
            End If
        End If
    End Sub

    Private Sub ExportVariableGroupToFile(ByVal obj As DisplayableVariableTreeContainer)
        If obj IsNot Nothing AndAlso obj.Container IsNot Nothing Then
            Dim infoHolder As VariableComponentInfoHolder

            ' The manager is checked first so that it uses its own overload.
            If TypeOf obj.Container Is VariableManager Then
                infoHolder = VariableComponentInfoHolder.GetVariableComponentInfoHolder(DirectCast(obj.Container, VariableManager))
            ElseIf TypeOf obj.Container Is IVariableComponent Then
                infoHolder = VariableComponentInfoHolder.GetVariableComponentInfoHolder(DirectCast(obj.Container, IVariableComponent))
            Else
                Throw New ArgumentException("Invalid Object Type")
            End If

            ' The node's DisplayName is offered as the default file name, and AddExtension adds
            ' .gvx if it is missing. If the dialog is cancelled, nothing is written. Errors from
            ' saving are not caught here.
            Dim fileName As String = GetExportFileName(obj.DisplayName)

            If fileName IsNot Nothing Then
                VariableComponentInfoHolder.SaveVariableComponentInfoHolderToFile(infoHolder, fileName)
            End If
        End If
    End Sub

    Private Function GetImportFileName() As String
        Using dlg As OpenFileDialog = New OpenFileDialog
            dlg.Filter = "Configuration Variable Group Export (*.gvx)|*.gvx"
            ' CheckFileExists means a path is returned only for an existing file.
            dlg.CheckFileExists = True
            dlg.CheckPathExists = True

            If dlg.ShowDialog(Form.ActiveForm) = DialogResult.OK Then
                Return dlg.FileName
            End If
        End Using

        Return Nothing
    End Function

    Private Function GetExportFileName(ByVal defaultFileName As String) As String
        Using dlg As SaveFileDialog = New SaveFileDialog
            dlg.Filter = "Configuration Variable Group Export (*.gvx)|*.gvx"
            dlg.CheckPathExists = True
            dlg.AddExtension = True
            dlg.ValidateNames = True
            dlg.FileName = defaultFileName

            If dlg.ShowDialog(Form.ActiveForm) = DialogResult.OK Then
                Return dlg.FileName
            End If
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Only the top-level infos are checked, and only against the direct children of the
    ''' destination. The inner loop stops at the first match, so each imported component is counted
    ''' at most once. Names are compared with the invariant culture, ignoring case, so "Speed" and
    ''' "SPEED" count as duplicates.
    ''' </summary>
    Private Function GetVariableComponentInfoHolderChildNodeDuplicates(ByVal childNodes As ITreeNodeCollection(Of IVariableComponent), ByVal infoHolder As VariableComponentInfoHolder) As List(Of IVariableComponent)
        Dim duplicateList As List(Of IVariableComponent) = New List(Of IVariableComponent)

        For Each componentInfo As VariableComponentInfo In infoHolder.VariableComponentInfos
            For Each existingComponent As IVariableComponent In childNodes
                If String.Equals(componentInfo.VariableComponent.Name, existingComponent.Name, StringComparison.InvariantCultureIgnoreCase) Then
                    duplicateList.Add(componentInfo.VariableComponent)
                    Exit For
                End If
            Next
        Next

        Return duplicateList
    End Function

    Private Sub AddVariableComponentInfoHolderToChildNodes(ByVal obj As DisplayableVariableTreeContainer, ByVal childNodes As ITreeNodeCollection(Of IVariableComponent), ByVal infoHolder As VariableComponentInfoHolder)
        Try
            Dim newDisplayableObject As List(Of IDisplayableObject) = New List(Of IDisplayableObject)

            ' The batch update covers all the adds. While it is active, CompareDisplayableObjects
            ' returns 0, so the tree is not sorted again after every single add.
            obj.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)

            For Each componentInfo As VariableComponentInfo In infoHolder.VariableComponentInfos
                ' The count of child nodes before the add is compared with
                ' obj.DisplayableObjects.Count after it. This works only while the displayable
                ' list grows one for one with childNodes.
                Dim oldCount As Integer = childNodes.Count

                childNodes.Add(componentInfo.VariableComponent)

                If obj.DisplayableObjects.Count > oldCount Then
                    newDisplayableObject.Add(obj.DisplayableObjects(obj.DisplayableObjects.Count - 1))
                End If
            Next

            If newDisplayableObject.Count > 0 Then
                ' All the imported nodes are selected together in one request instead of one at a
                ' time.
                obj.TreeManager.RequestSelection(newDisplayableObject.ToArray())
            End If

            If obj.TreeManager IsNot Nothing Then
                ' The project is marked as changed so the import counts as an unsaved
                ' modification.
                DirectCast(obj.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.NotifyProjectChanged()
            End If
        Catch ex As Exception
            ' The exception is thrown again unchanged. ImportVariableGroupFromFile catches it and
            ' shows the message.
            Throw
        Finally
            ' The batch update is ended only if it is still active, and this runs on both success
            ' and failure.
            If obj.TreeManager.InBatchUpdate Then
                obj.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
            End If
        End Try
    End Sub

#End Region

    Protected Overrides Sub InternalSaveChanges()
        ' The project is notified only when the container reports changes, and this happens before
        ' the base save runs.
        If HasChanged() Then
            DirectCast(TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.NotifyProjectChanged()
        End If

        MyBase.InternalSaveChanges()
    End Sub

    Private Function HasChanged() As Boolean
        ' Container must implement ICancellableState, or this cast throws.
        Return DirectCast(Container, ICancellableState).HasChanged()
    End Function

    ''' <summary>
    ''' Returns Object so it can be assigned to Image. A group's icon depends on
    ''' BindingEnabled.Value. ILiveVariable is checked before Variable, so a live variable that is
    ''' also a Variable still gets the LiveVariable icon. Any other type gives Nothing.
    ''' </summary>
    Public Shared Function GetVariableComponentImage(ByVal variableComponent As IVariableComponent) As Object
        If TypeOf variableComponent Is VariableGroup Then
            If DirectCast(variableComponent, VariableGroup).BindingEnabled.Value Then
                Return ResourceImageManager.GetResourceImage("BindableVariableGroup")
            Else
                Return ResourceImageManager.GetResourceImage("Folder")
            End If
        ElseIf TypeOf variableComponent Is ILiveVariable Then
            Return ResourceImageManager.GetResourceImage("LiveVariable")
        ElseIf TypeOf variableComponent Is Variable Then
            Return ResourceImageManager.GetResourceImage("Variable")
        Else
            Return Nothing
        End If
    End Function
End Class

End Namespace
