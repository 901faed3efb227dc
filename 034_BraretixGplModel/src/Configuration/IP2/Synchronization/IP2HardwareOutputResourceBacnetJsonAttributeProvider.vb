' Defines how an IP2 BACnet hardware output resource is mapped to and from JSON. The attribute
' provider hides properties, shows them or renames their JSON keys. It applies a shared set of
' rules first, then a per-context set chosen by the string given at construction. The reader and
' writer are tagged with that provider and the "Bacnet" context string. On top of the attribute
' rules, they decide per property whether to read or write it, based on the resource's object
' type, signal type and alarm value. The writer also shapes the default value and adds the binary
' state texts to the output.
Imports System
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Represents a <see cref="IP2BacnetHardwareOutputResource"/> attribute provider.
    ''' </summary>
    Public Class IP2HardwareOutputResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        ''' <summary>
        ''' Context value that selects the hardware I/O visibility rules in GetPropertiesAttributes;
        ''' the match is an exact, case-sensitive string comparison.
        ''' </summary>
        Public Const HardwareIOContext As String = "HardwareIO"
        ''' <summary>
        ''' Context value that selects the BACnet visibility rules; it equals the string passed in
        ''' the ObjectAttributeProvider tags on the reader and writer below.
        ''' </summary>
        Public Const BacnetContext As String = "Bacnet"
        ''' <summary>
        ''' Set only by the constructor and never changed afterwards, so one provider instance
        ''' always applies the same context rules.
        ''' </summary>
        Private _ProviderContext As String
        Public ReadOnly Property ProviderContext() As String
            Get
                Return _ProviderContext
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of <see cref="IP2HardwareOutputResourceJsonAttributeProvider"/> class.
        ''' </summary>
        Public Sub New()
            ' An empty context matches neither constant, so only the shared attributes are applied
            ' and no per-context visibility is set.
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal providerContext As String)
            ' Any string is accepted without checking; a value other than the two constants
            ' behaves like the empty context.
            _ProviderContext = providerContext
        End Sub

        ''' <summary>
        ''' Determines whether or not the provider can provide information for the given <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> of the object.</param>
        ''' <returns>True if the provider can provide information about this type of object; otherwise, false.</returns>
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            ' Subclasses of the resource type are accepted too, because IsAssignableFrom checks
            ' the whole inheritance chain.
            Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Gets the attributes for the properties of the given <see cref="IObjectPropertyContainer"/>.
        ''' </summary>
        ''' <param name="container">The <see cref="IObjectPropertyContainer"/> for which to retrieve the property attributes.</param>
        ''' <param name="propertyAttributes">The <see cref="DynamicAttributesDictionary(Of ObjectProperty)">attributes dictionary</see> to fill.</param>
        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Base attributes are added first, so the entries below are layered on top of whatever
            ' the inherited provider registers.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, IP2BacnetHardwareOutputResource)
            ' Containers of any other type keep only the base attributes.
            If resource Is Nothing Then Return

            ' The four reportable properties are hidden in every context, whatever the context
            ' branch adds afterwards.
            propertyAttributes.AddAttribute(resource.ReportableType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ReportableFormat, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ReportableTrendLogImage, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ReportableAlarmImage, New JsonVisibleAttribute(False))
            ' Name and unit are made visible here in every context; the reader still skips them
            ' and the writer may still drop the unit.
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.PersistBinaryStats, New JsonPropertyNameAttribute("persist-binary-stats"))
            propertyAttributes.AddAttribute(resource.SignalType, New JsonPropertyNameAttribute("signal-type"))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
            ' The COV period is exposed under the key "cov-max-send-time", not under a name built
            ' from the property name.
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))

            ' This names the same unit property made visible above, so the unit carries both a
            ' visibility and a key attribute.
            propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonPropertyNameAttribute("units"))
            propertyAttributes.AddAttribute(resource.Minimum, New JsonPropertyNameAttribute("minimum"))
            propertyAttributes.AddAttribute(resource.Maximum, New JsonPropertyNameAttribute("maximum"))
            ' The writer resolves this key through its attribute resolver in
            ' WriteDefaultToJObject, so renaming it here also renames the written default value.
            propertyAttributes.AddAttribute(resource.Default, New JsonPropertyNameAttribute("default-value"))

            propertyAttributes.AddAttribute(resource.PwmPeriod, New JsonPropertyNameAttribute("period"))
            propertyAttributes.AddAttribute(resource.CoolDownTime, New JsonPropertyNameAttribute("cool-down-time"))
            propertyAttributes.AddAttribute(resource.WarmUpTime, New JsonPropertyNameAttribute("warm-up-time"))

            propertyAttributes.AddAttribute(resource.MinimumOnTime, New JsonPropertyNameAttribute("minimum-on-time"))
            propertyAttributes.AddAttribute(resource.MinimumOffTime, New JsonPropertyNameAttribute("minimum-off-time"))

            propertyAttributes.AddAttribute(resource.ReverseAction, New JsonPropertyNameAttribute("reverse-action"))
            ' The triac property is exposed under the key "output-mode".
            propertyAttributes.AddAttribute(resource.DuoUseTriac, New JsonPropertyNameAttribute("output-mode"))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

            ' The per-context branch runs after all shared attributes, so it only adds visibility
            ' for properties that already have keys. Each listed property ends up visible in
            ' exactly one of the two contexts, except Default, which is visible in both.
            Select Case ProviderContext
                Case HardwareIOContext
                    GetHardwareIOPropertiesAttributes(resource, propertyAttributes)
                Case BacnetContext
                    GetBacnetPropertiesAttributes(resource, propertyAttributes)
                ' Unknown or empty contexts deliberately add nothing.
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' Hardware I/O view: shows signal type, range, default, PWM timing, reverse action and
        ''' output mode, and hides the BACnet COV, min on/off, persistence and alarm settings.
        ''' </summary>
        Private Sub GetHardwareIOPropertiesAttributes(ByVal resource As IP2BacnetHardwareOutputResource, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.PersistBinaryStats, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SignalType, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Minimum, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Maximum, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Default, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.PwmPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CoolDownTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.WarmUpTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.MinimumOnTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.MinimumOffTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ReverseAction, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.DuoUseTriac, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))

            ' Only in this context is the object name exposed under the key "name"; the BACnet
            ' context leaves the name key to the base provider.
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <summary>
        ''' BACnet view: the mirror image of the hardware I/O view. It shows COV, broadcast, min
        ''' on/off, persistence, alarm and default, and hides the hardware-only properties.
        ''' </summary>
        Private Sub GetBacnetPropertiesAttributes(ByVal resource As IP2BacnetHardwareOutputResource, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.PersistBinaryStats, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.SignalType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Minimum, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Maximum, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Default, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.PwmPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CoolDownTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.WarmUpTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.MinimumOnTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.MinimumOffTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.ReverseAction, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.DuoUseTriac, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))
        End Sub
    End Class

    ''' <summary>
    ''' Represents a <see cref="IP2BacnetHardwareOutputResource"/> bacnet JSON reader.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2HardwareOutputResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2HardwareOutputResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        ''' <summary>
        ''' Gets or sets the object to read.
        ''' </summary>
        Public Shadows Property ObjectToRead() As IP2BacnetHardwareOutputResource
            Get
                ' DirectCast throws if the base holds a different type. CanRead is meant to keep
                ' that from happening, and a Nothing object passes through unchanged.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetHardwareOutputResource)
            End Get
            Set(value As IP2BacnetHardwareOutputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether or not the reader can read the given <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> of the object.</param>
        ''' <returns>True if the reader can read this type of object; otherwise, false.</returns>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Adds type-dependent filtering on top of the base decision, which can only narrow the set
        ''' of properties read, never widen it.
        ''' </summary>
        Protected Overrides Function ShouldReadProperty(ByVal prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then Return False

            ' Select Case True takes the first case whose reference test matches, so each property
            ' hits at most one rule.
            Select Case True
                ' Name, unit and default are never taken from JSON on this path, even though the
                ' provider may make them visible for writing.
                Case prop Is ObjectToRead.ObjectName
                    Return False
                Case prop Is ObjectToRead.ObjectUnit
                    Return False
                Case prop Is ObjectToRead.Default
                    Return False
                Case prop Is ObjectToRead.PersistBinaryStats
                    ' Decided from the signal type the resource holds when this check runs. For
                    ' example, a pulse-width-modulation output reads the persistence flag, and any
                    ' other signal type skips it.
                    Return ObjectToRead.SignalType.Value = BacnetIPOutputSignalType.PulseWidthModulation
                Case prop Is ObjectToRead.CovIncrement
                    ' The COV increment applies only to analog outputs; binary outputs leave their
                    ' current value untouched.
                    Return ObjectToRead.ObjectType = ObjectType.AnalogOutput
                Case prop Is ObjectToRead.MinimumOnTime
                    ' Minimum on and off times are read only for binary outputs; both branches use
                    ' the same test.
                    Return ObjectToRead.ObjectType = ObjectType.BinaryOutput
                Case prop Is ObjectToRead.MinimumOffTime
                    Return ObjectToRead.ObjectType = ObjectType.BinaryOutput
                Case prop Is ObjectToRead.AlarmProperty
                    ' The alarm is read only if the resource already holds an alarm object, so a
                    ' resource with no alarm ignores any alarm data in the JSON.
                    Return ObjectToRead.AlarmProperty.Value IsNot Nothing
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Overridden with an empty body so the description is never read from JSON for this
        ''' resource type.
        ''' </summary>
        Protected Overrides Sub ReadDescriptionFromJObject(ByVal rootNode As JContainer)
        End Sub
    End Class

    ''' <summary>
    ''' Represents a <see cref="IP2BacnetHardwareOutputResource"/> bacnet JSON writer.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2HardwareOutputResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2HardwareOutputResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' Gets or sets the object to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite() As IP2BacnetHardwareOutputResource
            Get
                ' Typed view over the base writer's object, with the same casting behaviour as the
                ' reader's property.
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetHardwareOutputResource)
            End Get
            Set(value As IP2BacnetHardwareOutputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Determines whether or not the writer can write the given <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> of the object.</param>
        ''' <returns>True if the writer can write this type of object; otherwise, false.</returns>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Mirrors the reader's rules, with two differences. Name and default are not excluded
        ''' here, so they are written. The unit is written only for analog outputs.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then Return False

            Select Case True
                Case prop Is ObjectToWrite.PersistBinaryStats
                    Return ObjectToWrite.SignalType.Value = BacnetIPOutputSignalType.PulseWidthModulation
                Case prop Is ObjectToWrite.CovIncrement
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogOutput
                Case prop Is ObjectToWrite.ObjectUnit
                    ' A binary output therefore emits no unit key, even though the provider marks
                    ' the unit visible.
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogOutput
                Case prop Is ObjectToWrite.MinimumOnTime
                    Return ObjectToWrite.ObjectType = ObjectType.BinaryOutput
                Case prop Is ObjectToWrite.MinimumOffTime
                    Return ObjectToWrite.ObjectType = ObjectType.BinaryOutput
                Case prop Is ObjectToWrite.AlarmProperty
                    ' A Nothing alarm value suppresses the alarm key entirely, so no empty or null
                    ' entry is emitted.
                    Return ObjectToWrite.AlarmProperty.Value IsNot Nothing
                Case Else
                    Return True
            End Select
        End Function

        Protected Overrides Sub WritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
            ' Tests reference identity against the default property; only that property is
            ' diverted, and every other property uses the base serialisation.
            Select Case prop Is ObjectToWrite.Default
                Case True
                    WriteDefaultToJObject(node)
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToJObject(ByVal rootNode As JContainer)
            ' Base virtual properties are written before the state texts.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteTrueAndFalseTexts(rootNode)
        End Sub

        Private Sub WriteDefaultToJObject(node As JContainer)
            ' The key comes from the attribute resolver, so it follows the
            ' JsonPropertyNameAttribute set by the provider (normally "default-value").
            Dim writtenPropertyName As String = MyBase.AttributeResolver.GetJsonPropertyName(ObjectToWrite.Default)
            Dim value As Object
            Select Case ObjectToWrite.ObjectType
                Case ObjectType.BinaryOutput
                    ' Binary outputs store the default as a number but emit a state word. For
                    ' example, Value 1 gives "Active", and 0 gives "Inactive"; any nonzero value
                    ' counts as active.
                    value = If(ObjectToWrite.Default.Value <> 0, "Active", "Inactive")
                Case Else
                    ' Analog and any other object types write the numeric default unchanged.
                    value = ObjectToWrite.Default.Value
            End Select
            ' The resolved key is treated as a path into the node when the value is written.
            JsonTools.WriteElementValueFromPath(node, writtenPropertyName, value)
        End Sub

        Private Sub WriteTrueAndFalseTexts(ByVal rootNode As JContainer)
            ' Only binary outputs carry state texts; other object types add nothing here.
            If ObjectToWrite.ObjectType = ObjectType.BinaryOutput Then
                ' The state texts come from the resource's format, looked up in the project. The
                ' list must hold the inactive text at index 0 and the active text at index 1.
                Dim trueAndFalseTexts As List(Of String) = EnumStatesHelper.GetBinaryStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project)
                JsonTools.WriteElementValueFromPath(rootNode, "inactive-text", trueAndFalseTexts(0))
                ' Written to the root node, so these keys sit beside the resource's regular
                ' properties.
                JsonTools.WriteElementValueFromPath(rootNode, "active-text", trueAndFalseTexts(1))
            End If
        End Sub
    End Class


End Namespace
