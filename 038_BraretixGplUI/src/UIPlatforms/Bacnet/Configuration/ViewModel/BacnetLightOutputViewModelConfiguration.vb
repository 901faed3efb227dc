' Configures the panel for a BACnet light output view model, leaving the editor building to the
' base class. It only hooks the builder's EditorCreated event. For LightingOutput objects, it
' switches the DefaultAction editor to show short unit names when that editor is numeric.
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
Public Class BacnetLightOutputViewModelConfiguration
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
   Public Shadows Property Resource() As BacnetLightOutputResourceViewModel
      Get
         Return PropertyContainer
      End Get
      Set(ByVal value As BacnetLightOutputResourceViewModel)
         MyBase.PropertyContainer = value
      End Set
   End Property

   ''' -----------------------------------------------------------------------------
   ''' <summary>
   ''' Creates a new BacnetLightOutputViewModelConfiguration
   ''' </summary>
   ''' -----------------------------------------------------------------------------
   Public Sub New(ByVal application As GplApplication)
      m_Application = application
      ' The handler sees every editor the shared builder creates and acts only on the one for
      ' DefaultAction.
      AddHandler MyBase.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
   End Sub

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)

      RemoveHandler MyBase.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
   End Sub

   Private Sub OnEditorCreated(ByVal sender As Object, ByVal e As EditorCreatedEventArgs)
      ' The property is matched by reference, and the setting applies only when the object type is
      ' LightingOutput and the editor is a NumericPropertyEditor. Any other editor type is left
      ' unchanged.
      If e.Property Is Me.Resource.DefaultAction Then
         If Resource.ObjectType = ObjectType.LightingOutput Then
            If TypeOf e.Editor Is NumericPropertyEditor Then
               DirectCast(e.Editor, NumericPropertyEditor).UnitsDisplayMode = UnitsDisplayMode.ShortName
            End If
         End If
      End If

   End Sub
End Class

End Namespace
