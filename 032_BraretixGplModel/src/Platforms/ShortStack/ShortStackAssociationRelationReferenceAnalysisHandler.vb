' Finds what a ShortStack resource is associated with and records each link in the analysis
' result, choosing a branch by the resource's kind. A VAV actuator position resource links to the
' actuator command resource at either end of its relations. A floating-signal hardware output
' links to each floating output that uses its index as open or close output, and a floating output
' links to itself. A fixed list of other types goes to
' IsResourceReferencedOnBlockAssociationRelationIncluded. ShortStackFloatingPairReferenceInfo
' holds the open and close hardware outputs of a floating output and, on update, writes their
' indexes back, moves relation ownership onto it and saves it.
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Platforms.ShortStack
	Public Class ShortStackAssociationRelationReferenceAnalysisHandler
		Inherits ObjectReferenceAnalysisHandler

		Public Overrides Function AnalyzeReferences(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult) As Boolean
			Dim isReferencedFound As Boolean = False

			' Matched by exact type through Contains on GetType, so a subclass of one of these
			' types is not a valid target.
			Dim validTargets As List(Of Type) = New List(Of Type)(New Type() {GetType(ShortStackLcdScreenCustomizableResource), GetType(ShortStackWirelessInputCommonResource), GetType(ShortStackNetworkVariableStatusResource), GetType(ShortStackHardwareInputCommonResource), GetType(SmartVueResource), GetType(ShortStackHardwareOutputCommonResource), GetType(ShortStackNumericValueCommonResource), GetType(ShortStackEnumValueCommonResource), GetType(ShortStackBooleanValueCommonResource)})

			' Only the first Case whose condition is True runs, so a resource meeting several
			' conditions takes only the earliest branch.
			Select Case True
				Case TypeOf referenceable Is ShortStackVavActuatorPositionResource
					Dim vavActuatorPositionRelations As List(Of ResourceRelationship) = DirectCast(referenceable, ShortStackVavActuatorPositionResource).GetAllRelations()
					For Each relation In vavActuatorPositionRelations
                        ' Checked at the top of each pass, so unless the scope is AllRefs the loop
                        ' stops right after the first recorded reference.
                        If isReferencedFound AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then Exit For

                        ' Each relation yields at most one reference: the From end is tried first
                        ' and the To end only if From is not a command resource.
                        If TypeOf relation.FromResource Is ShortStackVavActuatorCommandResource Then
							result.References(referenceable).Add(New Gpl.Model.ResourceRelationReferenceInfo(referenceable, relation.FromResource))
							isReferencedFound = True
							Continue For
						ElseIf TypeOf relation.ToResource Is ShortStackVavActuatorCommandResource Then
							result.References(referenceable).Add(New Gpl.Model.ResourceRelationReferenceInfo(referenceable, relation.ToResource))
							isReferencedFound = True
							Continue For
						End If
					Next
				Case TypeOf referenceable Is ShortStackHardwareOutputResource
                    'if the output has a floating signal type, it can be associated with others to form a ShortStackFloatingOutputResource
                    If DirectCast(referenceable, ShortStackHardwareOutputResource).SignalType.Value = OutputSignalType.Floating Then
                        ' Every floating output known to the same resource manager is scanned, not
                        ' only those already tied to this output.
                        Dim floatingOutputs As List(Of ResourceUsageInfo) = DirectCast(referenceable, ShortStackHardwareOutputResource).ResourceManager.GetResources(GetType(ShortStackFloatingOutputResource), True)
                        For Each floatingOutput In floatingOutputs
                            ' use select case true instead of if referenceable.IsIndexUsed...
                            ' as the indexUsed could belong to the referenceable if the referenceable is a floating output with same used index
                            Select Case DirectCast(referenceable, ShortStackHardwareOutputResource).Index
                                ' Cases are tested in order, so one floating output adds at most
                                ' one reference. Example: output index 3 with open 3 and close 5
                                ' matches the first Case; index 5 matches the second; index 4 adds
                                ' nothing.
                                Case CInt(DirectCast(floatingOutput, ShortStackFloatingOutputResource).OpenOutput.Value)
                                    result.References(referenceable).Add(New ShortStackFloatingPairReferenceInfo(referenceable, DirectCast(floatingOutput, ShortStackFloatingOutputResource)))
                                    isReferencedFound = True
                                Case CInt(DirectCast(floatingOutput, ShortStackFloatingOutputResource).CloseOutput.Value)
                                    result.References(referenceable).Add(New ShortStackFloatingPairReferenceInfo(referenceable, DirectCast(floatingOutput, ShortStackFloatingOutputResource)))
                                    isReferencedFound = True
                            End Select
                        Next
                    End If
                Case TypeOf referenceable Is ShortStackFloatingOutputResource
                    'if the targeted referencable is the floating output itself, jump to that floating output
                    result.References(referenceable).Add(New ShortStackFloatingPairReferenceInfo(referenceable, DirectCast(referenceable, ShortStackFloatingOutputResource)))
                    ' The reference info's constructor looks up the hardware outputs from the
                    ' floating output's own indexes.
                    isReferencedFound = True
                ' Reached only when none of the earlier branches applied to the resource.
                Case validTargets.Contains(referenceable.GetType)
                    isReferencedFound = IsResourceReferencedOnBlockAssociationRelationIncluded(analyzer, referenceable, result, validTargets)
            End Select

            ' False when nothing matched, including a hardware output whose signal type is not
            ' floating.
            Return isReferencedFound
        End Function
    End Class

    ''' <summary>
    ''' Links a hardware output to a floating output; the floating output is passed as the target,
    ''' which FloatingOutputResource reads back from To.
    ''' </summary>
    Public Class ShortStackFloatingPairReferenceInfo
        Inherits ExplicitReferenceInfo

        Private m_OpenOutput As ShortStackHardwareOutputResource
        Public ReadOnly Property OpenOutput As ShortStackHardwareOutputResource
            Get
                Return m_OpenOutput
            End Get
        End Property

        Private m_CloseOutput As ShortStackHardwareOutputResource
        Public ReadOnly Property CloseOutput As ShortStackHardwareOutputResource
            Get
                Return m_CloseOutput
            End Get
        End Property

        Public ReadOnly Property FloatingOutputResource As ShortStackFloatingOutputResource
            Get
                Return DirectCast(Me.To, ShortStackFloatingOutputResource)
            End Get
        End Property

        Public Sub New(referenceable As IReferenceable, floatingOutput As ShortStackFloatingOutputResource)
            MyBase.New(referenceable, referenceable, floatingOutput)

            ' A negative index counts as unset; each side stays Nothing unless its index is
            ' non-negative and used by a hardware output, and Update then skips that side.
            If floatingOutput.OpenOutput.Value >= 0 AndAlso floatingOutput.ResourceManager.IsResourceIndexUsed(GetType(ShortStackHardwareOutputResource), CInt(floatingOutput.OpenOutput.Value), True) Then
                m_OpenOutput = DirectCast(floatingOutput.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource), CInt(floatingOutput.OpenOutput.Value), True), ShortStackHardwareOutputResource)
            End If
            If floatingOutput.CloseOutput.Value >= 0 AndAlso floatingOutput.ResourceManager.IsResourceIndexUsed(GetType(ShortStackHardwareOutputResource), CInt(floatingOutput.CloseOutput.Value), True) Then
                m_CloseOutput = DirectCast(floatingOutput.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource), CInt(floatingOutput.CloseOutput.Value), True), ShortStackHardwareOutputResource)
            End If
        End Sub

        Protected Overrides Sub Update()
            'set the output source module number
            If Me.OpenOutput IsNot Nothing Then
                ' The output source module comes from the open output's index only; the close
                ' output does not affect it.
                Dim ioModuleNumber As Integer = Me.FloatingOutputResource.GetIOModuleNumber(Me.OpenOutput.Index)
                If ioModuleNumber <> Me.FloatingOutputResource.OutputSource.Value Then
                    Me.FloatingOutputResource.OutputSource.Value = ioModuleNumber
                End If
            End If
            Dim relations As List(Of ResourceRelationship)

            'set the open output to the floating output
            If Me.OpenOutput IsNot Nothing AndAlso Me.FloatingOutputResource.OpenOutput.Value <> Me.OpenOutput.Index Then
                ' Written only when the stored index differs from the current open output's index,
                ' then saved on its own.
                Me.FloatingOutputResource.OpenOutput.FastSetValue(Me.OpenOutput.Index)
                Me.FloatingOutputResource.OpenOutput.Save()
                ' Only the first relation in which the open output is a target of a floating
                ' output is checked; if another floating output owns it, ownership is moved to
                ' this one.
                relations = Me.OpenOutput.GetRelationsAsTarget(GetType(ShortStackFloatingOutputResource))
                If relations.Count > 0 AndAlso relations.Item(0).FromResource IsNot Me.FloatingOutputResource Then
                    Me.FloatingOutputResource.ResourceManager.OnChangeRelationOwnership(Me.OpenOutput, relations.Item(0).FromResource, Me.FloatingOutputResource, relations.Item(0).Type)
                End If
            End If

            'set the close output to the floating output
            If Me.CloseOutput IsNot Nothing AndAlso Me.FloatingOutputResource.CloseOutput.Value <> Me.CloseOutput.Index Then
                ' Same steps as for the open output: write and save the index, then take over
                ' ownership of the first relation if another floating output holds it.
                Me.FloatingOutputResource.CloseOutput.FastSetValue(Me.CloseOutput.Index)
                Me.FloatingOutputResource.CloseOutput.Save()
                relations = Me.CloseOutput.GetRelationsAsTarget(GetType(ShortStackFloatingOutputResource))
                If relations.Count > 0 AndAlso relations.Item(0).FromResource IsNot Me.FloatingOutputResource Then
                    Me.FloatingOutputResource.ResourceManager.OnChangeRelationOwnership(Me.CloseOutput, relations.Item(0).FromResource, Me.FloatingOutputResource, relations.Item(0).Type)
                End If
            End If

            ' Saved at the end whether or not any value changed above.
            Me.FloatingOutputResource.Save()
        End Sub

        Public Overrides Function GetReferenceableDescription() As String
            ' Described by the display name of the floating output's actual type, while the
            ' reference type is described as a hardware output.
            Return ResourceManager.GetResourceDisplayName(Me.FloatingOutputResource.GetType())
        End Function

        Public Overrides Function GetReferenceTypeDescription() As String
            Return ResourceManager.GetResourceDisplayName(GetType(ShortStackHardwareOutputResource))
        End Function
    End Class

End Namespace
