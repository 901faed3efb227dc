Imports System.ComponentModel
Imports Infragistics.Win.UltraWinToolbars

Namespace ObjectTree


  ''' <summary>
  ''' A base class that allows the customization of the editors inside a [cref=PropertyContainerDynamicUI].
  ''' </summary>
  Public MustInherit Class DynamicUIEditorCustomizationHandler
    Inherits DynamicUICustomizationHandler

#Region "Properties"
    ''' <summary>
    ''' Represents if the implementation overrides the editors customization.
    ''' </summary>
    Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
      Get
        ' Always True for this handler and its subclasses unless they override it.
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Returns the dictionary of all editors customized by this instance with their associated [cref=DynamicUIEditorCustomizationInfo].
    ''' </summary>
    Protected ReadOnly Property EditorCustomizationInfos() As Dictionary(Of PropertyEditor, DynamicUIEditorCustomizationInfo)
      Get
        Return Me.m_EditorCustomizationInfos
      End Get
    End Property
    ''' <summary>
    ''' Holds at most one customization per editor, keyed by the editor instance.
    ''' </summary>
    Private m_EditorCustomizationInfos As Dictionary(Of PropertyEditor, DynamicUIEditorCustomizationInfo)
#End Region
#Region "Events"
#End Region

#Region "Methods"

    Protected Overrides Sub InternalDispose()
      ' Iterates a snapshot because each removal deletes from the dictionary. Enumerating it
      ' directly would throw.
      For Each editorInfo In EditorCustomizationInfos.ToArray()
        Me.RemoveEditorCustomization(editorInfo.Key, editorInfo.Value)
      Next

      MyBase.InternalDispose()
    End Sub

    ''' <summary>
    ''' Adds the specified customization to the specified editor.
    ''' </summary>
    ''' <param name="editor">The editor to customize.</param>
    ''' <param name="customizationInfo">The information of the editor to customize.</param>
    ''' <remarks>If the editor is already customized by another [cref=DynamicUIEditorCustomizationInfo], the existing customization will be removed and replaced by the new one.</remarks>
    Protected Sub AddEditorCustomization(ByVal editor As PropertyEditor, ByVal customizationInfo As DynamicUIEditorCustomizationInfo)
      ' The existing customization is removed first. This detaches its handler, runs the removed
      ' hook, and frees the key so the Add below does not throw.
      Dim info As DynamicUIEditorCustomizationInfo = Nothing
      Me.EditorCustomizationInfos.TryGetValue(editor, info)

      If (info IsNot Nothing) Then
        RemoveEditorCustomization(editor, info)
      End If

      Me.InternalAddEditorCustomization(editor, customizationInfo)
    End Sub

    ''' <summary>
    ''' Order: record the entry, subscribe to the editor's Disposed event, then notify overrides.
    ''' The editor must be a Component or the cast throws.
    ''' </summary>
    Protected Overridable Sub InternalAddEditorCustomization(ByVal editor As PropertyEditor, ByVal customizationInfo As DynamicUIEditorCustomizationInfo)
      Me.EditorCustomizationInfos.Add(editor, customizationInfo)

      Me.RegisterEditorCustomizationHandlers(editor, customizationInfo)

      Me.OnEditorCustomizationAdded(editor, customizationInfo)
    End Sub

    Protected Overridable Sub OnEditorCustomizationAdded(ByVal editor As PropertyEditor, ByVal customizationInfo As DynamicUIEditorCustomizationInfo)

    End Sub

    ''' <summary>
    ''' Removes the specified customization to the specified editor.
    ''' <param name="editor">The editor to remove the customization.</param>
    ''' <param name="customizationInfo">The information of the editor to remove the customization.</param>
    ''' <returns>True if the customization was successfully removed; otherwise False.</returns>
    ''' <remarks>The removal process will only apply if the passed [cref=DynamicUIEditorCustomizationInfo] is the current customization of the editor.</remarks>
    ''' </summary>
    Protected Function RemoveEditorCustomization(ByVal editor As PropertyEditor, ByVal customizationInfo As DynamicUIEditorCustomizationInfo) As Boolean
      Dim info As DynamicUIEditorCustomizationInfo = Nothing

      Me.EditorCustomizationInfos.TryGetValue(editor, info)

      ' Reference comparison. A stale or Nothing info returns False and leaves the editor's
      ' current customization in place.
      If (info Is customizationInfo AndAlso customizationInfo IsNot Nothing) Then
        Return Me.InternalRemoveEditorCustomization(editor, customizationInfo)
      End If

      Return False
    End Function

    ''' <summary>
    ''' Reverses the add order: unsubscribe, drop the entry, then notify overrides.
    ''' </summary>
    Protected Overridable Function InternalRemoveEditorCustomization(ByVal editor As PropertyEditor, ByVal customizationInfo As DynamicUIEditorCustomizationInfo) As Boolean
      Me.UnregisterEditorCustomizationHandlers(editor, customizationInfo)

      Me.EditorCustomizationInfos.Remove(editor)

      Me.OnEditorCustomizationRemoved(editor, customizationInfo)
      Return True
    End Function

    Protected Overridable Sub OnEditorCustomizationRemoved(ByVal editor As PropertyEditor, ByVal customizationInfo As DynamicUIEditorCustomizationInfo)

    End Sub

    Private Sub RegisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
      ' A disposed editor then drops its customization, so it is not kept as a dictionary key.
      AddHandler DirectCast(editor, Component).Disposed, AddressOf Me.OnCustomizedEditorDisposed
    End Sub

    Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, customizationInfo As DynamicUIEditorCustomizationInfo)
      RemoveHandler DirectCast(editor, Component).Disposed, AddressOf Me.OnCustomizedEditorDisposed
    End Sub


    ''' <summary>
    ''' The sender is the disposed editor. Removal also unsubscribes from that editor.
    ''' </summary>
    Protected Overridable Sub OnCustomizedEditorDisposed(sender As Object, e As EventArgs)
      Dim info As DynamicUIEditorCustomizationInfo = Nothing
      Me.EditorCustomizationInfos.TryGetValue(DirectCast(sender, PropertyEditor), info)

      If (info IsNot Nothing) Then

        Me.RemoveEditorCustomization(DirectCast(sender, PropertyEditor), info)
      End If
    End Sub


#End Region

#Region "Initialization"
    ''' <summary>
    ''' Initializes a new instance of the [cref=DynamicUIEditorCustomizationHandler] class.
    ''' </summary>
    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)

      Me.m_EditorCustomizationInfos = New Dictionary(Of PropertyEditor, DynamicUIEditorCustomizationInfo)()
    End Sub
#End Region

  End Class

End Namespace
