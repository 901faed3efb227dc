' Links SmartVue registers to BACnet object identifiers, resolves each link to a resource of the
' project, and stores a list of links as XML. A SmartVueBindingInfo holds a register, a numeric
' object identifier and a write priority. IsBoundToBacnetObject gates resource lookup, name lookup
' and saving. The helper class finds or creates the binding for a register, prunes unbound
' entries, and round-trips the list through a Root/Bindings/Binding layout. The XML constructor
' reads that layout back using the same attribute names, so the attribute strings in the save and
' load paths must stay in step.
Imports Braretix.Shared.Properties
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Configuration.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace Configuration.Bacnet
Public Class SmartVueBindingInfo
    ''' <summary>
    ''' Sentinel equal to UInteger.MaxValue, meaning no BACnet object is linked; it is the default
    ''' identifier both here and when the XML attribute is missing.
    ''' </summary>
    Public Const NotLinked As UInteger = &HFFFFFFFFUI

    Public ReadOnly Property Register As New GenericProperty(Of SmartVueRegister)(Me, "Register")
    Public ReadOnly Property NumericObjectIdentifier As New GenericProperty(Of UInteger)(Me, "NumericObjectIdentifier", NotLinked)

    Public ReadOnly Property ObjectIdentifier As Braretix.Network.Data.Bacnet.ObjectIdentifier
        Get
            ' A new ObjectIdentifier is built from the numeric value on every read, so it always
            ' reflects the current NumericObjectIdentifier.
            Return New Braretix.Network.Data.Bacnet.ObjectIdentifier(NumericObjectIdentifier.Value)
        End Get
    End Property

    ''' <summary>
    ''' The default of 14 is repeated as the XML fallback in the node constructor; keep both in step
    ''' if it changes.
    ''' </summary>
    Public ReadOnly Property WritePriority As New GenericProperty(Of Integer)(Me, "WritePriority", 14)

    Public Sub New()
    End Sub

    Public Sub New(register As SmartVueRegister, numericObjectIdentifier As UInteger, writePriority As Integer)
        Me.Register.Value = register
        Me.NumericObjectIdentifier.Value = numericObjectIdentifier
        Me.WritePriority.Value = writePriority
    End Sub

    ''' <summary>
    ''' Missing attributes fall back to StandardRegisters, NotLinked and 14. Register is looked up
    ''' only when registerIndex is present and not negative; otherwise it stays Nothing and the
    ''' binding counts as unbound.
    ''' </summary>
    Public Sub New(node As XmlNode, manager As SmartVueSceneManager)
        Dim registerSection As SmartVueRegisterSection = XmlTools.GetAttributeValue("registerSection", node, SmartVueRegisterSection.StandardRegisters)
        Dim registerIndex As Integer = XmlTools.GetAttributeValue("registerIndex", node, -1)
        If registerIndex > -1 Then
            Me.Register.Value = manager.GetRegister(registerSection, registerIndex)
        End If
        Me.NumericObjectIdentifier.Value = XmlTools.GetAttributeValue("numericObjectId", node, NotLinked)
        Me.WritePriority.Value = XmlTools.GetAttributeValue("writePriority", node, 14)
    End Sub

    ''' <summary>
    ''' Bound means a real, non-default register that belongs to a scene manager, plus an identifier
    ''' other than NotLinked.
    ''' </summary>
    Public Function IsBoundToBacnetObject() As Boolean
        If Register.Value Is Nothing Then Return False
        If Register.Value.IsDefaultRegister Then Return False
        If Register.Value.SceneManager Is Nothing Then Return False
        Return Me.NumericObjectIdentifier.Value <> NotLinked
    End Function

    ''' <summary>
    ''' Returns Nothing when unbound, when the instance id falls outside the platform's index range
    ''' for the chosen resource type, or when GetResourceInfo finds nothing.
    ''' </summary>
    Public Function GetResourceFromObjectIdentifier(resourceManager As ResourceManager) As BacnetObjectResource
        If Not Me.IsBoundToBacnetObject Then Return Nothing

        Dim objType As Type = Me.ObjectIdentifier.GetAssociatedStandardObjectType
        Dim objResourceType As Type
        Dim indexToAdd As Integer = Me.ObjectIdentifier.InstanceId

        ' Inputs and outputs go through the extended IO remap, and binary and multi-state values
        ' use the instance id directly. Every other object type, including analog values, falls
        ' through to the analog value resource.
        Select Case True
            Case objType Is GetType(AnalogInput), objType Is GetType(BinaryInput), objType Is GetType(MultiStateInput)
                objResourceType = GetType(BacnetHardwareInputResource)
                indexToAdd = GetInputOutputIndexFromInstanceId(resourceManager, Me.ObjectIdentifier.InstanceId, objResourceType)
            Case objType Is GetType(AnalogOutput), objType Is GetType(BinaryOutput), objType Is GetType(MultiStateOutput)
                objResourceType = GetType(BacnetHardwareOutputResource)
                indexToAdd = GetInputOutputIndexFromInstanceId(resourceManager, Me.ObjectIdentifier.InstanceId, objResourceType)
            Case objType Is GetType(BinaryValue)
                objResourceType = GetType(BacnetBinaryValueResource)
            Case objType Is GetType(MultiStateValue)
                objResourceType = GetType(BacnetMultiStateValueResource)
            Case Else
                objResourceType = GetType(BacnetAnalogValueResource)
        End Select

        Dim minIndex As Integer = resourceManager.Project.DevicePlatform.GetResourceMinimumIndex(objResourceType)
        Dim maxIndex As Integer = resourceManager.Project.DevicePlatform.GetResourceMaximumIndex(objResourceType)

        ' Instance ids are treated as one-based and resource indexes as zero-based. For example,
        ' instance 3 becomes index 2 before the range check.
        indexToAdd -= 1

        If indexToAdd < minIndex OrElse indexToAdd > maxIndex Then Return Nothing

        Return resourceManager.GetResourceInfo(objResourceType, indexToAdd, True)
    End Function

    ''' <summary>
    ''' Falls back to built-in VAV resources for instance ids 5, 6 and 7 when the platform supports
    ''' them and no regular resource matched. An empty string means no name was found.
    ''' </summary>
    Public Function GetResourceNameFromObjectIdentifier(resourceManager As ResourceManager) As String
        If Not Me.IsBoundToBacnetObject Then Return String.Empty
        Dim objName As String = String.Empty
        Dim resourceInfo As ResourceUsageInfo = GetResourceFromObjectIdentifier(resourceManager)

        If resourceInfo IsNot Nothing Then
            objName = resourceInfo.Name
        ElseIf resourceManager.Project.DevicePlatform.IsResourceSupported(GetType(BacnetVavDiffPressureResource)) AndAlso
            Me.ObjectIdentifier.InstanceId = 5 Then
            Dim vavDiffPressure As BacnetObjectResource = resourceManager.CreateInactiveResource(GetType(BacnetVavDiffPressureResource), 0)
            objName = resourceManager.CreateInactiveResource(GetType(BacnetVavDiffPressureResource), 0).Name
        ElseIf resourceManager.Project.DevicePlatform.IsResourceSupported(GetType(BacnetVavActuatorResource)) AndAlso
        Me.ObjectIdentifier.InstanceId = 6 Then
            ' Ids 6 and 7 share the actuator resource but take the name of different sub-objects:
            ' position for 6, setpoint for 7.
            resourceInfo = resourceManager.CreateInactiveResource(GetType(BacnetVavActuatorResource), 0)
            objName = CType(resourceInfo, BacnetVavActuatorResource).ActuatorPosition.ObjectName.Value
        ElseIf resourceManager.Project.DevicePlatform.IsResourceSupported(GetType(BacnetVavActuatorResource)) AndAlso
        Me.ObjectIdentifier.InstanceId = 7 Then
            resourceInfo = resourceManager.CreateInactiveResource(GetType(BacnetVavActuatorResource), 0)
            objName = CType(resourceInfo, BacnetVavActuatorResource).ActuatorSetpoint.ObjectName.Value
        End If

        Return objName
    End Function

    ''' <summary>
    ''' Turns an instance id into a flat hardware IO number when extended IO modules are present;
    ''' ids at or below the standard range, or below every module offset, come back unchanged.
    ''' </summary>
    Private Function GetInputOutputIndexFromInstanceId(resourceManager As ResourceManager, instanceId As Integer, objResourceType As Type) As Integer
        ' The project's device platform must be a BacnetPlatform, or this cast throws.
        Dim bacnetPlatform As BacnetPlatform = CType(resourceManager.Project.DevicePlatform, BacnetPlatform)

        If Not bacnetPlatform.SupportsExtendedIO Then Return instanceId
        If objResourceType IsNot GetType(BacnetHardwareInputResource) AndAlso objResourceType IsNot GetType(BacnetHardwareOutputResource) Then Return instanceId

        Dim maxNumberOfResource As Integer = resourceManager.Project.DevicePlatform.GetMaximumNumberOfResource(objResourceType)
        Dim extendedIOComponent As ExtendedIOComponent = CType(bacnetPlatform.DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
        Dim numberOfResourcePerExtendedIo As Integer = IIf(objResourceType Is GetType(BacnetHardwareInputResource), extendedIOComponent.NumberOfInputs, extendedIOComponent.NumberOfOutputs)
        ' The standard IO count is whatever remains after reserving space for the maximum number
        ' of extension modules. For example, 16 inputs with 2 modules of 4 inputs leave 8 standard
        ' inputs.
        Dim offsetBetweenStandardAndExtendedIO As Integer = maxNumberOfResource - (extendedIOComponent.MaximumQuantity * numberOfResourcePerExtendedIo)

        If instanceId <= offsetBetweenStandardAndExtendedIO Then Return instanceId

        Dim currentChildIndex As Integer
        ' Modules are checked from last to first, so the first module whose offset is below the id
        ' owns it. With module offsets 100 and 200, id 203 gives 8 + 1*4 + 3 = 15, and id 102
        ' gives 8 + 0 + 2 = 10.
        For currentChildIndex = extendedIOComponent.MaximumQuantity To 1 Step -1
            Dim baseOffset As Integer = extendedIOComponent.GetExtendedIOModule(currentChildIndex - 1).Offset
            If instanceId > baseOffset Then
                Return offsetBetweenStandardAndExtendedIO + ((currentChildIndex - 1) * numberOfResourcePerExtendedIo) + (instanceId - baseOffset)
            End If
        Next

        Return instanceId
    End Function
End Class

Public Class SmartVueBindingInfoObjectHelper
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Matches on section and the GetIndex(False) index. When nothing matches, it appends a new
    ''' unlinked binding to the caller's list, so the list grows as a side effect.
    ''' </summary>
    Public Shared Function GetRegisterBindingInfo(bindingList As List(Of SmartVueBindingInfo), register As SmartVueRegister) As SmartVueBindingInfo
        Dim info As SmartVueBindingInfo = Nothing

        For Each bindingInfo As SmartVueBindingInfo In bindingList
            If bindingInfo.Register.Value IsNot Nothing AndAlso
            bindingInfo.Register.Value.Section = register.Section AndAlso
            bindingInfo.Register.Value.GetIndex(False) = register.GetIndex(False) Then
                info = bindingInfo
                Exit For
            End If
        Next

        If info Is Nothing Then
            info = New SmartVueBindingInfo
            info.Register.Value = register
            bindingList.Add(info)
        End If

        Return info
    End Function

    ''' <summary>
    ''' Removes every binding that IsBoundToBacnetObject rejects, editing the caller's list in
    ''' place.
    ''' </summary>
    Friend Shared Sub CleanRegisterBindingsInfo(bindingList As List(Of SmartVueBindingInfo), resourceManager As ResourceManager)
        Dim binInfo As New List(Of SmartVueBindingInfo)

        ' Iterates over a snapshot copy, because removing items from a List while enumerating it
        ' throws.
        For Each b As SmartVueBindingInfo In bindingList
            binInfo.Add(b)
        Next

        For Each b As SmartVueBindingInfo In binInfo
            If b.IsBoundToBacnetObject = False Then
                bindingList.Remove(b)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies to each relationship where the given resource is the target. The source resource is
    ''' converted to a BacnetSmartVueModuleResource, its bindings are pruned, and the XML is
    ''' rewritten and saved.
    ''' </summary>
    Friend Shared Sub CleanAllModuleRegisterBindingsInfo(resource As SmartVueResource)
        For Each relation As ResourceRelationship In resource.GetRelationsAsTarget
            Dim binding As BacnetSmartVueModuleResource = relation.FromResource

            If binding.RegisterBindings IsNot Nothing Then
                CleanRegisterBindingsInfo(binding.RegisterBindings, binding.ResourceManager)
                binding.BindingsXml.Value = SaveRegisterBindingsToXml(binding.RegisterBindings)
                binding.BindingsXml.Save()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only bound bindings are written, which also guarantees that Register is not Nothing when its
    ''' section and index are read.
    ''' </summary>
    Friend Shared Function SaveRegisterBindingsToXml(bindingList As List(Of SmartVueBindingInfo)) As String
        Using stringWriter As New IO.StringWriter()
            Using xmlWriter As New XmlTextWriter(stringWriter)
                xmlWriter.Formatting = Formatting.Indented
                xmlWriter.WriteStartElement("Root")
                xmlWriter.WriteStartElement("Bindings")
                For Each binding As SmartVueBindingInfo In bindingList
                    If binding.IsBoundToBacnetObject Then
                        xmlWriter.WriteStartElement("Binding")
                        xmlWriter.WriteAttributeString("registerSection", binding.Register.Value.Section)
                        xmlWriter.WriteAttributeString("registerIndex", CStr(binding.Register.Value.GetIndex(False)))
                        xmlWriter.WriteAttributeString("numericObjectId", CStr(binding.NumericObjectIdentifier.Value))
                        xmlWriter.WriteAttributeString("writePriority", CStr(binding.WritePriority.Value))
                        xmlWriter.WriteEndElement()
                    End If
                Next
                ' Closes Bindings and then Root, in that order.
                xmlWriter.WriteEndElement()
                xmlWriter.WriteEndElement()
            End Using
            ' Read after the inner Using has disposed the XML writer, so all of its output has
            ' been flushed into the string.
            Return stringWriter.ToString()
        End Using
    End Function

    ''' <summary>
    ''' A null or empty string gives an empty list, while malformed XML makes LoadXml throw. Each
    ''' Binding node becomes one entry, with no de-duplication.
    ''' </summary>
    Public Shared Function LoadRegisterBindingsFromXml(xml As String, manager As SmartVueSceneManager) As List(Of SmartVueBindingInfo)
        If String.IsNullOrEmpty(xml) Then Return New List(Of SmartVueBindingInfo)

        Dim xmlDocument As New XmlDocument()
        xmlDocument.LoadXml(xml)

        Dim bindingList As New List(Of SmartVueBindingInfo)
        Dim bindingNodes As XmlNodeList = xmlDocument.SelectNodes("/Root/Bindings/Binding")

        For Each bindingNode As XmlNode In bindingNodes
            bindingList.Add(New SmartVueBindingInfo(bindingNode, manager))
        Next

        Return bindingList
    End Function
End Class
End Namespace
