' Holds the reference records for SmartVue register bindings and floating output pairs, and the
' handler that finds SmartVue bindings. The handler collects the referenceable's owned BACnet
' objects and scans every SmartVue module's configuration bindings and module bindings. It keeps
' the bindings whose object identifier resolves to one of those objects and records one reference
' per binding. When references are applied, the SmartVue record rewrites the binding's identifier
' from the current object index and defers saving the module to a post-update step. The floating
' pair record writes the current hardware output indexes back onto the floating output and moves
' relation ownership to it.
Namespace Platforms.Bacnet
    Public Class BacnetSmartVueBindingInfoReferenceInfo
        Inherits ExplicitReferenceInfo

        ''' <summary>
        ''' The module that owns the binding. It is saved in PostUpdate and returned as the
        ''' post-update key.
        ''' </summary>
        Private m_InfoOwner As Configuration.AdvancedConfigurableResource

        Public ReadOnly Property SmartVueBindingInfo() As Configuration.Bacnet.SmartVueBindingInfo
            Get
                Return Me.From.Owner
            End Get
        End Property

        Public ReadOnly Property ObjectResource() As Configuration.Bacnet.BacnetObjectResource
            Get
                ' The BACnet object passed as the owner argument becomes the To side of the base
                ' reference.
                Return Me.To
            End Get
        End Property

        Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As Configuration.Bacnet.BacnetObjectResource, ByVal info As Configuration.Bacnet.SmartVueBindingInfo, ByVal infoOwner As Configuration.AdvancedConfigurableResource)
            ' The binding info goes in the From position and the BACnet object in the To position.
            MyBase.New(referenceable, info, owner)
            Me.m_InfoOwner = infoOwner
        End Sub

        Protected Overrides Sub Update()
            ' Keeps the binding's object type and replaces its instance with the object's index
            ' plus one, e.g. index 4 gives instance 5.
            Me.SmartVueBindingInfo.NumericObjectIdentifier.FastSetValue(New Network.Data.Bacnet.ObjectIdentifier(Me.SmartVueBindingInfo.ObjectIdentifier.ObjectType, Me.ObjectResource.Index + 1).ToUInt32())
            ' Only the identifier property is saved here; the owning module is saved later in
            ' PostUpdate.
            Me.SmartVueBindingInfo.NumericObjectIdentifier.Save()
        End Sub

        Protected Overrides Sub PostUpdate()
            Me.m_InfoOwner.Save()
        End Sub

        ''' <summary>
        ''' A post-update is always requested so that the owning module gets saved.
        ''' </summary>
        Protected Overrides Function NeedPostUpdate() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Every record built from the same module returns the same key.
        ''' </summary>
        Protected Overrides Function GetPostUpdateKey() As Object
            Return Me.m_InfoOwner
        End Function
    End Class

    Public Class BacnetFloatingPairReferenceInfo
        Inherits ExplicitReferenceInfo

        ''' <summary>
        ''' These stay Nothing when the floating output's index is negative or no hardware output
        ''' uses it, and Update then skips that side.
        ''' </summary>
        Private m_OpenOutput As Configuration.Bacnet.BacnetHardwareOutputResource
        Private m_CloseOutput As Configuration.Bacnet.BacnetHardwareOutputResource

        Public ReadOnly Property OpenOutput() As Configuration.Bacnet.BacnetHardwareOutputResource
            Get
                Return Me.m_OpenOutput
            End Get
        End Property

        Public ReadOnly Property CloseOutput() As Configuration.Bacnet.BacnetHardwareOutputResource
            Get
                Return Me.m_CloseOutput
            End Get
        End Property

        Public ReadOnly Property FloatingOutputResource() As Configuration.Bacnet.BacnetFloatingOutputResource
            Get
                Return Me.To
            End Get
        End Property

        Public Sub New(ByVal referenceable As IReferenceable, ByVal floatingOutput As Configuration.Bacnet.BacnetFloatingOutputResource)
            ' The referenceable fills both the referenceable and From positions, and the floating
            ' output becomes the To side.
            MyBase.New(referenceable, referenceable, floatingOutput)

            ' A hardware output is looked up only for a non-negative index that is actually in
            ' use.
            If floatingOutput.OpenOutput.Value >= 0 AndAlso floatingOutput.ResourceManager.IsResourceIndexUsed(GetType(Configuration.Bacnet.BacnetHardwareOutputResource), CInt(floatingOutput.OpenOutput.Value), True) Then
                Me.m_OpenOutput = floatingOutput.ResourceManager.GetResourceInfo(GetType(Configuration.Bacnet.BacnetHardwareOutputResource), CInt(floatingOutput.OpenOutput.Value), True)
            End If

            If floatingOutput.CloseOutput.Value >= 0 AndAlso floatingOutput.ResourceManager.IsResourceIndexUsed(GetType(Configuration.Bacnet.BacnetHardwareOutputResource), CInt(floatingOutput.CloseOutput.Value), True) Then
                Me.m_CloseOutput = floatingOutput.ResourceManager.GetResourceInfo(GetType(Configuration.Bacnet.BacnetHardwareOutputResource), CInt(floatingOutput.CloseOutput.Value), True)
            End If
        End Sub

        ''' <summary>
        ''' Copies the resolved hardware outputs' current indexes back onto the floating output and
        ''' realigns relation ownership.
        ''' </summary>
        Protected Overrides Sub Update()
            If Not Me.OpenOutput Is Nothing Then
                ' The output source is derived from the open output alone; the close output never
                ' changes it.
                Dim moduleNumber As Integer = Me.FloatingOutputResource.GetIOModuleNumber(Me.OpenOutput.Index)

                If moduleNumber <> Me.FloatingOutputResource.OutputSource.Value Then
                    Me.FloatingOutputResource.OutputSource.Value = moduleNumber
                End If
            End If

            ' The index is written and saved only when it differs from the stored value.
            If Not Me.OpenOutput Is Nothing AndAlso Me.FloatingOutputResource.OpenOutput.Value <> Me.OpenOutput.Index Then
                Me.FloatingOutputResource.OpenOutput.FastSetValue(Me.OpenOutput.Index)
                Me.FloatingOutputResource.OpenOutput.Save()

                ' The ResourceManager needs to update the relationship type.
                Dim relations As List(Of Configuration.ResourceRelationship) = Me.OpenOutput.GetRelationsAsTarget(GetType(Configuration.Bacnet.BacnetFloatingOutputResource))
                ' Only the first relation targeting this output from a floating output is
                ' examined. When that relation comes from a different floating output, ownership
                ' moves to this one with the same relation type.
                If relations.Count > 0 AndAlso relations(0).FromResource IsNot Me.FloatingOutputResource Then
                    Me.FloatingOutputResource.ResourceManager.OnChangeRelationOwnership(Me.OpenOutput, relations(0).FromResource, Me.FloatingOutputResource, relations(0).Type)
                End If
            End If

            ' Mirrors the open side for the close output. It does not update the output source.
            If Not Me.CloseOutput Is Nothing AndAlso Me.FloatingOutputResource.CloseOutput.Value <> Me.CloseOutput.Index Then
                Me.FloatingOutputResource.CloseOutput.FastSetValue(Me.CloseOutput.Index)
                Me.FloatingOutputResource.CloseOutput.Save()

                ' The ResourceManager needs to update the relationship type.
                Dim relations As List(Of Configuration.ResourceRelationship) = Me.CloseOutput.GetRelationsAsTarget(GetType(Configuration.Bacnet.BacnetFloatingOutputResource))
                If relations.Count > 0 AndAlso relations(0).FromResource IsNot Me.FloatingOutputResource Then
                    Me.FloatingOutputResource.ResourceManager.OnChangeRelationOwnership(Me.CloseOutput, relations(0).FromResource, Me.FloatingOutputResource, relations(0).Type)
                End If
            End If

            ' The whole resource is saved after the per-property saves.
            Me.FloatingOutputResource.Save()
        End Sub

        ''' <summary>
        ''' Describes the reference by the display name of the floating output's runtime type.
        ''' </summary>
        Public Overrides Function GetReferenceableDescription() As String
            Return Configuration.ResourceManager.GetResourceDisplayName(Me.FloatingOutputResource.GetType())
        End Function

        ''' <summary>
        ''' The reference type is always described by the hardware output display name.
        ''' </summary>
        Public Overrides Function GetReferenceTypeDescription() As String
            Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.Bacnet.BacnetHardwareOutputResource))
        End Function
    End Class

    Public Class BacnetSmartVueReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

        ''' <summary>
        ''' Keeps the items whose object identifier resolves to a resource in the given list. Items
        ''' that resolve to Nothing, or to an object not in the list, are dropped.
        ''' </summary>
        Private Function GetBindingInfos(ByVal analyzer As ReferenceAnalyzer, ByVal resources As List(Of Configuration.Bacnet.BacnetObjectResource), ByVal items As List(Of Configuration.Bacnet.SmartVueBindingInfo)) As List(Of Configuration.Bacnet.SmartVueBindingInfo)
            Dim bindingInfos As New List(Of Configuration.Bacnet.SmartVueBindingInfo)

            For Each item As Configuration.Bacnet.SmartVueBindingInfo In items
                Dim bacnetResource As Configuration.Bacnet.BacnetObjectResource = item.GetResourceFromObjectIdentifier(analyzer.Project.ResourceManager)
                If Not bacnetResource Is Nothing AndAlso resources.Contains(bacnetResource) Then
                    bindingInfos.Add(item)
                End If
            Next item

            Return bindingInfos
        End Function

        Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
            Dim found As Boolean = False

            Dim bindingInfo As Configuration.Bacnet.SmartVueBindingInfo = Nothing
            Dim bindingInfos As New List(Of Configuration.Bacnet.SmartVueBindingInfo)

            Dim ownedResources As List(Of Configuration.Bacnet.BacnetObjectResource) = Me.GetOwnershipRelationChildrenResources(Of Configuration.Bacnet.BacnetObjectResource)(referenceable)
            ' Without owned BACnet objects no binding can point at the referenceable, so the
            ' module scan is skipped.
            If ownedResources.Count > 0 Then
                Dim smartVueModules As List(Of Configuration.Bacnet.BacnetSmartVueModuleResource) = analyzer.Project.ResourceManager.GetResources(Of Configuration.Bacnet.BacnetSmartVueModuleResource)(True)
                For Each smartVueModule As Configuration.Bacnet.BacnetSmartVueModuleResource In smartVueModules
                    ' The check runs only at the start of each module, so every match inside the
                    ' module that found the first hit is still recorded.
                    If found AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then
                        Exit For
                    End If

                    ' Bindings from the module's configuration and from the module itself are both
                    ' collected. A binding present in both lists is recorded twice.
                    bindingInfos.AddRange(GetBindingInfos(analyzer, ownedResources, smartVueModule.Config.RegisterBindings))
                    bindingInfos.AddRange(GetBindingInfos(analyzer, ownedResources, smartVueModule.RegisterBindings))

                    If bindingInfos.Count > 0 Then
                        For Each bindingInfo In bindingInfos
                            ' The identifier is resolved again to get the BACnet object for the To
                            ' side. The module is passed as the owner that PostUpdate saves.
                            result.References(referenceable).Add(New BacnetSmartVueBindingInfoReferenceInfo(referenceable, bindingInfo.GetResourceFromObjectIdentifier(analyzer.Project.ResourceManager), bindingInfo, smartVueModule))
                        Next bindingInfo

                        ' Clearing here gives each module an empty list to start from; the
                        ' references already added are kept in result.
                        bindingInfos.Clear()

                        found = True
                    End If
                Next smartVueModule
            End If

            Return found
        End Function
    End Class

End Namespace
