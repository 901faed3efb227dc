' Finds SmartVue module register bindings that point at resources owned by a referenceable and
' records one reference per matching binding. AnalyzeReferences gathers the children of the
' referenceable's ownership relations, then scans each SmartVue module's config bindings and its
' own bindings through GetBindingInfos. Each match becomes a
' ShortStackSmartVueBindingInfoReferenceInfo, which on update writes the resource's index into the
' binding and afterwards saves the module that holds it.
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Platforms.ShortStack
    Public Class ShortStackSmartVueReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

#Region "Methods - Private"
        ''' <summary>
        ''' Each binding is resolved through the project's resource manager and kept only when the
        ''' resolved resource is a ResourceUsageInfo in the given list; one that resolves to Nothing
        ''' fails the TypeOf test and is dropped.
        ''' </summary>
        Private Function GetBindingInfos(ByVal project As Project, ByVal resources As List(Of ResourceUsageInfo), ByVal items As List(Of SmartVueBindingInfo)) As List(Of SmartVueBindingInfo)
            ' Add reference if found
            Dim referencedItems As List(Of SmartVueBindingInfo) = New List(Of SmartVueBindingInfo)

            For Each item As SmartVueBindingInfo In items
                Dim resource As ShortStackResource = item.GetResourceFromObjectIdentifier(project.ResourceManager)

                If TypeOf (resource) Is ResourceUsageInfo AndAlso resources.Contains(DirectCast(resource, ResourceUsageInfo)) Then
                    referencedItems.Add(item)
                End If
            Next

            Return referencedItems
        End Function

        Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
            Dim isReferencedFound As Boolean = False
            Dim bindingInfo As SmartVueBindingInfo = Nothing
            Dim smartVueBindingInfos As List(Of SmartVueBindingInfo) = New List(Of SmartVueBindingInfo)
            Dim allSourceResources As List(Of ResourceUsageInfo) = Me.GetOwnershipRelationChildrenResources(Of ResourceUsageInfo)(referenceable)
            Dim allDestResources As List(Of ShortStackSmartVueModuleResource)

            ' With no owned resources no module is scanned and the method returns False.
            If allSourceResources.Count > 0 Then
                allDestResources = analyzer.Project.ResourceManager.GetResources(Of ShortStackSmartVueModuleResource)(True)

                For Each smartVue In allDestResources
                    ' Unless the scope is AllRefs, stops after the first module that produced
                    ' references; every matching binding of that module is still recorded.
                    If isReferencedFound = True AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then
                        Exit For
                    End If

                    ' Create reference for each binding that found
                    smartVueBindingInfos.AddRange(GetBindingInfos(analyzer.Project, allSourceResources, smartVue.Config.RegisterBindings))
                    smartVueBindingInfos.AddRange(GetBindingInfos(analyzer.Project, allSourceResources, smartVue.RegisterBindings))

                    If smartVueBindingInfos.Count > 0 Then
                        For Each bindingInfo In smartVueBindingInfos
                            ' Each binding is resolved again here to get the resource stored as
                            ' the reference target.
                            result.References(referenceable).Add(New ShortStackSmartVueBindingInfoReferenceInfo(referenceable, bindingInfo.GetResourceFromObjectIdentifier(analyzer.Project.ResourceManager), bindingInfo, smartVue))
                        Next

                        ' Cleared after each module so its bindings are not added again with the
                        ' next module's.
                        smartVueBindingInfos.Clear()
                        isReferencedFound = True
                    End If
                Next
            End If

            Return isReferencedFound
        End Function
#End Region

    End Class

    Public Class ShortStackSmartVueBindingInfoReferenceInfo
        Inherits ExplicitReferenceInfo

#Region "Fields"
        Private m_InfoOwner As AdvancedConfigurableResource

#End Region

#Region "Properties"
        Public ReadOnly Property SmartVueBindingInfo() As SmartVueBindingInfo
            Get
                Return DirectCast(MyBase.From.Owner, SmartVueBindingInfo)
            End Get
        End Property

        Public ReadOnly Property Resource() As ResourceUsageInfo
            Get
                Return DirectCast(MyBase.[To], ResourceUsageInfo)
            End Get
        End Property
#End Region

#Region "Constructors"

        ''' <summary>
        ''' infoOwner is kept only for the post-update save and key.
        ''' </summary>
        Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As ResourceUsageInfo, ByVal info As SmartVueBindingInfo, ByVal infoOwner As AdvancedConfigurableResource)
            MyBase.New(referenceable, info, owner)
            m_InfoOwner = infoOwner
        End Sub
#End Region

#Region "Operations"

        Protected Overrides Sub Update()
            Dim info As SmartVueBindingInfo = SmartVueBindingInfo

            ' The binding is pointed at the resource's current index, then both its identifier and
            ' its register are saved.
            info.ResourceIdentifier.FastSetValue(Me.Resource.Index)
            info.ResourceIdentifier.Save()
            info.Register.Save()
        End Sub

        Protected Overrides Sub PostUpdate()
            m_InfoOwner.Save()
        End Sub

        ''' <summary>
        ''' Always True, so every update of this reference is followed by PostUpdate.
        ''' </summary>
        Protected Overrides Function NeedPostUpdate() As Boolean
            Return True
        End Function

        Protected Overrides Function GetPostUpdateKey() As Object
            ' The key is the module holding the binding, the same object PostUpdate saves.
            Return m_InfoOwner
        End Function
#End Region
    End Class
End Namespace
