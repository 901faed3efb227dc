' A dockable toolbox pane that lists drag-and-drop tool elements grouped by toolbox. On
' construction it copies toolbox files from the design directory into the runtime directory.
' Whenever the application's device platform changes, it reloads every runtime toolbox, puts the
' platform's default toolbox first in the combo, and shows the selected toolbox's groups, keeping
' only elements the platform supports. Pressing the mouse on an item starts a drag of that
' element's BaseInstance, raising ToolBeginDrag and ToolEndDrag around it and drawing a custom
' cursor. Search text filters across all loaded toolboxes, and clearing it restores the selected
' toolbox.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Graphics
Imports Braretix.Win.Graphics.Image
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors

Namespace Panes
Public Class ToolboxManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shown as the editor's NullText, so it appears only while the search box is empty.
    ''' </summary>
    Private Const SearchTextboxPlaceHolderText = "Search in all toolboxes"

    ''' <summary>
    ''' Declared WithEvents so a DevicePlatformChanged event reloads the toolbox list. Assigning the
    ''' property only stores the reference; nothing is loaded until the platform changes or
    ''' RefreshToolbox is called.
    ''' </summary>
    Private WithEvents m_Application As GplApplication
    ''' <summary>
    ''' Set on each mouse-down over an item, before DoDragDrop, and read by GiveFeedback to build
    ''' the drag cursor.
    ''' </summary>
    Private m_DraggingObject As Utils.GraphicalObjectDragInfo
    ''' <summary>
    ''' Kept index-aligned with cboLibrary's items: index 0 is the platform's default toolbox,
    ''' followed by the file toolboxes sorted by name. btnToolboxInfo_Click depends on this
    ''' alignment.
    ''' </summary>
    Private m_LoadedLibraries As New List(Of Toolbox)
    ''' <summary>
    ''' The toolbox shown when the search text is empty; Nothing when the combo has no valid
    ''' selection.
    ''' </summary>
    Private m_ActiveLibrary As Toolbox

    ''' <summary>
    ''' Hooks AssemblyResolve on the current AppDomain so that types referenced from toolbox files
    ''' can be resolved.
    ''' </summary>
    Private WithEvents m_Assembly As AppDomain = AppDomain.CurrentDomain
    Private WithEvents m_SearchTextBox As UltraTextEditor
    ''' <summary>
    ''' Caches the last cursor built, so that repeated GiveFeedback calls reuse it; it is disposed
    ''' when the drag ends in MouseDown.
    ''' </summary>
    Private m_CursorManager As New CursorGenerator
    Private m_ToolboxWatcher As IO.FileSystemWatcher

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Sub New()
        InitializeComponents()
    End Sub

    Private Sub InitializeComponents()
        InitializeComponent()

        m_SearchTextBox = New UltraTextEditor
        m_SearchTextBox.UseOsThemes = DefaultableBoolean.False
        m_SearchTextBox.UseFlatMode = DefaultableBoolean.True
        m_SearchTextBox.Dock = DockStyle.Top
        m_SearchTextBox.NullText = SearchTextboxPlaceHolderText
        m_SearchTextBox.NullTextAppearance.FontData.Italic = DefaultableBoolean.True
        m_SearchTextBox.NullTextAppearance.ForeColor = Color.DimGray

        Dim btn As EditorButton = New EditorButton("Delete")
        m_SearchTextBox.ButtonsRight.Add(btn)
        btn.ButtonStyle = UIElementButtonStyle.ButtonSoft
        btn.Appearance.Image = GplApplication.GetApplicationImage("DeleteGray")
        btn.Appearance.BackColor = Color.Transparent
        btn.Visible = False

        Me.Controls.Add(m_SearchTextBox)
        ManageToolboxDirectories()

    End Sub

#Region " Drag & drop "

    ''' <summary>
    ''' Only payloads that carry a GraphicalObjectDragInfo, which MouseDown creates, are accepted;
    ''' any other drag shows the no-drop effect.
    ''' </summary>
    Private Sub ToolboxManager_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UltraExplorerBar1.DragOver
        If e.Data.GetDataPresent(GetType(Utils.GraphicalObjectDragInfo)) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' GiveFeedback fires repeatedly during a drag. The first call builds a cursor and later calls
    ''' only reapply the cached one.
    ''' </summary>
    Private Sub ToolboxManager_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles UltraExplorerBar1.GiveFeedback
        If m_CursorManager.LastCursorCreated IsNot Nothing Then
            e.UseDefaultCursors = False
            Cursor.Current = m_CursorManager.LastCursorCreated
        Else
            e.UseDefaultCursors = False
            ' Preferred cursor: an image of the object rendered by the editor's global manager.
            ' This requires the manager to exist and not be disposed.
            If m_DraggingObject IsNot Nothing AndAlso Braretix.Gpl.Graphics.Edit.GlobalManager.Instance IsNot Nothing AndAlso Not Braretix.Gpl.Graphics.Edit.GlobalManager.Instance.Disposed Then
                Dim objList As New List(Of IGraphicalObject)
                objList.Add(m_DraggingObject.GraphicalObject)
                Using bmp As Bitmap = Braretix.Gpl.Graphics.Edit.GlobalManager.Instance.GetCursorSourceImage(objList)
                    Cursor.Current = m_CursorManager.CreateCursor(bmp)
                End Using
            End If

            ' Fallback when the editor path did not produce a cursor. It relies on
            ' m_DraggingObject having been set by MouseDown before DoDragDrop.
            If m_CursorManager.LastCursorCreated Is Nothing Then
                Using bmpMouseCursor = New Bitmap(64, 64)
                    Using grph = System.Drawing.Graphics.FromImage(bmpMouseCursor)
                        grph.Clear(Color.Transparent)
                        ' The arrow is drawn with its tip at the centre of the 64x64 bitmap: 64 /
                        ' 2 = 32, so it sits at (32, 32).
                        Cursors.Arrow.Draw(grph, New Rectangle(CType(bmpMouseCursor.Width / 2, Integer), CType(bmpMouseCursor.Height / 2, Integer), Cursors.Arrow.Size.Width, Cursors.Arrow.Size.Height))

                        Dim bmpDraggingObject As Bitmap
                        ' Picks the small badge image: the shape's own image if it has one,
                        ' otherwise the exported-port icons. The icons are cloned so that the
                        ' Dispose below does not touch the shared application images. Anything
                        ' else gets the default shape image.
                        If TypeOf m_DraggingObject.GraphicalObject Is Shape AndAlso CType(m_DraggingObject.GraphicalObject, Shape).GetImage IsNot Nothing Then
                            bmpDraggingObject = CType(CType(m_DraggingObject.GraphicalObject, Shape).GetImage(False), Bitmap)
                        ElseIf TypeOf m_DraggingObject.GraphicalObject Is ExportedInputPort Then
                            bmpDraggingObject = CType(GplApplication.GetApplicationImage("ExportedInputPort").Clone(), Bitmap)
                        ElseIf TypeOf m_DraggingObject.GraphicalObject Is ExportedOutputPort Then
                            bmpDraggingObject = CType(GplApplication.GetApplicationImage("ExportedOutputPort").Clone(), Bitmap)
                        Else
                            bmpDraggingObject = CType(Shape.DefaultShapeImage, Bitmap)
                        End If

                        ' Draws a 12x12 badge in the bottom-right corner, 52 + 12 = 64, so it ends
                        ' exactly at the bitmap edge.
                        grph.DrawImage(bmpDraggingObject, 52, 52, 12, 12)
                        bmpDraggingObject.Dispose()

                        ' Caching the cursor built from the icon handle keeps later GiveFeedback
                        ' calls from rebuilding it.
                        m_CursorManager.LastCursorCreated = New Cursor(bmpMouseCursor.GetHicon())
                        Cursor.Current = m_CursorManager.LastCursorCreated

                    End Using
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' DoDragDrop blocks until the drop completes or is cancelled, so the Finally block runs after
    ''' the whole drag.
    ''' </summary>
    Private Sub ToolboxManager_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraExplorerBar1.MouseDown
        Dim toolboxItem = UltraExplorerBar1.ItemFromPoint(e.Location)
        If toolboxItem IsNot Nothing Then
            ' The Tag holds the ToolboxElement stored by AddElementInToolbox.
            Dim element As ToolboxElement = CType(toolboxItem.Tag, ToolboxElement)
            Me.m_DraggingObject = New Utils.GraphicalObjectDragInfo(element.BaseInstance)
            Try
                RaiseEvent ToolBeginDrag(Me, New ToolEventArgs(element))
                UltraExplorerBar1.DoDragDrop(Me.m_DraggingObject, DragDropEffects.Copy)
            Finally
                ' Inside Finally, so the end event is raised and the cursor is released even when
                ' the drag is cancelled or throws.
                RaiseEvent ToolEndDrag(Me, New ToolEventArgs(element)) 'Will be fired when object is dropped
                m_CursorManager.DisposeCursor()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Escape cancels the drag; otherwise the default continue/drop decision applies.
    ''' </summary>
    Private Sub ToolboxManager_QueryContinueDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.QueryContinueDragEventArgs) Handles UltraExplorerBar1.QueryContinueDrag
        If e.EscapePressed Then
            e.Action = DragAction.Cancel
        End If
    End Sub

#End Region

#Region " Toolbox "

    Sub RefreshToolbox()
        LoadLibraryList()
    End Sub

    ''' <summary>
    ''' All state is reset first so that toolboxes from the previous platform do not linger in the
    ''' list or the combo.
    ''' </summary>
    Private Sub LoadLibraryList()

        m_ActiveLibrary = Nothing
        m_LoadedLibraries.Clear()
        cboLibrary.Items.Clear()


        ' With no platform the view is emptied and the combo stays empty, so no toolbox becomes
        ' active.
        If Application.DevicePlatform Is Nothing Then
            UltraExplorerBar1.Groups.Clear()
            Return
        End If

        'loading only in runtime directory so no matter wich toolbox is loaded (used for shape provider)
        For Each File As String In IO.Directory.GetFiles(GetToolboxDirectory(GeneralSettings.ToolboxRunTimeDirectory), "*." & GeneralSettings.ToolboxFileExtension)
            ' Each file is loaded in its own Try, so one unreadable toolbox is logged and skipped
            ' without stopping the rest.
            Try
                Dim library = New Toolboxes.Toolbox(File)
                m_LoadedLibraries.Add(library)
            Catch ex As Exception
                Braretix.Shared.Runtime.ErrorManager.LogError(ex)
            End Try
        Next

        ' Case-insensitive sort by name, so "beta" comes before "Gamma".
        m_LoadedLibraries.Sort(Function(libA As Toolbox, libB As Toolbox) [String].Compare(libA.Name, libB.Name, True))

        Dim defaultLibrary = Application.DevicePlatform.GetDefaultToolbox


        ' The platform's default toolbox is inserted after the sort, so it always sits at index 0,
        ' ahead of the file toolboxes.
        m_LoadedLibraries.Insert(0, defaultLibrary)

        For Each [lib] In m_LoadedLibraries
            cboLibrary.Items.Add([lib])
        Next

        ' Selecting the first entry lets cboLibrary_SelectedIndexChanged load the default toolbox
        ' into the view.
        cboLibrary.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The group name serves as both key and caption. The Tag lets GroupExpansionChanged write the
    ''' expanded state back to the ToolboxGroup.
    ''' </summary>
    Private Sub AddGroup(ByVal libraryGroup As ToolboxGroup)
        Dim exGroup As UltraWinExplorerBar.UltraExplorerBarGroup = New UltraWinExplorerBar.UltraExplorerBarGroup(libraryGroup.Name)
        exGroup.Text = libraryGroup.Name
        exGroup.Tag = libraryGroup
        exGroup.Expanded = libraryGroup.Expanded

        UltraExplorerBar1.Groups.Add(exGroup)
 
    End Sub

    ''' <summary>
    ''' groupKey must be the key of a group already added to the explorer bar.
    ''' </summary>
    Private Sub AddElementInToolbox(ByVal groupKey As String, ByVal element As ToolboxElement)

        Dim exGroup As UltraWinExplorerBar.UltraExplorerBarGroup = UltraExplorerBar1.Groups(groupKey)
        Dim exItem As UltraWinExplorerBar.UltraExplorerBarItem = New UltraWinExplorerBar.UltraExplorerBarItem(element.Name)


        ' An element without an image gets the default shape image, recoloured once and cached
        ' under Shape's "ImageReversed". Later items reuse the cached image. The colour comes from
        ' "BlockImageColorInTree" only when "ChangeBlockImageColorInTree" exists; otherwise it is
        ' black.
        If element.Image Is Nothing Then
            If CustomizablePropertyManager.Exists(GetType(Shape), "ImageReversed") Then
                exItem.Settings.AppearancesSmall.Appearance.Image = CustomizablePropertyManager.GetPropertyValue(GetType(Shape), "ImageReversed")
            Else
                Dim imageColor As Color = Color.Black
                If CustomizablePropertyManager.Exists(GetType(Block), "ChangeBlockImageColorInTree") Then
                    imageColor = CType(CustomizablePropertyManager.GetPropertyValue(GetType(Block), "BlockImageColorInTree"), Color)
                End If
                exItem.Settings.AppearancesSmall.Appearance.Image = ImageTools.ConvertToColor(Shape.DefaultShapeImage, imageColor)
                CustomizablePropertyManager.AddPropertyValue(GetType(Shape), "ImageReversed", exItem.Settings.AppearancesSmall.Appearance.Image)
            End If
        Else
            exItem.Settings.AppearancesSmall.Appearance.Image = element.Image
        End If


        exItem.Text = element.Name
        exItem.Tag = element
        exGroup.Items.Add(exItem)

    End Sub

    ''' <summary>
    ''' The view is rebuilt between BeginUpdate and EndUpdate, with EndUpdate in Finally so painting
    ''' resumes after errors. Elements with no BaseInstance or unsupported by the platform are
    ''' dropped, and groups left empty are not added. A Nothing library simply leaves the view
    ''' cleared.
    ''' </summary>
    Private Sub LoadLibraryIntoView(ByVal library As Toolbox)
        UltraExplorerBar1.BeginUpdate()
        Try
            UltraExplorerBar1.Groups.Clear()
            If library IsNot Nothing Then
                For Each libraryGroup In library.Groups

                    Dim elements = (From e In libraryGroup.Elements Where e.BaseInstance IsNot Nothing AndAlso IsDevicePlatformSupportsObject(e.BaseInstance)).ToList

                    If elements.Count > 0 Then
                        AddGroup(libraryGroup)

                        For Each elmt In elements
                            AddElementInToolbox(libraryGroup.Name, elmt)
                        Next
                    End If
                Next
            End If
        Finally
            UltraExplorerBar1.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the directory exists, creating it if needed, and returns the path unchanged.
    ''' </summary>
    Private Function GetToolboxDirectory(directoryPath As String) As String

        If Not IO.Directory.Exists(directoryPath) Then
            IO.Directory.CreateDirectory(directoryPath)
        End If

        Return directoryPath

    End Function

    ''' <summary>
    ''' Copies every toolbox file from the design directory into the runtime directory, overwriting
    ''' existing copies. Each file's failure is logged in the background and the loop continues.
    ''' </summary>
    Private Sub ManageToolboxDirectories()

        Dim toolboxDesignDirectory As String = GetToolboxDirectory(GeneralSettings.ToolboxDesignDirectory)
        Dim toolboxRunTimeDirectory As String = GetToolboxDirectory(GeneralSettings.ToolboxRunTimeDirectory)

        ' Initial copy of toolboxes from design to run time top directories
        For Each File As String In IO.Directory.GetFiles(toolboxDesignDirectory, "*." & GeneralSettings.ToolboxFileExtension)
            Try

                Dim runTimeFile As String = IO.Path.Combine(toolboxRunTimeDirectory, IO.Path.GetFileName(File))

                ' Resets the attributes of an existing target, such as read-only, so the
                ' overwriting copy can succeed.
                If IO.File.Exists(runTimeFile) Then
                    IO.File.SetAttributes(runTimeFile, IO.FileAttributes.Normal)
                End If

                IO.File.Copy(File, IO.Path.Combine(toolboxRunTimeDirectory, IO.Path.GetFileName(File)), True)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
            End Try
        Next
    End Sub

    Private Function GetGraphicalObjectFromType(ByVal typeName As String) As IGraphicalObject

        Dim t As Type = Type.GetType(typeName, False, True)

        If t Is Nothing Then
            Return Nothing
        End If

        Dim graphicalObject As IGraphicalObject = Nothing
        Try
            graphicalObject = CType(Activator.CreateInstance(t), IGraphicalObject)
        Catch ex As System.Reflection.TargetInvocationException
            ErrorManager.LogError(ex.InnerException)
        Catch ex As Exception
            ErrorManager.LogError(ex)
        End Try

        Return graphicalObject
    End Function

#End Region

    ''' <summary>
    ''' A platform change rebuilds the whole toolbox list, because element support depends on the
    ''' platform.
    ''' </summary>
    Private Sub m_Application_DevicePlatformChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Application.DevicePlatformChanged
        RefreshToolbox()
    End Sub

    Private Sub cboLibrary_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboLibrary.SelectedIndexChanged
        ' Clearing the search first means the view shows the newly selected toolbox rather than
        ' stale search results.
        m_SearchTextBox.Clear()
        ' Guards against index -1, which occurs after the combo items are cleared, and against any
        ' index outside m_LoadedLibraries.
        If cboLibrary.SelectedIndex < 0 OrElse cboLibrary.SelectedIndex >= m_LoadedLibraries.Count Then
            m_ActiveLibrary = Nothing
            UltraExplorerBar1.Groups.Clear()
        Else
            m_ActiveLibrary = CType(cboLibrary.SelectedItem, Toolbox)
            LoadLibraryIntoView(m_ActiveLibrary)
        End If
        UltraExplorerBar1.Focus()
    End Sub

    Private Sub UltraExplorerBar1_Click(sender As System.Object, e As System.EventArgs) Handles UltraExplorerBar1.Click
        Me.TabStop = False
    End Sub

    ''' <summary>
    ''' Stores the expansion state on the ToolboxGroup so that AddGroup restores it the next time
    ''' the toolbox is shown. Search result groups have no Tag and are ignored.
    ''' </summary>
    Private Sub UltraExplorerBar1_GroupExpansionChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinExplorerBar.GroupEventArgs) Handles UltraExplorerBar1.GroupCollapsed, UltraExplorerBar1.GroupExpanded
        If e.Group.Tag IsNot Nothing Then
            CType(e.Group.Tag, ToolboxGroup).Expanded = e.Group.Expanded
        End If
    End Sub

    Private Sub btnToolboxInfo_Click(sender As Object, e As EventArgs) Handles btnToolboxInfo.Click
        ' Relies on the combo index matching m_LoadedLibraries, as built in LoadLibraryList.
        If cboLibrary.SelectedIndex >= 0 Then
            Using pp As ToolboxProperties = New ToolboxProperties()
                pp.Toolbox = m_LoadedLibraries.Item(cboLibrary.SelectedIndex)
                pp.ShowDialog()
            End Using
        End If
    End Sub

    Private Function AssemblyResolve(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly Handles m_Assembly.AssemblyResolve
        If Me.DesignMode = True Then Return Nothing
        Dim requestedName As String = New Reflection.AssemblyName(args.Name).Name
        For Each assembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            If assembly.GetName().Name = requestedName Then
                Return assembly
            End If
        Next

        Dim filename As String = IO.Path.Combine(GeneralSettings.ToolboxRunTimeDirectory, requestedName + "." + GeneralSettings.ToolboxFileExtension)
        If IO.File.Exists(filename) Then
            Return Reflection.Assembly.LoadFrom(filename)
        End If

        Return Nothing
    End Function

    Public Sub CollapseAll()
        For Each Group As UltraWinExplorerBar.UltraExplorerBarGroup In UltraExplorerBar1.Groups
            Group.Expanded = False
        Next
    End Sub

    ''' <summary>
    ''' Matches on the caption, which equals the toolbox group name for library groups; search
    ''' groups are captioned "Results in: ...".
    ''' </summary>
    Public Sub CollapseGroup(groupName As String)
        For Each Group As UltraWinExplorerBar.UltraExplorerBarGroup In UltraExplorerBar1.Groups
            If Group.Text = groupName Then
                Group.Expanded = False
            End If
        Next
    End Sub

    Public Sub ExpandAll()
        For Each Group As UltraWinExplorerBar.UltraExplorerBarGroup In UltraExplorerBar1.Groups
            Group.Expanded = True
        Next
    End Sub

    Public Sub ExpandGroup(groupName As String)
        For Each Group As UltraWinExplorerBar.UltraExplorerBarGroup In UltraExplorerBar1.Groups
            If Group.Text = groupName Then
                Group.Expanded = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' The only editor button is the delete button added in InitializeComponents, and it clears the
    ''' search.
    ''' </summary>
    Private Sub m_SearchTextBox_EditorButtonClick(sender As Object, e As EditorButtonEventArgs) Handles m_SearchTextBox.EditorButtonClick
        m_SearchTextBox.Clear()
        UltraExplorerBar1.Focus()
    End Sub

    ''' <summary>
    ''' The delete button is shown only while there is search text.
    ''' </summary>
    Private Sub m_SearchTextBox_TextChanged(sender As Object, e As EventArgs) Handles m_SearchTextBox.TextChanged
        PerformSearch(m_SearchTextBox.Text)
        If String.IsNullOrEmpty(m_SearchTextBox.Text) Then
            m_SearchTextBox.ButtonsRight.Item(0).Visible = False
        Else
            m_SearchTextBox.ButtonsRight.Item(0).Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Empty or whitespace-only text restores the active toolbox instead of searching.
    ''' </summary>
    Private Sub PerformSearch(ByVal searchText As String)
        
        If [String].IsNullOrEmpty(searchText.Trim()) Then
            LoadLibraryIntoView(m_ActiveLibrary)
            Return
        End If

        ' Groups matches by toolbox, scanning all loaded toolboxes, not only the active one.
        ' Matching is a case-insensitive substring test on the element name, so "add" matches
        ' "AddBlock".
        Dim tlbElements As New Dictionary(Of Toolbox, List(Of ToolboxElement))
        
        For Each [lib] As Toolboxes.Toolbox In m_LoadedLibraries
            For Each tlbGroup As ToolboxGroup In [lib].Groups
                For Each tlbElement As ToolboxElement In tlbGroup.Elements
                    If tlbElement.Name.ToLower.Contains(searchText.ToLower) Then
                        ' A toolbox gets an entry only on its first match, so toolboxes with no
                        ' hits produce no result group.
                        If Not tlbElements.ContainsKey([lib]) Then
                            tlbElements.Add([lib], New List(Of ToolboxElement))
                        End If
                        tlbElements([lib]).Add(tlbElement)
                    End If
                Next
            Next
        Next

        UltraExplorerBar1.BeginUpdate()
        UltraExplorerBar1.Groups.Clear()

        For Each resultsByLibrary As KeyValuePair(Of Toolboxes.Toolbox, List(Of ToolboxElement)) In tlbElements

            ' A random key keeps group keys unique even when two toolboxes share a name; the
            ' caption carries the toolbox name.
            Dim exhGroup As New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup(IO.Path.GetRandomFileName())
            exhGroup.Text = "Results in: " & resultsByLibrary.Key.Name
            UltraExplorerBar1.Groups.Add(exhGroup)
            For Each elmt As ToolboxElement In resultsByLibrary.Value
                ' The same platform filter as LoadLibraryIntoView is applied to search results.
                If elmt.BaseInstance IsNot Nothing AndAlso IsDevicePlatformSupportsObject(elmt.BaseInstance) Then
                    AddElementInToolbox(exhGroup.Key, elmt)
                End If
            Next
        Next
        UltraExplorerBar1.EndUpdate()
    End Sub

    Private Function IsDevicePlatformSupportsShape(ByVal platform As Platform, ByVal shape As Shape) As Boolean
        If platform Is Nothing Then
            Return True
        End If

        Return platform.IsShapeSupported(shape)
    End Function

    ''' <summary>
    ''' With no platform every object counts as supported. Only Shape instances are checked against
    ''' the platform; any other object, such as an exported port, is always shown.
    ''' </summary>
    Private Function IsDevicePlatformSupportsObject(ByVal obj As IGraphicalObject) As Boolean
        If m_Application.DevicePlatform Is Nothing Then
            Return True
        End If

        If TypeOf obj Is Model.Shapes.Shape Then
            Return m_Application.DevicePlatform.IsShapeSupported(CType(obj, Model.Shapes.Shape))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Raised just before DoDragDrop, with the element being dragged.
    ''' </summary>
    Event ToolBeginDrag(ByVal sender As Object, ByVal e As ToolEventArgs)

    ''' <summary>
    ''' Raised after DoDragDrop returns, whether the element was dropped or the drag was cancelled.
    ''' </summary>
    Event ToolEndDrag(ByVal sender As Object, ByVal e As ToolEventArgs)

    ''' <summary>
    ''' Applies optional overrides from CustomizablePropertyManager and keeps the current setting
    ''' where none exists. Each replaced image is handed to DisposeImage after the new one is
    ''' assigned.
    ''' </summary>
    Public Sub UpdateImages()
        UltraExplorerBar1.GroupSettings.HeaderButtonStyle = If(CustomizablePropertyManager.Exists(Me.GetType, "HeaderButtonStyle"), CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "HeaderButtonStyle"), UIElementButtonStyle), UltraExplorerBar1.GroupSettings.HeaderButtonStyle)
        UltraExplorerBar1.GroupSettings.ShowExpansionIndicator = If(CustomizablePropertyManager.Exists(Me.GetType, "ShowExpansionIndicator"), CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "ShowExpansionIndicator"), DefaultableBoolean), UltraExplorerBar1.GroupSettings.ShowExpansionIndicator)

        If CustomizablePropertyManager.Exists(Me.GetType, "DeleteGray") Then
            Dim Img As Bitmap = CType(m_SearchTextBox.ButtonsRight(0).Appearance.Image, Bitmap)
            m_SearchTextBox.ButtonsRight(0).Appearance.Image = CustomizablePropertyManager.GetPropertyValue(Me.GetType, "DeleteGray")
            CustomizablePropertyManager.DisposeImage(Img)
        End If

        If CustomizablePropertyManager.Exists(Me.GetType, "Info") Then
            Dim Img As Bitmap = CType(btnToolboxInfo.Image, Bitmap)
            btnToolboxInfo.Image = CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Info"), Image)
            CustomizablePropertyManager.DisposeImage(Img)
        End If
    End Sub
End Class
End Namespace
