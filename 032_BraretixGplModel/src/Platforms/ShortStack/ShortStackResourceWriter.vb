' Turns the project's ShortStack resources into Point entries and a Schedules section for a
' resource file, specialising the shared ResourceWriter base. The base class drives the output and
' calls the overrides here: ValidatePoint filters resources, WritePoint dispatches on the
' resource's runtime type, and GetResourceName, GetResourceTypeId, WriteDrfFormat and
' WriteResourceIndex adjust single fields. Composite resources fan out into several Point elements
' whose Index is computed from the resource Index, the base StartIndex and a fixed offset.
' Network-variable resources are expanded port by port through their block users and deduplicated
' by name before writing. Every writer method appends to the shared Writer, so each one assumes
' the caller has the right parent element open.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.CustomEnumerations.Lon

Namespace Platforms.ShortStack
    Public Class ShortStackResourceWriter
        Inherits ResourceWriter

        Protected Overrides ReadOnly Property Version() As String
            Get
                Return "3.0"
            End Get
        End Property

        Public Sub New(project As Project)
            MyBase.New(project)

        End Sub
        Public Sub New(project As Project, resources As IEnumerable(Of ResourceUsageInfo))
            MyBase.New(project, resources)

        End Sub

        ''' <summary>
        ''' Hardware outputs that are the target of a relationship take their name from the floating
        ''' output on the other side, and only the first relation is used. For example, a floating
        ''' output named "Damper" with OpenOutput 4 names the output with Index 4 "Damper Open
        ''' Output" and any other index "Damper Close Output". The first relation's FromResource
        ''' must be a ShortStackFloatingOutputResource, because it is assigned to that type. A
        ''' hardware output with no relation falls back to its raw Name rather than the base name.
        ''' </summary>
        Protected Overrides Function GetResourceName(resource As Configuration.ResourceUsageInfo) As String
            Dim name As String = MyBase.GetResourceName(resource)
            If TypeOf (resource) Is ShortStackHardwareOutputResource Then
                Dim relations As List(Of ResourceRelationship) = resource.GetRelationsAsTarget
                If (relations.Count > 0) Then
                    Dim floating As ShortStackFloatingOutputResource = relations(0).FromResource
                    name = $"{floating.Name} {IIf(resource.Index = floating.OpenOutput.Value, "Open", "Close")} Output"
                Else
                    name = resource.Name
                End If
            End If

            Return name
        End Function

        ''' <summary>
        ''' Wireless inputs and generic extension registers are dropped from the file unless they
        ''' are the target of at least one relationship. A message is logged for each skipped point.
        ''' Every other resource type passes.
        ''' </summary>
        Protected Overrides Function ValidatePoint(resource As ResourceUsageInfo) As Boolean
            If TypeOf (resource) Is ShortStackWirelessInputResource Then
                Dim wirelessInput As ShortStackWirelessInputResource = resource
                If wirelessInput.GetRelationsAsTarget.Count <= 0 Then
                    'Skip this point
                    Logger.Info("The point '{0}' [type : {1}] is not a valid because it does not have a relationship and it wasn't written to the file.", resource.Name, resource.GetType.Name)
                    Return False
                End If
            ElseIf TypeOf (resource) Is ShortStackGenericExtensionRegisterResource Then
                Dim genericExtension As ShortStackGenericExtensionRegisterResource = resource
                If genericExtension.GetRelationsAsTarget.Count <= 0 Then
                    'Skip this point
                    Logger.Info("The point '{0}' [type : {1}] is not a valid because it does not have a relationship and it wasn't written to the file.", resource.Name, resource.GetType.Name)
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Resources that provide point information report that TypeId. Anything else gets 0.
        ''' </summary>
        Protected Overrides Function GetResourceTypeId(resource As Configuration.ResourceUsageInfo) As Integer
            If TypeOf (resource) Is Configuration.IPointInfoProvider Then
                Dim provider As Configuration.IPointInfoProvider = resource
                Return provider.GetPointInformation.TypeId
            Else
                Return 0
            End If
        End Function

#Region "Resource Format"

        ''' <summary>
        ''' The format is cloned first, so that the SI/US switch below does not change the format
        ''' stored on the block. The typeId and type attributes are written before any child
        ''' content, so the caller must have a start element open. With AutoSelect set, the
        ''' project's measurement system picks the default units. A standard format is written by
        ''' name alone, while a non-standard one also carries its program id and scope as
        ''' attributes.
        ''' </summary>
        Protected Overrides Sub WriteDrfFormat(resourceFormat As Shapes.Blocks.DrfFormat)
            Dim format As Network.Data.Lon.TypeFormatInfo = resourceFormat.Format.Clone

            Writer.WriteAttributeString("typeId", 1)
            Writer.WriteAttributeString("type", "LonFormat")
            If resourceFormat.AutoSelect Then
                If (Project.MeasurementSystem = MeasurementSystem.Metric) Then
                    format.ChangeToDefaultSI()
                Else
                    format.ChangeToDefaultUS()
                End If
            End If
            If format.IsStandardFormat Then
                Writer.WriteElementString("Value", format.FormatName)
            Else
                Writer.WriteStartElement("Value")
                Writer.WriteAttributeString("pid", format.ProgramId.ProgramId)
                Writer.WriteAttributeString("scope", CStr(format.Scope))
                Writer.WriteValue(format.FormatName)
                Writer.WriteEndElement()
            End If
        End Sub

#End Region

#Region "Resource"

        ''' <summary>
        ''' Only resources whose network-variable type can change get extra NvType/TypeIndex
        ''' children; for any other resource this writes nothing.
        ''' </summary>
        Protected Overrides Sub InternalWritePoint(resource As ResourceUsageInfo)
            If TypeOf (resource) Is INetworkVariableChangeableType Then
                WriteNvFormatType(resource)
            End If
        End Sub

        ''' <summary>
        ''' Mirrors the Value encoding in WriteDrfFormat: a standard type is written by name only,
        ''' otherwise pid and scope are added. TypeIndex is always written from the type's root
        ''' node.
        ''' </summary>
        Private Sub WriteNvFormatType(resource As INetworkVariableChangeableType)
            If resource.Type.IsStandardFormat Then
                Writer.WriteElementString("NvType", resource.Type.TypeName)
            Else
                Writer.WriteStartElement("NvType")
                Writer.WriteAttributeString("pid", resource.Type.ProgramId.ProgramId)
                Writer.WriteAttributeString("scope", CStr(resource.Type.Scope))
                Writer.WriteValue(resource.Type.TypeName)
                Writer.WriteEndElement()
            End If
            Writer.WriteElementString("TypeIndex", resource.Type.TypeRootNode.NodeInfo.TypeIndex)
        End Sub

        ''' <summary>
        ''' Select Case True runs the first branch whose TypeOf test matches. If one of these
        ''' resource types derives from another, the order of the cases decides which writer is
        ''' used. Types not listed here go to the base writer.
        ''' </summary>
        Protected Overrides Sub WritePoint(resource As ResourceUsageInfo)
            Select Case True
                Case TypeOf resource Is ShortStackSmartVueModuleResource
                    WriteSmartVueModule(resource)
                Case TypeOf resource Is ShortStackSetpointConstantResource
                    WriteSetpoinConstantResource(resource)
                Case TypeOf resource Is ShortStackSpaceComfortControllerResource,
                     TypeOf resource Is ShortStackGenericLonMarkObjectResource,
                     TypeOf resource Is ShortStackVavActuatorResource,
                     TypeOf resource Is ShortStackVavDiffPressureResource,
                     TypeOf resource Is ShortStackNetworkVariableResource
                    WriteNetworkVariablePoints(resource)
                Case TypeOf resource Is ShortStackLightOutputResource
                    WriteLightOutput(resource)
                Case TypeOf resource Is ShortStackSunblindOutputResource
                    WriteSunblindOutput(resource)
                Case TypeOf resource Is ShortStackMultiSensorResource
                    WriteMultiSensor(resource)
                Case Else
                    MyBase.WritePoint(resource)
            End Select
        End Sub

        ''' <summary>
        ''' Writes up to four Points, one per input type the module supports, each at Index
        ''' (resource.Index + 1) * 100 + StartIndex plus a fixed offset: 0 for space temperature, 1
        ''' for humidity, 2 for CO2 and 3 for motion. For example, a module with Index 2 and
        ''' StartIndex 0 gives 300, 301, 302 and 303. An unsupported input leaves a gap in the
        ''' numbering rather than shifting the later offsets down. Temperature units follow the
        ''' project's measurement system.
        ''' </summary>
        Private Sub WriteSmartVueModule(resource As ShortStackSmartVueModuleResource)

            If resource.SupportsInputType(SmartVueInputType.SpaceTemp) Then
                Writer.WriteStartElement("Point")
                Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
                Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
                Writer.WriteElementString("Name", resource.SpaceTempInputName.Value)
                Writer.WriteElementString("Index", CStr(((resource.Index + 1) * 100) + StartIndex))
                If (resource.Project.MeasurementSystem = MeasurementSystem.US) Then
                    WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeFahrenheit))
                Else
                    WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeCelsius))
                End If
                Writer.WriteEndElement()
            End If

            If resource.SupportsInputType(SmartVueInputType.Humidity) Then
                Writer.WriteStartElement("Point")
                Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
                Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
                Writer.WriteElementString("Name", resource.HumidityInputName.Value)
                Writer.WriteElementString("Index", CStr(((resource.Index + 1) * 100) + StartIndex + 1))
                WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.PercentRelativeHumidity))
                Writer.WriteEndElement()
            End If

            If resource.SupportsInputType(SmartVueInputType.CO2) Then
                Writer.WriteStartElement("Point")
                Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
                Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
                Writer.WriteElementString("Name", resource.CO2InputName.Value)
                Writer.WriteElementString("Index", CStr(((resource.Index + 1) * 100) + StartIndex + 2))
                WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.PartsPerMillion))
                Writer.WriteEndElement()
            End If

            If resource.SupportsInputType(SmartVueInputType.Motion) Then
                Writer.WriteStartElement("Point")
                Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
                Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
                Writer.WriteElementString("Name", resource.MotionInputName.Value)
                Writer.WriteElementString("Index", CStr(((resource.Index + 1) * 100) + StartIndex + 3))
                WriteResourceFormat(New Shapes.Blocks.BooleanFormat)
                Writer.WriteEndElement()
            End If

        End Sub

        ''' <summary>
        ''' Writes six temperature Points, named "&lt;resource name&gt;_&lt;suffix&gt;" with all
        ''' spaces removed. Each Index is resource.Index * 100 + StartIndex + the suffix's position
        ''' in the array; unlike the SmartVue and multi-sensor layouts, no +1 is added to Index. For
        ''' example, Index 3 and StartIndex 10 give 310 for OccupiedCool through 315 for
        ''' UnoccupiedHeat. The suffixes must stay unique, because Array.IndexOf returns the first
        ''' match.
        ''' </summary>
        Private Sub WriteSetpoinConstantResource(resource As ShortStackSetpointConstantResource)
            Dim points() As String = {"OccupiedCool",
                               "StandbyCool",
                               "UnoccupiedCool",
                               "OccupiedHeat",
                               "StandbyHeat",
                               "UnoccupiedHeat"}

            For Each point As String In points
                Writer.WriteStartElement("Point")
                Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
                Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
                Writer.WriteElementString("Name", $"{GetResourceName(resource)}_{point}".Replace(" ", ""))
                Writer.WriteElementString("Index", CStr((resource.Index * 100) + StartIndex + Array.IndexOf(points, point)))
                If (resource.Project.MeasurementSystem = MeasurementSystem.US) Then
                    WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeFahrenheit))
                Else
                    WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeCelsius))
                End If
                Writer.WriteEndElement()
            Next
        End Sub

        ''' <summary>
        ''' An explicit ResourceFormat on the light output wins. Without one, a Binary object type
        ''' gets an ON/OFF boolean format and any other type is written in percent.
        ''' </summary>
        Private Sub WriteLightOutput(resource As ShortStackLightOutputResource)

            Writer.WriteStartElement("Point")
            Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
            Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
            Writer.WriteElementString("Name", GetResourceName(resource))
            Writer.WriteElementString("Index", CStr(resource.Index + StartIndex))
            If (resource.ResourceFormat IsNot Nothing) Then
                WriteResourceFormat(resource.ResourceFormat)
            Else
                If resource.ObjectType.Value = Configuration.ShortStack.ShortStackObjectType.Binary Then
                    WriteResourceFormat(New Shapes.Blocks.BooleanFormat("ON", "OFF"))
                Else
                    WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.Percent))
                End If
            End If
            Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes two Points that share the same Index, Index + StartIndex, and differ only in
        ''' their fixed typeId and name suffix. Translation is written in percent and Rotation in
        ''' angular degrees.
        ''' </summary>
        Private Sub WriteSunblindOutput(resource As ShortStackSunblindOutputResource)

            Writer.WriteStartElement("Point")
            Writer.WriteAttributeString("typeId", 23)
            Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
            Writer.WriteElementString("Name", GetResourceName(resource) & " Translation")
            Writer.WriteElementString("Index", CStr(resource.Index + StartIndex))
            WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.Percent))
            Writer.WriteEndElement()

            Writer.WriteStartElement("Point")
            Writer.WriteAttributeString("typeId", 22)
            Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
            Writer.WriteElementString("Name", GetResourceName(resource) & " Rotation")
            Writer.WriteElementString("Index", CStr(resource.Index + StartIndex))
            WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreesAngular))
            Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes three Points at Index (resource.Index + 1) * 100 + StartIndex plus offsets 0, 1
        ''' and 3. For example, Index 0 and StartIndex 0 give 100 for SensorTemp, 101 for SensorLux
        ''' and 103 for RemoteTemp. Offset 2 is never written. Both temperatures follow the
        ''' project's measurement system.
        ''' </summary>
        Private Sub WriteMultiSensor(resource As ShortStackMultiSensorResource)
            Writer.WriteStartElement("Point")
            Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
            Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
            Writer.WriteElementString("Name", GetResourceName(resource) & " SensorTemp")
            Writer.WriteElementString("Index", CStr(((resource.Index + 1) * 100) + StartIndex))
            If (resource.Project.MeasurementSystem = MeasurementSystem.US) Then
                WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeFahrenheit))
            Else
                WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeCelsius))
            End If
            Writer.WriteEndElement()

            Writer.WriteStartElement("Point")
            Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
            Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
            Writer.WriteElementString("Name", GetResourceName(resource) & " SensorLux")
            Writer.WriteElementString("Index", CStr(((resource.Index + 1) * 100) + StartIndex + 1))
            WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.Lux))
            Writer.WriteEndElement()

            Writer.WriteStartElement("Point")
            Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
            Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType).Replace(" ", ""))
            Writer.WriteElementString("Name", GetResourceName(resource) & " RemoteTemp")
            Writer.WriteElementString("Index", CStr(((resource.Index + 1) * 100) + StartIndex + 3))
            If (resource.Project.MeasurementSystem = MeasurementSystem.US) Then
                WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeFahrenheit))
            Else
                WriteResourceFormat(New Shapes.Blocks.EngineeringUnitsFormat(Units.EngineeringUnits.DegreeCelsius))
            End If
            Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Collects every port of every network-variable block that uses this resource, keyed by
        ''' the resource's display name plus the point name. Names ending in "]" are skipped.
        ''' </summary>
        Private Sub WriteNetworkVariablePoints(resource As ResourceUsageInfo)
            ' Dictionary to avoid duplicated points
            '   Key : nv point's name
            '   Value : nv point
            Dim addedNvPoints As New Dictionary(Of String, IPort)

            Dim nciPoint As Boolean = IsNetworkVariablePointInNciMode(resource)

            For Each nvPoint As INetworkVariablePoint In GetNetworkVariablePoints(resource)
                For Each port As IPort In nvPoint.GetAllPoints()
                    Dim pointName As String = resource.GetDefaultNameToDisplay & " " & nvPoint.GetPointName(port)

                    If Not pointName.EndsWith("]") Then
                        ' When the same name turns up twice, an output port replaces a non-output
                        ' port that was added earlier. Apart from that, the first port seen keeps
                        ' the name, so two inputs, or two outputs, never overwrite each other.
                        If (addedNvPoints.ContainsKey(pointName) AndAlso Not (TypeOf addedNvPoints(pointName) Is OutputPort) AndAlso (TypeOf port Is OutputPort)) Then
                            addedNvPoints.Remove(pointName)
                        End If

                        If Not addedNvPoints.ContainsKey(pointName) Then
                            addedNvPoints.Add(pointName, port)
                        End If
                    End If
                Next
            Next

            ' Each kept port is written through its own Block, so that block must implement
            ' INetworkVariablePoint. The dictionary key is used only for deduplication; the
            ' written Name is rebuilt from the port without the resource prefix.
            Dim keys As Dictionary(Of String, IPort).KeyCollection = addedNvPoints.Keys
            For Each key As String In keys
                WriteNetworkVariablePoint(addedNvPoints(key).Block, addedNvPoints(key), nciPoint)
            Next
        End Sub

        ''' <summary>
        ''' True only for a network-variable input whose mode is StandardNci or
        ''' ApplicationSpecificNci. Every other resource, and every other mode, yields False.
        ''' </summary>
        Private Function IsNetworkVariablePointInNciMode(resource As ResourceUsageInfo) As Boolean
            Dim nciPoint As Boolean = False

            If TypeOf (resource) Is ShortStackNetworkVariableInputResource Then
                Select Case CType(resource, ShortStackNetworkVariableInputResource).Mode.Value
                    Case ShortStackNetworkVariableInputMode.StandardNci,
                        ShortStackNetworkVariableInputMode.ApplicationSpecificNci
                        nciPoint = True
                End Select
            End If

            Return nciPoint
        End Function

        ''' <summary>
        ''' Keeps only those users of the resource that are network-variable blocks, in the order
        ''' ResourceUsers lists them. A resource with no such users yields an empty list, and then
        ''' no Points are written.
        ''' </summary>
        Private Function GetNetworkVariablePoints(resource As ResourceUsageInfo) As List(Of Shapes.Blocks.ShortStack.INetworkVariablePoint)
            Dim nvPoints As New List(Of Shapes.Blocks.ShortStack.INetworkVariablePoint)
            For Each nvUser As ResourceUserInfo In resource.ResourceUsers
                If TypeOf (nvUser.User) Is Shapes.Blocks.ShortStack.INetworkVariablePoint Then
                    nvPoints.Add(nvUser.User)
                End If
            Next

            Return nvPoints
        End Function

        ''' <summary>
        ''' Writes one Point with a fixed typeId. Its Index is the network variable's own Index, not
        ''' a StartIndex-based number. NvField is added only when the port maps to a named field.
        ''' </summary>
        Private Sub WriteNetworkVariablePoint(nvPoint As Shapes.Blocks.ShortStack.INetworkVariablePoint, port As Shapes.Blocks.IPort, isNci As Boolean)
            Dim nv As Network.Data.Lon.INetworkVariable = nvPoint.GetNetworkVariable(port)
            Writer.WriteStartElement("Point")
            Writer.WriteAttributeString("typeId", 19)
            Writer.WriteAttributeString("type", Configuration.ShortStack.ResourceId.NetworkVariable.ToString)

            Dim pointName As String = GetValidNetworkVariablePointName(nvPoint.GetPointName(port))
            Writer.WriteElementString("Name", pointName)

            Writer.WriteElementString("Index", nv.Index)
            Dim nvFieldName As String = nvPoint.GetFieldName(port)
            If Not (String.IsNullOrEmpty(nvFieldName)) Then
                Writer.WriteElementString("NvField", nvFieldName)
            End If

            Dim nvType As Network.Data.Lon.TypeFormatInfo = nvPoint.GetPointType(port)
            Writer.WriteElementString("NvType", nvType.TypeName)
            Writer.WriteElementString("TypeIndex", nvType.TypeRootNode.NodeInfo.TypeIndex)

            ' The format is chosen in this order: an explicit port format wins, and if none is set
            ' the format is derived from the type field. For an enum port format, the value range
            ' comes from the DRF node. A boolean scalar gets the full Integer range, and other
            ' scalars get their type limits converted with CInt, which rounds to the nearest
            ' integer (ties to even) and throws OverflowException outside the Integer range. If
            ' the node is neither an enum nor a scalar, no Format element is written.
            If (port.Format IsNot Nothing) Then
                If (TypeOf port.Format Is Shapes.Blocks.EnumFormat) Then
                    Dim node As Network.Data.Lon.Drf.TreeNodeBase = GetNode(nvFieldName, nvType)
                    Select Case True
                        Case TypeOf node Is EnumTreeNode
                            Dim enumNode As EnumTreeNode = node
                            Writer.WriteStartElement("Format")
                            WriteEnumerationFormat(port.Format, CInt(enumNode.TypeLimits.Minimum).ToString, CInt(enumNode.TypeLimits.Maximum).ToString)
                            Writer.WriteEndElement()

                        Case TypeOf node Is ScalarTreeNode
                            Dim number As ScalarTreeNode = node
                            Writer.WriteStartElement("Format")
                            If node.NodeInfo.Type = Network.Data.Lon.Drf.NodeType.Boolean Then
                                WriteEnumerationFormat(port.Format, CStr(Integer.MinValue), CStr(Integer.MaxValue))
                            Else
                                WriteEnumerationFormat(port.Format, CInt(number.TypeLimits.Minimum).ToString, CInt(number.TypeLimits.Maximum).ToString)
                            End If
                            Writer.WriteEndElement()
                    End Select

                Else
                    WriteResourceFormat(port.Format)
                End If
            Else
                WriteResourceFormat(GetFieldFormatFromType(nvFieldName, nvType))
            End If

            ' Points in NCI mode get a WriteAccess element with set="t".
            If (isNci) Then
                Writer.WriteStartElement("WriteAccess")
                Writer.WriteAttributeString("set", "t")
                Writer.WriteEndElement()
            End If

            ' A DefaultValue element is added only when the block supplies a non-empty default for
            ' this port.
            Dim defValue As String = GetPointDefaultValue(nvPoint, port)
            If Not (String.IsNullOrEmpty(defValue)) Then
                Writer.WriteElementString("DefaultValue", defValue)
            End If

            Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' For a structured type, the field path selects the node; for a non-structured type, the
        ''' root node is returned and the field name is ignored.
        ''' </summary>
        Private Function GetNode(nvFieldName As String, nvType As Network.Data.Lon.TypeFormatInfo) As Network.Data.Lon.Drf.TreeNodeBase
            Dim node As Network.Data.Lon.Drf.TreeNodeBase
            If (nvType.TypeRootNode.IsStructure) Then
                node = nvType.TypeRootNode.GetNodeFromPath(nvFieldName)
            Else
                node = nvType.TypeRootNode
            End If
            Return node
        End Function

        ''' <summary>
        ''' Enum fields map to an EnumFormat keyed by the DRF enumeration manager. Scalar fields map
        ''' to an engineering unit when the LON unit mapping finds one; otherwise they get a
        ''' ConstantTextFormat holding the raw unit text. Any other node kind returns Nothing.
        ''' </summary>
        Private Function GetFieldFormatFromType(nvFieldName As String, nvType As Network.Data.Lon.TypeFormatInfo) As PortFormat
            Dim format As PortFormat = Nothing

            Dim node As Network.Data.Lon.Drf.TreeNodeBase = GetNode(nvFieldName, nvType)
            Select Case True
                Case TypeOf node Is EnumTreeNode
                    Dim enumNode As EnumTreeNode = node
                    format = New EnumFormat With {.ManagerKey = DrfEnumerationManager.Instance.ManagerKey, .EnumerationKey = DrfEnumerationManager.Instance.GetEnumeration(enumNode.Enumeration).Key}

                Case TypeOf node Is ScalarTreeNode
                    Dim fieldFormatInfo As Lon.TypeFormatInfo = nvType.TypeRootNode.Format
                    Dim unit As Network.Data.Units.Unit
                    Dim unitString As String = String.Empty

                    ' For a structure field, the conversion info entry is looked up first, under
                    ' the lowercased field name. Only if there is no such entry is the unit read
                    ' from the field's own node info. A non-structured type reads its unit from
                    ' the root node.
                    If (nvType.TypeRootNode.IsStructure) Then
                        If (fieldFormatInfo.ConversionInfo.Fields.ContainsKey(nvFieldName.ToLower)) Then
                            Dim fieldConvInfo As FieldFormatConversionInfo = fieldFormatInfo.ConversionInfo.Fields.Item(nvFieldName.ToLower)
                            unit = Network.Data.Lon.LonUnitMappingManager.GetUnit(fieldConvInfo.LanguageIndex, fieldConvInfo.LanguageScope, fieldConvInfo.ProgramId)
                            unitString = fieldConvInfo.Units

                        Else
                            Dim TypeRootNode As Network.Data.Lon.Drf.TreeNodeBase = fieldFormatInfo.TypeRootNode.GetNodeFromPath(nvFieldName)
                            unit = Network.Data.Lon.LonUnitMappingManager.GetUnit(TypeRootNode.NodeInfo.LangUnitIndex, CType(TypeRootNode.NodeInfo.LangUnitScope, Network.Data.Lon.Drf.FileScope), TypeRootNode.NodeInfo.ProgramId)
                            unitString = TypeRootNode.Units
                        End If
                    Else
                        unit = Network.Data.Lon.LonUnitMappingManager.GetUnit(nvType.TypeRootNode.NodeInfo.LangUnitIndex, CType(nvType.TypeRootNode.NodeInfo.LangUnitScope, Network.Data.Lon.Drf.FileScope), nvType.TypeRootNode.NodeInfo.ProgramId)
                        unitString = nvType.TypeRootNode.Units
                    End If

                    If unit Is Nothing Then
                        format = New ConstantTextFormat(unitString)
                    Else
                        format = New EngineeringUnitsFormat(unit)
                    End If
            End Select
            Return format
        End Function

        ''' <summary>
        ''' Builds the written Name by removing invalid characters, dropping spaces, turning "." and
        ''' "[" into "_" and trimming "]" from both ends. For example, "str.[ 1]", provided
        ''' RemoveInvalidNameChars keeps it unchanged, becomes "str.[1]", then "str__1]", then
        ''' "str__1".
        ''' </summary>
        Private Function GetValidNetworkVariablePointName(nvPointName As String) As String
            Dim name As String = nvPointName

            'We must remove the invalid

            name = RemoveInvalidNameChars(name)

            ' Remove spaces
            name = name.Replace(" ", "")

            'Take care of str.[ 1] 
            For Each replacedChar As Char In {"."c, "["c}
                name = name.Replace(replacedChar, "_")
            Next

            name = name.Trim("]"c)

            Return name
        End Function

        ''' <summary>
        ''' Returns an empty string when the block does not implement the default-value interface,
        ''' and the caller then skips DefaultValue.
        ''' </summary>
        Private Function GetPointDefaultValue(nvPoint As Shapes.Blocks.ShortStack.INetworkVariablePoint, port As Shapes.Blocks.IPort) As String
            Dim defValue As String = String.Empty
            If TypeOf nvPoint Is Shapes.Blocks.ShortStack.INetworkVariablePointWithDefaultValue Then
                defValue = CType(nvPoint, Shapes.Blocks.ShortStack.INetworkVariablePointWithDefaultValue).GetPointDefaultValue(port)
            End If
            Return defValue
        End Function

        ''' <summary>
        ''' SmartVue modules write Index + 1, which matches the +1 used in their per-input Point
        ''' indices. All other resources use the base index.
        ''' </summary>
        Protected Overrides Sub WriteResourceIndex(resource As ResourceUsageInfo)
            If TypeOf (resource) Is ShortStackSmartVueModuleResource Then
                Writer.WriteElementString("Index", resource.Index + 1)
            Else
                MyBase.WriteResourceIndex(resource)
            End If
        End Sub

#End Region

#Region "Other Features"

        Protected Overrides Sub WriteAdditionalInformation()
            WriteSchedules()
        End Sub

        ''' <summary>
        ''' Calendar resources are appended after the schedules, so the schedules are written first.
        ''' The Schedules wrapper element is written only if at least one schedule or calendar
        ''' exists.
        ''' </summary>
        Protected Sub WriteSchedules()
            Dim schedules As List(Of ResourceUsageInfo) = Project.ResourceManager.GetResources(GetType(ShortStackScheduleResource))

            schedules.AddRange(Project.ResourceManager.GetResources(GetType(ShortStackCalendarResource)))

            If (schedules.Count > 0) Then
                Writer.WriteStartElement("Schedules")

                For Each schedule As ResourceUsageInfo In schedules
                    WriteSchedule(schedule)
                Next

                Writer.WriteEndElement()
            End If
        End Sub

        Protected Sub WriteSchedule(resource As ResourceUsageInfo)
            ' The element name comes from the type's ResourceConfigurationInfoAttribute, with
            ' inheritance included. A schedule or calendar type without that attribute makes the
            ' (0) indexing throw.
            Dim configurationInfo As Configuration.Common.ResourceConfigurationInfoAttribute = resource.GetType.GetCustomAttributes(GetType(Configuration.Common.ResourceConfigurationInfoAttribute), True)(0)
            Writer.WriteStartElement(configurationInfo.ComponentName)
            Writer.WriteAttributeString("index", resource.Index)
            Writer.WriteAttributeString("name", GetResourceName(resource))
            Writer.WriteEndElement()
        End Sub

#End Region

    End Class

End Namespace
