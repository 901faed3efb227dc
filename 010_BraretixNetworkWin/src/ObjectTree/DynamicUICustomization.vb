' Lets a subclass adjust the editors and group controls that a property container's dynamic UI
' builds. The constructor subscribes to the builder's editor-creating, editor-created and
' group-generated events according to CustomizesPropertyEditors and CustomizesGroupControl. Each
' event is passed on only when the matching Can method agrees. Dispose unsubscribes using the same
' flags, runs InternalDispose, then drops the control. NotifyPropertyEditorCustomizing lets a
' handler ask the control whether a customization may go ahead, using the event arguments class
' defined below.
Imports Braretix.Shared.Properties

Namespace ObjectTree
Public MustInherit Class DynamicUICustomizationHandler
  Implements IDisposable

  ''' <summary>
  ''' The Customizes flags are overridable and are read here, inside the base constructor, before a
  ''' derived class's field initializers and constructor body run. They must therefore return values
  ''' that do not depend on derived-class state.
  ''' </summary>
  Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
    m_DynamicUIControl = dynamicUIControl
    ' Both editor events are hooked under the same flag, so a handler that only creates editors
    ' must still return True from CustomizesPropertyEditors.
    If CustomizesPropertyEditors Then
      AddHandler Me.DynamicUIControl.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
      AddHandler Me.DynamicUIControl.Builder.EditorCreator.EditorCreating, AddressOf OnEditorCreating
    End If
    If CustomizesGroupControl Then
      AddHandler Me.DynamicUIControl.Builder.PropertyContainerBuilder.PropertyGroupGenerated, AddressOf OnPropertyGroupGenerated
    End If
  End Sub

  ''' <summary>
  ''' Must return the same value in Dispose as in the constructor, or the handlers hooked there stay
  ''' attached to the builder.
  ''' </summary>
  Public MustOverride ReadOnly Property CustomizesPropertyEditors() As Boolean
  Public MustOverride Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
  Public MustOverride Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)

  ''' <summary>
  ''' A handler that supplies the editor of some properties itself returns True for them, and sets
  ''' e.Editor in CreatePropertyEditor.
  ''' </summary>
  Public Overridable Function CanCreatePropertyEditor(ByVal prop As ObjectProperty, ByVal e As EditorCreatingEventArgs) As Boolean
    Return False
  End Function

  Public Overridable Sub CreatePropertyEditor(ByVal prop As ObjectProperty, ByVal e As EditorCreatingEventArgs)
  End Sub

  ''' <summary>
  ''' Read once, in the constructor, like CustomizesPropertyEditors.
  ''' </summary>
  Public Overridable ReadOnly Property CustomizesGroupControl() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overridable Function CanCustomizeGroupControl(ByVal group As PropertyGroup, ByVal props As List(Of ObjectProperty), ByVal container As Control) As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Adjusts the control the builder generated for a property group.
  ''' </summary>
  Public Overridable Sub CustomizeGroupControl(ByVal group As PropertyGroup, ByVal props As List(Of ObjectProperty), ByVal container As Control)
  End Sub

#Region " Dynamic UI Control "
  Private m_DynamicUIControl As PropertyContainerDynamicUI
  Public ReadOnly Property DynamicUIControl() As PropertyContainerDynamicUI
    Get
      Return m_DynamicUIControl
    End Get
  End Property
#End Region

  Private m_IsDisposed As Boolean
  Public ReadOnly Property IsDisposed() As Boolean
    Get
      Return m_IsDisposed
    End Get
  End Property

  Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
    ' Repeated calls return at once, so the unhooking and InternalDispose run only once.
    If IsDisposed Then
      Return
    End If

    If CustomizesPropertyEditors Then
      RemoveHandler DynamicUIControl.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
      RemoveHandler DynamicUIControl.Builder.EditorCreator.EditorCreating, AddressOf OnEditorCreating
    End If
    If CustomizesGroupControl Then
      RemoveHandler DynamicUIControl.Builder.PropertyContainerBuilder.PropertyGroupGenerated, AddressOf OnPropertyGroupGenerated
    End If

    InternalDispose()

    ' Cleared only after InternalDispose, so that method can still reach the control.
    m_DynamicUIControl = Nothing
    m_IsDisposed = True
  End Sub

  ''' <summary>
  ''' Releases what a handler holds; called once by Dispose while DynamicUIControl is still set.
  ''' </summary>
  Protected Overridable Sub InternalDispose()
  End Sub

  Private Sub OnEditorCreating(ByVal sender As Object, ByVal e As EditorCreatingEventArgs)
    If CanCreatePropertyEditor(e.Property, e) Then
      CreatePropertyEditor(e.Property, e)
    End If
  End Sub

  Private Sub OnPropertyGroupGenerated(ByVal sender As Object, ByVal e As UIGeneration.PropertyGroupGeneratedEventArgs)
    If CanCustomizeGroupControl(e.Group, e.ListOfProperties, e.ContainerControl) Then
      CustomizeGroupControl(e.Group, e.ListOfProperties, e.ContainerControl)
    End If
  End Sub

  Public Sub OnEditorCreated(ByVal sender As Object, ByVal e As EditorCreatedEventArgs)
    ' CustomizePropertyEditor runs only for the properties that CanCustomizePropertyEditor
    ' accepts.
    If CBool(CanCustomizePropertyEditor(e.Property, e.Editor)) Then
      CustomizePropertyEditor(e.Property, e.Editor)
    End If
  End Sub

#Region " Notification methods "

  ''' <summary>
  ''' Returns False when e.Cancel is set after the control has handled the request, and True
  ''' otherwise. DynamicUIControl must still be set, so this cannot be used after Dispose.
  ''' </summary>
  Protected Function NotifyPropertyEditorCustomizing(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
    Dim e As New DynamicUIPropertyEditorCustomizingEventArgs(prop, editor, Me)
    DynamicUIControl.NotifyPropertyEditorCustomizing(e)
    If e.Cancel Then
      Return False
    End If
    Return True
  End Function

#End Region

End Class

''' <summary>
''' Carries the property, its editor and the handler about to customize it. Cancel starts as False
''' and is the only writable member.
''' </summary>
Public Class DynamicUIPropertyEditorCustomizingEventArgs
  Inherits EventArgs

  Public Sub New(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor, ByVal customizationHandler As DynamicUICustomizationHandler)
    m_Property = prop
    m_Editor = editor
    m_CustomizationHandler = customizationHandler
  End Sub

#Region " Property "
  Private m_Property As ObjectProperty
  Public ReadOnly Property [Property]() As ObjectProperty
    Get
      Return m_Property
    End Get
  End Property
#End Region

#Region " Editor "
  Private m_Editor As PropertyEditor
  Public ReadOnly Property Editor() As PropertyEditor
    Get
      Return m_Editor
    End Get
  End Property
#End Region

#Region " Customization handler "
  Private m_CustomizationHandler As DynamicUICustomizationHandler
  Public ReadOnly Property CustomizationHandler() As DynamicUICustomizationHandler
    Get
      Return m_CustomizationHandler
    End Get
  End Property
#End Region

#Region " Cancel "
  Private m_Cancel As Boolean
  Public Property Cancel() As Boolean
    Get
      Return m_Cancel
    End Get
    Set(ByVal value As Boolean)
      m_Cancel = value
    End Set
  End Property
#End Region

End Class

End Namespace
