Imports System.Runtime.Serialization
Imports System.ComponentModel

Namespace Configuration
  ''' <summary>
  ''' Represents a scan time regulator used to regulate the cycle refresh rate of
  ''' a specified VPL module/FB.
  ''' </summary>
  <Serializable(), Description("Scan Time"), LegacyTypeSupported(ResourceType.CodeScanTime), DefaultResourceMode(ResourceMode.SingleIndexAndResource), FixedResourceQuantity(1)> _
  Public Class CodeScanTimeResource
    Inherits ResourceUsageInfo

    ''' <summary>
    ''' Single index and a fixed quantity of one. Unlike the other built-ins, it has no
    ''' PlatformResource or statistics attribute.
    ''' </summary>
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Deserialization constructor; it forwards the stored data to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class
End Namespace
