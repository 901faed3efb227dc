' Reads stored device configuration into the project's resources, using the read requests that an
' IP2ConfigurationReadAnalyzer has collected. AnalyzeConfiguration fills the analyzer's request
' dictionary, and ReadConfiguration only processes what that dictionary holds, so the analysis has
' to come first. For each request, the matching project resource is found and given the request's
' data, combined with the data of any resource-context requests for that same resource. When a
' resource owns IP2 resources that have no request yet, a fresh analyzer is run for them and its
' requests are appended, so the loop keeps going until nothing new appears. Failures are gathered
' per resource and thrown together at the end.
Imports System.Linq
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared
Imports Braretix.Shared.ObjectRead
Imports NLog

Namespace Configuration.IP2.Synchronization
    Public Class IP2ConfigurationReader
        Inherits ObjectReader

        ''' <summary>
        ''' Holds the platform, the project and the request-to-data dictionary that both analysis
        ''' and reading work on.
        ''' </summary>
        Private m_Analyzer As IP2ConfigurationReadAnalyzer
        Private m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP2")

        Public ReadOnly Property Platform As IPPlatform
            Get
                Return Me.m_Analyzer.Platform
            End Get
        End Property

#Region "Constructors"
        ''' <summary>
        ''' CType throws if the platform is not an IP2Platform, so only IP2 platforms can be passed
        ''' in.
        ''' </summary>
        Public Sub New(platform As IPPlatform, project As Project)
            Me.m_Analyzer = New IP2ConfigurationReadAnalyzer(CType(platform, IP2Platform), project)
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property Project As Project
            Get
                Return Me.m_Analyzer.Project
            End Get
        End Property

        Public ReadOnly Property Analyzer As IP2ConfigurationReadAnalyzer
            Get
                Return Me.m_Analyzer
            End Get
        End Property
#End Region

#Region "Configuration reading"
        ''' <summary>
        ''' Reports that no object type is readable through type lookup; this reader is driven
        ''' explicitly through ReadConfiguration.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return False
        End Function

        Public Sub AnalyzeConfiguration()
            Me.m_Analyzer.AnalyzeConfiguration()
        End Sub

        Public Sub ReadConfiguration()
            Me.InvokeRead(Sub() Me.InternalReadConfiguration())
        End Sub

        Private Sub InternalReadConfiguration()
            ' Collecting errors lets one failing resource leave the rest of the configuration
            ' still being read.
            Dim exceptions As New List(Of Exception) ' this implementation does not abort if an error occurs
            Dim requestCount As Integer = 0

            ' A snapshot list is used because requests are appended during the loop, and adding to
            ' a dictionary being enumerated would throw.
            Dim configurationReadRequests = Me.Analyzer.ConfigurationReadRequests.Keys.ToList()

            ' The bound is re-evaluated on each pass, so appended requests are processed too: with
            ' 3 initial requests, if the one at index 1 adds 2 more, the loop continues through
            ' index 4.
            While (requestCount <= configurationReadRequests.Count - 1)
                Dim request As IP2ConfigurationRequest = configurationReadRequests(requestCount)
                ' A value that is not IResourceConfigurationData becomes Nothing here, and the
                ' request is then skipped.
                Dim configurationData As IResourceConfigurationData = TryCast(Me.Analyzer.ConfigurationReadRequests(request), IResourceConfigurationData)
                ' The index moves forward before any work that can fail, so a failing request is
                ' never retried.
                requestCount += 1

                ' Only requests with a gfx context produce a resource here; resource-context
                ' requests return Nothing and are used only as extra data in the merge below.
                Dim resource As AdvancedConfigurableResource = Me.GetResourceToReadFromGfxConfigurationContext(TryCast(request.Context, IP2GfxConfigurationContext))

                If resource IsNot Nothing AndAlso configurationData IsNot Nothing AndAlso Not configurationData.IsEmpty Then
                    ' Matching is by reference identity against the project resource, so this only
                    ' finds data registered for that exact instance.
                    Dim parentResourceDataList = (From p In Me.Analyzer.ConfigurationReadRequests Where TypeOf p.Key.Context Is IP2ResourceConfigurationContext AndAlso CType(p.Key.Context, IP2ResourceConfigurationContext).Resource Is resource AndAlso TypeOf p.Value Is IResourceConfigurationData Select DirectCast(p.Value, IResourceConfigurationData)).ToList()

                    Try
                        Dim targetData As IResourceConfigurationData

                        ' A single source is passed through unchanged; otherwise the gfx data
                        ' comes first in the collection, followed by every matching
                        ' resource-context data.
                        If parentResourceDataList.Count = 0 Then
                            targetData = configurationData
                        Else
                            Dim data As New ResourceConfigurationDataCollection({configurationData})
                            data.Data.AddRange(parentResourceDataList)
                            targetData = data
                        End If

                        resource.AssignConfigurationData(targetData, False)

                        Dim ownedResourcesToRead = Me.GetOwnedResourcesToRead(resource)

                        If ownedResourcesToRead.Count > 0 Then
                            ' The sub-analyzer shares the platform, project and device gfx
                            ' configurations, but it collects its requests in its own dictionary.
                            Dim resourcesAnalyzer As New IP2ConfigurationReadAnalyzer(Me.Analyzer.Platform, Me.Analyzer.Project)
                            resourcesAnalyzer.AnalyzeConfiguration(ownedResourcesToRead, Me.Analyzer.DeviceGfxConfigurations)

                            For Each itemData In resourcesAnalyzer.ConfigurationReadRequests
                                Dim newConfigurationReadRequest = itemData.Key
                                Dim newResourceConfigurationData = DirectCast(itemData.Value, IResourceConfigurationData)

                                ' Requests already known are skipped, which avoids a duplicate-key
                                ' exception from Add and stops a resource from being read twice.
                                If Not Me.Analyzer.ConfigurationReadRequests.ContainsKey(newConfigurationReadRequest) Then
                                    Me.Analyzer.ConfigurationReadRequests.Add(newConfigurationReadRequest, newResourceConfigurationData)
                                    configurationReadRequests.Add(newConfigurationReadRequest)
                                End If
                            Next
                        End If
                    Catch e As Exception
                        ' The resource and a readable message are attached so each collected error
                        ' identifies which resource failed.
                        exceptions.Add(New ResourceConfigurationException(resource,
                                                              Me.FormatResourceConfigurationReadError(resource, e), e))
                    End Try
                End If
            End While

            If exceptions.Count <> 0 Then
                ' Every collected exception is passed on; only the message differs between one
                ' error and several.
                Throw New IP2ConfigurationException(If(exceptions.Count = 1, "An error occurred while reading the configuration.", "Multiple errors occurred while reading the configuration."), exceptions)
            End If
        End Sub

        ''' <summary>
        ''' Retrieves the resource owning the configuration read requests defined by the given context.
        ''' </summary>
        ''' <param name="context">The configuration read request context.</param>
        ''' <returns>The resource owning the configuration read requests defined in the given context, otherwise null.</returns>
        Private Function GetResourceToReadFromGfxConfigurationContext(context As IP2GfxConfigurationContext) As AdvancedConfigurableResource
            ' A null context or a gfx object that is not an AdvancedConfigurableResource yields
            ' Nothing.
            Dim resource As AdvancedConfigurableResource = TryCast(context?.GfxObject, AdvancedConfigurableResource)

            ' A resource that belongs to another resource manager is swapped for the project's
            ' resource of the same type and index, so data is assigned to the project's instance.
            If resource IsNot Nothing AndAlso resource.ResourceManager IsNot Me.Analyzer.Project.ResourceManager Then
                resource = CType(Me.Analyzer.Project.ResourceManager.GetResourceInfo(resource.GetType(), resource.Index, True), AdvancedConfigurableResource)
            End If

            Return resource
        End Function

        ''' <summary>
        ''' Retrieves the resources owning the configuration read requests specified in the given list.
        ''' </summary>
        ''' <param name="configurationReadRequests">A list of configuration read requests.</param>
        ''' <returns>A list of resource owning the configuration read requests.</returns>
        Private Function GetResourcesToReadFromConfigurationReadRequests(configurationReadRequests As List(Of IP2ConfigurationRequest)) As List(Of AdvancedConfigurableResource)
            ' Gathers the gfx-context resources of the given requests; GetOwnedResourcesToRead
            ' uses this to tell which owned resources already have a request.
            Dim readResources As List(Of AdvancedConfigurableResource) = New List(Of AdvancedConfigurableResource)()

            For Each configurationReadRequest In configurationReadRequests
                Dim httpContext = TryCast(configurationReadRequest.Context, IP2GfxConfigurationContext)

                If httpContext IsNot Nothing Then
                    Dim resource As AdvancedConfigurableResource = TryCast(httpContext.GfxObject, AdvancedConfigurableResource)

                    If resource IsNot Nothing Then
                        readResources.Add(resource)
                    End If
                End If
            Next

            Return readResources
        End Function

        ''' <summary>
        ''' Get all the IP2 resources of the given owner resource that must be read because
        ''' their base configuration has not been already read.
        ''' </summary>
        ''' <param name="ownerResource">The owner resource.</param>
        ''' <returns>The list of resources to read.</returns>
        Private Function GetOwnedResourcesToRead(ownerResource As AdvancedConfigurableResource) As List(Of IIP2Resource)
            Dim resourcesToRead = New List(Of IIP2Resource)

            ' Only single-ownership relations to IIP2Resource targets count as owned resources to
            ' read.
            For Each relationship In ownerResource.GetRelationsAsSource()
                If TypeOf relationship.ToResource Is IIP2Resource AndAlso relationship.Type = ResourceRelationshipType.SingleOwnership Then
                    resourcesToRead.Add(DirectCast(relationship.ToResource, IIP2Resource))
                End If
            Next

            If resourcesToRead.Count > 0 Then
                Dim alreadyReadResources = Me.GetResourcesToReadFromConfigurationReadRequests(Me.Analyzer.ConfigurationReadRequests.Keys.ToList())

                ' The loop runs over a copy because items are removed from the original list.
                For Each itemResource In resourcesToRead.ToList()
                    If alreadyReadResources.Contains(CType(itemResource, AdvancedConfigurableResource)) Then
                        resourcesToRead.Remove(itemResource)
                    End If
                Next
            End If

            Return resourcesToRead
        End Function

        ''' <summary>
        ''' Formats an error message when reading the configuration of the given resource.
        ''' </summary>
        ''' <param name="resource">The resource.</param>
        ''' <param name="ex">The exception describing the error.</param>
        ''' <returns>The error message.</returns>
        Private Function FormatResourceConfigurationReadError(resource As AdvancedConfigurableResource, ex As Exception) As String
            Dim resourceDescr = resource.GetDefaultNameToDisplay()
            Dim resourceName = String.Empty

            ' The name is appended only when it differs from the display description: for
            ' description "Damper 1" and name "VAV-A", the text reads "resource Damper 1 (VAV-A)
            ' configuration: ...".
            If Not String.Equals(resourceDescr, resource.Name) Then
                resourceName = " (" & resource.Name & ")"
            End If

            Return String.Format("An error occurred while reading resource {0}{1} configuration: {2}", resourceDescr, resourceName, ex.Message)
        End Function
#End Region
    End Class
End Namespace
