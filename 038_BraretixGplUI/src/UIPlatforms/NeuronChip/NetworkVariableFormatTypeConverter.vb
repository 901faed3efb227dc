Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data.Lon.Drf

Namespace UIPlatforms.NeuronChip
''' <summary>
''' Property grid converter that lists, by name, the formats of the network variable type behind
''' the selected NeuronChip network variable block. Only listed formats are accepted.
''' </summary>
Public Class NetworkVariableFormatTypeConverter
    Inherits TypeConverter

    Private m_Platform As Platform

    Public Sub New(ByVal platform As Platform)
        m_Platform = platform
    End Sub

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        Dim obj As Object = context.Instance
        ' When several blocks are selected, the first block's variable type defines the list.
        If TypeOf obj Is Array Then
            obj = DirectCast(obj, Array).GetValue(0)
        End If

        Dim formats As New List(Of String)
        Dim resource As INetworkVariableChangeableType = TryCast(DirectCast(obj, ILimitedResource).IndexProperty.Resource, INetworkVariableChangeableType)
        If resource IsNot Nothing AndAlso resource.NvType IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, RootFormatConversionInfo) In resource.NvType.FormatConverter.Formats
                formats.Add(kvp.Value.FormatName)
            Next
        End If
        Return New StandardValuesCollection(formats)
    End Function

End Class
End Namespace
