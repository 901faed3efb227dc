' Serializes a SmartSense common resource to JSON, with property attributes supplied by
' IP2SmartSenseCommonResourceJsonAttributeProvider. After the base virtual properties, it appends
' six sections in a fixed order: light group definitions, sunblind group definitions, custom
' actions, enumerations, global values and local values. Each section reads one of the resource's
' managers and writes every selected item through ObjectJsonHelper with the shared WriterResolver.
' Each item is therefore serialized by whichever writer is registered for its type. The
' description is not written.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense


<Global.Braretix.Shared.Properties.ObjectAttributeProviderAttribute(GetType(IP2SmartSenseCommonResourceJsonAttributeProvider))>
Public Class IP2SmartSenseCommonResourceJsonWriter
    Inherits IPResourceJsonWriter

    Public Overloads Property ObjectToWrite As Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource
        Get
            Return CType(MyBase.ObjectToWrite, Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource)
        End Get
        Set(ByVal value As Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(Braretix.Gpl.Model.Configuration.IP2.SmartSense.IP2SmartSenseCommonResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
        ' Base virtual properties are written before the SmartSense sections, so they appear
        ' earlier in the node.
        MyBase.WriteVirtualPropertiesToJObject(rootNode)

        WriteLightGroupDefinitions(rootNode)
        WriteSunblindGroupDefinitions(rootNode)
        WriteCustomActions(rootNode)
        WriteEnumerations(rootNode)
        WriteGlobalValues(rootNode)
        WriteLocalValues(rootNode)
    End Sub

    ''' <summary>
    ''' Overridden with no body so that no description element is written for this resource.
    ''' </summary>
    Protected Overrides Sub WriteDescriptionToJObject(ByVal node As Newtonsoft.Json.Linq.JContainer)
    End Sub

    Private Sub WriteLightGroupDefinitions(rootNode As Newtonsoft.Json.Linq.JContainer)
        ' OfType keeps only light group definitions; definitions of any other type are left to
        ' other sections or skipped.
        Dim lightGroups = ObjectToWrite.GroupDefinitionManager.GroupDefinitions.OfType(Of SmartSenseLightGroupDefinition)().ToList

        ' The property is appended even when there are no light groups; its value is then an empty
        ' object.
        Dim prop = AppendProperty(rootNode, "light-group-definitions")
        Dim groupsDefJson = New Newtonsoft.Json.Linq.JObject
        For Each group As SmartSenseLightGroupDefinition In lightGroups
            ' Every group is written into the same JObject, which becomes the value of the
            ' "light-group-definitions" property once the loop ends.
            Braretix.Shared.Properties.ObjectJsonHelper.WriteToJToken(group, groupsDefJson, Me.WriterResolver)
        Next
        prop.Value = groupsDefJson
    End Sub

    Private Sub WriteSunblindGroupDefinitions(rootNode As Newtonsoft.Json.Linq.JContainer)
        ' Same pattern as the light groups, but filtered to sunblind group definitions.
        Dim sunblindGroups = ObjectToWrite.GroupDefinitionManager.GroupDefinitions.OfType(Of SmartSenseSunblindGroupDefinition)().ToList

        Dim prop = AppendProperty(rootNode, "sunblind-group-definitions")
        Dim groupsDefJson = New Newtonsoft.Json.Linq.JObject
        For Each group As SmartSenseSunblindGroupDefinition In sunblindGroups
            Braretix.Shared.Properties.ObjectJsonHelper.WriteToJToken(group, groupsDefJson, Me.WriterResolver)
        Next
        prop.Value = groupsDefJson
    End Sub

    Private Sub WriteCustomActions(rootNode As Newtonsoft.Json.Linq.JContainer)
        ' No wrapper property is appended here; the custom action collection is handed to the
        ' helper with rootNode itself as the target.
        Braretix.Shared.Properties.ObjectJsonHelper.WriteToJToken(ObjectToWrite.CustomActionManager.CustomActions, rootNode, True, Me.WriterResolver)
    End Sub

    Private Sub WriteEnumerations(rootNode As Newtonsoft.Json.Linq.JContainer)
        Dim prop As JProperty = AppendProperty(rootNode, "enumerations")

        Dim enumerationsJson As New JObject
        ' System enumerations are collected once, so the loop below can leave them out; only other
        ' enumerations are serialized.
        Dim systemEnums As List(Of SmartSenseEnumeration) = ObjectToWrite.EnumerationManager.GetSystemEnumerations

        For Each enumeration As SmartSenseEnumeration In ObjectToWrite.EnumerationManager.Enumerations
            ' List.Contains uses the enumeration's equality, so a system enumeration present in
            ' Enumerations is skipped.
            If (systemEnums.Contains(enumeration) = False) Then
                Braretix.Shared.Properties.ObjectJsonHelper.WriteToJToken(enumeration, enumerationsJson, True, Me.WriterResolver)
            End If
        Next

        prop.Value = enumerationsJson
    End Sub

    Private Sub WriteGlobalValues(rootNode As Newtonsoft.Json.Linq.JContainer)
        Dim values As Braretix.Shared.Properties.ObjectPropertyContainerCollection(Of SmartSenseValue) = ObjectToWrite.ValueManager.Values
        Dim globalValues As List(Of SmartSenseValue) = values.Where(Function(v As SmartSenseValue)
                                                                        ' Only values whose data source type is Standard go
                                                                        ' into "global-values".
                                                                        Return v.DataSourceType.Value = SmartSenseValueDataSourceType.Standard
                                                                    End Function).ToList
        Dim prop = AppendProperty(rootNode, "global-values")
        Dim valuesJson = New Newtonsoft.Json.Linq.JObject
        For Each value As SmartSenseValue In globalValues
            Braretix.Shared.Properties.ObjectJsonHelper.WriteToJToken(value, valuesJson, Me.WriterResolver)
        Next
        prop.Value = valuesJson
    End Sub

    Private Sub WriteLocalValues(rootNode As Newtonsoft.Json.Linq.JContainer)
        Dim values As Braretix.Shared.Properties.ObjectPropertyContainerCollection(Of SmartSenseValue) = ObjectToWrite.ValueManager.Values
        Dim globalValues As List(Of SmartSenseValue) = values.Where(Function(v As SmartSenseValue)
                                                                        ' Local values must be EngineerLocal and dynamic. A
                                                                        ' non-dynamic EngineerLocal value, or one of any
                                                                        ' other data source type, appears in neither values
                                                                        ' section.
                                                                        Return v.DataSourceType.Value = SmartSenseValueDataSourceType.EngineerLocal AndAlso v.IsDynamic
                                                                    End Function).ToList
        Dim prop = AppendProperty(rootNode, "local-values")
        Dim valuesJson = New Newtonsoft.Json.Linq.JObject
        For Each value As SmartSenseValue In globalValues
            Braretix.Shared.Properties.ObjectJsonHelper.WriteToJToken(value, valuesJson, Me.WriterResolver)
        Next
        prop.Value = valuesJson
    End Sub
End Class
End Namespace
