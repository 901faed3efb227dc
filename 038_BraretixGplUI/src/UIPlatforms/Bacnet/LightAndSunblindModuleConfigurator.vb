' Editor control for a BACnet light and sunblind module resource. It fills the module list from
' LightAndSunblindModuleManager and builds one property editor for each visible property of the
' selected module type. On Load it subscribes to changes of the resource's module identifier and
' rebuilds the panel each time; on Disposed it unsubscribes. Resource must therefore be set before
' the control loads, as GetResourceControl does when it creates this control.
Imports System.Runtime.InteropServices
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Shared.Properties


Namespace UIPlatforms.Bacnet
Public Class LightAndSunblindModuleConfigurator
   ' ******************************************************************
   '   Private methods
   '

#Region "Private Methods"

   Private Sub LightAndSunblindModuleConfigurator_Load(sender As Object, e As EventArgs) Handles Me.Load
      AddHandler Resource.ModuleIdentifier.ValueChanged, AddressOf OnModuleIdentifierChanged
      LoadLightAndBlindModules()
      DisplayInterfaceForModuleIdentifier()
   End Sub


   Private Sub LightAndSunblindModuleConfigurator_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
      ' The handler lives on the resource, not on this control, so without this removal the
      ' resource would keep calling into a disposed control.
      RemoveHandler Resource.ModuleIdentifier.ValueChanged, AddressOf OnModuleIdentifierChanged
   End Sub


   Private Sub LoadLightAndBlindModules()
      For Each module_info As LightAndSunblindModuleInfo In LightAndSunblindModuleManager.LightAndSunblindModules
         ' Entries whose identifier is -1 are left out of the epeModules choices.
         If module_info.Identifier <> -1 Then
            Me.epeModules.CustomEnumItems.Add(New Network.Win.CustomEnumItem(module_info.Identifier, module_info.Name, module_info.Name))
         End If
      Next
   End Sub


   Private Sub OnModuleIdentifierChanged(sender As Object, e As PropertyValueChangedEventArgs)
      DisplayInterfaceForModuleIdentifier()
   End Sub

   Private Sub DisplayInterfaceForModuleIdentifier()
      ' Layout is suspended while editors are removed and created, and resumed once at the end.
      Win.Controls.LayoutLogic.SuspendLayout(Me)
      ClearInterface()
      ' A negative identifier leaves only the cleared panel and does not bind it. An identifier
      ' with no known module still binds the panel but adds no editors.
      If Resource.ModuleIdentifier.Value >= 0 Then
         'Display only the relevant properties
         Dim module_info As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CType(Resource.ModuleIdentifier.Value, Integer))
         If Not module_info Is Nothing Then
            For Each prop As LightAndSunblindPropertyInfo In module_info.LightAndSunblindModuleProperties
               If prop.Visible Then
                  DisplayLightAndSunblindModuleProperty(prop)
               End If
            Next
         End If
         oflpLightAndSunblindModule.ObjectToBind = Resource
      End If
      Win.Controls.LayoutLogic.ResumeLayout(Me)
   End Sub

   ''' <summary>
   ''' Clear the interface object flow layout panel
   ''' For the moment, simply remove and dispose the controls of the ObjectFlowLayoutPanel
   ''' </summary>
   Private Sub ClearInterface()
      'Remove all the controls
      Dim controls_to_remove As New List(Of Control)
      ' Controls are collected first and removed in a second loop, because removing items from
      ' Controls while enumerating it would break the loop. epeModules, the module list, is always
      ' kept.
      For Each ctrl As Control In oflpLightAndSunblindModule.Controls
         If ctrl.Name <> "epeModules" Then
            controls_to_remove.Add(ctrl)
         End If
      Next

      For Each ctrl As Control In controls_to_remove
         oflpLightAndSunblindModule.Controls.Remove(ctrl)
         ' Removing a control from Controls does not dispose it, so each removed editor is
         ' disposed here.
         ctrl.Dispose()
      Next
   End Sub

   Private Sub DisplayLightAndSunblindModuleProperty(ByVal prop As LightAndSunblindPropertyInfo)
      ' Each property type uses a shared editor factory on ResourceConfiguratorManager, which is
      ' given the panel. Numeric editors also get the project's measurement system, and any other
      ' type adds no editor.
      Select Case prop.Type
         Case LightAndSunblindPropertyType.Numeric
            ResourceConfiguratorManager.CreateNumericPropertyEditor(prop, oflpLightAndSunblindModule, Resource.ResourceManager.Project.MeasurementSystem)
         Case LightAndSunblindPropertyType.Text
            ResourceConfiguratorManager.CreateTextPropertyEditor(prop, oflpLightAndSunblindModule)
         Case LightAndSunblindPropertyType.[Enum]
            ResourceConfiguratorManager.CreateEnumPropertyEditor(prop, oflpLightAndSunblindModule)
         Case LightAndSunblindPropertyType.Boolean
            ResourceConfiguratorManager.CreateBooleanPropertyEditor(prop, oflpLightAndSunblindModule)
      End Select
   End Sub

#End Region

   ' ******************************************************************
   '   Private local members
   '

#Region "Private Members"


   ''' <summary>
   ''' Backing field for Resource. It is read on Load, on Disposed and on every rebuild, so it must
   ''' not be Nothing at those times.
   ''' </summary>
   Private _Resource As BacnetLightAndSunblindModuleResource

#End Region

   ' ******************************************************************
   '   Public members
   '

#Region "Public Members"


   ''' <summary>
   ''' The BACnet resource to configure
   ''' </summary>
   Public Property Resource() As BacnetLightAndSunblindModuleResource
      Get
         Return _Resource
      End Get
      Set(value As BacnetLightAndSunblindModuleResource)
         _Resource = value
      End Set
   End Property

#End Region

End Class
End Namespace
