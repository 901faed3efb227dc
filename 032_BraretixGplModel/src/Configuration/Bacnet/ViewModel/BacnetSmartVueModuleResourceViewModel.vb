' Supplies property-grid view models for four BACnet block resources: a SmartVue module, a
' calendar, a schedule and a timer. Each view model registers its editable properties in
' InitializeViewProperties, mostly with the matching model property as reference, and the typed
' getters then fetch them by the same string key. The SmartVue view model also keeps a collection
' of input-object view models in step with its resource. It rebuilds that collection when the
' model type changes and refreshes each entry when a visibility change is reported. Its model
' choices are parsed once from "name;number" strings, cached, and reused to produce the report
' text for the type.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Registers
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports System.ComponentModel

Namespace Configuration.Bacnet.ViewModel

  ''' <summary>
  ''' Bacnet view model for the <see cref="BacnetSmartVueModuleResource">BacnetSmartVueModuleResource</see>
  ''' </summary>
  <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetSmartVueModule))>
  Public Class BacnetSmartVueModuleResourceViewModel
    Inherits BacnetResourceViewModel

#Region " Private Fields "

    ''' <summary>
    ''' Created with the instance, so RegisterBindings returns this same list and never Nothing; a
    ''' caller that edits the returned list edits this object's state.
    ''' </summary>
    Private m_RegisterBindings As List(Of SmartVueBindingInfo) = New List(Of SmartVueBindingInfo)
    ''' <summary>
    ''' Cache of the parsed model choices; stays Nothing until OnGetSmartVueModels first runs, and
    ''' GetFormattedObjectType fills it through that call when needed.
    ''' </summary>
    Private m_ModelTypes As List(Of PropertyEnumMember)

#End Region

#Region " Properties "

    <Category("General")>
    <DisplayName("Object name")>
    <MaxLength(32)>
    Public ReadOnly Property ObjectName As GenericProperty(Of String)
      Get
        ' The key must match the name given to the property in InitializeViewProperties, or the
        ' lookup or the cast fails; the other getters follow the same rule.
        Return DirectCast(Me.Properties("ObjectName"), GenericProperty(Of String))
      End Get
    End Property

    ''' <summary>
    ''' The enum provider attribute names OnGetSmartVueModels only as a string, so that private
    ''' function must keep its name.
    ''' </summary>
    <DisplayName("Model")>
    <Category("General")>
    <DefaultValue(0)>
    <CustomEnumProvider("OnGetSmartVueModels", False, True)>
    <ResourceDrivenUserTrigger(True)>
    Public ReadOnly Property ModelType As GenericProperty(Of Integer)
      Get
        Return DirectCast(Me.Properties("ModelType"), GenericProperty(Of Integer))
      End Get
    End Property

    <DisplayName("Subnet ID")>
    <Category("General")>
    <DefaultValue(1)>
    Public ReadOnly Property MacAddress As GenericProperty(Of Integer)
      Get
        Return DirectCast(Me.Properties("MacAddress"), GenericProperty(Of Integer))
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RegisterBindings() As List(Of SmartVueBindingInfo)
      Get
        Return Me.m_RegisterBindings
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property BindingsXml As GenericProperty(Of String)
      Get
        Return DirectCast(Me.Properties("BindingsXml"), GenericProperty(Of String))
      End Get
    End Property

    '--- SmartVue
    <Browsable(False)>
    Public ReadOnly Property SmartVueInputObjects As GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetSmartVueInputObjectPropertyViewModel))
      Get
        Return DirectCast(Me.Properties("SmartVueInputObjects"), GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetSmartVueInputObjectPropertyViewModel)))
      End Get
    End Property

    ''' <summary>
    ''' Backed by GetFormattedObjectType instead of a model property, so the report shows the
    ''' selected model's name rather than its number.
    ''' </summary>
    <Browsable(False)>
    <Reportable(True, 30, "Type")>
    Public ReadOnly Property ReportableType() As CustomGenericProperty(Of String)
      Get
        Return DirectCast(Me.Properties("ReportableType"), CustomGenericProperty(Of String))
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal value As BacnetSmartVueModuleResource)
      MyBase.New(value)
    End Sub

#End Region

#Region " Protected Methods "

    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()

      With DirectCast(Me.ModelResource, BacnetSmartVueModuleResource)
        ' ObjectName gets Nothing as its model reference; its starting value comes from the
        ' resource's Name instead.
        Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "ObjectName", Me.ModelResource.Name),
                                             New CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32))

        Me.AddViewModelPropertyWithReference(.ModelType, New GenericProperty(Of Integer)(Me, "ModelType"))

        Me.AddViewModelPropertyWithReference(.MacAddress, New GenericProperty(Of Integer)(Me, "MacAddress"))
        Me.AddViewModelPropertyWithReference(.BindingsXml, New GenericProperty(Of String)(Me, "BindingsXml"))

        ' Set only after registration, because the MacAddress getter reads the property from
        ' Properties.
        Me.MacAddress.KeepDefaultOnClone = True
      End With

      Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetSmartVueInputObjectPropertyViewModel))(Me, "SmartVueInputObjects", New ObjectPropertyContainerCollection(Of BacnetSmartVueInputObjectPropertyViewModel)))
      MyBase.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))

      ' Must run after SmartVueInputObjects is registered, since the reload reads the collection
      ' through that getter.
      Me.ReloadSmartVueInputObjects()
    End Sub

    Public Function SupportsInputType(ByVal inputType As SmartVueInputType) As Boolean
      Return DirectCast(Me.ModelResource, BacnetSmartVueModuleResource).SupportsInputType(inputType)
    End Function

    ''' <summary>
    ''' After the first call, returns a new copy of the cache, so callers cannot change the cached
    ''' list. The first call builds the list from eight model strings, skipping any that do not
    ''' parse, and stores its own copy.
    ''' </summary>
    Private Function OnGetSmartVueModels() As List(Of PropertyEnumMember)
      If Not Me.m_ModelTypes Is Nothing Then
        Return New List(Of PropertyEnumMember)(Me.m_ModelTypes)
      End If

      Dim result = New List(Of PropertyEnumMember)

      Me.AddPropertyEnumMember(OdmInfo.ECSmartVue, result)
      Me.AddPropertyEnumMember(OdmInfo.ECSmartVueC, result)
      Me.AddPropertyEnumMember(OdmInfo.ECSmartVueH, result)
      Me.AddPropertyEnumMember(OdmInfo.ECSmartVueCH, result)
      Me.AddPropertyEnumMember(OdmInfo.ECSmartVueM, result)
      Me.AddPropertyEnumMember(OdmInfo.ECSmartVueCM, result)
      Me.AddPropertyEnumMember(OdmInfo.ECSmartVueHM, result)
      Me.AddPropertyEnumMember(OdmInfo.ECSmartVueCHM, result)

      Me.m_ModelTypes = New List(Of PropertyEnumMember)(result)

      Return result
    End Function

    ''' <summary>
    ''' Adds an entry only when the string ends in a semicolon and one or two digits (# in Like
    ''' matches one digit). The text after the last semicolon is the numeric value and the text
    ''' before it the name. For example, "Alpha;B;12" yields 12 named "Alpha;B", while "Alpha;123"
    ''' is skipped.
    ''' </summary>
    Private Sub AddPropertyEnumMember(ByVal value As String, ByVal items As List(Of PropertyEnumMember))
      If value Like "*;#" OrElse value Like "*;##" Then
        items.Add(New PropertyEnumMember(CInt(value.Substring(value.LastIndexOf(";") + 1)), value.Substring(0, value.LastIndexOf(";"))))
      End If
    End Sub

    ''' <summary>
    ''' Disposes every existing input view model before clearing the collection. It then walks the
    ''' SmartVueInputType values in the ascending order Enum.GetValues returns and adds a view model
    ''' for each input the resource supports. The resource's ModuleObjects is indexed by that input
    ''' type.
    ''' </summary>
    Private Sub ReloadSmartVueInputObjects()
      For Each item In Me.SmartVueInputObjects.Value
        item.Dispose()
      Next

      Me.SmartVueInputObjects.Value.Clear()

      For Each value As SmartVueInputType In [Enum].GetValues(GetType(SmartVueInputType))
        If Me.SupportsInputType(value) Then
          Me.SmartVueInputObjects.Value.Add(Me.ViewModelManager.GetViewModelObject(DirectCast(Me.ModelResource, BacnetSmartVueModuleResource).ModuleObjects.Value(value)))
        End If
      Next

      Me.NotifyPropertyValueChanged(Me.SmartVueInputObjects, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the base handler first. A change rooted in the resource's ModelType, compared by
    ''' reference, rebuilds the inputs so that SupportsInputType is asked again. A Visible change
    ''' reached through ModuleObjectsCopy only reinitializes the values of the existing input view
    ''' models.
    ''' </summary>
    Protected Overrides Sub OnModelResourceResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnModelResourceResourcePropertyChanged(sender, e)

      If e.RootEvent.Property Is DirectCast(Me.ModelResource, BacnetSmartVueModuleResource).ModelType Then
        Me.ReloadSmartVueInputObjects()

      ElseIf e.Property.Name.Equals("ModuleObjectsCopy") AndAlso e.RootEvent.Property.Name.Equals("Visible") Then
        For Each item In Me.SmartVueInputObjects.Value
          item.ReinitializeValues()
        Next
      End If

    End Sub

    ''' <summary>
    ''' Fills the cache on first use, then returns the name of the first entry whose numeric value
    ''' equals ModelType. For example, ModelType 12 finds the entry parsed from a string ending
    ''' ";12". Returns an empty string when no entry matches.
    ''' </summary>
    Private Function GetFormattedObjectType() As String
      If m_ModelTypes Is Nothing Then
        Me.OnGetSmartVueModels()
      End If

      For Each item In Me.m_ModelTypes
        If (Me.ModelType.Value = item.NumericValue) Then
          Return item.Name
        End If
      Next

      Return ""
    End Function

    Public Overrides Function GetImage() As Drawing.Image
      Return GetImage(DirectCast(ResourceObjectStore.GetResourceObject("SmartSensorInput", "BlockImages", My.Resources.BlockImages.ResourceManager), Drawing.Image), "SpaceTemp")
    End Function

#End Region

  End Class

#Region "---- Bacnet Calendar-------"
  ''' <summary>
  ''' Calendar view model: it reports a fixed Calendar object type and no alarm support, and
  ''' everything else comes from the base class.
  ''' </summary>
  <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetCalendar))>
  Public Class BacnetCalendarResourceViewModel
    Inherits BacnetObjectResourceViewModel

#Region " Properties "

    Public Overrides ReadOnly Property ObjectType As Braretix.Network.Data.Bacnet.ObjectType
      Get
        Return Network.Data.Bacnet.ObjectType.Calendar
      End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal value As BacnetCalendarResource)
      MyBase.New(value)

    End Sub
#End Region

#Region " Protected "

    Protected Overrides Function IsAlarmSupported() As Boolean
      Return False
    End Function


#End Region

  End Class

#End Region

#Region " Bacnet Schedule "

  ''' <summary>
  ''' Same shape as the calendar view model, differing only in the reported Schedule object type.
  ''' </summary>
  <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetSchedule))>
  Public Class BacnetScheduleResourceViewModel
    Inherits BacnetObjectResourceViewModel
#Region " Properties "

    Public Overrides ReadOnly Property ObjectType As Braretix.Network.Data.Bacnet.ObjectType
      Get
        Return Network.Data.Bacnet.ObjectType.Schedule
      End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal value As BacnetScheduleResource)
      MyBase.New(value)

    End Sub
#End Region

#Region " Protected "

    Protected Overrides Function IsAlarmSupported() As Boolean
      Return False
    End Function


#End Region


  End Class
#End Region

#Region " Bacnet Timer "

  ''' <summary>
  ''' Timer view model exposing the object name, counting direction and time base, with the latter
  ''' two shown as text.
  ''' </summary>
  <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetTimer))>
  Public Class BacnetTimerResourceViewModel
    Inherits BacnetResourceViewModel

#Region " Properties "

    <Category("General")>
    <DefaultValue(0)>
    <ValueRepresentation(ValueRepresentation.Text)>
    <Reportable(True, 20, "Direction")>
    Public ReadOnly Property Direction As GenericProperty(Of TimerDirection)
      Get
        Return DirectCast(Me.Properties("Direction"), GenericProperty(Of TimerDirection))
      End Get
    End Property

    <Category("General")>
    <DisplayName("Time base")>
    <DefaultValue(0)>
    <ValueRepresentation(ValueRepresentation.Text)>
    <Reportable(True, 10, "Time Base")>
    Public ReadOnly Property TimeBase As GenericProperty(Of TimerBaseTime)
      Get
        Return DirectCast(Me.Properties("TimeBase"), GenericProperty(Of TimerBaseTime))
      End Get
    End Property

    <DisplayName("Object name")>
    <Category("General")>
    <MaxLength(32)>
    Public ReadOnly Property ObjectName As GenericProperty(Of String)
      Get
        Return DirectCast(Me.Properties("ObjectName"), GenericProperty(Of String))
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal value As BacnetTimerResource)
      MyBase.New(value)
    End Sub

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Registers the three keys the getters look up. Direction and TimeBase take the timer
    ''' resource's properties as references, while ObjectName is only seeded from the resource name.
    ''' </summary>
    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()

      With DirectCast(Me.ModelResource, BacnetTimerResource)
        Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "ObjectName", Me.ModelResource.Name),
                                             New CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32))
        Me.AddViewModelPropertyWithReference(.Direction, New GenericProperty(Of TimerDirection)(Me, "Direction"))
        Me.AddViewModelPropertyWithReference(.TimeBase, New GenericProperty(Of TimerBaseTime)(Me, "TimeBase"))
      End With

    End Sub

#End Region

  End Class

#End Region


End Namespace
