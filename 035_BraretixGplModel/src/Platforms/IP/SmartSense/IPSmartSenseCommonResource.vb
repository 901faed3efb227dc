' Handlers and reference records used by reference analysis for SmartSense resources. The first
' handler picks its search by the type of the referenceable. A common resource is referenced by
' every SmartSense module. A configuration is referenced by modules whose Configuration value
' equals its Index. A BACnet schedule is referenced by schedule holders on configurations that
' hold its Index. Any other object is referenced by value data sources owned by its children. The
' reference records implement Update by writing the target's Index back into the referring
' property and saving it.
#Region "Imports"

Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.ProjectDocumentation
Imports Braretix.Gpl.Model.Configuration.IP
Imports System.Drawing.Drawing2D
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Properties
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Presentation.Grid
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms.IP.Bacnet
Imports Braretix.Gpl.Model.ProjectDocumentation.IP.Bacnet
Imports Braretix.Gpl.Model.ProjectDocumentation.IP
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.DT
Imports Braretix.Shared.Collections
Imports System.Configuration
Imports System.Xml.Serialization

#End Region

Namespace Platforms.IP.SmartSense

    Public Class IPSmartSenseCommonResourceReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

#Region " Methods "

        Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean

            ' Outside Project scope, at most one reference is recorded per call. Once found is
            ' set, later matches are skipped, although the loops keep running.
            Dim found As Boolean = False

            If TypeOf referenceable Is SmartSenseCommonResource Then

                ' No property is compared here. Every module resource counts as referencing the
                ' common resource.
                For Each module_ In analyzer.Project.ResourceManager.GetResources(Of SmartSenseModuleResource)(True)

                    If Not found OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Project Then
                        result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, module_))
                        found = True
                    End If

                Next
            ElseIf TypeOf referenceable Is SmartSenseConfigurationResource Then

                Dim configurationResource As SmartSenseConfigurationResource = referenceable
                For Each module_ In analyzer.Project.ResourceManager.GetResources(Of SmartSenseModuleResource)(True)

                    If Not found OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Project Then
                        ' Links by numeric index. A module that points at another configuration
                        ' index is not reported.
                        If module_.Configuration.Value = configurationResource.Index Then
                            result.References(referenceable).Add(New IPSmartSenseModuleReferenceInfo(referenceable, configurationResource, module_))
                            found = True
                        End If
                    End If

                Next
            ElseIf TypeOf referenceable Is BacnetIPScheduleResource Then

                Dim scheduleResource As BacnetIPScheduleResource = referenceable
                For Each resource In analyzer.Project.ResourceManager.GetResources(Of SmartSenseConfigurationResource)(True)

                    ' Checks each schedule holder of every configuration resource against the
                    ' schedule's Index.
                    For Each scheduleHolder In resource.GetScheduleHolders()
                        If Not found OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Project Then
                            If scheduleHolder.ReferenceIndexProperty.Value = scheduleResource.Index Then
                                result.References(referenceable).Add(New IPSmartSenseScheduleHolderReferenceInfo(referenceable, scheduleHolder, scheduleResource))
                                found = True
                            End If
                        End If
                    Next

                Next
            Else

                ' Without owned child resources this branch adds nothing, and the handler returns
                ' False.
                Dim children As List(Of ResourceUsageInfo) = GetOwnershipRelationChildrenResources(Of ResourceUsageInfo)(referenceable)
                If children.Count > 0 Then

                    Dim resources As List(Of SmartSenseCommonResource) = analyzer.Project.ResourceManager.GetResources(Of SmartSenseCommonResource)(True)

                    For Each bacnetResource In resources

                        For Each value In bacnetResource.ValueManager.Values

                            If Not found OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Project Then

                                If TypeOf value.DataSource.Value Is SmartSenseValueDataSourceResource Then
                                    Dim bacnetValue As SmartSenseValueDataSourceResource = value.DataSource.Value

                                    Dim bacnetResourceOwner As ResourceUsageInfo = bacnetValue.GetResourceInfo()
                                    ' A data source counts only when its owning resource info is
                                    ' one of the referenceable's children.
                                    If TypeOf bacnetResourceOwner Is ResourceUsageInfo AndAlso children.Contains(bacnetResourceOwner) Then

                                        result.References(referenceable).Add(New IPSmartSenseDataSourceReferenceInfo(referenceable, bacnetResourceOwner, bacnetValue))
                                        found = True

                                    End If
                                End If

                            End If

                        Next

                    Next

                End If
            End If

            ' True when at least one reference was added to the result.
            Return found

        End Function

#End Region

    End Class

    Public Class IPSmartSenseAssociationRelationReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

#Region " Methods "

        Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean

            ' Delegates to the base class with the configuration resource type in the list and the
            ' common resource type as the last argument.
            Return MyBase.IsResourceReferencedOnBlockAssociationRelationIncluded(analyzer, referenceable, result, New List(Of Type) From {GetType(SmartSenseConfigurationResource)}, GetType(SmartSenseCommonResource))

        End Function

#End Region

    End Class

    ''' <summary>
    ''' ScheduleHolder reads From.Owner and Resource reads To. Update relies on both when it
    ''' rewrites the holder's stored index.
    ''' </summary>
    Public Class IPSmartSenseScheduleHolderReferenceInfo
        Inherits ExplicitReferenceInfo

#Region " Properties "

        Public ReadOnly Property ScheduleHolder As SmartSenseScheduleHolder
            Get
                Return Me.From.Owner
            End Get
        End Property

        Public ReadOnly Property Resource As ResourceUsageInfo
            Get
                Return Me.To
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(referenceable As IReferenceable, scheduleHolder As SmartSenseScheduleHolder, scheduleResource As BacnetIPScheduleResource)
            MyBase.New(referenceable, scheduleHolder, scheduleResource)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub Update()

            ' Sets the holder's index to the schedule resource's current Index, then saves the
            ' property.
            ScheduleHolder.ReferenceIndexProperty.FastSetValue(Resource.Index)
            ScheduleHolder.ReferenceIndexProperty.Save()

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Records a value data source that refers to one of the referenceable's child resources.
    ''' Update makes the source's ResourceInstance follow that child's Index.
    ''' </summary>
    Public Class IPSmartSenseDataSourceReferenceInfo
        Inherits ExplicitReferenceInfo

#Region " Properties "

        Public ReadOnly Property SmartSenseValueResource As SmartSenseValueDataSourceResource
            Get
                Return Me.From.Owner
            End Get
        End Property

        Public ReadOnly Property Resource As ResourceUsageInfo
            Get
                Return Me.To
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(referenceable As IReferenceable, owner As ResourceUsageInfo, valueResource As SmartSenseValueDataSourceResource)
            ' The value resource is passed to the base before the owner. This is the same position
            ' the schedule holder takes in the schedule reference record.
            MyBase.New(referenceable, valueResource, owner)
        End Sub

#End Region


#Region " Methods "

        Protected Overrides Sub Update()

            ' Sets the data source's resource instance to the owner's Index, then saves it.
            SmartSenseValueResource.ResourceInstance.FastSetValue(Resource.Index)
            SmartSenseValueResource.ResourceInstance.Save()

        End Sub

#End Region

    End Class
End Namespace
