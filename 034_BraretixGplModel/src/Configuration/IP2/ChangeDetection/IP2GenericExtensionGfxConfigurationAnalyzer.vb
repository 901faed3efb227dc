' Selects generic extension resources for change detection and extends the inherited diff rules
' for them. A caller asks CanAnalyze whether a resource type fits, then SetupDiffRules appends its
' rules to the JsonDiffAnalyzer's Rules list after the base class has added its own.
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
''' <summary>
''' Generic extension points are handled as a keyed collection, and each point's value-offset is
''' excluded from the diff.
''' </summary>
Public Class IP2GenericExtensionGfxConfigurationAnalyzer
    Inherits IP2ResourceGfxConfigurationAnalyzer

    ''' <summary>
    ''' Accepts IP2GenericExtensionResource and any derived type, since IsAssignableFrom also
    ''' matches subclasses.
    ''' </summary>
    Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
        Return GetType(IP2GenericExtensionResource).IsAssignableFrom(resourceType)
    End Function

    ''' <summary>
    ''' Default values under points compare to 4 decimals, so 1.23450001 equals 1.2345. The pattern
    ''' needs at least one character between points and default-value, so a path such as
    ''' resource.points.p1.default-value matches.
    ''' </summary>
    Protected Overrides Sub SetupDiffRules(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource)
        MyBase.SetupDiffRules(diffAnalyzer, resource)

        'braretix/ipci/io-objects/generic-extension/resource:11xxx.points
        diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.points$")))

        'braretix/ipci/io-objects/generic-extension/resource:11xxx.points..+.default-value
        'braretix/ipci/io-objects/generic-extension/resource-operation:w-66xx.points..+.value
        diffAnalyzer.Rules.Add(New JsonDiffFloatCompareRule(New JsonDiffRegExPath("\.points\..+\.default-value$"), 4))

        'braretix/ipci/io-objects/generic-extension/resource:11xxx.points..+.value-offset
        'braretix/ipci/io-objects/generic-extension/resource-operation:w-66xx.points..+.value-offset
        diffAnalyzer.Rules.Add(New JsonDiffIgnoreRule(New JsonDiffRegExPath("\.points\..+\.value-offset$")))
    End Sub
End Class
End Namespace
