' Configures per-resource-type change analyzers that decide how the project configuration of a
' BACnet IP resource is compared with the device configuration, and defines the result and detail
' types that describe the outcome. Each analyzer claims resource types in CanAnalyze through an
' IsAssignableFrom check, so types derived from the named resource type are handled too. The
' hardware output, hardware input and analog value analyzers add float comparison rules to the
' inherited ones, and each rule takes its decimal count from the resource's own property values.
' The network value analyzer also rewrites its JSON before analysis, folding separate
' managed-property references back into the single remote object reference. Every SetupDiffRules
' and NormalizeForAnalysis override calls the base implementation first and then adds to or edits
' what it produced.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.ChangeDetection

    ''' <summary>
    ''' Adds precision rules for hardware outputs. Each pattern is anchored at the end and needs a
    ''' leading dot, so '\.minimum$' matches a path ending in '.minimum' but not one ending in
    ''' '.signal-minimum'.
    ''' </summary>
    Public Class IP2HardwareOutputGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        ''' <summary>
        ''' True for IP2BacnetHardwareOutputResource and any type derived from it. A Nothing
        ''' resourceType gives False, because IsAssignableFrom returns False for null.
        ''' </summary>
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(resourceType)
        End Function

        ''' <summary>
        ''' Runs after the base rules are in place. The DirectCast below relies on CanAnalyze having
        ''' admitted the resource, and it throws InvalidCastException for any other type.
        ''' </summary>
        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' Because of the resource type conversion, we need to ensure that all relevant changed properties
            ' have the same number of decimals as defined in the original resource properties
            Dim hardwareOutputResource As IP2BacnetHardwareOutputResource = DirectCast(resource, IP2BacnetHardwareOutputResource)
            ' ----> H output
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareOutputResource.CovIncrement)))
            ' Each rule pairs a path suffix with the decimal count that GetNumberOfDecimals
            ' reports for the matching property value. If that count is 1 for Minimum, both sides
            ' of '.minimum' are compared at one decimal.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.minimum$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareOutputResource.Minimum)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.maximum$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareOutputResource.Maximum)))
            ' The default-value rule is added only when the output is not an AnalogOutput. For an
            ' AnalogOutput, '.default-value' is left to whatever rules the base installed.
            If hardwareOutputResource.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogOutput Then
                diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.default-value$"),
                                                                    NumericPrecisionAttribute.GetNumberOfDecimals(hardwareOutputResource.[Default])))
            End If
            ' The period, cool-down and warm-up rules are added whether or not the JSON being
            ' compared contains those members.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.period$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareOutputResource.PwmPeriod)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cool-down-time$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareOutputResource.CoolDownTime)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.warm-up-time$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareOutputResource.WarmUpTime)))
            ' ----> H alarm
            Dim analogAlarm As BacnetIPAnalogAlarm = TryCast(hardwareOutputResource.AlarmProperty.Value, BacnetIPAnalogAlarm)
            ' The alarm is read with TryCast, so a missing or non-analog alarm value gives
            ' Nothing, and the null-conditional then passes Nothing to GetNumberOfDecimals. The
            ' three alarm rules are still added in that case.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.HighLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.LowLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.DeadBand)))
            ' ----> end
        End Sub

    End Class

    ''' <summary>
    ''' Mirrors the output analyzer for hardware inputs, adding rules for signal conditioning,
    ''' limits, presentation values, the lookup table and analog alarm values.
    ''' </summary>
    Public Class IP2HardwareInputGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(resourceType)
        End Function

        ''' <summary>
        ''' The DirectCast relies on CanAnalyze having admitted the resource. The rules are appended
        ''' after the base rules, in the order written.
        ''' </summary>
        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            ' Because of the resource type conversion, we need to ensure that all relevant changed properties
            ' have the same number of decimals as defined in the original resource properties
            Dim hardwareInputResource As IP2BacnetHardwareInputResource = DirectCast(resource, IP2BacnetHardwareInputResource)
            ' ----> AC and TEMP inputs
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-offset$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.SignalOffset)))
            ' The signal offset and the signal limits each take the decimal count of their own
            ' property.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-low-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.SignalLowLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.signal-high-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.SignalHighLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.offset$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.Offset)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.minimum$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.Minimum)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.maximum$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.Maximum)))
            ' The presentation limits take their decimal counts from Minimum and Maximum, so they
            ' are compared at the same precision as '.minimum' and '.maximum'.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.min-pres-value$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.Minimum)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.max-pres-value$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.Maximum)))
            ' As with outputs, an AnalogInput gets no default-value rule here.
            If hardwareInputResource.ObjectType <> Network.Data.Bacnet.ObjectType.AnalogInput Then
                diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.default-value$"),
                                                                    NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.[Default])))
            End If
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.CovIncrement)))
            ' The '\[\d+\]' part lets one rule cover every lookup-table row, so it matches both
            ' '.lookup-table[0].x' and '.lookup-table[12].x'. Precision for all rows comes from
            ' entry 0's XValue, and the next rule uses entry 0's YValue, so both rely on the table
            ' holding an entry.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.lookup-table\[\d+\]\.x$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.LookupTable.Value.Entries.Value(0).XValue)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.lookup-table\[\d+\]\.y$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(hardwareInputResource.LookupTable.Value.Entries.Value(0).YValue)))

            ' ----> AC input alarms
            Dim analogAlarm As BacnetIPAnalogAlarm = TryCast(hardwareInputResource.AlarmProperty.Value, BacnetIPAnalogAlarm)
            ' Same alarm handling as the output analyzer: a non-analog alarm gives Nothing, and
            ' the rules are added either way.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.HighLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.LowLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.DeadBand)))

            ' ----> end
        End Sub
    End Class

    ''' <summary>
    ''' Only narrows CanAnalyze. It adds no rules or normalization, so analysis uses the inherited
    ''' behaviour unchanged.
    ''' </summary>
    Public Class IP2FloatingOutputGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetFloatingOutputResource).IsAssignableFrom(resourceType)
        End Function

    End Class

    ''' <summary>
    ''' Inherits all analysis behaviour and only restricts CanAnalyze to control numeric variable
    ''' resources.
    ''' </summary>
    Public Class IP2ControlNumericVariableGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2ControlNumericVariableResource).IsAssignableFrom(resourceType)
        End Function

    End Class

    ''' <summary>
    ''' Restricts CanAnalyze to multi-state value resources and keeps the inherited rules.
    ''' </summary>
    Public Class IP2MultiStateValueGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetMultiStateValueResource).IsAssignableFrom(resourceType)
        End Function

    End Class

    ''' <summary>
    ''' Restricts CanAnalyze to binary value resources and keeps the inherited rules.
    ''' </summary>
    Public Class IP2BinaryValueGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetBinaryValueResource).IsAssignableFrom(resourceType)
        End Function

    End Class

    Public Class IP2AnalogValueGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetAnalogValueResource).IsAssignableFrom(resourceType)
        End Function

        ''' <summary>
        ''' Unlike the hardware analyzers, this one adds the default-value rule unconditionally,
        ''' with precision taken from DefaultValue.
        ''' </summary>
        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)

            Dim analogValueResource As IP2BacnetAnalogValueResource = DirectCast(resource, IP2BacnetAnalogValueResource)
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.cov-increment$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogValueResource.CovIncrement)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.default-value$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogValueResource.DefaultValue)))

            ' ----> alarm
            Dim analogAlarm As BacnetIPAnalogAlarm = TryCast(analogValueResource.AlarmProperty.Value, BacnetIPAnalogAlarm)
            ' TryCast leaves analogAlarm as Nothing for other alarm kinds. The limit and deadband
            ' rules are added anyway.
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.high-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.HighLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.low-limit$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.LowLimit)))
            diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.deadband$"),
                                                                NumericPrecisionAttribute.GetNumberOfDecimals(analogAlarm?.DeadBand)))
        End Sub
    End Class

    ''' <summary>
    ''' Restricts CanAnalyze to network policy resources and keeps the inherited rules.
    ''' </summary>
    Public Class IP2NetworkPolicyGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetNetworkPolicyResource).IsAssignableFrom(resourceType)
        End Function

    End Class

    ''' <summary>
    ''' A network value configuration refers to a remote object and, through separate references, to
    ''' that object's managed properties. NormalizeForAnalysis merges these into the body of one
    ''' reference.
    ''' </summary>
    Public Class IP2NetworkValueGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(resourceType)
        End Function

        Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As IIP2Resource)
            MyBase.SetupDiffRules(diffAnalyzer, resource)
            ' Differences at any path ending in '.$value' are ignored. '.managed-properties' gets
            ' a keyed-collection rule, which matches the object keyed by property id that
            ' NormalizeForAnalysis builds.
            diffAnalyzer.Rules.Add(New JsonDiffIgnoreRule(New JsonDiffRegExPath("\.\$value$")))
            diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.managed-properties$")))
        End Sub

        ''' <summary>
        ''' Edits the base-normalized JObject in place and returns it. The last reference whose url
        ''' ends in devices/{id}/objects/{type}/{id} becomes the remote object reference. Each
        ''' reference whose url ends in /managed-properties/{id} is removed, and its body is
        ''' re-inserted under the remote reference's body.
        ''' </summary>
        Protected Overrides Function NormalizeForAnalysis(config As JObject, resource As IIP2Resource) As JObject
            Dim networkValueConfig As JObject = MyBase.NormalizeForAnalysis(config, resource)

            ' These defaults are replaced once an object url matches. If none matches, the
            ' exception below is thrown before they are used.
            Dim remoteDeviceId As Integer = -1
            Dim remoteObjectType As Object = Nothing
            Dim remoteObjectId As Integer = -1
            Dim remoteResourceReference As JObject = Nothing
            Dim remoteResourceManagedProperties As New Dictionary(Of Integer, JObject)
            ' -----> network value resource references
            Dim resourceReferences As JArray = JsonTools.SelectToken(Of JArray)(networkValueConfig, "references")
            ' ToList takes a snapshot, so references can be removed from the array inside the loop
            ' without disturbing the enumeration. OfType skips entries that are not objects.
            For Each resourceReference As JObject In resourceReferences.OfType(Of JObject)().ToList()
                Dim referenceUrl As String = JsonTools.Read(Of String)(resourceReference, "url")
                ' A url ending 'devices/1200/objects/analog-value/7' gives DeviceId 1200,
                ' ObjectType 'analog-value' and ObjectId 7. The type group accepts any text
                ' without a slash, whether numeric or named.
                Dim urlMatch As Match = Regex.Match(referenceUrl.ToString(), "devices/(?<DeviceId>\d+)/objects/(?<ObjectType>[^/]+)/(?<ObjectId>\d+)$")
                If (urlMatch.Success) Then
                    remoteDeviceId = CInt(urlMatch.Groups("DeviceId").Value)
                    remoteObjectType = urlMatch.Groups("ObjectType").Value
                    remoteObjectId = CInt(urlMatch.Groups("ObjectId").Value)
                    ' When several references match, each one overwrites the previous values, so
                    ' the last one in array order wins.
                    remoteResourceReference = resourceReference
                Else
                    ' Only urls that failed the object pattern are tested here. A url ending
                    ' '/managed-properties/85' stores its reference under key 85 and is removed
                    ' from the array. A url matching neither pattern stays where it is.
                    Dim propertyMatch As Match = Regex.Match(referenceUrl.ToString(), "/managed-properties/(?<PropId>\d+)$")
                    If (propertyMatch.Success) Then
                        Dim remotePropertyId As Integer = CInt(propertyMatch.Groups("PropId").Value)
                        ' A repeated property id replaces the earlier dictionary entry, but both
                        ' references are still removed from the array.
                        remoteResourceManagedProperties(remotePropertyId) = resourceReference
                        resourceReference.Remove()
                    End If
                End If
            Next

            ' Raised against the incoming config when no url matched the object pattern.
            If remoteResourceReference Is Nothing Then
                Throw New JSonReadException(config, "references", "Failed to identify a remote object reference")
            End If

            ' restore the remote object reference managed properties
            ' -----> 1) reset managed properties
            Dim remoteResourceRefBody As JToken = JsonTools.SelectToken(remoteResourceReference, "body")
            ' A body that is a JSON object is used as is. A null literal is replaced by a new
            ' empty object, and any other token kind raises JSonReadException.
            Dim remoteResourceRefBodyContent As JObject = TryCast(remoteResourceRefBody, JObject)
            If remoteResourceRefBodyContent Is Nothing Then
                Dim remoteResourceRefBodyContentAsLiteral As JValue = TryCast(remoteResourceRefBody, JValue)
                If TypeOf remoteResourceRefBody Is JValue AndAlso remoteResourceRefBodyContentAsLiteral.Type = JTokenType.Null Then
                    ' looks like a refresh/subscribe call -> replace the body with empty object
                    remoteResourceRefBodyContent = New JObject()
                    ' Writing the new object back into the reference means later edits to
                    ' remoteResourceRefBodyContent land in the returned config.
                    remoteResourceReference("body") = remoteResourceRefBodyContent
                Else
                    Throw New JSonReadException(remoteResourceReference, "body", "Failed to read reference's body as object")
                End If
            End If

            ' -----> 2) recompute back the managed-properties
            Dim remoteResourceNewRefProperties As New JObject()
            For Each managedProp As KeyValuePair(Of Integer, JObject) In remoteResourceManagedProperties
                ' Builds an object such as {"85": <body of property 85>}. DeepClone gives it its
                ' own copy of each body, not a node still attached to the removed reference.
                remoteResourceNewRefProperties.Add(CStr(managedProp.Key), managedProp.Value.GetValue("body").DeepClone())
            Next

            ' -----> 3) (re)assign back all relevant properties to the references body
            Dim remoteResourceRefBodyManagedPropertiesProperty As JProperty = JsonTools.SelectProperty(remoteResourceRefBodyContent, "managed-properties")
            ' An existing managed-properties member is replaced as a whole by the collected
            ' bodies. With no managed-property references, it becomes an empty object.
            If remoteResourceRefBodyManagedPropertiesProperty IsNot Nothing Then
                remoteResourceRefBodyManagedPropertiesProperty.Value = remoteResourceNewRefProperties
            Else
                remoteResourceRefBodyContent.Add("managed-properties", remoteResourceNewRefProperties)
            End If

            ' compute the object-identifier.object-type
            ' (as defined by the user instead of determined by the service provider)
            Dim parsedRemoteObjectType As Integer
            ' A numeric type segment such as '8' is forwarded as the integer 8. Any other text is
            ' looked up instead.
            If Integer.TryParse(CStr(remoteObjectType), parsedRemoteObjectType) Then
                ' open filed value (just forward the integer value)
                remoteObjectType = parsedRemoteObjectType
            Else
                ' The lookup compares the values of RemoteObjectTypesParameters case-insensitively
                ' and uses the matching key's enum member name. When nothing matches,
                ' FirstOrDefault returns a default pair whose Value is Nothing, and the original
                ' text is kept.
                Dim parsedPair As KeyValuePair(Of ObjectType, String) = IP2BacnetNetworkValueResource.RemoteObjectTypesParameters.FirstOrDefault(Function(p) String.Equals(p.Value, CStr(remoteObjectType), StringComparison.InvariantCultureIgnoreCase))
                If parsedPair.Value IsNot Nothing Then
                    remoteObjectType = parsedPair.Key.ToString()
                End If
            End If

            ' -----> 4) reset the object-instance back to the original device-id/object-type/object-id
            Dim remoteObjectIdentifier As New JObject()
            ' object-identifier is rebuilt from the url: object-instance is an integer, and
            ' object-type is either an integer or a string. Any existing object-identifier is
            ' overwritten.
            remoteObjectIdentifier.Add("object-instance", New JValue(remoteObjectId))
            remoteObjectIdentifier.Add("object-type", New JValue(remoteObjectType))
            Dim objIdProperty As JProperty = JsonTools.SelectProperty(remoteResourceRefBodyContent, "object-identifier")
            If objIdProperty IsNot Nothing Then
                objIdProperty.Value = remoteObjectIdentifier
            Else
                remoteResourceRefBodyContent.Add("object-identifier", remoteObjectIdentifier)
            End If

            ' -----> 5) Extract the remote device id, referred by the reference (for the device selection)
            remoteResourceRefBodyContent.Add("$device-instance", New JValue(remoteDeviceId))

            Return networkValueConfig
        End Function

    End Class

    ''' <summary>
    ''' Holds the outcome of one analysis: the resource, the project-side and device-side
    ''' configuration data, and whether a change was detected.
    ''' </summary>
    Public Class IP2ResourceConfigurationAnalysis

        Public ReadOnly Property Resource As IIP2Resource
        Public ReadOnly Property ProjectConfiguration As IResourceConfigurationData
        Public ReadOnly Property DeviceConfiguration As IResourceConfigurationData

        Public ReadOnly Property ChangeDetected As Boolean

        ''' <summary>
        ''' ReadOnly auto-properties are set through their generated underscore-prefixed backing
        ''' fields, and this constructor is the only place they are assigned.
        ''' </summary>
        Public Sub New(resource As IIP2Resource, projectConfig As IResourceConfigurationData, deviceConfig As IResourceConfigurationData, changeDetected As Boolean)
            MyBase.New()
            _Resource = resource
            _ProjectConfiguration = projectConfig
            _DeviceConfiguration = deviceConfig
            _ChangeDetected = changeDetected
        End Sub

    End Class

    ''' <summary>
    ''' Extends the basic result with a ChangeInfo that the constructor stores unchanged.
    ''' </summary>
    Public Class IP2ResourceConfigurationDetailedAnalysis
        Inherits IP2ResourceConfigurationAnalysis

        Public ReadOnly Property Info As ChangeInfo

        Public Sub New(resource As IIP2Resource, projectConfig As IResourceConfigurationData, deviceConfig As IResourceConfigurationData, changeDetected As Boolean, info As ChangeInfo)
            MyBase.New(resource, projectConfig, deviceConfig, changeDetected)
            _Info = info
        End Sub
    End Class

    ''' <summary>
    ''' Named list type for ChangeDetail items, adding nothing to List(Of ChangeDetail).
    ''' </summary>
    Public Class ChangeDetailCollection
        Inherits List(Of ChangeDetail)

    End Class

    ''' <summary>
    ''' Marker for classes only, allowed at most once per class, carrying an eligibility flag fixed
    ''' at construction.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class ChangeDetectionEligibleAttribute
        Inherits Attribute

        Public ReadOnly Property IsEligible As Boolean

        Public Sub New(isEligible As Boolean)
            MyBase.New()
            _IsEligible = isEligible
        End Sub
    End Class

    ''' <summary>
    ''' Describes one difference by element name and path, with optional project and device values
    ''' held as strings.
    ''' </summary>
    Public Class ChangeDetail
        Public ReadOnly Property Description As String
        Public ReadOnly Property ElementName As String
        Public ReadOnly Property ElementPath As String
        Public ReadOnly Property ProjectValue As String
        Public ReadOnly Property DeviceValue As String

        ''' <summary>
        ''' Shorter form for details that have no values, leaving ProjectValue and DeviceValue as
        ''' Nothing.
        ''' </summary>
        Public Sub New(elementName As String, elementPath As String, description As String)
            Me.New(elementName, elementPath, description, Nothing, Nothing)
        End Sub
        Public Sub New(elementName As String, elementPath As String, description As String, projectValue As String, deviceValue As String)
            _ElementName = elementName
            _ElementPath = elementPath
            _Description = description
            _ProjectValue = projectValue
            _DeviceValue = deviceValue
        End Sub
    End Class
End Namespace
