' Takes a snapshot of a SmartSenseModule's dynamic input ports, dynamic output ports and its
' port-to-binding map when constructed, and exposes them through read-only properties.
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Shapes.IP

Namespace Shapes.Blocks.IP.SmartSense

    Public Class SmartSenseModuleDynamicPortsState

        Public ReadOnly Property DynamicInputPorts As PortCollection = New PortCollection()

        Public ReadOnly Property DynamicOutputPorts As PortCollection = New PortCollection()

        Public ReadOnly Property DynamicPortBindings As Dictionary(Of Port, SmartSenseModuleDynamicPortBindingInfo) = New Dictionary(Of Port, SmartSenseModuleDynamicPortBindingInfo)

        Public Sub New(ByVal block As SmartSenseModule)

            ' Stores the block's dynamic ports
            DynamicInputPorts.AddRange(block.GetDynamicInputPorts())
            DynamicOutputPorts.AddRange(block.GetDynamicOutputPorts())

            ' Stores the block's binds
            _DynamicPortBindings = New Dictionary(Of Port, SmartSenseModuleDynamicPortBindingInfo)(block.DynamicPortBindings)

        End Sub

    End Class

End Namespace
