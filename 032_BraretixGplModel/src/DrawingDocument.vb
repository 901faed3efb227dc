' Holds one drawing sheet's shapes and page setup and keeps an undo/redo history of commands for
' it. The constructor and deserialization both hook the shape collection's insert and remove
' events. Through them every added shape is bound to this document, block link events are
' forwarded, and the owning project can veto or observe each change. Page size lives in a lazily
' created page setup object, and shared helpers convert sizes between pixels, inches at 100 pixels
' each, and millimetres. Serialization writes custom properties and page setup under their own
' keys, and loading promotes older page settings into the page setup.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports System.Drawing
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Network.Data
Imports System.IO

''' <summary>
''' Implementation of a document in a Drawing Domain (MC, LCM, etc.), i.e. the ViewModel of the opened sheet
''' </summary>
<Serializable()> _
Public Class DrawingDocument
    Inherits SerializableObject
    Implements INotifyPropertyChanged, IDrawingDocument, IReceivePlatformChangeNotifications, ICopyProjectDocument


#Region "Document Content Members"
    ''' <summary>
    ''' Stored already trimmed by the Name setter and serialized under the element name "Name".
    ''' </summary>
    <XmlElementName("Name")> _
    Private m_Name As String


    ''' <summary>
    ''' Gets or sets the human identifiable name of the document
    ''' </summary>
    ''' <value>The name.</value>
    <DCDescription("DrawingDocument_Name_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <ParenthesizePropertyName(True)> _
    Public Property Name() As String Implements IDocument.Name
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            ' The comparison uses the untrimmed value. Setting "Pump " when the name is "Pump"
            ' therefore still raises PropertyChanged, with "Pump" as both old and new value. A
            ' Nothing value that differs from the current name reaches Trim and throws.
            If m_Name <> value Then
                Dim previousName As String
                previousName = m_Name
                Me.m_Name = value.Trim()
                OnPropertyChanged(New PropertyChangedEventArgs(Me, "Name", previousName, m_Name))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds top-level shapes only; shapes inside nested documents are reached through the
    ''' GetShapesOfType recursion. Its Inserting, Inserted, Removing and Removed events drive the
    ''' shape bookkeeping below.
    ''' </summary>
    <XmlElementName("Shps")> Private m_Shapes As ShapeCollection

    ''' <summary>
    ''' Gets the Shapes
    ''' </summary>
    ''' <value>The Shapes.</value>
    <Browsable(False)> Public ReadOnly Property Shapes() As ShapeCollection Implements IDrawingDocument.Shapes
        Get
            Return Me.m_Shapes
        End Get
    End Property

#End Region

#Region "Document Structure Members"

    ''' <summary>
    ''' Not serialized, so each constructor rebuilds both stacks empty and a loaded document starts
    ''' with no undo history. The top of this stack is the most recent command.
    ''' </summary>
    <NonSerialized()>
    Private m_UndoStack As Stack(Of Command)
    ''' <summary>
    ''' Holds undone commands. AddCommand empties it, so redo is only possible directly after a
    ''' chain of undos.
    ''' </summary>
    <NonSerialized()>
    Private m_RedoStack As Stack(Of Command)

#End Region

#Region "Structural relationship Members"
    ''' <summary>
    ''' The owning project. The undo/redo operations and the copy code dereference it, so they
    ''' expect the document to have been attached through SetProject.
    ''' </summary>
    <XmlElementName("Prj")> Private m_Project As Project

    <Browsable(False)> Public ReadOnly Property Project As Project Implements IDocument.Project
        Get
            Return Me.m_Project
        End Get
    End Property

    ''' <summary>
    ''' Guards only the lazy creation of the page setup object.
    ''' </summary>
    <NonSerialized()> Private m_PageSetupLock As Object = New Object

    ''' <summary>
    ''' Declared WithEvents, so OnPageSetupPropertyChanged is hooked to whatever page setup object
    ''' is assigned to this field.
    ''' </summary>
    <NonSerialized()> Private WithEvents m_PageSetup As DrawingDocumentPageSetupInfo

    Public ReadOnly Property PageSetup As DrawingDocumentPageSetupInfo Implements IDrawingDocument.PageSetup
        Get
            SyncLock m_PageSetupLock
                ' The Nothing check and the creation both happen under the lock, so concurrent
                ' first reads cannot create two different objects.
                If m_PageSetup Is Nothing Then
                    m_PageSetup = New DrawingDocumentPageSetupInfo()
                End If
            End SyncLock
            Return m_PageSetup
        End Get
    End Property

    ''' <summary>
    ''' Not serialized through the field. GetObjectData writes it explicitly under "CPS" and
    ''' SetObjectData reads it back. The CustomProperties property creates it on first access.
    ''' </summary>
    <NonSerialized()> Private m_CustomProperties As CustomPropertyList

    ''' <summary>
    ''' Used only while the document has no project; see the TagManager property.
    ''' </summary>
    <NonSerialized()> Private m_TagManager As TagManager

    ''' <summary>
    ''' Constant True for this document type. GetShapesOfType reads the same flag on nested
    ''' documents to decide whether to search them when recursiveInNonUserBlock is False.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property UserCustomizable As Boolean Implements IDrawingDocument.UserCustomizable
        Get
            Return True
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property UsesSkeleton As Boolean Implements IDrawingDocument.UsesSkeleton
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Private, so outside this class it is reachable only through the IDrawingDocument interface;
    ''' CopyCustomPropertiesFrom works around that by serializing. An empty list is created on the
    ''' first read.
    ''' </summary>
    Private ReadOnly Property CustomProperties As CustomPropertyList Implements IDrawingDocument.CustomProperties
        Get
            If m_CustomProperties Is Nothing Then
                m_CustomProperties = New CustomPropertyList()
            End If
            Return m_CustomProperties
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property TagManager As TagManager Implements IDrawingDocument.TagManager
        Get
            ' Without a project, a private manager is created on first use and kept. Once a
            ' project is set, the private manager is dropped and the project's manager is
            ' returned, so tags held locally before attaching are not carried over.
            If Me.Project Is Nothing Then
                If m_TagManager Is Nothing Then
                    m_TagManager = New TagManager()
                End If
                Return m_TagManager
            Else
                m_TagManager = Nothing
                Return Me.Project.TagManager
            End If
        End Get
    End Property


#End Region

#Region "IDrawingDocumentMembers"
    ''' <summary>
    ''' Re-raised from each block in m_Shapes, with this document as sender, by the OnBlockLink
    ''' handlers wired in OnShapeInserted.
    ''' </summary>
    Public Event LinkCreating(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkCreatingEventArgs) Implements IDrawingDocument.LinkCreating
    Public Event LinkCreated(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkCreatedEventArgs) Implements IDrawingDocument.LinkCreated
    Public Event LinkRemoving(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkRemovingEventArgs) Implements IDrawingDocument.LinkRemoving
    Public Event LinkRemoved(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkRemovedEventArgs) Implements IDrawingDocument.LinkRemoved
    ''' <summary>
    ''' Raised after the shape is in the collection and bound to this document, and before the
    ''' project is told.
    ''' </summary>
    Public Event ShapeAdded(ByVal sender As Object, ByVal e As Shapes.ShapeEventArgs) Implements IDrawingDocument.ShapeAdded
    Public Event ShapeRemoved(ByVal sender As Object, ByVal e As Shapes.ShapeEventArgs) Implements IDrawingDocument.ShapeRemoved
    ''' <summary>
    ''' Raised after every change to either stack, so undo/redo UI can re-query CanUndo and CanRedo.
    ''' </summary>
    Public Event CommandsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDrawingDocument.CommandsChanged
    Public Event ProjectChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDocument.ProjectChanged
    ''' <summary>
    ''' Raised once per outermost BeginBatchUpdate/FinishBatchUpdate pair, not for nested pairs.
    ''' </summary>
    Public Event BatchUpdateStarted(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDrawingDocument.BatchUpdateStarted
    Public Event BatchUpdateFinished(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDrawingDocument.BatchUpdateFinished
    ''' <summary>
    ''' This event and BeforeDevicePlatformChange bracket NotifyDevicePlatformChanged, and both
    ''' always carry Nothing as event data.
    ''' </summary>
    Public Event AfterDevicePlatformChange(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDrawingDocument.AfterDevicePlatformChange
    Public Event BeforeDevicePlatformChange(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDrawingDocument.BeforeDevicePlatformChange
#End Region

#Region "INotifyPropertyChanged Implementation"
    Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Methods"

    Public Sub New()
        Me.New("New Programming Sheet")
    End Sub

    ''' <summary>
    ''' Builds an empty document with no project. The name is stored as given, without trimming,
    ''' because the Name setter is bypassed.
    ''' </summary>
    Public Sub New(ByVal name As String)
        MyBase.New()
        Me.m_Shapes = New ShapeCollection
        Me.m_Name = name
        Me.m_UndoStack = New Stack(Of Command)
        Me.m_RedoStack = New Stack(Of Command)

        ' These four handlers are the only route by which shapes are bound to this document and
        ' the project is notified. OnAfterDeserialization adds the same four for loaded documents.
        AddHandler m_Shapes.Inserting, AddressOf OnShapeInserting
        AddHandler m_Shapes.Inserted, AddressOf OnShapeInserted
        AddHandler m_Shapes.Removing, AddressOf OnShapeRemoving
        AddHandler m_Shapes.Removed, AddressOf OnShapeRemoved
    End Sub
    ''' <summary>
    ''' Creates a new instance of <see cref="DrawingDocument"/> class.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The base constructor restores the serialized state. The undo and redo stacks are not
        ' serialized, so they must be recreated here. The shape collection handlers are wired
        ' later, in OnAfterDeserialization.
        MyBase.New(info, context)
        Me.m_UndoStack = New Stack(Of Command)
        Me.m_RedoStack = New Stack(Of Command)
    End Sub

    ''' <summary>
    ''' Lets the project veto an insertion: its answer in the cancel arguments is copied back into
    ''' the collection's arguments. With no project, every insert proceeds.
    ''' </summary>
    Private Sub OnShapeInserting(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of Shapes.Shape))
        If Me.Project IsNot Nothing Then
            Dim cancelEvent As New CancelShapeEventArgs(e.Element, Me)
            Me.Project.OnShapeAdding(cancelEvent)
            e.Cancel = cancelEvent.Cancel
        End If
    End Sub

    Private Sub OnShapeInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Shapes.Shape))
        ' Binds the shape to this document before any listener hears of the insertion.
        e.Element.SetDocument(Me)

        ' Only blocks carry links. Their four link events are forwarded so listeners can subscribe
        ' once on the document instead of on every block.
        If TypeOf e.Element Is Blocks.Block Then
            Dim bk As Blocks.Block = DirectCast(e.Element, Blocks.Block)
            AddHandler bk.LinkCreated, AddressOf OnBlockLinkCreated
            AddHandler bk.LinkCreating, AddressOf OnBlockLinkCreating
            AddHandler bk.LinkRemoving, AddressOf OnBlockLinkRemoving
            AddHandler bk.LinkRemoved, AddressOf OnBlockLinkRemoved
        End If

        RaiseEvent ShapeAdded(Me, New Shapes.ShapeEventArgs(e.Element))

        ' The project is notified after the document's own listeners.
        If Me.Project IsNot Nothing Then
            Me.Project.OnShapeAdded(New Shapes.ShapeEventArgs(e.Element))
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnShapeInserting; with no project, removals always proceed.
    ''' </summary>
    Private Sub OnShapeRemoving(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of Shapes.Shape))
        If Me.Project IsNot Nothing Then
            ' Check with the project if this shape can be removed
            Dim cancelEvent As New CancelShapeEventArgs(e.Element, Me)
            Me.Project.OnShapeRemoving(cancelEvent)
            e.Cancel = cancelEvent.Cancel
        End If
    End Sub

    Private Sub OnShapeRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Shapes.Shape))

        ' ClearLinks runs before the handlers are detached, so any link events it raises are still
        ' forwarded to document listeners.
        If TypeOf e.Element Is Blocks.Block Then
            Dim bk As Blocks.Block = DirectCast(e.Element, Blocks.Block)
            bk.ClearLinks()
            RemoveHandler bk.LinkCreated, AddressOf OnBlockLinkCreated
            RemoveHandler bk.LinkCreating, AddressOf OnBlockLinkCreating
            RemoveHandler bk.LinkRemoving, AddressOf OnBlockLinkRemoving
            RemoveHandler bk.LinkRemoved, AddressOf OnBlockLinkRemoved
        End If

        ' Raised while the shape still refers to this document; the binding is cleared only at the
        ' end.
        RaiseEvent ShapeRemoved(Me, New Shapes.ShapeEventArgs(e.Element))

        If Me.Project IsNot Nothing Then
            Me.Project.OnShapeRemoved(New Shapes.ShapeEventArgs(e.Element))
        End If

        ' Reverses the SetDocument(Me) done in OnShapeInserted.
        e.Element.SetDocument(Nothing)
    End Sub

#Region "Block Events"
    ''' <summary>
    ''' Each forwarder swaps the sender for the document but passes on the block's own
    ''' event-argument object unchanged.
    ''' </summary>
    Private Sub OnBlockLinkCreating(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkCreatingEventArgs)
        RaiseEvent LinkCreating(Me, e)
    End Sub
    Private Sub OnBlockLinkCreated(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkCreatedEventArgs)
        RaiseEvent LinkCreated(Me, e)
    End Sub
    Private Sub OnBlockLinkRemoving(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkRemovingEventArgs)
        RaiseEvent LinkRemoving(Me, e)
    End Sub
    Private Sub OnBlockLinkRemoved(ByVal sender As Object, ByVal e As Shapes.Blocks.LinkRemovedEventArgs)
        RaiseEvent LinkRemoved(Me, e)
    End Sub
#End Region

    ''' <summary>
    ''' Handles the PageSetup property changes.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="PropertyChangedEventArgs"/> instance containing the event data.</param>
    Protected Overridable Sub OnPageSetupPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles m_PageSetup.PropertyChanged
        ' Only PageSize changes surface on the document, renamed to the document's "PageSize"
        ' property and carrying the original old and new values. Other page setup properties are
        ' not re-raised here.
        If e.PropertyName = "PageSize" Then
            OnPropertyChanged(New PropertyChangedEventArgs(Me, "PageSize", e.OldValue, e.NewValue))
        End If
    End Sub

#Region "Serialization"
    Protected Overrides Sub OnAfterDeserialization(ByVal info As System.Runtime.Serialization.SerializationInfo)
        ' After the base hook runs, legacy page values found in the custom properties are written
        ' into PageSetup, replacing whatever it held.
        MyBase.OnAfterDeserialization(info)
        PromotePageSetupLegacyCustomProperties()

        ' The shape collection events must be wired again after deserialization
        AddHandler m_Shapes.Inserting, AddressOf OnShapeInserting
        AddHandler m_Shapes.Inserted, AddressOf OnShapeInserted
        AddHandler m_Shapes.Removing, AddressOf OnShapeRemoving
        AddHandler m_Shapes.Removed, AddressOf OnShapeRemoved
    End Sub

    ''' <summary>
    ''' Handles page settings kept as custom properties named "PageSizeOption", "PrintZoomOption"
    ''' and "PrintZoomValue". Each entry found is copied into PageSetup and then removed from the
    ''' list, so the next save carries it only in the page setup. Missing entries leave PageSetup
    ''' unchanged.
    ''' </summary>
    Private Sub PromotePageSetupLegacyCustomProperties()

        Dim cpi As CustomPropertyInfo = CustomProperties("PageSizeOption")
        If cpi IsNot Nothing Then
            ' The enum may have been stored as a member name or as a number. A string goes through
            ' Enum.Parse, which throws on a name the enum lacks; any other value is cast directly.
            If TypeOf cpi.Value Is String Then
                PageSetup.PageSizeOption = CType(System.Enum.Parse(GetType(PageSizeOptions), CStr(cpi.Value)), PageSizeOptions)
            Else
                PageSetup.PageSizeOption = CType(cpi.Value, PageSizeOptions)
            End If
            CustomProperties.Remove(cpi)
        End If

        cpi = CustomProperties("PrintZoomOption")
        If cpi IsNot Nothing Then
            If TypeOf cpi.Value Is String Then
                PageSetup.PrintZoomOption = CType(System.Enum.Parse(GetType(PrintZoomOptions), CStr(cpi.Value)), PrintZoomOptions)
            Else
                PageSetup.PrintZoomOption = CType(cpi.Value, PrintZoomOptions)
            End If
            CustomProperties.Remove(cpi)
        End If

        cpi = CustomProperties("PrintZoomValue")
        If cpi IsNot Nothing Then
            ' CInt accepts a number or a numeric string; a stored "150" becomes 150.
            PageSetup.PrintZoomValue = CInt(cpi.Value)
            CustomProperties.Remove(cpi)
        End If
    End Sub

#End Region

#Region "Command"

    ''' <summary>
    ''' Adds the command.
    ''' </summary>
    ''' <param name="command">The command.</param>
    Public Sub AddCommand(ByVal command As Command) Implements IDrawingDocument.AddCommand
        ' Each stack operation marks the project as changed first, which requires Project to be
        ' set. This method only records the command; nothing here runs it.
        Me.Project.NotifyProjectChanged()
        ' A new command starts a new history branch, so commands undone earlier can no longer be
        ' redone.
        Me.m_RedoStack.Clear()
        Me.m_UndoStack.Push(command)
        ' Keeps at most GeneralSettings.NumberOfUndoLevels commands by dropping the oldest.
        Me.TrimUndoStack(GeneralSettings.NumberOfUndoLevels)
        OnCommandsChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Undoes the last command.
    ''' </summary>
    Public Sub UndoLastCommand() Implements IDrawingDocument.UndoLastCommand
        ' An empty stack returns silently, with no project notification and no CommandsChanged.
        If Me.m_UndoStack.Count = 0 Then
            ' Do nothing
            Return
        End If

        Me.Project.NotifyProjectChanged()

        ' The command moves to the redo stack only after Undo returns. If Undo throws, the command
        ' is in neither stack.
        Dim lastCommand As Command = Me.m_UndoStack.Pop()
        lastCommand.Undo()
        Me.m_RedoStack.Push(lastCommand)

        OnCommandsChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Redoes the next command.
    ''' </summary>
    Public Sub RedoNextCommand() Implements IDrawingDocument.RedoNextCommand
        If Me.m_RedoStack.Count = 0 Then
            ' Do nothing
            Return
        End If

        Me.Project.NotifyProjectChanged()

        ' Mirrors UndoLastCommand: the popped command is redone, then pushed back onto the undo
        ' stack.
        Dim nextCommand As Command = Me.m_RedoStack.Pop()
        nextCommand.Redo()
        Me.m_UndoStack.Push(nextCommand)

        OnCommandsChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Clears the undo redo.
    ''' </summary>
    Public Sub ClearUndoRedo() Implements IDrawingDocument.ClearUndoRedo
        ' Unlike the other stack operations, this does not notify the project.
        Me.m_UndoStack.Clear()
        Me.m_RedoStack.Clear()
        OnCommandsChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Whether an "Undo" command can be executed or not.
    ''' </summary>
    ''' <param name="inDebugMode"></param>
    Public Function CanUndo(ByVal inDebugMode As Boolean) As Boolean Implements IDrawingDocument.CanUndo
        If Me.m_UndoStack.Count = 0 Then
            Return False
        End If

        ' Outside debug mode any recorded command can be undone. In debug mode only the top
        ' command counts: if its CanExecuteWhileDebugging is False, Undo is disabled even when
        ' older commands would allow it.
        Return Not inDebugMode OrElse Me.m_UndoStack.Peek().CanExecuteWhileDebugging
    End Function

    ''' <summary>
    ''' Whether a "Redo" command can be executed or not.
    ''' </summary>
    ''' <param name="inDebugMode"></param>
    Public Function CanRedo(ByVal inDebugMode As Boolean) As Boolean Implements IDrawingDocument.CanRedo
        If Me.m_RedoStack.Count = 0 Then
            Return False
        End If

        ' Same rule as CanUndo, applied to the top of the redo stack.
        Return Not inDebugMode OrElse Me.m_RedoStack.Peek().CanExecuteWhileDebugging
    End Function

    ''' <summary>
    ''' Trims the undo stack if too big.
    ''' </summary>
    ''' <param name="maximumSize">Size of the maximum.</param>
    Public Sub TrimUndoStack(ByVal maximumSize As Integer) Implements IDrawingDocument.TrimUndoStack
        ' Example with c1 (oldest) to c5 and maximumSize 3: ToArray gives newest-first [c5..c1],
        ' and Reverse turns it into [c1..c5]. The copy starts at index 5-3=2, giving [c3,c4,c5].
        ' The Stack constructor pushes them in that order, so c5 is on top again. A maximumSize of
        ' 0 empties the stack.
        If Me.m_UndoStack.Count > maximumSize Then
            Dim commands As Command() = New Command((maximumSize) - 1) {}
            Dim undoStackArray As Command() = Me.m_UndoStack.ToArray()
            Array.Reverse(undoStackArray)
            Array.Copy(undoStackArray, (Me.m_UndoStack.Count - maximumSize), commands, 0, maximumSize)
            Me.m_UndoStack = New Stack(Of Command)(commands)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Sets the project.
    ''' </summary>
    ''' <param name="prj">The project.</param>
    Private Sub SetProject(ByVal prj As Project) Implements IDocument.SetProject
        If prj Is Nothing Then
            'We deassign block resources since the document is removed from the project
            'If we don't do it, the document will stay in the bin and won't be able to change anymore the resources
            For Each currentShape As Shapes.Shape In Me.Shapes
                ' Only top-level shapes in m_Shapes are visited, and shapes that are not blocks
                ' are skipped.
                Dim bk As Block = TryCast(currentShape, Block)
                If bk IsNot Nothing Then bk.DeassignResources()
            Next
        End If
        ' ProjectChanged fires for both attaching and detaching.
        Me.m_Project = prj
        OnProjectChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Gets all the shapes of the specified type from this instance.
    ''' </summary>
    ''' <param name="type">The shape type to look for.</param>
    ''' <returns>The list of matching shapes</returns>
    Public Function GetShapesOfType(ByVal type As Type) As List(Of Shapes.Shape) Implements IDrawingDocument.GetShapesOfType
        Dim matchingShapes As New List(Of Shapes.Shape)

        ' This overload searches nested documents of every kind.
        GetShapesOfType(type, Me, True, True, matchingShapes)

        Return matchingShapes
    End Function

    ''' <summary>
    ''' Gets all the shapes of the specified type from this instance.
    ''' </summary>
    ''' <param name="type">The shape type to look for.</param>
    ''' <param name="recursive">Whether the search should be recursive and investigate in sub-collections.</param>
    ''' <returns>The list of matching shapes</returns>
    Public Function GetShapesOfType(ByVal type As Type, ByVal recursive As Boolean) As List(Of Shapes.Shape) Implements IDrawingDocument.GetShapesOfType
        Dim matchingShapes As New List(Of Shapes.Shape)
        GetShapesOfType(type, Me, recursive, True, matchingShapes)
        Return matchingShapes
    End Function

    Public Function GetShapesOfType(ByVal type As Type, ByVal recursive As Boolean, ByVal recursiveInNonUserBlock As Boolean) As List(Of Shapes.Shape) Implements IDrawingDocument.GetShapesOfType
        Dim matchingShapes As New List(Of Shapes.Shape)
        GetShapesOfType(type, Me, recursive, recursiveInNonUserBlock, matchingShapes)
        Return matchingShapes
    End Function

    ''' <summary>
    ''' Walks depth-first and appends to the caller's list in collection order. A shape matching the
    ''' type is added and not searched further, even if it is itself a nested document. Non-matching
    ''' shapes that implement IDrawingDocument are searched only when recursiveInNonUserBlock is
    ''' True or they are UserCustomizable. Because of IsAssignableFrom, subclasses of type also
    ''' match.
    ''' </summary>
    Private Sub GetShapesOfType(ByVal type As Type, ByVal fromDocument As IDrawingDocument, ByVal recursive As Boolean, ByVal recursiveInNonUserBlock As Boolean, ByVal shapeList As List(Of Shapes.Shape))
        For Each currentShape As Shapes.Shape In fromDocument.Shapes
            If type.IsAssignableFrom(currentShape.GetType) Then
                shapeList.Add(currentShape)
            ElseIf recursive AndAlso TypeOf currentShape Is IDrawingDocument Then
                If recursiveInNonUserBlock OrElse DirectCast(currentShape, IDrawingDocument).UserCustomizable Then
                    GetShapesOfType(type, DirectCast(currentShape, IDrawingDocument), True, recursiveInNonUserBlock, shapeList)
                End If
            End If
        Next
    End Sub

#Region "Serialization"

    ''' <summary>
    ''' Populates a <see cref="System.Runtime.Serialization.SerializationInfo"></see> with the data needed to serialize the target object.
    ''' </summary>
    ''' <param name="info">The <see cref="SerializationInfo"></see> to populate with data.</param>
    ''' <param name="context">The destination (see <see cref="StreamingContext"></see>) for this serialization.</param>
    ''' <exception cref="System.Security.SecurityException">The caller does not have the required permission. </exception>
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Page setup is read through the property, so a document that never touched it still
        ' writes a freshly created default. Custom properties are written from the field and may
        ' be Nothing.
        MyBase.GetObjectData(info, context)
        info.AddValue("CPS", Me.m_CustomProperties)
        info.AddValue("PageSetup", Me.PageSetup)
    End Sub

    ''' <summary>
    ''' Sets data in object before using the ISerializable constructor.
    ''' </summary>
    ''' <param name="info"></param>
    Protected Overrides Sub SetObjectData(info As SerializationInfo)
        MyBase.SetObjectData(info)
        ' Missing keys fall back to Nothing. The older "PS" size is applied last, so when present
        ' it overrides the page size of the restored page setup.
        SerializationTools.TryGetElementInSerializationInfo(info, "CPS", m_CustomProperties, Nothing)
        SerializationTools.TryGetElementInSerializationInfo(info, "PageSetup", m_PageSetup, Nothing)

        Me.TryGetPageSizeLegacySerializationInfo(info)
    End Sub

    Private Sub TryGetPageSizeLegacySerializationInfo(ByVal info As SerializationInfo)
        ' ps starts without a value and gets one only from a "PS" entry. Assigning PageSize
        ' creates the page setup if needed.
        Dim ps As System.Drawing.Size? = New System.Drawing.Size?
        SerializationTools.TryGetElementInSerializationInfo(info, "PS", ps, Nothing)
        If ps.HasValue Then
            PageSize = ps.Value
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Raises the <see cref="PropertyChanged"/> event.
    ''' </summary>
    ''' <param name="e">The <see cref="PropertyChangedEventArgs"/> instance containing the event data.</param>
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Protected Overridable Sub OnAfterDevicePlatformChange(ByVal e As System.EventArgs)
        RaiseEvent AfterDevicePlatformChange(Me, e)
    End Sub

    Protected Overridable Sub OnBeforeDevicePlatformChange(ByVal e As System.EventArgs)
        RaiseEvent BeforeDevicePlatformChange(Me, e)
    End Sub

    Protected Overridable Sub OnCommandsChanged(ByVal e As System.EventArgs)
        RaiseEvent CommandsChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Raises the ProjectChanged event for this document so that the associated project
    ''' understands that it has changed.
    ''' </summary>    
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Protected Overridable Sub OnProjectChanged(ByVal e As System.EventArgs)
        RaiseEvent ProjectChanged(Me, e)
    End Sub

    Protected Overridable Sub OnBatchUpdateStarted(ByVal e As System.EventArgs)
        RaiseEvent BatchUpdateStarted(Me, e)
    End Sub

    Protected Overridable Sub OnBatchUpdateFinished(ByVal e As System.EventArgs)
        RaiseEvent BatchUpdateFinished(Me, e)
    End Sub


    <NonSerialized()> Private m_BatchUpdateCount As Integer

    Public Sub BeginBatchUpdate() Implements IDrawingDocument.BeginBatchUpdate
        ' Only the first Begin raises BatchUpdateStarted. For Begin, Begin, Finish, Finish,
        ' Started fires once and Finished fires once, on the last Finish.
        m_BatchUpdateCount += 1
        If Me.m_BatchUpdateCount = 1 Then
            OnBatchUpdateStarted(EventArgs.Empty)
        End If
    End Sub

    Public Sub FinishBatchUpdate() Implements IDrawingDocument.FinishBatchUpdate
        m_BatchUpdateCount -= 1
        ' The count is clamped at 0. An extra Finish without a matching Begin still raises
        ' BatchUpdateFinished but leaves the count at 0, so the next Begin raises Started again.
        If Me.m_BatchUpdateCount <= 0 Then
            OnBatchUpdateFinished(EventArgs.Empty)
            m_BatchUpdateCount = 0
        End If
    End Sub

    Private Sub NotifyDevicePlatformChanged(e As EventArgs) Implements IReceivePlatformChangeNotifications.NotifyDevicePlatformChanged
        ' The document's own events get Nothing as data. Only the top-level shapes are told of the
        ' change, and each receives the original e.
        OnBeforeDevicePlatformChange(Nothing)
        For Each currentShape As Shapes.Shape In Me.Shapes
            currentShape.NotifyDevicePlatformChanged(e)
        Next
        OnAfterDevicePlatformChange(Nothing)
    End Sub

    Friend Shared Sub ValidatePageSize(ByVal value As System.Drawing.Size)
        ' The message reports pixel values, through the private single-argument overload.
        If Not IsPageSizeValid(value) Then Throw New ArgumentException(GetPageSizeErrorInfo(value))
    End Sub


    Public Shared Function IsPageSizeValid(ByVal value As System.Drawing.Size)
        Dim condition As Boolean
        condition = True 'to avoid warning
        ' Each comparison is tested against True, so the chain is true when any one bound is
        ' broken. A size is valid only when width and height are both between 200 and 10000 pixels
        ' inclusive: 850 x 1100 passes, 150 x 1100 fails.
        If condition = (value.Width < MinimumPagePixelWidth) OrElse condition = (value.Height < MinimumPagePixelHeight) OrElse _
            condition = (value.Width > MaximumPagePixelWidth) OrElse condition = (value.Height > MaximumPagePixelHeight) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Converts the offending size and the fixed limits before formatting. In the US system the
    ''' limits become 2 to 100 inches; otherwise they become 50.8 to 2540 mm. Argument 0 is a line
    ''' break or empty, 1-2 are the size, 3-6 are the limits and 7 is the unit name.
    ''' </summary>
    Public Shared Function GetPageSizeErrorInfo(ByVal pixelSize As Size, ByVal displayUnit As MeasurementSystem, ByVal multipleLine As Boolean) As String
        Dim width As Single = Convert(pixelSize.Width, displayUnit)
        Dim height As Single = Convert(pixelSize.Height, displayUnit)
        Dim maxW As Single, maxH As Single, minW As Single, minH As Single
        minW = Convert(MinimumPagePixelWidth, displayUnit)
        minH = Convert(MinimumPagePixelHeight, displayUnit)
        maxW = Convert(MaximumPagePixelWidth, displayUnit)
        maxH = Convert(MaximumPagePixelHeight, displayUnit)
        ' Message
        Return String.Format(My.Resources.Model_Strings.DrawingDocument_PageSize, IIf(multipleLine, Environment.NewLine, String.Empty), width, height, minW, minH, maxW, maxH, GetUnitNameOnMeasurementSystem(displayUnit))
    End Function
    ''' <summary>
    ''' Uses the same format arguments as the public overload, with raw pixel values and the pixel
    ''' unit name.
    ''' </summary>
    Private Shared Function GetPageSizeErrorInfo(ByVal pixelSize As Size) As String
        ' Message
        Return String.Format(My.Resources.Model_Strings.DrawingDocument_PageSize, String.Empty, pixelSize.Width, pixelSize.Height, MinimumPagePixelWidth, MinimumPagePixelHeight, MaximumPagePixelWidth, MaximumPagePixelHeight, My.Resources.Model_Strings.DrawingDocument_Unit_Pixels)
    End Function


    ''' <summary>
    ''' Only MeasurementSystem.US means inches; every other value is treated as millimetres, as in
    ''' the helpers below.
    ''' </summary>
    Private Shared Function Convert(ByVal value As Single, ByVal unit As MeasurementSystem) As Single
        Select Case unit
            Case MeasurementSystem.US
                Return GetInchOnPixel(value)

            Case Else
                Return GetMillimeterOnPixel(value)
        End Select
    End Function


    ''' <summary>
    ''' Gets or sets the size of the page (MC, LCM, etc... Block).
    ''' </summary> 
    <Browsable(False)> Public Property PageSize As Size Implements IDrawingDocument.PageSize
        Get
            ' The value lives only in PageSetup, so changes reach document listeners through
            ' OnPageSetupPropertyChanged.
            Return Me.PageSetup.PageSize
        End Get
        Set(value As Size)
            Me.PageSetup.PageSize = value
        End Set
    End Property

    ''' <summary>
    ''' Inclusive page bounds in pixels, as checked by IsPageSizeValid.
    ''' </summary>
    Public Const MinimumPagePixelWidth As Integer = 200
    Public Const MinimumPagePixelHeight As Integer = 200

    Public Const MaximumPagePixelWidth As Integer = 10000
    Public Const MaximumPagePixelHeight As Integer = 10000


#End Region

#Region "Page size helpers"

    Public Shared Function GetUnitNameOnMeasurementSystem(ByVal unit As MeasurementSystem) As String
        Select Case unit
            Case MeasurementSystem.US
                Return My.Resources.Model_Strings.DrawingDocument_Unit_Inches
            Case Else
                Return My.Resources.Model_Strings.DrawingDocument_Unit_Millimeters
        End Select
    End Function

    ''' <summary>
    ''' Millimetre example: "210" by "297" becomes 210/0.254 = 826.77 and 297/0.254 = 1169.29, which
    ''' CInt rounds to 827 x 1169 pixels.
    ''' </summary>
    Public Shared Function GetPixelSizeOnMeasurementSystem(ByVal width As String, ByVal height As String, ByVal unit As MeasurementSystem) As Size
        ' Size.Empty is returned when either string is not numeric.
        If Not IsNumeric(width) OrElse Not IsNumeric(height) Then
            Return Size.Empty
        ElseIf unit = MeasurementSystem.US Then
            Return GetPixelSizeOnInch(width, height)
        Else
            Return GetPixelSizeOnMillimeter(width, height)
        End If
    End Function

    ''' <summary>
    ''' Chooses the inch or millimetre conversion for a SizeF, using the same unit rule as Convert.
    ''' </summary>
    Private Shared Function GetPixelSizeOnMeasurementSystem(ByVal value As SizeF, ByVal unit As MeasurementSystem) As Size
        If unit = MeasurementSystem.US Then
            Return GetPixelSizeOnInch(value)
        Else
            Return GetPixelSizeOnMillimeter(value)
        End If
    End Function

    Private Shared Function GetSizeOnMeasurementSystemFromPixel(ByVal value As Size, ByVal unit As MeasurementSystem) As SizeF
        If unit = MeasurementSystem.US Then
            Return GetInchSizeOnPixel(value)
        Else
            Return GetMillimeterSizeOnPixel(value)
        End If
    End Function

    ''' <summary>
    ''' Works on a single value: 8.5 inches gives 850 pixels, and 210 mm gives about 826.77.
    ''' </summary>
    Public Shared Function GetPixelValueOnMeasurementSystem(ByVal value As Single, ByVal unit As MeasurementSystem) As Single
        If unit = MeasurementSystem.US Then
            Return GetPixelOnInch(value)
        Else
            Return GetPixelOnMillimeter(value)
        End If
    End Function

    Public Shared Function GetValueOnMeasurementSystemFromPixel(ByVal value As Single, ByVal unit As MeasurementSystem) As Single
        If unit = MeasurementSystem.US Then
            Return GetInchOnPixel(value)
        Else
            Return GetMillimeterOnPixel(value)
        End If
    End Function

#Region "Imperial--Pixel Support"
    Private Shared Function GetPixelSizeOnInch(ByVal value As SizeF) As Size
        Return New Size(CInt(GetPixelOnInch(value.Width)), CInt(GetPixelOnInch(value.Height)))
    End Function

    Private Shared Function GetPixelSizeOnInch(ByVal width As String, ByVal height As String) As Size
        ' This returns Size.Empty only when both strings are non-numeric. The public caller has
        ' already returned Size.Empty when either one is.
        If Not IsNumeric(width) AndAlso Not IsNumeric(height) Then
            Return Size.Empty
        Else
            Return New Size(CInt(GetPixelOnInch(CSng(width))), CInt(GetPixelOnInch(CSng(height))))
        End If
    End Function

    Private Shared Function GetInchSizeOnPixel(ByVal value As Size) As SizeF
        Return New SizeF(GetInchOnPixel(value.Width), GetInchOnPixel(value.Height))
    End Function
#End Region

#Region "Millimeter--Pixel Support"

    Private Shared Function GetPixelSizeOnMillimeter(ByVal width As String, ByVal height As String) As Size
        ' Same check as the inch version: Size.Empty only when both strings are non-numeric.
        If Not IsNumeric(width) AndAlso Not IsNumeric(height) Then
            Return Size.Empty
        Else
            Return New Size(CInt(GetPixelOnMillimeter(CSng(width))), CInt(GetPixelOnMillimeter(CSng(height))))
        End If
    End Function

    Private Shared Function GetPixelSizeOnMillimeter(ByVal value As SizeF) As Size
        Return New Size(CInt(GetPixelOnMillimeter(value.Width)), CInt(GetPixelOnMillimeter(value.Height)))
    End Function

    Private Shared Function GetMillimeterSizeOnPixel(ByVal value As Size) As SizeF
        Return New SizeF(GetMillimeterOnPixel(value.Width), GetMillimeterOnPixel(value.Height))
    End Function

#End Region

#Region "Inch--Pixel Support"
    ''' <summary>
    ''' A fixed scale of 100 pixels per inch, independent of screen resolution; 3 inches gives 300.
    ''' </summary>
    Public Shared Function GetPixelOnInch(ByVal value As Single) As Single
        Return value * 100
    End Function
    Private Shared Function GetInchOnPixel(ByVal value As Single) As Single
        Return value / 100
    End Function
#End Region

#Region "Milimeter--Pixel Support"

    'Based on the inch unit: 100 pixels per inch
    Public Shared Function GetPixelOnMillimeter(ByVal value As Single) As Single
        ' 1 mm is 1/25.4 inch, so at 100 pixels per inch it is 100/25.4 = 1/0.254 ≈ 3.937 pixels.
        Return CSng(value / 0.254)
    End Function

    Private Shared Function GetMillimeterOnPixel(ByVal value As Single) As Single
        ' The reverse conversion: 1000 pixels times 0.254 is 254 mm.
        Return CSng(value * 0.254)
    End Function

#End Region

#End Region

#Region "User Customizable Drawing Document"

    ''' <summary>
    ''' The XmlFormatter round trip gives this document its own deserialized list rather than the
    ''' source's object. Reading the source's CustomProperties creates an empty list there if it had
    ''' none.
    ''' </summary>
    Private Sub CopyCustomPropertiesFrom(ByVal fromDocument As DrawingDocument)
        ' Due to protection level, we can copy only via Serialize Method:
        Using mi As New MemoryStream
            Dim f As New XmlFormatter
            f.Serialize(mi, fromDocument.CustomProperties)
            mi.Position = 0
            Me.m_CustomProperties = f.Deserialize(mi)
        End Using
    End Sub

    ''' <summary>
    ''' Basic (most used) overload for CopyDrawingDocumentToProject. 
    ''' (Example: used when multiselection is made from preconfigured resource places)
    ''' </summary>
    ''' <param name="targetProject">Project destination to copy the document</param>
    ''' <returns>The created document</returns>
    Public Function CopyDocumentToProject(ByVal targetProject As Project) As IDocument Implements ICopyProjectDocument.CopyDocumentToProject
        ' Defaults: resource numbers are auto-incremented and preconfigured resources are used,
        ' without preferring them.
        Return CopyDocumentToProject(targetProject, True, True, False)
    End Function

    ''' <summary>
    ''' Overload for CopyDrawingDocumentToProject.
    ''' (Example: used when multiselection is made from preconfigured resource places)
    ''' </summary>
    ''' <param name="targetProject">Project destination to copy the document</param>
    ''' <param name="autoIncrementNumbers">Tell if we need to calculate the resource number during copy</param>
    ''' <param name="usePreconfiguredResources">tell if we need to Use preconfigured resources or if we need to regenerate resources</param>
    ''' <returns>The created document</returns>
    Public Function CopyDocumentToProject(ByVal targetProject As Project, ByVal autoIncrementNumbers As Boolean, usePreconfiguredResources As Boolean) As IDocument
        Return CopyDocumentToProject(targetProject, autoIncrementNumbers, usePreconfiguredResources, False)
    End Function

    ''' <summary>
    ''' Redirection overload for CopyDrawingDocumentToProject
    ''' (Example: use when copy of document is made)
    ''' </summary>
    ''' <param name="targetProject">Project destination to copy the document</param>
    ''' <param name="autoIncrementNumbers">Tell if we need to calculate the resource number during copy</param>
    ''' <param name="usePreconfiguredResources">tell if we need to Use preconfigured resources or if we need to regenerate resources</param>
    ''' <returns>The created document</returns>
    Public Function CopyDocumentToProject(ByVal targetProject As Project, ByVal autoIncrementNumbers As Boolean, usePreconfiguredResources As Boolean, preferPreconfiguredResources As Boolean) As IDocument
        ' Create Drawing Document
        Dim newDrawingDoc As New DrawingDocument("Copy of " + Me.Name)
        ' The new document joins the target project before page setup, custom properties and
        ' shapes are copied into it.
        targetProject.Documents.Add(newDrawingDoc)

        ' Copy ALL Page Setup info:
        newDrawingDoc.PageSetup.CopyFrom(Me.PageSetup)

        ' Copy ALL custom Properties:
        newDrawingDoc.CopyCustomPropertiesFrom(Me)

        ' NOTE: DOC ARE NOT MIXED (we proceed by drawing template)
        ' Copy ALL shapes (usual shapes and block)
        Dim codeSnippetPH As CodeSnippetPlaceHolder = CodeSnippetPlaceHolder.BuildFromObjects(Me.Shapes.ToArray(), Me.Project.DevicePlatform)
        ' The snippet is built with the source project's device platform, so the source document
        ' must belong to a project. The top-left corner of the shapes' bounding rectangle is
        ' passed as the insertion point.
        Dim originalRectangle As System.Drawing.Rectangle = codeSnippetPH.Snippet.GetBounds()
        Dim newLocation As New System.Drawing.Point(originalRectangle.Left, originalRectangle.Top)
        ' A reference comparison that tells the snippet insertion whether source and target are
        ' the same project object.
        Dim copySameProject As Boolean = (targetProject Is Me.Project)
        codeSnippetPH.AddCodeSnippetInDrawingDocument("Copy", newDrawingDoc, newLocation, autoIncrementNumbers, True, copySameProject, Nothing, usePreconfiguredResources, preferPreconfiguredResources)

        ' The returned document is named "Copy of " followed by the source name.
        Return newDrawingDoc
    End Function

#End Region

End Class
