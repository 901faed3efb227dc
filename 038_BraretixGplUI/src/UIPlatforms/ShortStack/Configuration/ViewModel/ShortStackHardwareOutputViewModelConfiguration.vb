' Builds the property panel of a ShortStack hardware output view model. The base builder creates
' editors from the resource. Each new editor passes through OnEditorCreated, which relabels the
' Minimum and Maximum editors. When the signal type is Floating, it also adds a link to the paired
' floating resource. While a resource is assigned, its SignalType change event is hooked, and a
' real change queues a rebuild of the whole page so the editors match the new type. Clicking the
' link asks the tree manager to select the floating resource's node.
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
Partial Public Class ShortStackHardwareOutputViewModelConfiguration
   Inherits PropertyContainerDynamicUI

   Private m_Application As GplApplication

   Public ReadOnly Property Application As GplApplication
      Get
         Return m_Application
      End Get
   End Property

   ''' -----------------------------------------------------------------------------
   ''' <summary>
   ''' The Resource represented by the wrapper
   ''' </summary>
   ''' -----------------------------------------------------------------------------
   Public Shadows Property Resource() As ShortStackHardwareOutputResourceViewModel
      Get
         Return PropertyContainer
      End Get
      Set(ByVal value As ShortStackHardwareOutputResourceViewModel)
         MyBase.PropertyContainer = value
      End Set
   End Property

   ''' -----------------------------------------------------------------------------
   ''' <summary>
   ''' Creates a new ShortStackHardwareOutputViewModelConfiguration
   ''' </summary>
   ''' -----------------------------------------------------------------------------
   Public Sub New(ByVal application As GplApplication)
      m_Application = application
      ' Hooked once for the panel's lifetime, so every editor the builder creates is seen; Dispose
      ' unhooks it.
      AddHandler MyBase.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
   End Sub

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)

      RemoveHandler MyBase.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated

      ' The SignalType handler is only present while a resource is assigned, so it is removed only
      ' in that case.
      If Resource IsNot Nothing Then
         RemoveHandler Resource.SignalType.ValueChanged, AddressOf OnSignalTypeChanged
      End If
   End Sub

   Protected Overrides Sub OnPropertyContainerChanged(oldContainer As IObjectPropertyContainer, newContainer As IObjectPropertyContainer)
      MyBase.OnPropertyContainerChanged(oldContainer, newContainer)

      ' The SignalType handler follows the container. It is removed from the old resource before
      ' being added to the new one, so a replaced resource keeps no link to this panel.
      If oldContainer IsNot Nothing Then

         Dim oldValueObject As ShortStackHardwareOutputResourceViewModel = oldContainer

         RemoveHandler oldValueObject.SignalType.ValueChanged, AddressOf OnSignalTypeChanged
      End If
      If newContainer IsNot Nothing Then

         Dim newValueObject As ShortStackHardwareOutputResourceViewModel = newContainer

         AddHandler newValueObject.SignalType.ValueChanged, AddressOf OnSignalTypeChanged
      End If
   End Sub

   Public Overrides Sub BuildUI()
      BuildAutoUI()
   End Sub

   Private Sub BuildAutoUI()
      MyBase.Builder.BuildUI(Me, Resource)
   End Sub

   Private Sub OnEditorCreated(ByVal sender As Object, ByVal e As EditorCreatedEventArgs)
      ' Editors are matched by object identity with the current Resource's properties, so an
      ' editor of any other property is left unchanged.
      If e.Property Is Me.Resource.Minimum Then
         UpdateMinimumPropertyEditorDisplayName(e.Editor)
      End If
      If e.Property Is Me.Resource.Maximum Then
         UpdateMaximumPropertyEditorDisplayName(e.Editor)
      End If
      If e.Property Is Me.Resource.SignalType Then
         ' The link is added only if the type is already Floating when the editor is built. A
         ' later switch to Floating gets the link through the rebuild started in
         ' OnSignalTypeChanged.
         If Resource.SignalType.Value = OutputSignalType.Floating Then
            CreateFloatingResourceLink(e.Editor)
         End If
      End If
   End Sub

   Private Sub OnSignalTypeChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      ' The root event's old and new values are compared, so setting the same signal type again
      ' does not rebuild the page.
      If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
         ' Layout is suspended at once and BuildUI is queued with BeginInvoke, so the editors are
         ' rebuilt after the change event has finished rather than inside it.
         LayoutLogic.SuspendLayout()

         Me.BeginInvoke(Sub() BuildUI())
      End If
   End Sub

   ''' <summary>
   ''' Labels the minimum editor; the ShortStack outputs have no hand-off-auto thresholds, so the label
   ''' is always Minimum.
   ''' </summary>
   Private Sub UpdateMinimumPropertyEditorDisplayName(editor As PropertyEditor)
      If editor IsNot Nothing Then
         editor.PropertyName = "Minimum:"
      End If
   End Sub

   Private Sub UpdateMaximumPropertyEditorDisplayName(editor As PropertyEditor)
      If editor IsNot Nothing Then
         editor.PropertyName = "Maximum:"
      End If
   End Sub

   Private Sub CreateFloatingResourceLink(editor As PropertyEditor)
      ' Without a floating resource no link is added. The name in the link text is read now, so it
      ' stays as it was until the next rebuild.
      If Resource.GetFloatingResource IsNot Nothing Then
         Dim linkLabel As New LinkLabel

         linkLabel.AutoSize = True
         linkLabel.Cursor = Cursors.Hand
         linkLabel.Text = $"Show floating pair config ({Resource.GetFloatingResource.Name})"
         linkLabel.Font = New Font("Tahoma", 8.0!)
         linkLabel.LinkColor = Color.CornflowerBlue

         editor.ExtraControls.Add(linkLabel)

         ' The click handler ignores the event arguments and reads the floating resource again at
         ' click time.
         AddHandler linkLabel.LinkClicked, Sub() ShowFloatingResourceConfig()
      End If
   End Sub

   Private Sub ShowFloatingResourceConfig()
      Dim floating As ShortStackFloatingOutputResource

      floating = Resource.GetFloatingResource
      ' The pairing may have gone since the link was made; then the click does nothing.
      If floating IsNot Nothing Then
         ' Looks up the tree object whose Resource is this same floating object and requests its
         ' selection.
         TreeManager.RequestSelection(TreeManager.FindObject(Of DisplayableResource)(Function(obj) obj.Resource Is floating))
      End If
   End Sub
End Class
End Namespace
