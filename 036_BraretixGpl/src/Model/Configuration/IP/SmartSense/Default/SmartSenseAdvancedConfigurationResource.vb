' Holds the advanced SmartSense configuration resource, which adds two component lists, one for
' display components and one for edit components, to the base configuration resource. Each list is
' stored as a property and watched through its Inserted event, so a component added without a name
' gets a numbered default name. The subscription follows the list: it is made when the properties
' are built, moved from the old list to the new one whenever a list property is replaced, and
' removed on Delete. Before validating, the resource compiles the configuration through the shared
' compilation manager when no compilation is already running.
#Region "Imports directives"

Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

#End Region

Namespace Model.Configuration.IP.SmartSense.Default

  <Serializable()> _
  <Description("Configuration")> _
  <DefaultResourceMode(ResourceMode.IP)> _
  <ResourceConfigurationInfo("SmartSenseAdvancedConfiguration")> _
  <ResourceBlockInfo(GetType(SmartSenseModule))> _
  Public Class SmartSenseAdvancedConfigurationResource
    Inherits SmartSenseConfigurationResource

#Region "Properties"

    <Browsable(False)> _
    Public Overrides ReadOnly Property ObjectDescription() As [Shared].Properties.ReflectionMemberProperty(Of String)
      Get
        Return MyBase.ObjectDescription
      End Get
    End Property

    Public Overrides ReadOnly Property SummarizedObjectIdentification() As String
      Get
        ' Builds a short label from Index plus one, so Index 0 gives BAC1 and Index 4 gives BAC5.
        Return "BAC" & (Index + 1)
      End Get
    End Property

    <Category("DisplayComponents")> _
    <Operational(False, PropertyOperationState.Write)> _
    <Browsable(False)> _
    <XmlElementName("DisplayComponentsList")> _
    Public ReadOnly Property DisplayComponents() As GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseDisplayComponent))
      Get
        Return CType(Properties("DisplayComponents"), GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseDisplayComponent)))
      End Get
    End Property

    <Category("EditComponents")> _
    <Operational(False, PropertyOperationState.Write)> _
    <Browsable(False)> _
    <XmlElementName("EditComponentsList")> _
    Public ReadOnly Property EditComponents() As GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEditComponent))
      Get
        Return CType(Properties("EditComponents"), GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEditComponent)))
      End Get
    End Property

#End Region

#Region "Construction"

    Public Sub New(ByVal resourceIndex As Integer)
      MyBase.New(resourceIndex)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "Methods"

#Region "Overrides"

    Protected Overrides Sub InitializeProperties()

      MyBase.InitializeProperties()

      ' Both lists start empty and must be added before the attach calls below, which reach them
      ' through DisplayComponents and EditComponents by name.
      Me.Properties.Add(New GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseDisplayComponent))(Me, "DisplayComponents", New SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseDisplayComponent)))
      Me.Properties.Add(New GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEditComponent))(Me, "EditComponents", New SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseEditComponent)))

      AttachComponentCollection(Of SmartSenseDisplayComponent)(DisplayComponents.Value)
      AttachComponentCollection(Of SmartSenseEditComponent)(EditComponents.Value)

      Save()
    End Sub

    ''' <summary>
    ''' Handlers are removed before the base delete, so insertions into either list no longer reach
    ''' OnComponentAdded on this resource.
    ''' </summary>
    Public Overrides Sub Delete()

      DetachComponentCollection(Of SmartSenseDisplayComponent)(DisplayComponents.Value)
      DetachComponentCollection(Of SmartSenseEditComponent)(EditComponents.Value)

      MyBase.Delete()
    End Sub

    Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)

      Dim compilationManager As SmartSenseConfigurationCompilationManager = SmartSenseCommonResource.GetSmartSenseCommonResource(Me.ResourceManager).ConfigurationCompilationManager

      ' The scope check keeps a validation that runs during a compilation from starting another
      ' compilation; with no manager, only the base validation runs.
      If (compilationManager IsNot Nothing AndAlso Not SmartSenseConfigurationCompiler.CurrentlyWithinCompilationScope) Then
        compilationManager.CompileConfigurationIfNeeded()
      End If

      MyBase.ValidateConfiguration(platform)

    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As Braretix.Gpl.Model.Configuration.ResourcePropertyChangedEventArgs)

      MyBase.OnResourcePropertyChanged(e)

      ' Runs only when the list is really replaced. The handler moves from the old collection to
      ' the new one, and either side may be Nothing because the attach and detach helpers skip it.
      If (e.RootEvent.Property Is DisplayComponents AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)) Then
        DetachComponentCollection(Of SmartSenseDisplayComponent)(CType(e.RootEvent.OldValue, ObjectPropertyContainerCollection(Of SmartSenseDisplayComponent)))
        AttachComponentCollection(Of SmartSenseDisplayComponent)(CType(e.RootEvent.NewValue, ObjectPropertyContainerCollection(Of SmartSenseDisplayComponent)))
      End If

      If (e.RootEvent.Property Is EditComponents AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)) Then
        DetachComponentCollection(Of SmartSenseEditComponent)(CType(e.RootEvent.OldValue, ObjectPropertyContainerCollection(Of SmartSenseEditComponent)))
        AttachComponentCollection(Of SmartSenseEditComponent)(CType(e.RootEvent.NewValue, ObjectPropertyContainerCollection(Of SmartSenseEditComponent)))
      End If

    End Sub

#End Region


    Private Sub AttachComponentCollection(Of T As SmartSenseAdvancedComponent)(ByVal collection As ObjectPropertyContainerCollection(Of T))

      If (collection Is Nothing) Then
        Exit Sub
      End If

      ' Each call adds one more subscription, so attach and detach calls must stay paired for each
      ' list.
      AddHandler collection.Inserted, AddressOf OnComponentAdded(Of T)

    End Sub


    Private Sub DetachComponentCollection(Of T As SmartSenseAdvancedComponent)(ByVal collection As ObjectPropertyContainerCollection(Of T))

      If (collection Is Nothing) Then
        Exit Sub
      End If

      ' RemoveHandler with the same generic method address removes the subscription that
      ' AttachComponentCollection made for that element type.
      RemoveHandler collection.Inserted, AddressOf OnComponentAdded(Of T)

    End Sub


    Private Sub OnComponentAdded(Of T As SmartSenseAdvancedComponent)(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T))

      ' Only empty or missing names are replaced. The number is the list's Count when the event is
      ' raised, so an element arriving in a list that then holds three reads Component 3, and Save
      ' is then called on the name property.
      If (String.IsNullOrEmpty(e.Element.Name.Value) = True) Then
        e.Element.Name.Value = "Component " & CType(sender, PowerList(Of T)).Count
        e.Element.Name.Save()
      End If

    End Sub

#End Region

#Region "Nested Types"

    ''' <summary>
    ''' Enumerates available configuration actions.
    ''' </summary>
    Private Enum ConfigurationAction

      Reset

      Assign

    End Enum

#End Region


  End Class

End Namespace
