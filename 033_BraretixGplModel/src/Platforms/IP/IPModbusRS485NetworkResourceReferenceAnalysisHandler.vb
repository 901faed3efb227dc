' Reports which Modbus device resources are attached to a Modbus RS485 network and adds a binding
' reference for each one; outside the global scope, only the first attached device is recorded.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
Public Class IPModbusRS485NetworkResourceReferenceAnalysisHandler : Inherits ObjectReferenceAnalysisHandler
  Public Overrides Function AnalyzeReferences(analyzer As Model.ReferenceAnalyzer,
                                              referenceable As Model.IReferenceable,
                                              result As Model.ReferenceAnalysisResult) As Boolean
    Dim hasReference As Boolean = False


    If (TypeOf referenceable Is IPModbusRS485NetworkResource) Then
      Dim network = CType(referenceable, IPModbusRS485NetworkResource)
      For Each resource In network.ResourceManager.GetResources(Of IPModbusDeviceResource)(True)

        If (Not hasReference OrElse result.Query.Options.Scope = ReferenceAnalysisScope.Global) Then

          ' AttachedNetwork is compared with the network's Index plus one, so a network with Index
          ' 0 matches devices whose AttachedNetwork is 1.
          If (resource.AttachedNetwork.Value = network.Index + 1) Then
            result.References(referenceable).Add(New IPModbusNetworkResourceBindingInfoReferenceInfo(referenceable, network, resource))
            hasReference = True
          End If

        End If

      Next
    End If

    Return hasReference
  End Function
End Class
End Namespace
