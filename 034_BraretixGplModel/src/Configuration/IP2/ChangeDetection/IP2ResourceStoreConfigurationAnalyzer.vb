' Base for analyzers that compare a resource's project configuration with its device
' configuration, both held as zip archive bytes. Each public analysis first validates its inputs.
' It then builds a fresh ZipDiffAnalyzer that the subclass configures through SetupDiffRules, runs
' it, and turns the diffs into ChangeInfo through IP2ResourceStoreChangeInfoFormatter. The brief
' analysis sets StopOnFirstDiff and returns only whether changes exist, while the detailed
' analysis returns the formatted change info as well. A comparison that throws is reported as a
' change rather than raised to the caller.
Imports System.Linq
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions

Namespace Configuration.IP2.ChangeDetection
    Public MustInherit Class IP2ResourceStoreConfigurationAnalyzer
        Implements IIP2ResourceConfigurationAnalyzer

#Region "Analysis"
        Public MustOverride Function CanAnalyze(resourceType As Type) As Boolean Implements IIP2ResourceConfigurationAnalyzer.CanAnalyze

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Rejects a missing resource, a resource type that CanAnalyze refuses, and configuration
        ''' data that is not binary. Nothing is allowed for either configuration and reaches the
        ''' comparison as Nothing bytes.
        ''' </summary>
        Private Sub ValidateCanAnalyze(resource As IIP2Resource,
                                       projectConfig As IResourceConfigurationData,
                                       deviceConfig As IResourceConfigurationData)
            If resource Is Nothing Then
                Throw New ArgumentNullException(NameOf(resource), $"{NameOf(resource)} argument cannot be null")
            End If

            If CanAnalyze(resource.GetType) = False Then
                Throw New ArgumentException($"{Me.GetType.FullName} cannot be use to analyze resources of type {resource.GetType.FullName}", NameOf(resource))
            End If

            If projectConfig IsNot Nothing AndAlso TypeOf (projectConfig) Is BinaryResourceConfigurationData = False Then
                Throw New ArgumentException($"{Me.GetType.FullName} cannot use project data of type {projectConfig.GetType.FullName} to perform analysis", NameOf(projectConfig))
            End If

            If deviceConfig IsNot Nothing AndAlso TypeOf (deviceConfig) Is BinaryResourceConfigurationData = False Then
                Throw New ArgumentException($"{Me.GetType.FullName} cannot use device data of type {deviceConfig.GetType.FullName} to perform analysis", NameOf(deviceConfig))
            End If
        End Sub

        Public Function PerformBriefAnalysis(resource As IIP2Resource,
                                             projectConfig As IResourceConfigurationData,
                                             deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationAnalysis Implements IIP2ResourceConfigurationAnalyzer.PerformBriefAnalysis
            ValidateCanAnalyze(resource, projectConfig, deviceConfig)

            ' Check project -> device differences
            Dim diffAnalyzer As ZipDiffAnalyzer = CreateResourceDiffAnalyzer(resource, True)
            Dim info As ChangeInfo = Nothing
            ' These CType casts cannot fail because ValidateCanAnalyze admits only
            ' BinaryResourceConfigurationData or Nothing; the ?. operator turns an absent
            ' configuration into Nothing bytes.
            Dim hasChanges As Boolean = CheckForChanges(diffAnalyzer, resource, CType(projectConfig, BinaryResourceConfigurationData)?.BinaryData, CType(deviceConfig, BinaryResourceConfigurationData)?.BinaryData, info)

            Return New IP2ResourceConfigurationAnalysis(resource,
                                                        projectConfig,
                                                        deviceConfig,
                                                        hasChanges)
        End Function

        Public Function PerformDetailedAnalysis(resource As IIP2Resource,
                                                projectConfig As IResourceConfigurationData,
                                                deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationDetailedAnalysis Implements IIP2ResourceConfigurationAnalyzer.PerformDetailedAnalysis
            ValidateCanAnalyze(resource, projectConfig, deviceConfig)

            ' Check project -> device differences and format change info
            Dim diffAnalyzer As ZipDiffAnalyzer = CreateResourceDiffAnalyzer(resource, False)
            Dim info As ChangeInfo = Nothing
            Dim hasChanges As Boolean = CheckForChanges(diffAnalyzer, resource, CType(projectConfig, BinaryResourceConfigurationData)?.BinaryData, CType(deviceConfig, BinaryResourceConfigurationData)?.BinaryData, info)

            ' CheckForChanges sets info on both of its paths, so the detailed result always
            ' carries a ChangeInfo, including when evaluation failed.
            Return New IP2ResourceConfigurationDetailedAnalysis(resource,
                                                                projectConfig,
                                                                deviceConfig,
                                                                hasChanges,
                                                                info)
        End Function

        ''' <summary>
        ''' Returns True both when differences exist and when they could not be evaluated, so a
        ''' comparison error counts as a mismatch.
        ''' </summary>
        Private Function CheckForChanges(diffAnalyzer As ZipDiffAnalyzer,
                                         resource As IIP2Resource,
                                         projectConfig As Byte(),
                                         deviceConfig As Byte(),
                                         ByRef info As ChangeInfo) As Boolean
            Dim diffs As ZipDiffCollection = Nothing

            If TryEvaluatingDifferences(diffAnalyzer,
                                        resource,
                                        projectConfig,
                                        deviceConfig,
                                        diffs) = False Then
                ' Format change info to reflect unsuccessful evaluation
                info = IP2ResourceStoreChangeInfoFormatter.FormatZipDiffs(Nothing, Nothing)
                Return True

            Else
                ' Format change info
                Dim storePathPrefix As String = Nothing
                ' The return value is ignored; a Nothing or empty prefix makes the formatter build
                ' paths from the zip path alone.
                IP2ResourceExtensions.TryGetComponentRequestAbsoluteUri(resource, "ReadStore", storePathPrefix)
                info = IP2ResourceStoreChangeInfoFormatter.FormatZipDiffs(diffs, storePathPrefix)
                Return diffs.Count <> 0
            End If
        End Function

        Private Function TryEvaluatingDifferences(diffAnalyzer As ZipDiffAnalyzer,
                                                  resource As IIP2Resource,
                                                  projectConfig As Byte(),
                                                  deviceConfig As Byte(),
                                                  ByRef diffs As ZipDiffCollection) As Boolean
            Try
                ' The device bytes are passed first and the project bytes second. Any exception
                ' from Analyze is caught and reported only as False, leaving diffs unassigned.
                diffs = diffAnalyzer.Analyze(deviceConfig, projectConfig)

            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' A new analyzer is built for each call, so rules added by SetupDiffRules never pile up
        ''' across analyses.
        ''' </summary>
        Private Function CreateResourceDiffAnalyzer(resource As IIP2Resource, stopOnFirstDiff As Boolean) As ZipDiffAnalyzer
            Dim diffAnalyzer As New ZipDiffAnalyzer With {
                .StopOnFirstDiff = stopOnFirstDiff
            }
            SetupDiffRules(diffAnalyzer, resource)
            Return diffAnalyzer
        End Function

        ''' <summary>
        ''' Hook for subclasses to add comparison rules; the base adds none. It is called once per
        ''' analysis, after StopOnFirstDiff is set.
        ''' </summary>
        Protected Overridable Sub SetupDiffRules(diffAnalyzer As ZipDiffAnalyzer, resource As IIP2Resource)
        End Sub
#End Region
    End Class
End Namespace
