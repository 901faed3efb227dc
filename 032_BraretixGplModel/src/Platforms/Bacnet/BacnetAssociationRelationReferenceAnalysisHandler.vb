' Looks up references for a BACnet resource according to its concrete type and records each one
' under that resource in result.References. It returns True when at least one reference was
' recorded. Select Case True runs only the first case whose condition holds. An actuator position
' is linked to any actuator command at either end of its relations. A floating-signal hardware
' output is paired with floating outputs that name its index, and a floating output pairs with
' itself. Listed block types are handed to a helper with the type list.
Namespace Platforms.Bacnet
    Partial Public Class BacnetAssociationRelationReferenceAnalysisHandler
        Inherits ObjectReferenceAnalysisHandler

        Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean
            Dim found As Boolean = False

            ' The exact runtime types for the last case; Contains compares Type objects, so
            ' subclasses of these types do not match.
            Dim blockTypes As New List(Of Type)({GetType(Configuration.Bacnet.BacnetLcdScreenCustomizableResource), _
                                                 GetType(Configuration.Bacnet.BacnetMultiSensorTemperatureObjectResource), _
                                                 GetType(Configuration.Bacnet.BacnetMultiSensorRemoteTemperatureObjectResource), _
                                                 GetType(Configuration.Bacnet.BacnetMultiSensorIlluminanceObjectResource), _
                                                 GetType(Configuration.Bacnet.SmartVueResource)})

            Select Case True
                Case TypeOf referenceable Is Configuration.Bacnet.BacnetVavActuatorPositionResource
                    Dim relations As List(Of Configuration.ResourceRelationship) = CType(referenceable, Configuration.Bacnet.BacnetVavActuatorPositionResource).GetAllRelations()

                    For Each relation As Configuration.ResourceRelationship In relations
                        ' Unless every reference is requested, one recorded relation answers the
                        ' query, so the scan stops at the first hit.
                        If found AndAlso result.Query.Options.Scope <> ReferenceAnalysisScope.AllRefs Then
                            Exit For
                        End If

                        ' The From end is checked first, so a relation with a command resource at
                        ' both ends records only its From end.
                        If TypeOf relation.FromResource Is Configuration.Bacnet.BacnetVavActuatorCommandResource Then
                            result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, relation.FromResource))
                            found = True
                        ElseIf TypeOf relation.ToResource Is Configuration.Bacnet.BacnetVavActuatorCommandResource Then
                            result.References(referenceable).Add(New ResourceRelationReferenceInfo(referenceable, relation.ToResource))
                            found = True
                        End If
                    Next relation
                Case TypeOf referenceable Is Configuration.Bacnet.BacnetHardwareOutputResource
                    ' Only outputs configured with the floating signal type can belong to a
                    ' floating open/close pair; other signal types fall through and return False.
                    If CType(referenceable, Configuration.Bacnet.BacnetHardwareOutputResource).SignalType.Value = Configuration.Bacnet.OutputSignalType.Floating Then
                        Dim floatingOutputs As List(Of Configuration.ResourceUsageInfo) = CType(referenceable, Configuration.Bacnet.BacnetHardwareOutputResource).ResourceManager.GetResources(GetType(Configuration.Bacnet.BacnetFloatingOutputResource), True)

                        For Each floatingOutput As Configuration.Bacnet.BacnetFloatingOutputResource In floatingOutputs
                            Dim index As Integer = CType(referenceable, Configuration.Bacnet.BacnetHardwareOutputResource).Index

                            ' An output matches when its index equals either side of the pair,
                            ' e.g. output index 3 with OpenOutput 3 and CloseOutput 4 matches on
                            ' the open side.
                            If index = CInt(floatingOutput.OpenOutput.Value) OrElse index = CInt(floatingOutput.CloseOutput.Value) Then
                                result.References(referenceable).Add(New BacnetFloatingPairReferenceInfo(referenceable, floatingOutput))
                                found = True
                            End If
                        Next floatingOutput
                    End If
                Case TypeOf referenceable Is Configuration.Bacnet.BacnetFloatingOutputResource
                    ' A floating output is recorded against itself; the reference info's
                    ' constructor resolves which hardware outputs it currently uses.
                    result.References(referenceable).Add(New BacnetFloatingPairReferenceInfo(referenceable, CType(referenceable, Configuration.Bacnet.BacnetFloatingOutputResource)))
                    found = True
                ' Reached only when none of the TypeOf checks above matched, because cases are
                ' tested in order.
                Case blockTypes.Contains(referenceable.GetType())
                    'Deal with the eventual exisiting association relation structure where 
                    '@LCD\Screen relation is on @LCD\Screen\Line\1 whereas temperature is on @SmartVue-1\Sensor_0\Temperature 
                    found = Me.IsResourceReferencedOnBlockAssociationRelationIncluded(analyzer, referenceable, result, blockTypes)
            End Select

            Return found
        End Function
    End Class
End Namespace
