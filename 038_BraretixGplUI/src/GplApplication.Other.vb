' Builds and runs selection-driven commands for the drawing editor: tag-related link
' transformations, collapse or expand of collapsible blocks, and hiding toolbar tools by key.
' GetSelectedMasterCollapsibleBlock picks the one block that drives the menu text, the enabled
' state and the direction of the toggle, so those three stay consistent. The transform handlers
' validate through the tag manager first, and they run the transformation only if validation
' throws nothing. The class also declares its delegate types.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Validation
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Documents.Views
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinToolbars
Imports System
Imports System.Collections.Generic
Imports System.Drawing.Printing
Imports System.Linq
Imports System.Windows.Forms

Partial Public Class GplApplication

    ''' <summary>
    ''' Returns at most one action, and returns none while debugging. The tag manager's
    ''' classification of the links chooses the label, and both labels call OnTransformLinks. Any
    ''' other TagAction value gives an empty list.
    ''' </summary>
    Public Function GetLinkActions(ByVal links As Link()) As List(Of ObjectActionInfo)
        Dim actions As New List(Of ObjectActionInfo)
        If Not DebugActive Then
            Select Case ProjectManager.Project.TagManager.GetLinkActions(links)
                Case TagAction.LinksToTag
                    actions.Add(New ShapeActionInfo("Transform to Hub/Target Connection", Nothing, AddressOf OnTransformLinks))
                Case TagAction.TagToLinks, TagAction.MixedToLinks
                    actions.Add(New ShapeActionInfo("Transform to Direct Connections", Nothing, AddressOf OnTransformLinks))
            End Select
        End If
        Return actions
    End Function

    ''' <summary>
    ''' The cast to Object() sits inside the Try, so a wrong argument type is reported in the same
    ''' error box as a validation failure. The tag manager transforms only after
    ''' ValidateObjectsOperation returns.
    ''' </summary>
    Private Sub OnTransformObjectstoLinks(ByVal action As ObjectActionInfo, ByVal obj As Object)
        Try
            ProjectManager.Project.TagManager.ValidateObjectsOperation(CType(obj, Object()))
        Catch ex As Exception
            MessageBox.Show(String.Format("The action '{0}' aborted: error was: {1}", action.Text, ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        ProjectManager.Project.TagManager.OnTransformObjectstoLinks(action, obj)
    End Sub

    ''' <summary>
    ''' The cast to Link() sits inside the Try, so a wrong argument type shows the same error box as
    ''' a failed ValidateLinkOperation. After that box the transformation is skipped.
    ''' </summary>
    Private Sub OnTransformLinks(ByVal action As ObjectActionInfo, ByVal obj As Object)
        Try
            ProjectManager.Project.TagManager.ValidateLinkOperation(CType(obj, Link()))
        Catch ex As Exception
            MessageBox.Show(String.Format("The action '{0}' aborted: error was: {1}", action.Text, ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        ProjectManager.Project.TagManager.OnTransformLinks(action, obj)
    End Sub

    ''' <summary>
    ''' Matches either the exact key or a VB Like pattern; for example "Add*" matches a tool keyed
    ''' "AddPage". Only the first match in Tools order is hidden before returning.
    ''' </summary>
    Public Sub HideButton(ByVal key As String)
        For Each tool As ToolBase In ToolBars.Tools
            If tool.Key = key OrElse tool.Key Like key Then
                tool.SharedProps.Visible = False
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives "Collapse" when the master block is expanded and "Expand" otherwise. The result of
    ''' GetSelectedMasterCollapsibleBlock is read directly, so it needs an active drawing whose
    ''' selection holds a collapsible block.
    ''' </summary>
    Private Function GetCollapseExpandMenuDisplayText() As String
        Dim doc As DrawingDocumentController = TryCast(ProjectManager?.ActiveDocument, DrawingDocumentController)
        If Not GetSelectedMasterCollapsibleBlock(doc).Collapsed Then
            Return "Collapse"
        End If
        Return "Expand"
    End Function

    ''' <summary>
    ''' Returns True only when the active document is a drawing, a master block exists, and every
    ''' selected shape is a CollapsibleBlock. When the master is expanded, so the toggle would
    ''' collapse, each expanded block must also pass CanCollapse. For example, with the master
    ''' expanded and block A expanded with CanCollapse False, the result is False. Expanding has no
    ''' per-block check.
    ''' </summary>
    Private Function OnQueryToggleCollapsedBlocksState() As Boolean
        Dim doc As DrawingDocumentController = TryCast(ProjectManager?.ActiveDocument, DrawingDocumentController)
        Dim masterBlock As CollapsibleBlock = GetSelectedMasterCollapsibleBlock(doc)
        If masterBlock Is Nothing Then
            Return False
        ElseIf doc.SelectedShapes.Length = 0 Then
            Return False
        Else
            For Each shape As IGraphicalObject In doc.SelectedShapes
                Dim block As CollapsibleBlock = TryCast(shape, CollapsibleBlock)
                If block Is Nothing Then
                    Return False
                End If
                If Not masterBlock.Collapsed AndAlso Not block.Collapsed AndAlso Not block.CanCollapse() Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sets every selected collapsible block to the opposite of the master's current state. When
    ''' collapsing, a block whose CanCollapse is False is left as it is, while the other blocks
    ''' still change. The project change notification fires once after the loop, even if no block
    ''' changed.
    ''' </summary>
    Public Sub ToggleCollapsedBlocksState()
        Dim doc As DrawingDocumentController = TryCast(ProjectManager?.ActiveDocument, DrawingDocumentController)
        Dim block As CollapsibleBlock = GetSelectedMasterCollapsibleBlock(doc)
        If block IsNot Nothing Then
            Dim collapse As Boolean = Not block.Collapsed
            ' Loops over a copy of SelectedShapes, so the enumeration holds even if setting
            ' Collapsed changes the selection.
            For Each shape As IGraphicalObject In doc.SelectedShapes.ToArray()
                block = TryCast(shape, CollapsibleBlock)
                If block IsNot Nothing AndAlso collapse <> block.Collapsed Then
                    If Not collapse OrElse block.CanCollapse() Then
                        block.Collapsed = collapse
                    End If
                End If
            Next
            ProjectManager.Project.NotifyProjectChanged()
        End If
    End Sub

    ''' <summary>
    ''' Prefers SelectedMasterShape when it is a CollapsibleBlock, and otherwise takes the first
    ''' CollapsibleBlock in SelectedShapes order. Returns Nothing when there is no drawing or no
    ''' collapsible block is selected.
    ''' </summary>
    Private Function GetSelectedMasterCollapsibleBlock(doc As DrawingDocumentController) As CollapsibleBlock
        If doc Is Nothing Then
            Return Nothing
        ElseIf TypeOf doc.SelectedMasterShape Is CollapsibleBlock Then
            Return CType(doc.SelectedMasterShape, CollapsibleBlock)
        Else
            For Each shape As IGraphicalObject In doc.SelectedShapes
                If TypeOf shape Is CollapsibleBlock Then
                    Return CType(shape, CollapsibleBlock)
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Delegate types nested in the application class. The ServerConnectionStateChanged handler
    ''' carries ConnectionStateChangedEventArgs, and ToolClickActionCallback takes only
    ''' ToolClickEventArgs.
    ''' </summary>
    Public Delegate Sub ActionCallback()
    Public Delegate Sub DeviceConnectionStateChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub DevicePlatformInitializedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ProjectConversionCompletedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ProjectConversionStartedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub RefreshingToolbarsStateEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ServerConnectionStateChangedEventHandler(ByVal sender As Object, ByVal e As ConnectionStateChangedEventArgs)
    Public Delegate Sub ToolClickActionCallback(ByVal e As ToolClickEventArgs)
    Public Delegate Sub UndoFinishedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub UndoStartedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
End Class
