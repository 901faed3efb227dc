' Reads and writes the JSON form of smart-sense configuration: enumerations and their members,
' enumeration and numeric values, module resources, object resources, groups, group definitions
' and schedule components. The enumeration reader picks a concrete member class from each member's
' "type" and hands the member object back to the reader resolver to be filled, then sorts the
' members. Several classes convert between the 1-based numbers used in the JSON and 0-based values
' in the model: enumeration index and configuration are decremented on read, group index and group
' id are incremented on write. The module resource reader reads the model type before any other
' property and flags it so the base pass does not read it again. The schedule writer emits its
' schedule-related properties only when the component is enabled, using the names and visibility
' set by the schedule attribute provider.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense

  ''' <summary>
  ''' Fills an Enumeration from a JSON object that must hold a "name" and a "members" object, and
  ''' throws JSonReadException when either is missing.
  ''' </summary>
  Public Class IP2SmartSenseEnumerationJsonReader
    Inherits GenericJsonReader(Of Enumeration)

    ''' <summary>
    ''' Typed view of the base ObjectToRead; both accessors forward to the base property, so there
    ''' is a single stored object.
    ''' </summary>
    Public Shadows Property ObjectToRead As Enumeration
      Get
        Return MyBase.ObjectToRead
      End Get
      Set(value As Enumeration)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(Enumeration).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' The name is read first so that the error raised for a missing "members" entry can include
    ''' the enumeration name.
    ''' </summary>
    Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
      ReadNameFromJObject(node)
      ReadMembersFromJObject(node)
    End Sub

    Private Sub ReadNameFromJObject(node As JContainer)
      Const KName As String = "name"
      Dim name As String = Nothing
      If node.ReadIfAvailable(KName, name) Then
        Me.ObjectToRead.Name = name
      Else
        Throw New JSonReadException(node, KName, $"Unable to read the enumeration {KName}")
      End If
    End Sub

    ''' <summary>
    ''' Each value under "members" is one member object, and its "type" chooses the class, compared
    ''' case-insensitively. For example, {"members": {"a": {"type": "rangevalue", ...}}} yields a
    ''' RangeEnumerationMember. An empty "members" object leaves the list empty, while a missing one
    ''' throws.
    ''' </summary>
    Private Sub ReadMembersFromJObject(node As JContainer)
      Const KMembers As String = "members"

      Dim memberContainer As JContainer = node.SelectToken(Of JContainer)(KMembers)
      If memberContainer IsNot Nothing Then
        ' Only the property values are taken, so the member keys in the JSON (such as "a") are not
        ' kept on the members.
        For Each member As JToken In memberContainer.Children(Of JProperty).Values()
          Const KType As String = "type"
          Dim memberType As String = Nothing
          Dim deviceMember As IEnumerationMember = Nothing

          If member.ReadIfAvailable(KType, memberType) Then
            ' Select Case True takes the first Case whose condition is True, so the branches are
            ' tried in order.
            Select Case True
              Case String.Equals(memberType, "SingleValue", StringComparison.InvariantCultureIgnoreCase)
                deviceMember = New FixedValueEnumerationMember
              Case String.Equals(memberType, "RangeValue", StringComparison.InvariantCultureIgnoreCase)
                deviceMember = New RangeEnumerationMember
              Case Else
                Throw New JSonReadException(member, KType, $"Unsupported enumeration member {KType} ({memberType})")
            End Select
          Else
            Throw New JSonReadException(member, KType, $"Unable to read an enumeration member {KType}")
          End If

          ' deviceMember is set at this point because every other branch above throws. The member
          ' is filled from the same JSON object through the reader resolver.
          ObjectJsonHelper.ReadFromJToken(deviceMember, member, MyBase.ReaderResolver)
          Me.ObjectToRead.Members.Add(deviceMember)
        Next

        ' Sorting after all members are added means their order in the JSON does not affect the
        ' final member order.
        Me.ObjectToRead.Members.SortByValue()
      Else
        Throw New JSonReadException(node, KMembers, $"Unable to read the members for enumeration {Me.ObjectToRead.Name}")
      End If
    End Sub

  End Class

  ''' <summary>
  ''' Reads a SmartSenseEnumerationValue, handling its Enumeration property itself and passing every
  ''' other property to the base reader.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2SmartSenseEnumerationValueJsonAttributeProvider))>
  Public Class IP2SmartSenseEnumerationValueJsonReader
    Inherits IP2SmartSenseValueJsonReader

    Private m_RootReader As ObjectReader = Nothing
    Private m_EnumerationIndex As Int32 = -1

    Public Overloads Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(SmartSenseEnumerationValue).IsAssignableFrom(objectType)
    End Function

    Public Shadows Property ObjectToRead As SmartSenseEnumerationValue
      Get
        Return DirectCast(MyBase.ObjectToRead, SmartSenseEnumerationValue)
      End Get
      Set(value As SmartSenseEnumerationValue)
        MyBase.ObjectToRead = value
      End Set
    End Property

    ''' <summary>
    ''' Is compares object references, so only the value's own Enumeration property instance takes
    ''' the special path.
    ''' </summary>
    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
      If prop Is Me.ObjectToRead.Enumeration Then
        Me.ReadEnumerationFromJObject(node)
      Else
        MyBase.ReadPropertyFromJObject(prop, node)
      End If
    End Sub

    ''' <summary>
    ''' The JSON holds a 1-based enumeration index, which is turned into the enumeration's FullKey.
    ''' For example, 3 becomes index 2 for GetEnumeration, and that enumeration's FullKey is stored.
    ''' If no enumeration is found at that index, an empty key is stored instead. If the property is
    ''' absent, the value is left untouched. The property name comes from the attribute resolver, so
    ''' names set by the attribute provider apply.
    ''' </summary>
    Private Sub ReadEnumerationFromJObject(node As JContainer)
      Dim propname As String = Me.AttributeResolver.GetJsonPropertyName(Me.ObjectToRead.Enumeration)

      Dim enumIndex As Int32
      If node.ReadIfAvailable(propname, enumIndex) Then
        Dim enumerationIndex As Integer = enumIndex - 1
        Dim enumFullKey As String = String.Empty
        Dim foundEnumeration As SmartSenseEnumeration = Me.ObjectToRead.EnumerationManager.GetEnumeration(enumerationIndex)
        If foundEnumeration IsNot Nothing Then
          enumFullKey = foundEnumeration.FullKey
        End If
        Me.ObjectToRead.Enumeration.Value.EnumerationFullKey.FastSetValue(enumFullKey)
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Reads a SmartSenseNumericValue, reading Minimum and Maximum only when UseRange is set.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2SmartSenseNumericValueJsonAttributeProvider))>
  Public Class IP2SmartSenseNumericValueJsonReader
    Inherits IP2SmartSenseValueJsonReader

    Public Overloads Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(SmartSenseNumericValue).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' The base check can veto any property first. Minimum and Maximum then depend on UseRange as
    ''' it stands when each one is considered.
    ''' </summary>
    Protected Overrides Function ShouldReadProperty(ByVal prop As ObjectProperty) As Boolean
      If Not MyBase.ShouldReadProperty(prop) Then Return False

      If prop Is Me.ObjectToRead.Minimum OrElse prop Is Me.ObjectToRead.Maximum Then
        Return Me.ObjectToRead.UseRange.Value
      End If

      Return True
    End Function

    ''' <summary>
    ''' Typed view of the base ObjectToRead, cast with DirectCast, so a base object of another type
    ''' fails on access.
    ''' </summary>
    Public Shadows Property ObjectToRead As SmartSenseNumericValue
      Get
        Return DirectCast(MyBase.ObjectToRead, SmartSenseNumericValue)
      End Get
      Set(value As SmartSenseNumericValue)
        MyBase.ObjectToRead = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Writes an IP2SmartSenseObjectResource with none of its regular properties. Its output is the
  ''' base virtual properties plus a "module-type" entry taken from the related module resource.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2SmartSenseObjectResourceJsonAttributeProvider))>
  Public Class IP2SmartSenseObjectResourceSmartSenseModuleJsonWriter
    Inherits IPResourceJsonWriter

    Public Overloads Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Returning False for every property leaves only the virtual properties in the output.
    ''' </summary>
    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
      Return False
    End Function

    ''' <summary>
    ''' The base virtual properties are written before "module-type".
    ''' </summary>
    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
      MyBase.WriteVirtualPropertiesToJObject(rootNode)
      Me.WriteModelTypeToJObject(rootNode)
    End Sub

    ''' <summary>
    ''' The related module resource must be an IP2SmartSenseModuleResource, otherwise
    ''' InvalidOperationException is thrown. The model type's ToString text is written unless the
    ''' device platform provides a representation map for that enum type. In that case the map's
    ''' alternate representation is written instead. With no device platform, the plain text is
    ''' used.
    ''' </summary>
    Private Sub WriteModelTypeToJObject(node As JContainer)
      Dim smartSenseModule As IP2SmartSenseModuleResource = TryCast(Me.ObjectToWrite.GetModuleResource(), IP2SmartSenseModuleResource)
      If smartSenseModule Is Nothing Then
        Throw New InvalidOperationException($"{Me.ObjectToWrite.Name} needs to be related to a {ResourceManager.GetResourceDisplayName(GetType(IP2SmartSenseModuleResource))} to be written to json")
      Else
        Dim moduleType As String = smartSenseModule.ModelType.Value.ToString()
        Dim moduleTypeRepresentation As RepresentationMap = If(smartSenseModule.DevicePlatform Is Nothing, Nothing, smartSenseModule.DevicePlatform.DefaultEnumMemberRepresentationMapper.GetMap(smartSenseModule.ModelType.ValueType))
        If moduleTypeRepresentation IsNot Nothing Then
          moduleType = moduleTypeRepresentation.GetAlternateRepresentation(moduleType)
        End If
        JsonTools.WriteElementValueFromPath(node, "module-type", moduleType)
      End If
    End Sub

    Public Shadows Property ObjectToWrite As IP2SmartSenseObjectResource
      Get
        Return DirectCast(MyBase.ObjectToWrite, IP2SmartSenseObjectResource)
      End Get
      Set(value As IP2SmartSenseObjectResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Left empty so that no description is written for this resource.
    ''' </summary>
    Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
    End Sub
  End Class

  ''' <summary>
  ''' Fills a RangeEnumerationMember from its "key", "start-value" and "end-value" entries. All
  ''' three are required, and the first missing one throws JSonReadException.
  ''' </summary>
  Public Class IP2SmartSenseRangeEnumerationMemberJsonReader
    Inherits GenericJsonReader(Of RangeEnumerationMember)

    Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
      Me.ReadTextValueFromJObject(node)
      Me.ReadStartValueFromJObject(node)
      Me.ReadEndValueFromJObject(node)
    End Sub

    Private Sub ReadTextValueFromJObject(node As JContainer)
      Const KTextValue As String = "key"
      Dim textvalue As String = Nothing
      If node.ReadIfAvailable(KTextValue, textvalue) Then
        Me.ObjectToRead.TextValue = textvalue
      Else
        Throw New JSonReadException(node, KTextValue, $"Unable to read the enumeration member {NameOf(ObjectToRead.TextValue)}")
      End If
    End Sub

    Private Sub ReadStartValueFromJObject(node As JContainer)
      Const KStartValue As String = "start-value"
      ' The 0 only initialises the variable that ReadIfAvailable fills; a missing entry throws and
      ' never stores it.
      Dim startValue As Double = 0
      If node.ReadIfAvailable(KStartValue, startValue) Then
        Me.ObjectToRead.StartValue = startValue
      Else
        Throw New JSonReadException(node, KStartValue, $"Unable to read the enumeration member {NameOf(ObjectToRead.StartValue)}")
      End If
    End Sub

    Private Sub ReadEndValueFromJObject(node As JContainer)
      Const KEndValue As String = "end-value"
      Dim endValue As Double = 0
      If node.ReadIfAvailable(KEndValue, endValue) Then
        Me.ObjectToRead.EndValue = endValue
      Else
        Throw New JSonReadException(node, KEndValue, $"Unable to read the enumeration member {NameOf(ObjectToRead.EndValue)}")
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Fills a FixedValueEnumerationMember from its required "key" and "value" entries, throwing
  ''' JSonReadException when either is missing.
  ''' </summary>
  Public Class IP2SmartSenseFixedValueEnumerationMemberJsonReader
    Inherits GenericJsonReader(Of FixedValueEnumerationMember)

    Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
      Me.ReadTextValueFromJObject(node)
      Me.ReadNumericValueFromJObject(node)
    End Sub

    Private Sub ReadTextValueFromJObject(node As JContainer)
      Const KTextValue As String = "key"
      Dim textvalue As String = Nothing
      If node.ReadIfAvailable(KTextValue, textvalue) Then
        Me.ObjectToRead.TextValue = textvalue
      Else
        Throw New JSonReadException(node, KTextValue, $"Unable to read the enumeration member {NameOf(ObjectToRead.TextValue)}")
      End If
    End Sub

    Private Sub ReadNumericValueFromJObject(node As JContainer)
      Const KNumericValue As String = "value"
      Dim numericValue As Double = 0
      If node.ReadIfAvailable(KNumericValue, numericValue) Then
        Me.ObjectToRead.NumericValue = numericValue
      Else
        Throw New JSonReadException(node, KNumericValue, $"Unable to read the enumeration member {NameOf(ObjectToRead.NumericValue)}")
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Writes a SmartSenseGroupDefinition under a property named by its 1-based position.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2SmartSenseGroupDefinitionJsonAttributeProvider))>
  Public Class IP2SmartSenseGroupDefinitionJsonWriter
    Inherits IP2SmartSenseComponentEntityJsonWriter

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(SmartSenseGroupDefinition).IsAssignableFrom(objectType)
    End Function

    Public Shadows Property ObjectToWrite As SmartSenseGroupDefinition
      Get
        Return DirectCast(MyBase.ObjectToWrite, SmartSenseGroupDefinition)
      End Get
      Set(value As SmartSenseGroupDefinition)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' When a container is requested, the new property is named Index + 1, so Index 0 is written as
    ''' "1". The base writer is then called with False so it writes into that node instead of
    ''' creating a second container.
    ''' </summary>
    Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken
      Dim nextNode As JToken = If(createContainerNode, JsonTools.AppendProperty(node, CStr(Me.ObjectToWrite.Index + 1)), node)

      Return MyBase.InternalWriteToJToken(nextNode, False)
    End Function

  End Class

  ''' <summary>
  ''' Writes a SmartSenseGroup under a property named by its 1-based group id.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2SmartSenseGroupJsonAttributeProvider))>
  Public Class IP2SmartSenseGroupJsonWriter
    Inherits IP2SmartSenseEntityOwnableComponentJsonWriter

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(SmartSenseGroup).IsAssignableFrom(objectType)
    End Function

    Public Shadows Property ObjectToWrite As SmartSenseGroup
      Get
        Return DirectCast(MyBase.ObjectToWrite, SmartSenseGroup)
      End Get
      Set(value As SmartSenseGroup)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken
      ' GroupId 0 produces property "1". Passing False keeps the base writer from adding another
      ' container level.
      Dim nextNode As JToken = If(createContainerNode, JsonTools.AppendProperty(node, CStr(Me.ObjectToWrite.GroupId + 1)), node)
      Return MyBase.InternalWriteToJToken(nextNode, False)
    End Function
  End Class

  ''' <summary>
  ''' Reads the graphics configuration of an IP2SmartSenseModuleResource by delegating the "Read"
  ''' request to the base request-configuration reading.
  ''' </summary>
  Public Class IP2SmartSenseModuleResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(IP2SmartSenseModuleResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadConfigration(node As JToken)
      Me.ReadSmartSenseModuleConfiguration(node)
    End Sub

    ''' <summary>
    ''' The callback registers IP2SmartSenseModuleResourceJsonReader for the object's runtime type,
    ''' so that request's resolver reads the module with the reader below.
    ''' </summary>
    Private Sub ReadSmartSenseModuleConfiguration(node As JToken)
      MyBase.ReadRequestConfiguration(node,
                                      "Read",
                                      Sub(readerResolver As ObjectReaderResolver)
                                        readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType, GetType(IP2SmartSenseModuleResourceJsonReader))
                                      End Sub,
                                      True)
    End Sub

    Public Overloads Property ObjectToRead As IP2SmartSenseModuleResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2SmartSenseModuleResource)
      End Get
      Set(value As IP2SmartSenseModuleResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Reads an IP2SmartSenseModuleResource, reading ModelType ahead of all other properties and
  ''' converting the 1-based configuration number to a 0-based value.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2SmartSenseModuleResourceJsonAttributeProvider))>
  Public Class IP2SmartSenseModuleResourceJsonReader
    Inherits IPResourceJsonReader

#Region " Members "

    ''' <summary>
    ''' Set once ModelType has been read, so that ShouldReadProperty skips it when the base reader
    ''' later goes through all properties.
    ''' </summary>
    Private m_ModelTypeWasRead As Boolean = False

#End Region ' Members

    Public Overloads Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(IP2SmartSenseModuleResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' ModelType is handled before the base pass, so it is already set when the other properties,
    ''' including the offsets below, are checked.
    ''' </summary>
    Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)
      Me.TryReadPropertyFromJObject(Me.ObjectToRead.ModelType, node)
      MyBase.ReadPropertiesFromJObject(node)
    End Sub

    ''' <summary>
    ''' The base check applies first. The temperature, humidity and lux offsets are read only when
    ''' the module supports the matching input type. Otherwise their JSON values are ignored.
    ''' </summary>
    Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
      If Not MyBase.ShouldReadProperty(prop) Then Return False

      Select Case True
        Case prop Is Me.ObjectToRead.ModelType
          Return Not Me.m_ModelTypeWasRead
        Case prop Is Me.ObjectToRead.SensorTemperatureOffset
          Return Me.ObjectToRead.SupportsInputType(SmartSenseInputType.SpaceTemp)
        Case prop Is Me.ObjectToRead.SensorHumidityOffset
          Return Me.ObjectToRead.SupportsInputType(SmartSenseInputType.Humidity)
        Case prop Is Me.ObjectToRead.LuxOffset
          Return Me.ObjectToRead.SupportsInputType(SmartSenseInputType.LuxLevel)
        Case Else
          Return True
      End Select
    End Function

    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
      Select Case True
        Case prop Is Me.ObjectToRead.ModelType
          Me.ReadModelTypeFromJObject(node)
        Case prop Is Me.ObjectToRead.Configuration
          Me.ReadConfigurationFromJObject(node)
        Case Else
          MyBase.ReadPropertyFromJObject(prop, node)
      End Select
    End Sub

    ''' <summary>
    ''' Reads through the base reader and then sets the flag, so ModelType is read only once per
    ''' reader.
    ''' </summary>
    Private Sub ReadModelTypeFromJObject(node As JContainer)
      MyBase.ReadPropertyFromJObject(Me.ObjectToRead.ModelType, node)
      Me.m_ModelTypeWasRead = True
    End Sub

    ''' <summary>
    ''' The configuration is stored in the JSON as a string holding a 1-based number. For example,
    ''' "2" becomes 1, while text that does not parse as Int32 throws JSonReadException. If the
    ''' property is absent, the configuration is left unchanged.
    ''' </summary>
    Private Sub ReadConfigurationFromJObject(node As JContainer)
      Dim propertyname As String = Me.AttributeResolver.GetJsonPropertyName(Me.ObjectToRead.Configuration)

      Dim configurationStr As String = String.Empty
      If node.ReadIfAvailable(propertyname, configurationStr) Then
        Dim configurationValue As Int32
        If Not Int32.TryParse(configurationStr, configurationValue) Then Throw New JSonReadException(node, propertyname, $"{configurationStr} is not a valid {NameOf(ObjectToRead.Configuration)} value")

        Me.ObjectToRead.Configuration.FastSetValue(configurationValue - 1) 'Configuration starts from 0
      End If
    End Sub

    Public Overloads Property ObjectToRead As IP2SmartSenseModuleResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2SmartSenseModuleResource)
      End Get
      Set(value As IP2SmartSenseModuleResource)
        MyBase.ObjectToRead = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Sets the JSON attributes of a SmartSenseScheduleComponent on top of those from the base
  ''' provider. It hides AccessRight, Enabled and Name, and renames three properties to "read-only",
  ''' "mode" and "show-schedules-in-ble". Containers of any other type keep only the base
  ''' attributes.
  ''' </summary>
  Public Class IP2SmartSenseScheduleComponentJsonAttributeProvider
    Inherits IP2SmartSenseEntityOwnableComponentJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(SmartSenseScheduleComponent).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      Dim comp As SmartSenseScheduleComponent = TryCast(container, SmartSenseScheduleComponent)
      If comp IsNot Nothing Then
        propertyAttributes.AddAttribute(comp.AccessRight, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(comp.Enabled, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(comp.Name, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(comp.AccessReadOnly, New JsonPropertyNameAttribute("read-only"))
        propertyAttributes.AddAttribute(comp.ScheduleMode, New JsonPropertyNameAttribute("mode"))
        propertyAttributes.AddAttribute(comp.ShowSchedulesInPca, New JsonPropertyNameAttribute("show-schedules-in-ble"))
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Writes a SmartSenseScheduleComponent under a property named after the component's Name value,
  ''' since Name itself is hidden by the attribute provider.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2SmartSenseScheduleComponentJsonAttributeProvider))>
  Public Class IP2SmartSenseScheduleComponentJsonWriter
    Inherits IP2SmartSenseEntityOwnableComponentJsonWriter

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(SmartSenseScheduleComponent).IsAssignableFrom(objectType)
    End Function

    Public Shadows Property ObjectToWrite As SmartSenseScheduleComponent
      Get
        Return DirectCast(MyBase.ObjectToWrite, SmartSenseScheduleComponent)
      End Get
      Set(value As SmartSenseScheduleComponent)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Passing False makes the base writer put the component's properties directly into the named
    ''' node.
    ''' </summary>
    Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken
      Dim nextNode As JToken = If(createContainerNode, JsonTools.AppendProperty(node, Me.ObjectToWrite.Name.Value), node)
      Return MyBase.InternalWriteToJToken(nextNode, False)
    End Function

    ''' <summary>
    ''' Schedules, AccessReadOnly, ShowSchedulesInPca and ScheduleMode are written only while
    ''' Enabled is True. For all other properties the base decision applies.
    ''' </summary>
    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
      If prop Is Me.ObjectToWrite.Schedules OrElse
         prop Is Me.ObjectToWrite.AccessReadOnly OrElse
         prop Is Me.ObjectToWrite.ShowSchedulesInPca OrElse
         prop Is Me.ObjectToWrite.ScheduleMode Then

        Return Me.ObjectToWrite.Enabled.Value
      Else
        Return MyBase.ShouldWriteProperty(prop)
      End If
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
      ' Only the first schedule is written. First throws InvalidOperationException on an empty
      ' list, so an enabled component needs at least one schedule.
      If prop Is Me.ObjectToWrite.Schedules Then
        Dim smartSenseSchedule As SmartSenseSchedule = Me.ObjectToWrite.Schedules.Value.First()
        Me.WriteSmartSenseSchedule(smartSenseSchedule, node)
      ElseIf prop Is Me.ObjectToWrite.ScheduleMode Then
        ' ScheduleMode is written as its ToString text at the full property path, so the "mode"
        ' name from the attribute provider is used.
        JsonTools.WriteElementValueFromPath(node, Me.AttributeResolver.GetJsonPropertyFullName(prop), Me.ObjectToWrite.ScheduleMode.Value.ToString())
      Else
        MyBase.WritePropertyToJObject(prop, node)
      End If
    End Sub

    ''' <summary>
    ''' The schedule is written without its own container, so its fields appear directly inside the
    ''' component's node.
    ''' </summary>
    Private Sub WriteSmartSenseSchedule(smartSenseSchedule As SmartSenseSchedule, node As JContainer)
      ObjectJsonHelper.WriteToJToken(smartSenseSchedule, node, False, Me.WriterResolver)
    End Sub

  End Class

End Namespace
