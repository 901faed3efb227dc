Imports System.Drawing

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Commands
Imports System.ComponentModel

''' <summary>
''' Callback that carries out the action described by action on obj. The target is typed Object,
''' so a handler must check and cast it itself, and a value-type target arrives boxed. The Sub
''' returns nothing, so a failure can only reach the caller as an exception.
''' </summary>
Public Delegate Sub ObjectActionCallback(ByVal action As ObjectActionInfo, ByVal obj As Object)
''' <summary>
''' Query counterpart of ObjectActionCallback. It takes the same two arguments and answers with a
''' Boolean instead of acting, so one ObjectActionInfo and object pair can be tested with one
''' delegate and handled with the other.
''' </summary>
Public Delegate Function ObjectActionQueryCallback(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean

''' <summary>
''' Reads the property described by prop from obj. The result is Object, so value-type results
''' come back boxed and callers must cast to the property's real type. The signature gives no way
''' to tell a returned Nothing from an absent value.
''' </summary>
Public Delegate Function ObjectGetPropertyValueCallback(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
''' <summary>
''' Writer paired with ObjectGetPropertyValueCallback, with the same prop and obj arguments.
''' value is Object, so the handler must convert it to the property's type itself. A value of the
''' wrong type can only be reported by throwing, since the Sub returns nothing.
''' </summary>
Public Delegate Sub ObjectSetPropertyValueCallback(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
''' <summary>
''' Boolean check on a property of obj. It takes the same prop and obj arguments as the getter
''' and setter, so all three can be supplied for one ObjectPropertyInfo.
''' </summary>
Public Delegate Function ObjectPropertyQueryCallback(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Boolean

''' =======================================================================
''' <summary>
''' A document that contains block diagrams.
''' </summary>
''' =======================================================================
<TypeConverter(GetType(ObjectConverter))> _
Public Interface IDrawingDocument
   Inherits IDocument

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the collection of shapes
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property Shapes() As ShapeCollection

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets or sets the size of the Drawing Document as a Size object.
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Property PageSize() As Size

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the document page setup info.
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property PageSetup() As DrawingDocumentPageSetupInfo

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets a boolean value indicating if the document is usercustomizable
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property UserCustomizable() As Boolean


   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets a CustomPropertyList holding custom properties
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property CustomProperties() As CustomPropertyList


   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the TagManager managing the tags used in this document
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property TagManager() As TagManager

   ''' <summary>
   ''' True when the document draws its blocks on a skeleton (the EnOcean device block hides its
   ''' program-only ports then). No document of this code base uses one.
   ''' </summary>
   ReadOnly Property UsesSkeleton() As Boolean

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' ShapeAdded Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event ShapeAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' ShapeRemoved Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event ShapeRemoved(ByVal sender As Object, ByVal e As ShapeEventArgs)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' LinkCreating Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event LinkCreating(ByVal sender As Object, ByVal e As LinkCreatingEventArgs)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' LinkCreated Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event LinkCreated(ByVal sender As Object, ByVal e As LinkCreatedEventArgs)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' LinkRemoving Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event LinkRemoving(ByVal sender As Object, ByVal e As LinkRemovingEventArgs)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' LinkRemoved Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event LinkRemoved(ByVal sender As Object, ByVal e As LinkRemovedEventArgs)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' CommandsChanged Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event CommandsChanged(ByVal sender As Object, ByVal e As EventArgs)


   '' ----------------------------------------------------------------------
   ''' <summary>
   ''' BatchUpdateStarted Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event BatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' BatchUpdateFinished Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event BatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)


   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' AfterDevicePlatformChange Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event AfterDevicePlatformChange(ByVal sender As Object, ByVal e As EventArgs)


   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' BeforeDevicePlatformChange Event
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Event BeforeDevicePlatformChange (ByVal sender As Object, ByVal e As EventArgs)


   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Put the command into the current changeSet.
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub AddCommand(ByVal command As Command)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' undo the last change in the document.
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub UndoLastCommand()

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' redo the last change in the document.
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub RedoNextCommand()

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Clear the undo/redo operations
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub ClearUndoRedo()

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Check if an undo operation can be done
   ''' </summary>
   ''' <param name="inDebugMode"> the perform flag</param>
   ''' ----------------------------------------------------------------------
   Function CanUndo(ByVal inDebugMode As Boolean) As Boolean

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Check if an redo operation can be done
   ''' </summary>
   ''' <param name="inDebugMode"> the perform flag</param>
   ''' ----------------------------------------------------------------------
   Function CanRedo(ByVal inDebugMode As Boolean) As Boolean

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Trim the undo stack to the specified maximum number of elements
   ''' </summary>
   ''' <param name="maximumSize">The maximum number of elements in the stack</param>
   ''' <remarks>To remove all the elements in the undo stack, specify zero
   ''' ans the maximum size.  This is mainly used by the user customizable document.</remarks>
   ''' ----------------------------------------------------------------------
   Sub TrimUndoStack(ByVal maximumSize As Integer)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the list of shapes of the specified type.
   ''' </summary>
   ''' <param name="type">The type of the shapes in the list</param>
   ''' <remarks>
   ''' The returned list contains only the root level shapes of the specified type (recursive = false)
   ''' </remarks>
   ''' ----------------------------------------------------------------------
   Function GetShapesOfType(ByVal type As Type) As List(Of Shape)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the list of shapes of the specified type.
   ''' </summary>
   ''' <param name="type">The type of the shapes in the list</param>
   ''' <param name="recursive">
   ''' true to retrieves every shape of the requested type in the whole tree
   ''' </param>
   ''' <remarks>
   ''' The returned list contains only the root level shapes of the specified type (recursive = false)
   ''' </remarks>
   ''' ----------------------------------------------------------------------
   Function GetShapesOfType(ByVal type As Type, ByVal recursive As Boolean) As List(Of Shape)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the list of shapes of the specified type.
   ''' </summary>
   ''' <param name="type">The type of the shapes in the list</param>
   ''' <param name="recursive">
   ''' true to retrieves every shape of the requested type in the whole tree
   ''' </param>
   ''' <param name="recursiveInNonUserBlock">
   ''' true to retrieves shapes in non user block only if recursive is true
   ''' </param>
   ''' <remarks>
   ''' The returned list contains only the root level shapes of the specified type (recursive = false)
   ''' </remarks>
   ''' ----------------------------------------------------------------------
   Function GetShapesOfType(ByVal type As Type, ByVal recursive As Boolean, ByVal recursiveInNonUserBlock As Boolean) As List(Of Shape)

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Starts batch update
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub BeginBatchUpdate()

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Finishes batch update
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub FinishBatchUpdate()
End Interface
