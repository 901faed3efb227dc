' Keeps lists of SmartVue register-to-resource bindings, saves them as XML, and exposes one module
' input (space temperature, humidity, CO2 or motion) as a favorite. GetRegisterBindingInfo finds
' or creates a binding in a caller-owned list. The clean routines drop bindings not bound to a
' ShortStack resource and rewrite each module's stored XML, which save and load round-trip through
' a Root/Bindings/Binding layout. SmartVueFavorite picks its name and format by input type and
' reads its live value from one shared network variable whose fields are grouped per module.
Imports Braretix.Gpl.Info

Namespace Configuration.ShortStack
  Public Class SmartVueBindingInfoObjectHelper
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A binding matches when its register has the same section and the same GetIndex(False). A
    ''' miss creates a binding and appends it to the caller's list, so a second lookup for the same
    ''' register returns that same object.
    ''' </summary>
    Public Shared Function GetRegisterBindingInfo(ByVal bindingList As List(Of SmartVueBindingInfo), ByVal register As Common.SmartVueRegister) As SmartVueBindingInfo
      ' Attempt to find the register binding in the list of known bindings.
      Dim bindingInfo As SmartVueBindingInfo = Nothing
      For Each registerBinding As SmartVueBindingInfo In bindingList
        ' Bindings whose register is not set are skipped rather than compared.
        If Not registerBinding.Register.Value Is Nothing AndAlso registerBinding.Register.Value.Section = register.Section Then
          If registerBinding.Register.Value.GetIndex(False) = register.GetIndex(False) Then
            bindingInfo = registerBinding
            Exit For
          End If
        End If
      Next

      ' If the binding information is not known, create a new binding and add it to the list of bindings.
      If bindingInfo Is Nothing Then
        bindingInfo = New SmartVueBindingInfo()
        bindingInfo.Register.Value = register
        bindingList.Add(bindingInfo)
      End If

      Return bindingInfo
    End Function

    ''' <summary>
    ''' Removes in place every binding that IsBoundToShortStackResource rejects, so the caller's
    ''' list object is kept.
    ''' </summary>
    Friend Shared Sub CleanRegisterBindingsInfo(ByVal bindingList As List(Of SmartVueBindingInfo), ByVal resourceManager As ResourceManager)
      ' Make a copy of the bindings.
      Dim bindings As New List(Of SmartVueBindingInfo)()
      ' The loop below runs over this snapshot because removing items from a List while
      ' enumerating that same list throws InvalidOperationException.
      For Each binding As SmartVueBindingInfo In bindingList
        bindings.Add(binding)
      Next

      ' Remove all unnecessary bindings.
      For Each bindingInfo As SmartVueBindingInfo In bindings
        If Not bindingInfo.IsBoundToShortStackResource() Then
          bindingList.Remove(bindingInfo)
        End If
      Next
    End Sub

    Friend Shared Sub CleanAllModuleRegisterBindingsInfo(ByVal resource As SmartVueResource)
      ' Every resource related to this one as source is cast to ShortStackSmartVueModuleResource,
      ' so any other source type throws InvalidCastException.
      For Each relation As ResourceRelationship In resource.GetRelationsAsTarget()
        Dim moduleResource As ShortStackSmartVueModuleResource = DirectCast(relation.FromResource, ShortStackSmartVueModuleResource)
        If Not moduleResource.RegisterBindings Is Nothing Then

          ' Cleaning runs before serializing so the saved XML and the in-memory list hold the same
          ' bindings.
          CleanRegisterBindingsInfo(moduleResource.RegisterBindings, moduleResource.ResourceManager)
          moduleResource.BindingsXml.Value = SaveRegisterBindingsToXml(moduleResource.RegisterBindings)
          moduleResource.BindingsXml.Save()
        End If
      Next
    End Sub

    ''' <summary>
    ''' Writes Binding elements with the section as an integer, the register index and the resource
    ''' identifier. Unbound entries are left out, so an empty list still yields Root with an empty
    ''' Bindings element.
    ''' </summary>
    Friend Shared Function SaveRegisterBindingsToXml(ByVal bindingList As List(Of SmartVueBindingInfo)) As String
      Using stringWriter As New IO.StringWriter()
        Using xmlTextWriter As New Xml.XmlTextWriter(stringWriter)
          xmlTextWriter.Formatting = Xml.Formatting.Indented
          xmlTextWriter.WriteStartElement("Root")
          xmlTextWriter.WriteStartElement("Bindings")
          For Each binding As SmartVueBindingInfo In bindingList
            If binding.IsBoundToShortStackResource() Then

              xmlTextWriter.WriteStartElement("Binding")
              xmlTextWriter.WriteAttributeString("registerSection", CType(binding.Register.Value.Section, Integer))
              xmlTextWriter.WriteAttributeString("registerIndex", binding.Register.Value.GetIndex(False))
              xmlTextWriter.WriteAttributeString("resourceIdentifier", binding.ResourceIdentifier.Value)
              xmlTextWriter.WriteEndElement()
            End If
          Next
          xmlTextWriter.WriteEndElement()
          xmlTextWriter.WriteEndElement()
        End Using

        ' Read only after the inner Using has disposed the XmlTextWriter, which flushes its buffer
        ' so the closing tags are present in the text.
        Return stringWriter.ToString()
      End Using
    End Function

    Friend Shared Function LoadRegisterBindingsFromXml(ByVal xml As String, ByVal manager As Common.SmartVueSceneManager) As List(Of SmartVueBindingInfo)
      ' Null or empty text gives a new empty list instead of a parse error. Non-empty text that is
      ' not well-formed makes LoadXml throw.
      If String.IsNullOrEmpty(xml) Then
        Return New List(Of SmartVueBindingInfo)()
      Else
        Dim xmlDocument As New Xml.XmlDocument()
        xmlDocument.LoadXml(xml)

        Dim result As New List(Of SmartVueBindingInfo)()

        ' This path matches the layout written by SaveRegisterBindingsToXml. Each node is parsed
        ' by the SmartVueBindingInfo constructor with the scene manager.
        Dim bindingsNodes As Xml.XmlNodeList = xmlDocument.SelectNodes("/Root/Bindings/Binding")
        For Each bindingNode As Xml.XmlNode In bindingsNodes
          result.Add(New SmartVueBindingInfo(bindingNode, manager))
        Next

        Return result
      End If
    End Function
  End Class

  <Serializable()>
  Public Class SmartVueFavorite
    Inherits Favorite

    ''' <summary>
    ''' Reads the property registered in InitializeProperties from the property bag under the key
    ''' ModuleObjectType.
    ''' </summary>
    Public ReadOnly Property ModuleObjectType() As Braretix.Shared.Properties.GenericProperty(Of Common.SmartVueInputType)
      Get
        Return DirectCast(Properties.Item("ModuleObjectType"), Braretix.Shared.Properties.GenericProperty(Of Common.SmartVueInputType))
      End Get
    End Property

    Public Sub New(ByVal resource As AdvancedConfigurableResource, ByVal moduleObjectType As Common.SmartVueInputType)
      MyBase.New(resource)
      Me.ModuleObjectType.Value = moduleObjectType
    End Sub

    ''' <summary>
    ''' Deserialization constructor; the base restores the stored properties, including
    ''' ModuleObjectType.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      MyBase.AddProperty(New Braretix.Shared.Properties.GenericProperty(Of Common.SmartVueInputType)(Me, "ModuleObjectType"))
    End Sub

    ''' <summary>
    ''' Takes the name from the module resource's name property for this input type. Any other type
    ''' value gives an empty string.
    ''' </summary>
    Protected Overrides Function InternalGetName() As String
      Dim moduleResource As ShortStackSmartVueModuleResource = DirectCast(Resource.Value, ShortStackSmartVueModuleResource)
      Select Case ModuleObjectType.Value
        Case Common.SmartVueInputType.SpaceTemp
          Return moduleResource.SpaceTempInputName.Value
        Case Common.SmartVueInputType.Humidity
          Return moduleResource.HumidityInputName.Value
        Case Common.SmartVueInputType.CO2
          Return moduleResource.CO2InputName.Value
        Case Common.SmartVueInputType.Motion
          Return moduleResource.MotionInputName.Value
        Case Else
          Return String.Empty
      End Select
    End Function

    ''' <summary>
    ''' Space temperature follows the project's measurement system: US gives degrees F, anything
    ''' else degrees C. An unknown input type returns Nothing, and InternalGetValue then fails
    ''' inside its Try block.
    ''' </summary>
    Protected Overrides Function InternalGetFormat() As Shapes.Blocks.PortFormat
      Select Case ModuleObjectType.Value
        Case Common.SmartVueInputType.SpaceTemp
          If Resource.Value.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
            Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.DegreesF)
          Else
            Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.DegreesC)
          End If
        Case Common.SmartVueInputType.Motion
          Return New Shapes.Blocks.BooleanFormat()
        Case Common.SmartVueInputType.CO2
          Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.PartsPerMillion)
        Case Common.SmartVueInputType.Humidity
          Return New Shapes.Blocks.EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.PercentRelativeHumidity)
        Case Else
          Return Nothing
      End Select
    End Function

    Protected Overrides Function InternalGetValue() As String
      Try
        Dim moduleResource As ShortStackSmartVueModuleResource = DirectCast(Resource.Value, ShortStackSmartVueModuleResource)
        Dim commonNV As Network.Data.Lon.INetworkVariable = moduleResource.GetCommonNetworkVariable()
        ' Refreshed before reading so the returned text reflects the current network value.
        commonNV.Refresh()

        ' With at most 4 modules, module Index 6 gives 6 Mod 4 = 2. The field index is then 2
        ' times the number of SmartVueInputType values plus this input's value. A zero maximum
        ' makes Mod throw, and the Catch handles that.
        Dim moduleCount As Integer = Math.Min(moduleResource.DevicePlatform.GetMaximumNumberOfResource(moduleResource.GetType()), 4)
        Dim index As Integer = moduleResource.Index Mod moduleCount
        index *= [Enum].GetValues(GetType(Common.SmartVueInputType)).Length
        index += ModuleObjectType.Value

        ' For motion, the invert of the value is returned (because NV_SMARTVUE_INCLUDE_MOTION = 0 means motion detected).
        Dim returnedValue As Single
        If ModuleObjectType.Value = Common.SmartVueInputType.Motion Then
          ' A raw enum value of 0 gives 1 before negation, so the result is -1. Any other value
          ' gives 0.
          returnedValue = -CType(If(DirectCast(commonNV.RootFieldNode.Nodes(index), Network.Data.Lon.Drf.EnumTreeNode).NumericValue = 0.0R, 1, 0), Single)
        Else
          returnedValue = CType(DirectCast(commonNV.RootFieldNode.Nodes(index), Braretix.Shared.Properties.ObjectProperty).Value, Single)
        End If

        Return InternalGetFormat().GetFormattedText(returnedValue, moduleResource.Project)
      Catch ex As Exception
        Return ex.Message
      End Try
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      If TypeOf (obj) Is SmartVueFavorite Then
        Dim favorite As SmartVueFavorite = DirectCast(obj, SmartVueFavorite)
        ' Resources are compared by reference, so two favorites match only for the same resource
        ' instance and input type.
        Return favorite.Resource.Value Is Resource.Value AndAlso favorite.ModuleObjectType.Value = ModuleObjectType.Value
      Else
        Return MyBase.Equals(obj)
      End If
    End Function

    Public Overrides Sub WriteToXml(ByVal writer As System.Xml.XmlWriter)
      writer.WriteStartElement("Favorite")
      ' The type attribute is the resource display name with its spaces removed.
      writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(Resource.Value.GetType()).Replace(" ", ""))
      writer.WriteAttributeString("index", Resource.Value.Index)
      writer.WriteAttributeString("name", GetName())
      writer.WriteAttributeString("typeId", 15)
      ' For example, resource Index 2 and an input type value of 1 give 100 * 3 + 1 + 1 = 302.
      writer.WriteAttributeString("networkInstance", 100 * (Resource.Value.Index + 1) + ModuleObjectType.Value + 1)
      writer.WriteEndElement()
    End Sub
  End Class
End Namespace
