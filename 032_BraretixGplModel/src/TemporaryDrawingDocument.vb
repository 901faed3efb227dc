' Stands in for a real drawing document by holding a shape collection and a project reference
' while turning every command, undo, batch and event member into a no-op or a fixed value. Because
' AddCommand discards its argument, shape changes routed to this document leave no undo history.
' Its only real logic is the recursive type search over its own shapes and any nested compound
' shapes that are themselves drawing documents. The project is set in the constructor and can be
' replaced later through SetProject.
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Shapes

''' <summary>
''' The reason why this document exists is to allow project to contain a collection of
''' IDrawingDocument without triggering anything.
''' The project garbage collect procedure, potentially trig shape.delete() which in
''' return would create command.Add or command.Remove to the current document. With
''' a TemporaryDrawingDocument (Document adapter) instead of the actual current drawing
''' document the link.add is trigger but since not on an actual drawing document, it is
''' not added to the command.
''' </summary>
Public Class TemporaryDrawingDocument
    Implements IDrawingDocument


#Region "Private Members"
    ''' <summary>
    ''' Created with the instance and never replaced, so Shapes always returns this same collection.
    ''' </summary>
    Private m_Shapes As New ShapeCollection()
    ''' <summary>
    ''' Set by the constructor and by SetProject, and read back through the Project property.
    ''' </summary>
    Private m_Project As Project

#End Region

#Region "Properties"
    Public Property Name As String Implements IDrawingDocument.Name
        Get
            ' The name is fixed, and the setter below discards any value assigned.
            Return "Master Document"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public ReadOnly Property Shapes As ShapeCollection Implements IDrawingDocument.Shapes
        Get
            Return m_Shapes
        End Get
    End Property

    Public ReadOnly Property Project As Project Implements IDrawingDocument.Project
        Get
            Return m_Project
        End Get
    End Property

    Public Property PageSize As System.Drawing.Size Implements IDrawingDocument.PageSize
        Get
            ' Size is a structure, so Nothing yields an empty size with zero width and height, not
            ' a null reference.
            Return Nothing
        End Get
        Set(value As System.Drawing.Size)
        End Set
    End Property

    ''' <summary>
    ''' Callers get Nothing here and must handle a missing page setup.
    ''' </summary>
    Public ReadOnly Property PageSetup As DrawingDocumentPageSetupInfo Implements IDrawingDocument.PageSetup
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property UserCustomizable As Boolean Implements IDrawingDocument.UserCustomizable
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property UsesSkeleton As Boolean Implements IDrawingDocument.UsesSkeleton
        Get
            Return False
        End Get
    End Property

#Region " IDrawingDocument Implementation "

    ''' <summary>
    ''' Implemented privately, so it is reachable only through an IDrawingDocument reference, and it
    ''' returns Nothing.
    ''' </summary>
    Private ReadOnly Property IDrawingDocument_CustomProperties As CustomPropertyList Implements IDrawingDocument.CustomProperties
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TagManager() As TagManager Implements IDrawingDocument.TagManager
        Get
            ' Any access throws, so code that may receive this document must not ask for its tag
            ' manager.
            Throw New NotSupportedException()
        End Get
    End Property

#End Region
#End Region

#Region "Events"
    ''' <summary>
    ''' No code in this class raises these events, so handlers attached to them through the
    ''' interface are never invoked.
    ''' </summary>
    Private Event LinkCreating As IDrawingDocument.LinkCreatingEventHandler Implements IDrawingDocument.LinkCreating
    Private Event LinkCreated As IDrawingDocument.LinkCreatedEventHandler Implements IDrawingDocument.LinkCreated
    Private Event LinkRemoving As IDrawingDocument.LinkRemovingEventHandler Implements IDrawingDocument.LinkRemoving
    Private Event LinkRemoved As IDrawingDocument.LinkRemovedEventHandler Implements IDrawingDocument.LinkRemoved
    Private Event ShapeAdded As IDrawingDocument.ShapeAddedEventHandler Implements IDrawingDocument.ShapeAdded
    Private Event ShapeRemoved As IDrawingDocument.ShapeRemovedEventHandler Implements IDrawingDocument.ShapeRemoved
    Private Event CommandsChanged As IDrawingDocument.CommandsChangedEventHandler Implements IDrawingDocument.CommandsChanged
    Private Event ProjectChanged As IDocument.ProjectChangedEventHandler Implements IDocument.ProjectChanged
    Public Event BatchUpdateStarted As IDrawingDocument.BatchUpdateStartedEventHandler Implements IDrawingDocument.BatchUpdateStarted
    Public Event BatchUpdateFinished As IDrawingDocument.BatchUpdateFinishedEventHandler Implements IDrawingDocument.BatchUpdateFinished
    Public Event AfterDevicePlatformChange As IDrawingDocument.AfterDevicePlatformChangeEventHandler Implements IDrawingDocument.AfterDevicePlatformChange
    Public Event BeforeDevicePlatformChange As IDrawingDocument.BeforeDevicePlatformChangeEventHandler Implements IDrawingDocument.BeforeDevicePlatformChange
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The project may be replaced later through SetProject.
    ''' </summary>
    Public Sub New(ByVal project As Project)
        Me.m_Project = project
    End Sub
#End Region

#Region "Methods"

#Region "Implementation"
#Region " IDrawingDocument Implementation "

    ''' <summary>
    ''' The command is dropped, which is what keeps shape changes on this document out of any undo
    ''' history.
    ''' </summary>
    Private Sub IDrawingDocument_AddCommand(ByVal command As Command) Implements IDrawingDocument.AddCommand
    End Sub

    Private Sub IDrawingDocument_UndoLastCommand() Implements IDrawingDocument.UndoLastCommand
    End Sub

    Private Sub IDrawingDocument_RedoNextCommand() Implements IDrawingDocument.RedoNextCommand
    End Sub
    Private Sub IDrawingDocument_ClearUndoRedo() Implements IDrawingDocument.ClearUndoRedo
    End Sub

    ''' <summary>
    ''' The empty body returns False, the default Boolean value, so there is never anything to undo
    ''' or redo.
    ''' </summary>
    Private Function IDrawingDocument_CanUndo(ByVal inDebugMode As Boolean) As Boolean Implements IDrawingDocument.CanUndo

    End Function

    Private Function IDrawingDocument_CanRedo(ByVal inDebugMode As Boolean) As Boolean Implements IDrawingDocument.CanRedo

    End Function

    ''' <summary>
    ''' The requested maximum size is ignored because no undo stack is kept.
    ''' </summary>
    Public Sub TrimUndoStack(ByVal maximumSize As Integer) Implements IDrawingDocument.TrimUndoStack

    End Sub

    Private Sub IDocument_SetProject(ByVal prj As Project) Implements IDocument.SetProject
        ' Replaces the project given to the constructor.
        m_Project = prj
    End Sub
#End Region
#End Region

#Region "GetShapesOfType"
    ''' <summary>
    ''' Searches nested compound shapes at every level, including those that are not user
    ''' customizable.
    ''' </summary>
    Public Function GetShapesOfType(ByVal type As System.Type) As List(Of Shape) Implements IDrawingDocument.GetShapesOfType
        Dim shapes As New List(Of Shape)
        Me.GetShapesOfType(type, Me, True, True, shapes)
        Return shapes
    End Function
    ''' <summary>
    ''' Descends into every compound shape only when recursive is True; otherwise only top-level
    ''' shapes are checked.
    ''' </summary>
    Public Function GetShapesOfType(ByVal type As System.Type, ByVal recursive As Boolean) As List(Of Shape) Implements IDrawingDocument.GetShapesOfType
        Dim shapes As New List(Of Shape)
        Me.GetShapesOfType(type, Me, recursive, True, shapes)
        Return shapes
    End Function
    ''' <summary>
    ''' With recursiveInNonUserBlock False, only nested documents whose UserCustomizable is True are
    ''' searched.
    ''' </summary>
    Public Function GetShapesOfType(ByVal type As System.Type, ByVal recursive As Boolean, ByVal recursiveInNonUserBlock As Boolean) As List(Of Shape) Implements IDrawingDocument.GetShapesOfType
        Dim shapes As New List(Of Shape)
        Me.GetShapesOfType(type, Me, recursive, recursiveInNonUserBlock, shapes)
        Return shapes
    End Function

    'Recursively iterate through compound shapes within a document and adds shapes matching the given type to the list
    Private Sub GetShapesOfType(ByVal type As System.Type, ByVal fromDocument As IDrawingDocument, ByVal recursive As Boolean, ByVal recursiveInNonUserBlock As Boolean, ByVal shapeList As List(Of Shape))
        ' Shapes are visited in collection order and matches are appended to the caller's list, so
        ' nested results follow their parent's position.
        For Each shp As Shape In fromDocument.Shapes
            ' A matching shape is added but never searched further, so a matching compound shape
            ' hides its children; for example, asking for the base Shape type returns only
            ' top-level shapes.
            If type.IsAssignableFrom(shp.GetType()) Then
                'Shape matches given type, add it to the list
                shapeList.Add(shp)
            ElseIf recursive AndAlso TypeOf shp Is IDrawingDocument Then
                'Shape is a compound shape containing child shapes. Iterate recursively through it.
                If recursiveInNonUserBlock OrElse DirectCast(shp, IDrawingDocument).UserCustomizable Then
                    ' Passes True for recursive because this branch is reached only when recursion
                    ' was already requested.
                    Me.GetShapesOfType(type, DirectCast(shp, IDrawingDocument), True, recursiveInNonUserBlock, shapeList)
                End If
            Else
                ' Shapes that neither match nor can be searched are skipped.
                Continue For
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' No batch state is kept, so begin and finish calls need not be paired.
    ''' </summary>
    Public Sub BeginBatchUpdate() Implements IDrawingDocument.BeginBatchUpdate
        'Do nothing, we just need the method for implementing the IDrawingDocument interface
    End Sub

    Public Sub FinishBatchUpdate() Implements IDrawingDocument.FinishBatchUpdate
        'Do nothing, we just need the method for implementing the IDrawingDocument interface
    End Sub

#End Region

End Class
