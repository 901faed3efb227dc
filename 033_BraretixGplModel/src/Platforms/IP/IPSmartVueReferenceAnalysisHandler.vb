' Finds where Smart Vue bindings point at BACnet resources owned by a referenceable object and
' records each hit as an explicit reference that can later rewrite the binding. AnalyzeReferences
' collects the owned resources and checks the scene configuration's register bindings first, then
' those of each Smart Vue module. It stops after the first hit unless the query scope is global.
' Each IPSmartVueBindingInfoReferenceInfo keeps the resource that holds the binding, so Update can
' rewrite the object identifier and PostUpdate can save that holder.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Bacnet

Namespace Platforms.IP
    ''' <summary>
    ''' Handles finding references to object resources in Smart Vue resources.
    ''' </summary>
    Public Class IPSmartVueReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

        Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean
            Dim found As Boolean = False
            Dim bindingInfo As SmartVueBindingInfo = Nothing
            Dim resultInfos As List(Of SmartVueBindingInfo) = New List(Of SmartVueBindingInfo)()
            ' Resources owned by the analyzed object; a binding counts only if it resolves to one
            ' of these.
            Dim ownedResources As List(Of ResourceUsageInfo) = GetOwnershipRelationChildrenResources(Of ResourceUsageInfo)(referenceable)

            If ownedResources.Count > 0 Then
                Dim objects = analyzer.Project.ResourceManager.GetResources(Of IPSmartVueModuleResource)(True)

                If objects.Count > 0 Then
                    ' The scene configuration is obtained through CreateNextResource and checked
                    ' before any module; if it is Nothing, only the modules are searched.
                    Dim sceneConfiguration As IPSmartVueSceneConfigurationResource = analyzer.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueSceneConfigurationResource), Nothing)

                    If sceneConfiguration IsNot Nothing AndAlso Me.IsResourceReferenced(analyzer.Project, ownedResources, sceneConfiguration.RegisterBindings, resultInfos) Then
                        For Each bindingInfo In resultInfos
                            result.References.Item(referenceable).Add(New IPSmartVueBindingInfoReferenceInfo(referenceable, bindingInfo.GetResourceFromObjectIdentifier(analyzer.Project.ResourceManager), bindingInfo, sceneConfiguration))
                        Next

                        ' resultInfos is reused across calls to IsResourceReferenced, so it is
                        ' emptied after each batch is recorded to avoid adding the same binding
                        ' twice.
                        resultInfos.Clear()
                        found = True
                    End If

                    For Each resource In objects
                        ' After the first hit, the remaining modules are searched only for a
                        ' global query; otherwise the result stops at the first referencing
                        ' resource.
                        If Not found OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global Then
                            If Me.IsResourceReferenced(analyzer.Project, ownedResources, resource.RegisterBindings, resultInfos) Then
                                For Each bindingInfo In resultInfos
                                    result.References.Item(referenceable).Add(New IPSmartVueBindingInfoReferenceInfo(referenceable, bindingInfo.GetResourceFromObjectIdentifier(analyzer.Project.ResourceManager), bindingInfo, resource))
                                Next

                                resultInfos.Clear()
                                found = True
                            End If
                        End If
                    Next
                End If
            End If

            Return found
        End Function

        ''' <summary>
        ''' Appends every binding in items whose object identifier resolves to a ResourceUsageInfo
        ''' contained in resources, and reports whether any was appended. Bindings that resolve to
        ''' other types or to Nothing are skipped.
        ''' </summary>
        Private Function IsResourceReferenced(project As Project, resources As List(Of ResourceUsageInfo), items As List(Of SmartVueBindingInfo), ByRef resultInfos As List(Of SmartVueBindingInfo)) As Boolean
            Dim found As Boolean = False

            For Each Info As SmartVueBindingInfo In items
                Dim objectResource = Info.GetResourceFromObjectIdentifier(project.ResourceManager)

                If TypeOf objectResource Is ResourceUsageInfo AndAlso resources.Contains(DirectCast(objectResource, ResourceUsageInfo)) Then
                    resultInfos.Add(Info)
                    found = True
                End If
            Next

            Return found
        End Function
    End Class

    Public Class IPSmartVueBindingInfoReferenceInfo
        Inherits ExplicitReferenceInfo

        ''' <summary>
        ''' The binding is passed to the base as the source and its resolved object resource as the
        ''' target. infoOwner is the scene configuration or module holding the binding.
        ''' </summary>
        Public Sub New(referenceable As IReferenceable, owner As BacnetIPObjectResource, info As SmartVueBindingInfo, infoOwner As AdvancedConfigurableResource)
            MyBase.New(referenceable, info, owner)
            Me.m_InfoOwner = infoOwner
        End Sub

        Private m_InfoOwner As AdvancedConfigurableResource

        Public ReadOnly Property SmartVueBindingInfo As SmartVueBindingInfo
            Get
                Return DirectCast(Me.From.Owner, SmartVueBindingInfo)
            End Get
        End Property

        Public ReadOnly Property ObjectResource As BacnetIPObjectResource
            Get
                Return DirectCast(Me.To, BacnetIPObjectResource)
            End Get
        End Property

        Protected Overrides Sub Update()
            ' Keeps the binding's object type and sets the instance to the resource index plus
            ' one, so a resource at index 4 becomes instance 5; the identifier is then saved.
            SmartVueBindingInfo.NumericObjectIdentifier.FastSetValue(New ObjectIdentifier(SmartVueBindingInfo.ObjectIdentifier.ObjectType, ObjectResource.Index + 1).ToUInt32())
            SmartVueBindingInfo.NumericObjectIdentifier.Save()
        End Sub

        ''' <summary>
        ''' Saves the resource that owns the binding once the identifier has been updated.
        ''' </summary>
        Protected Overrides Sub PostUpdate()
            Me.m_InfoOwner.Save()
        End Sub

        Protected Overrides Function NeedPostUpdate() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Keyed by the owning resource, so references whose bindings share a scene configuration
        ''' or module share the same post-update key.
        ''' </summary>
        Protected Overrides Function GetPostUpdateKey() As Object
            Return Me.m_InfoOwner
        End Function
    End Class
End Namespace
