Imports Braretix.Network.Data.Bacnet

Namespace Shapes.Blocks.IP

  Partial Public Class BacnetIPNetworkValue

    ''' <summary>
    ''' The object types a network value can target on a remote device: the input, output and value
    ''' objects whose present value it reads or writes.
    ''' </summary>
    Public Shared Function GetSupportedObjectTypes() As IReadOnlyCollection(Of ObjectType)
      Return {ObjectType.AnalogInput, ObjectType.AnalogOutput, ObjectType.AnalogValue,
              ObjectType.BinaryInput, ObjectType.BinaryOutput, ObjectType.BinaryValue,
              ObjectType.MultiStateInput, ObjectType.MultiStateOutput, ObjectType.MultiStateValue}
    End Function

  End Class

End Namespace
