' Turns a SmartSense module resource into XML by extending the IP resource writer and shaping what
' the base pass emits. The Configuration property is written only while the resource is computing
' its compilable CRC data. Measurement system, timeouts, stored compilation results and the
' default language are written only outside that computation. Compilation results are held on the
' resource as XML strings and grafted under a Configuration element. WriteSystemRegistersToXmlNode
' is public and takes a compilation output from the caller rather than reading stored strings.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseModuleResourceXmlWriter
        Inherits IPResourceXmlWriter

        ''' <summary>
        ''' Shadows the base property with a typed view; the getter's CType throws
        ''' InvalidCastException if the base holds an object of another type.
        ''' </summary>
        Public Overloads Property ObjectToWrite() As SmartSenseModuleResource
            Get
                Return CType(MyBase.ObjectToWrite, SmartSenseModuleResource)
            End Get
            Set(value As SmartSenseModuleResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property


        ''' <summary>
        ''' True for SmartSenseModuleResource itself and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSenseModuleResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
            ' This is a reference comparison against the resource's own Configuration property.
            ' Every other property is always passed to the base. The Configuration property is
            ' passed only during CRC computation and is skipped in normal output.
            If prop IsNot ObjectToWrite.Configuration OrElse ObjectToWrite.IsComputingCompilableCrcData Then
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            ' The base virtual properties are always written first. The four extra sections below
            ' are added only in normal output, so the XML built for the CRC contains none of them.
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            If Not ObjectToWrite.IsComputingCompilableCrcData Then
                WriteMeasurementSystemToXmlNode(node)
                WriteTimeoutsToXmlNode(node)
                WriteCompilationResultToXmlNode(node)
                WriteDefaultLanguageToXmlNode(node)
            End If
        End Sub

        Public Sub WriteMeasurementSystemToXmlNode(node As XmlNode)
            ' Without a project, no MeasurementSystem element is written at all, rather than an
            ' empty one.
            If ObjectToWrite.Project IsNot Nothing Then
                XmlTools.WriteElementValueFromPath(node, "Configuration/DeviceSpecific/MeasurementSystem", ObjectToWrite.Project.MeasurementSystem.ToString)
            End If
        End Sub

        Public Sub WriteTimeoutsToXmlNode(node As XmlNode)
            ' All five timeouts come from the configuration resource and go under the same
            ' DeviceSpecific path; when it is Nothing, none are written.
            Dim deviceSpecific = ObjectToWrite.GetConfigurationResource()
            If deviceSpecific IsNot Nothing Then
                XmlTools.WriteElementValueFromPath(node, "Configuration/DeviceSpecific/RollingTimeout", deviceSpecific.RollingTimeout.Value)
                XmlTools.WriteElementValueFromPath(node, "Configuration/DeviceSpecific/EditionTimeout", deviceSpecific.EditionTimeout.Value)
                XmlTools.WriteElementValueFromPath(node, "Configuration/DeviceSpecific/ScreenTimeout", deviceSpecific.ScreenTimeout.Value)
                XmlTools.WriteElementValueFromPath(node, "Configuration/DeviceSpecific/SessionTimeout", deviceSpecific.SessionTimeout.Value)
                XmlTools.WriteElementValueFromPath(node, "Configuration/DeviceSpecific/BLETimeout", deviceSpecific.BLETimeout.Value)
            End If
        End Sub

        Public Sub WriteDefaultLanguageToXmlNode(node As XmlNode)
            Dim configuration As SmartSenseConfigurationResource = ObjectToWrite.GetConfigurationResource

            If configuration IsNot Nothing Then
                ' The Languages element is obtained through its path first because the default
                ' language is stored as its "default" attribute, not as element text.
                Dim languagesNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "Configuration/Languages")
                XmlTools.SetAttributeValue("default", languagesNode, configuration.DefaultLanguage.Value)
            End If

        End Sub

        Public Sub WriteSystemRegistersToXmlNode(node As Xml.XmlNode, moduleOutput As SmartSenseModuleCompilationOutput)
            ' The three blocks below share one pattern: write a register index only if the module
            ' supports the system value and the value's reference index resolves to a register in
            ' the given output. The SystemRegisters element is created whenever a configuration
            ' resource exists, even if no index ends up inside it.
            Dim deviceSpecific = ObjectToWrite.GetConfigurationResource()
            If deviceSpecific IsNot Nothing Then
                Dim systemRegistersNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "SystemRegisters")

                If ObjectToWrite.SupportsSystemValue(SmartSenseSystemValues.SystemRemoteRSSIA) Then
                    Dim valueRegister As SmartSenseCompilationValueRegister
                    valueRegister = moduleOutput.ValueRegisters.GetRegisterFromValueIndex(deviceSpecific.SystemRemoteRSSIAValue.Value.ReferenceIndexProperty.Value)

                    If valueRegister IsNot Nothing Then
                        XmlTools.WriteElementValueFromPath(systemRegistersNode, "RSSI1registerIndex", valueRegister.Index)
                    End If
                End If

                If ObjectToWrite.SupportsSystemValue(SmartSenseSystemValues.SystemRemoteRSSIB) Then
                    Dim valueRegister As SmartSenseCompilationValueRegister
                    valueRegister = moduleOutput.ValueRegisters.GetRegisterFromValueIndex(deviceSpecific.SystemRemoteRSSIBValue.Value.ReferenceIndexProperty.Value)

                    If valueRegister IsNot Nothing Then
                        XmlTools.WriteElementValueFromPath(systemRegistersNode, "RSSI2registerIndex", valueRegister.Index)
                    End If
                End If

                If ObjectToWrite.SupportsSystemValue(SmartSenseSystemValues.SystemWakeupScreen) Then
                    Dim valueRegister As SmartSenseCompilationValueRegister
                    valueRegister = moduleOutput.ValueRegisters.GetRegisterFromValueIndex(deviceSpecific.SystemWakeupScreenValue.Value.ReferenceIndexProperty.Value)

                    If valueRegister IsNot Nothing Then
                        XmlTools.WriteElementValueFromPath(systemRegistersNode, "WakeupRegisterIndex", valueRegister.Index)
                    End If
                End If

            End If

        End Sub

        Private Sub WriteCompilationResultToXmlNode(node As XmlNode)
            Dim configNode As XmlNode
            Dim bleNode As XmlNode
            Dim systemRegistersNode As XmlNode

            configNode = XmlTools.CreateXmlElementFromPath(node, "Configuration")
            ' The stored registers XML is parsed and its root's children are imported one by one
            ' under DeviceSpecific, so the root wrapper itself is dropped. LoadXml throws
            ' XmlException on malformed text.
            If Not String.IsNullOrEmpty(ObjectToWrite.CompilationSystemRegistersData.Value) Then
                systemRegistersNode = XmlTools.CreateXmlElementFromPath(configNode, "DeviceSpecific")
                Dim xmlRegisters = New XmlDocument
                xmlRegisters.LoadXml(ObjectToWrite.CompilationSystemRegistersData.Value)
                For Each sectionInfo As XmlNode In xmlRegisters.DocumentElement.ChildNodes
                    XmlTools.ImportXmlIntoNode(sectionInfo.OuterXml, systemRegistersNode)
                Next
            End If
            ' These sections are imported whole with no emptiness check here, unlike the
            ' registers, groups and BLE data. The order of the import calls sets the order of
            ' children under Configuration.
            XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationDefinitionsData.Value, configNode)
            XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationLanguagesData.Value, configNode)
            XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationCustomImagesData.Value, configNode)
            XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationValuesData.Value, configNode)
            XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationValueRegistersData.Value, configNode)
            ' Group definitions are unwrapped like the registers, but their children go directly
            ' under Configuration instead of a sub-element.
            If Not String.IsNullOrEmpty(ObjectToWrite.CompilationGroupDefinitionsData.Value) Then
                Dim groupsDocument = New XmlDocument
                groupsDocument.LoadXml(ObjectToWrite.CompilationGroupDefinitionsData.Value)
                For Each groupsInfo As XmlNode In groupsDocument.DocumentElement.ChildNodes
                    XmlTools.ImportXmlIntoNode(groupsInfo.OuterXml, configNode)
                Next
            End If
            XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationCustomActionsData.Value, configNode)

            ' The BLE element is created only when profile data exists, so an empty profile leaves
            ' no BLE element.
            If Not String.IsNullOrEmpty(ObjectToWrite.CompilationBLEProfileData.Value) Then
                bleNode = XmlTools.CreateXmlElementFromPath(configNode, "BLE")
                XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationBLEProfileData.Value, bleNode)
            End If

            ' Layouts are imported last, so they follow every other compiled section in the
            ' output.
            XmlTools.ImportXmlIntoNode(ObjectToWrite.CompilationLayoutsData.Value, configNode)
        End Sub

    End Class

End Namespace
