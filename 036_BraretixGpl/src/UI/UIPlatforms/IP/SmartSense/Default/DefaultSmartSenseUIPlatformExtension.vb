' Adds SmartSense entries to the IP resource tree: an action on the SmartSense root group that
' creates simple configurations, and setup routines that shape each simple configuration, advanced
' configuration and component node. CustomizeResourceTree is the entry point. It attaches the root
' action, registers the setup routines with the tree manager and runs them over the configurations
' already present. The advanced-configuration setup builds a "Main Rolling" group and a "Quick
' Edit" group, and their add actions all route to OnAddSmartSenseComponent, which switches on the
' action key. RegisterDynamicUICustomizationHandlers separately attaches the SmartSense
' property-editor handlers to a dynamic UI control.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP.SmartSense.Default
Imports Braretix.Gpl.UIPlatforms.IP.SmartSense.Default
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime

Namespace UI.UIPlatforms.IP.SmartSense.Default

  ''' <summary>
  ''' Platform extension that reaches its IP platform through the inherited Platform member, which
  ''' every handler here uses for surrogate type resolution, the project's resource manager and the
  ''' resources tree.
  ''' </summary>
  Public Class DefaultSmartSenseUIPlatformExtension
    Inherits IPUIPlatformExtension

    ''' <summary>
    ''' Passes the platform to the base class; no other state is kept here.
    ''' </summary>
    Public Sub New(ByVal platform As IPUIPlatform)
      MyBase.New(platform)
    End Sub

#Region " Customizing Resource Tree "

    ''' <summary>
    ''' Customizes the tree only when a group whose ResourceType is the platform's surrogate for
    ''' SmartSenseConfigurationResource exists. If no such group is found, nothing is added or
    ''' registered.
    ''' </summary>
    Public Overrides Sub CustomizeResourceTree(ByVal treeManager As UIPlatforms.IP.IPResourceConfigurationManager,
                                               ByVal project As Documents.ProjectManager)

      ' Customize actions offered to add SmartSense resources
      Dim smartSenseRes As IPDisplayableResourceGroup =
          treeManager.FindObject(Of IPDisplayableResourceGroup)(Function(o) o.ResourceType Is Platform.ResolveSurrogateType(Of SmartSenseConfigurationResource)())

      ' Everything below depends on the SmartSense root group, so a platform without it gets no
      ' SmartSense actions or setup routines.
      If smartSenseRes IsNot Nothing Then

        ' Add an action to the SmartSense root for creating a default simple IP configuration
        smartSenseRes.Actions.Add(New DisplayableObjectAction("AddSimple",
                                                              "Add Simple Configuration",
                                                              GplApplication.GetApplicationImage("Plus"),
                                                              AddressOf OnAddSimpleConfiguration,
                                                              AddressOf OnQueryAddSimpleConfiguration))

        ' Setup SmartSense component objects
        treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseAdvancedComponent)(), AddressOf SetupSmartSenseComponentObject)

        ' Setup simple configurations
        treeManager.RegisterDisplayableObjectSetupMethod(Platform.ResolveSurrogateType(Of SmartSenseSimpleConfigurationResource)(), AddressOf SetupSmartSenseSimpleConfigurationObject)

        ' Uses an exact runtime type match with Is, so a resource whose type only derives from the
        ' surrogate simple configuration type is not picked up here.
        Dim smartSenseSimpleConfigRes As List(Of IPDisplayableResource) =
          smartSenseRes.DisplayableObjects.OfType(Of IPDisplayableResource)().Where(Function(o) o.Resource.GetType() Is Platform.ResolveSurrogateType(Of SmartSenseSimpleConfigurationResource)()).ToList()

        ' Runs the same setup routine that was just registered over the simple configuration
        ' objects already under the group, so existing and later objects end up configured alike.
        smartSenseSimpleConfigRes.
          ForEach(Sub(o)
                    SetupSmartSenseSimpleConfigurationObject(o)
                  End Sub)

        ' Setup proper actions for advanced configurations
        treeManager.RegisterDisplayableObjectSetupMethod(GetType(SmartSenseAdvancedConfigurationResource), AddressOf SetupSmartSenseAdvancedConfigurationObject)

        ' Same exact-type selection as above, this time for advanced configurations already in the
        ' group.
        Dim smartSenseAdvancedConfigRes As List(Of IPDisplayableResource) =
          smartSenseRes.DisplayableObjects.OfType(Of IPDisplayableResource)().Where(Function(o) o.Resource.GetType() Is Platform.ResolveSurrogateType(Of SmartSenseAdvancedConfigurationResource)()).ToList()

        smartSenseAdvancedConfigRes.
          ForEach(Sub(o)
                    SetupSmartSenseAdvancedConfigurationObject(o)
                  End Sub)

      End If

    End Sub

    ''' <summary>
    ''' Handler for the root group's "AddSimple" action, where obj is the SmartSense root group
    ''' node.
    ''' </summary>
    Private Sub OnAddSimpleConfiguration(ByVal action As Network.Win.ObjectTree.DisplayableObjectAction,
                                         ByVal obj As Network.Win.ObjectTree.IDisplayableObject)

      ' Create a default simple configuration, a new one: a configuration no module uses yet keeps its slot
      Dim newConfig As SmartSenseSimpleConfigurationResource =
        Platform.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(SmartSenseSimpleConfigurationResource), Nothing, String.Empty, True)

      ' With no children there is nothing to search, and no selection is requested.
      If obj.DisplayableObjects.Count > 0 Then

        ' Finds the tree node whose Resource is the very instance just created (a reference
        ' comparison) so the tree can move the selection to it.
        Dim newConfigRes As IPDisplayableResource =
          Platform.ResourcesTreeDisplayer.TreeManager.FindObject(Of IPDisplayableResource)(obj.DisplayableObjects, Function(o) o.Resource Is newConfig)

        ' Select the new repository configuration object the tree
        Platform.ResourcesTreeDisplayer.TreeManager.RequestSelection(newConfigRes)

      End If

    End Sub

    ''' <summary>
    ''' Query callback attached with "AddSimple"; it ties that action to the resource manager's
    ''' limit for simple configurations.
    ''' </summary>
    Private Function OnQueryAddSimpleConfiguration(ByVal action As Network.Win.ObjectTree.DisplayableObjectAction,
                                                   ByVal obj As Network.Win.ObjectTree.IDisplayableObject) As Boolean


      ' Returns False as soon as MaxNumberOfResourcesReached reports the limit for the simple
      ' configuration type, and True otherwise.
      Return Not Platform.Application.ProjectManager.Project.ResourceManager.MaxNumberOfResourcesReached(GetType(SmartSenseSimpleConfigurationResource))

    End Function

    ''' <summary>
    ''' Creates an advanced configuration through CreateNextResource with only the type argument,
    ''' then selects its node under obj in the same way as the simple-configuration handler.
    ''' </summary>
    Private Sub OnAddAdvancedConfiguration(ByVal action As Network.Win.ObjectTree.DisplayableObjectAction,
                                           ByVal obj As Network.Win.ObjectTree.IDisplayableObject)

      ' Create a default advanced configuration
      Dim newConfig As SmartSenseAdvancedConfigurationResource =
        Platform.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(SmartSenseAdvancedConfigurationResource))

      If obj.DisplayableObjects.Count > 0 Then

        Dim newConfigRes As IPDisplayableResource =
          Platform.ResourcesTreeDisplayer.TreeManager.FindObject(Of IPDisplayableResource)(obj.DisplayableObjects, Function(o) o.Resource Is newConfig)

        ' Select the new repository configuration object the tree
        Platform.ResourcesTreeDisplayer.TreeManager.RequestSelection(newConfigRes)

      End If

    End Sub

    ''' <summary>
    ''' Turns the simple configuration behind obj into an advanced configuration after the user
    ''' confirms, then selects the resulting node.
    ''' </summary>
    Private Sub OnConvertToSmartSenseAdvancedConfiguration(ByVal action As Network.Win.ObjectTree.DisplayableObjectAction,
                                                           ByVal obj As Network.Win.ObjectTree.IDisplayableObject)

      ' Stays Nothing unless obj is a DisplayableResource holding a simple configuration, and in
      ' that case the handler does nothing.
      Dim simpleConfig As SmartSenseSimpleConfigurationResource = Nothing

      ' Records the parent of obj before the conversion, so the new advanced resource can later be
      ' searched among that parent's children.
      Dim smartSenseRes As IDisplayableObject = Nothing

      ' Get SmartSense configuration resource to be converted 
      If obj IsNot Nothing AndAlso TypeOf obj Is DisplayableResource Then

        Dim smartSenseResObj As DisplayableResource = CType(obj, DisplayableResource)

        ' TryCast yields Nothing for any other resource type, which skips the whole conversion.
        simpleConfig = TryCast(smartSenseResObj.Resource, SmartSenseSimpleConfigurationResource)

        smartSenseRes = obj.Parent

      End If

      ' Only simple configurations reach the confirmation dialog.
      If simpleConfig IsNot Nothing Then

        ' Ask for confirmation
        Dim answer As DialogResult =
          MessageBox.Show(
            String.Format("Converting the simple configuration '{0}' to an advanced configuration cannot be undone. Do you really want to perform this operation?", obj.DisplayName),
            ApplicationInformation.ApplicationName,
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question)

        ' Any answer other than Yes, including closing the dialog, leaves the configuration
        ' unchanged.
        If answer = DialogResult.Yes Then

          ' The converter is built on the project that owns the simple configuration, not on the
          ' application's current project.
          Dim converter As New SmartSenseConfigurationResourceConverter(simpleConfig.Project)

          Dim advancedConfigRes As SmartSenseAdvancedConfigurationResource =
            converter.ConvertToAdvancedConfigurationResource(simpleConfig, True)

          ' Selection needs all three conditions: a resulting resource, a known parent, and at
          ' least one child to search.
          If advancedConfigRes IsNot Nothing AndAlso smartSenseRes IsNot Nothing AndAlso smartSenseRes.DisplayableObjects.Count > 0 Then

            ' Looks the new node up by reference equality with the returned advanced resource.
            Dim ipAdvScanRes As IPDisplayableResource =
              Platform.ResourcesTreeDisplayer.TreeManager.FindObject(Of IPDisplayableResource)(smartSenseRes.DisplayableObjects, Function(o) o.Resource Is advancedConfigRes)

            ' Select the new repository configuration object the tree
            Platform.ResourcesTreeDisplayer.TreeManager.RequestSelection(ipAdvScanRes)

          End If

        End If

      End If

    End Sub

#Region " Displayable SmartSense Configurations "

    ''' <summary>
    ''' Setup routine for simple configuration nodes, called at registration time for existing
    ''' objects and by the tree manager for later ones.
    ''' </summary>
    Private Sub SetupSmartSenseSimpleConfigurationObject(ByVal displayableResource As DisplayableResource)

      ' Allows the node to be removed from the tree.
      displayableResource.SupportsRemove = True

      ' Setup SmartSense configuration actions
      Dim actionsCount As Integer =
        displayableResource.Actions.Count

      Dim bindOutProtoAction As DisplayableObjectAction =
        displayableResource.Actions.GetActionByKey("BindToNewConfigurationVariableGroup")

      If bindOutProtoAction IsNot Nothing Then

        Dim outProtoIndex As Integer =
          displayableResource.Actions.IndexOf(bindOutProtoAction)

      End If

    End Sub

    ''' <summary>
    ''' Setup routine for advanced configuration nodes. It expects displayableResource.Resource to
    ''' be a SmartSenseAdvancedConfigurationResource, because the CType calls below throw
    ''' InvalidCastException for any other type.
    ''' </summary>
    Private Sub SetupSmartSenseAdvancedConfigurationObject(ByVal displayableResource As DisplayableResource)

      ' Allows the advanced configuration node to be removed, as with simple configurations.
      displayableResource.SupportsRemove = True

      ' Create 'Main Rolling' group and its add actions

      Dim mainRollingGroup As DisplayablePropertyContainerCollectionGroup(Of SmartSenseDisplayComponent) =
        New DisplayablePropertyContainerCollectionGroup(Of SmartSenseDisplayComponent)(displayableResource,
                                                                                       "Main Rolling",
                                                                                       CType(displayableResource.Resource, SmartSenseAdvancedConfigurationResource).DisplayComponents.Value)

      mainRollingGroup.Image = GplApplication.GetApplicationImage("RepeatHS")
      ' Generic element adding is disabled, so new display components enter only through the keyed
      ' actions below, which pick the concrete component type.
      mainRollingGroup.SupportsElementAdd = False
      ' Single components may be removed, but the group cannot be cleared in one step.
      mainRollingGroup.SupportsElementRemove = True
      mainRollingGroup.SupportsElementClear = False

      ' Each action key added here must match a Case in OnAddSmartSenseComponent, because an
      ' unmatched key makes that handler throw NotImplementedException.
      mainRollingGroup.Actions.Add(New DisplayableObjectAction("AddSmartSenseSpaceTempDisplay",
                                                               "Add Space Temperature Display",
                                                               GplApplication.GetApplicationImage("Scene"),
                                                               AddressOf OnAddSmartSenseComponent))

      mainRollingGroup.Actions.Add(New DisplayableObjectAction("AddSmartSenseRelativeHumidityDisplay",
                                                               "Add Relative Humidity Display",
                                                               GplApplication.GetApplicationImage("Scene"),
                                                               AddressOf OnAddSmartSenseComponent))

      mainRollingGroup.Actions.Add(New DisplayableObjectAction("AddSmartSenseCO2LevelDisplay",
                                                               "Add CO2 Display",
                                                               GplApplication.GetApplicationImage("Scene"),
                                                               AddressOf OnAddSmartSenseComponent))

      mainRollingGroup.Actions.Add(New DisplayableObjectAction("AddSmartSenseEnumDisplay",
                                                               "Add Enumeration Display",
                                                               GplApplication.GetApplicationImage("Scene"),
                                                               AddressOf OnAddSmartSenseComponent))

      ' Add SmartSense sub group to configuration resource object
      displayableResource.DisplayableObjects.Add(mainRollingGroup)

      ' ------------------------------------------------------------

      Dim cgGrEdit As DisplayablePropertyContainerCollectionGroup(Of SmartSenseEditComponent) =
        New DisplayablePropertyContainerCollectionGroup(Of SmartSenseEditComponent)(displayableResource,
                                                                                       "Quick Edit",
                                                                                       CType(displayableResource.Resource, SmartSenseAdvancedConfigurationResource).EditComponents.Value)

      ' The "Quick Edit" group wraps EditComponents and uses the same add, remove and clear rules
      ' as "Main Rolling".
      cgGrEdit.Image = GplApplication.GetApplicationImage("SmartVueQuickEdit")
      cgGrEdit.SupportsElementAdd = False
      cgGrEdit.SupportsElementRemove = True
      cgGrEdit.SupportsElementClear = False

      ' The only edit action; OnAddSmartSenseComponent adds its component to EditComponents
      ' instead of DisplayComponents.
      cgGrEdit.Actions.Add(New DisplayableObjectAction("AddSmartSenseSpaceTempEdit",
                                                       "Add Space Temperature Edit",
                                                       GplApplication.GetApplicationImage("Scene"),
                                                       AddressOf OnAddSmartSenseComponent))

      ' Add SmartSense sub group to configuration resource object
      displayableResource.DisplayableObjects.Add(cgGrEdit)

    End Sub

    ''' <summary>
    ''' Setup routine registered for the surrogate SmartSenseAdvancedComponent type; it only sets
    ''' the node image.
    ''' </summary>
    Private Sub SetupSmartSenseComponentObject(ByVal displayableObject As Network.Win.ObjectTree.IDisplayableObject)
      displayableObject.Image = GplApplication.GetApplicationImage("Scene")
    End Sub

#End Region

    ''' <summary>
    ''' Adds six SmartSense customization handlers to the control's handler collection, in the order
    ''' shown, each constructed with the same control.
    ''' </summary>
    Public Overrides Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As Network.Win.ObjectTree.PropertyContainerDynamicUI)

      ' Register SmartSense configuration customization handler

      ' Resource configuration customization
      dynamicUIControl.UICustomizationHandlers.Add(
        New IPDynamicUISmartSenseConfigurationCustomizationHandler(dynamicUIControl))

      ' Resource configuration link customization 
      dynamicUIControl.UICustomizationHandlers.Add(
        New IPDynamicUISmartSenseConfigurationLinkCustomizationHandler(dynamicUIControl))

      ' Value selection customization
      dynamicUIControl.UICustomizationHandlers.Add(
        New IPDynamicUISmartSenseValueSelectionCustomizationHandler(dynamicUIControl))

      ' Group definition selection customization
      dynamicUIControl.UICustomizationHandlers.Add(
        New IPDynamicUISmartSenseGroupDefinitionSelectionCustomizationHandler(dynamicUIControl))

      ' Custom action component configuration
      dynamicUIControl.UICustomizationHandlers.Add(
        New IPDynamicUISmartSenseCustomActionComponentConfigurationCustomizationHandler(dynamicUIControl))

      ' Schedule component configuration
      dynamicUIControl.UICustomizationHandlers.Add(
        New IPDynamicUISmartSenseScheduleComponentConfigurationCustomizationHandler(dynamicUIControl))

    End Sub

    ''' <summary>
    ''' Shared handler for all five component actions; obj is the group node that carries the
    ''' action.
    ''' </summary>
    Private Sub OnAddSmartSenseComponent(ByVal action As Network.Win.ObjectTree.DisplayableObjectAction,
                                         ByVal obj As Network.Win.ObjectTree.IDisplayableObject)

      Dim smartSenseAdvConfig As SmartSenseAdvancedConfigurationResource = Nothing

      Dim smartSenseAdvComponent As SmartSenseAdvancedComponent = Nothing

      ' The group's parent must be a DisplayableResource, which is the advanced configuration node
      ' that received the groups in SetupSmartSenseAdvancedConfigurationObject.
      If obj IsNot Nothing AndAlso obj.Parent IsNot Nothing AndAlso
        TypeOf obj.Parent Is DisplayableResource Then

        ' TryCast leaves smartSenseAdvConfig as Nothing when the parent holds another resource
        ' type, and then the handler does nothing.
        smartSenseAdvConfig = TryCast(CType(obj.Parent, UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource).Resource, SmartSenseAdvancedConfigurationResource)

      End If

      If smartSenseAdvConfig IsNot Nothing Then

        ' Chooses the concrete component and its target collection from the action key, so
        ' "AddSmartSenseCO2LevelDisplay" creates a SmartSenseCO2LevelDisplayComponent in
        ' DisplayComponents.
        Select Case (action.Key)

          Case "AddSmartSenseSpaceTempDisplay"

            smartSenseAdvComponent = New SmartSenseSpaceTempDisplayComponent()
            smartSenseAdvConfig.DisplayComponents.Value.Add(smartSenseAdvComponent)

          Case "AddSmartSenseRelativeHumidityDisplay"

            smartSenseAdvComponent = New SmartSenseRelativeHumidityDisplayComponent()
            smartSenseAdvConfig.DisplayComponents.Value.Add(smartSenseAdvComponent)

          Case "AddSmartSenseCO2LevelDisplay"

            smartSenseAdvComponent = New SmartSenseCO2LevelDisplayComponent()
            smartSenseAdvConfig.DisplayComponents.Value.Add(smartSenseAdvComponent)

          Case "AddSmartSenseEnumDisplay"

            smartSenseAdvComponent = New SmartSenseEnumDisplayComponent()
            smartSenseAdvConfig.DisplayComponents.Value.Add(smartSenseAdvComponent)

          ' The edit key is the only case that writes to EditComponents.
          Case "AddSmartSenseSpaceTempEdit"

            smartSenseAdvComponent = New SmartSenseSpaceTempEditComponent()
            smartSenseAdvConfig.EditComponents.Value.Add(smartSenseAdvComponent)

          Case Else

            ' Any key without a Case throws, so a new action added in the setup routine needs a
            ' matching Case here.
            Throw New NotImplementedException(
              String.Format("Action {0} not implemented yet", action.Key))

        End Select

        ' Selects the group's last child node, where this handler looks for the newly appended
        ' component; with an empty group nothing is selected.
        If smartSenseAdvComponent IsNot Nothing AndAlso obj.DisplayableObjects.Count > 0 Then
          obj.TreeManager.RequestSelection(obj.DisplayableObjects(obj.DisplayableObjects.Count - 1))
        End If

      End If

    End Sub

#End Region

  End Class

End Namespace
