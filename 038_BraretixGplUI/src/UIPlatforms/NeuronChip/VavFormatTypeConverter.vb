' Builds the list of network variable format names offered for a VAV flow sensor, and for a
' selection of several sensors, in a property editor. The resource type passed to the constructor
' decides whether each sensor's flow index resource or its pressure index resource is read.
' GetStandardValues takes that resource's format converter entries, drops names listed as not
' supported, appends the extra names, and caches the result. A multi-sensor selection gets a list
' only when every sensor's resource has the same full type name.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports System.ComponentModel
Imports Braretix.Network.Data.Lon.Drf

Namespace UIPlatforms.NeuronChip
Public Class VavFormatTypeConverter
    Inherits NetworkVariableFormatTypeConverter

    Private m_Platform As Platform
    ''' <summary>
    ''' Holds the last list built with a context; a call without context returns it, so it stays
    ''' Nothing until a call with a context has run.
    ''' </summary>
    Private m_Values As StandardValuesCollection
    ''' <summary>
    ''' Read on every GetStandardValues call and appended after the converter's formats, so a name
    ''' already present there would appear twice.
    ''' </summary>
    Private m_ExtraTypesSupported As New List(Of String)
    Private m_TypesNotSupported As New List(Of String)
    ''' <summary>
    ''' Compared by Type identity in GetElementNvResource; only the two VAV resource types are
    ''' recognised.
    ''' </summary>
    Private m_resourcetype As Type

    Public Sub New(ByVal platform As Platform, resourcetype As Type)
        MyBase.New(platform)
        m_resourcetype = resourcetype
    End Sub

    Public Property TypesNotSuported As List(Of String)
        Get
            Return m_TypesNotSupported
        End Get
        Set(value As List(Of String))
            m_TypesNotSupported = value
        End Set
    End Property

    Public Property ExtraTypesSuported As List(Of String)
        Get
            Return m_ExtraTypesSupported
        End Get
        Set(value As List(Of String))
            m_ExtraTypesSupported = value
        End Set
    End Property

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        If context Is Nothing Then
            ' Without a context there is no instance to inspect, so the cached list is reused.
            GetStandardValues = m_Values
            Exit Function
        End If
        Dim NetworkVariableChangeableType As INetworkVariableChangeableType = Nothing
        Dim sensor As Braretix.Gpl.Model.Shapes.Blocks.FlowSensor
        ' A multi-selection arrives as an Array; once the type check passes, element zero stands
        ' in for all elements.
        If TypeOf context.Instance Is Array Then
            If Not IsArrayElementsHaveSameNvType(CType(context.Instance, Array)) Then
                ' Returning Nothing means no drop-down list is offered for a mixed selection.
                GetStandardValues = Nothing
                Exit Function
            Else
                sensor = CType(CType(context.Instance, Array).GetValue(0), Braretix.Gpl.Model.Shapes.Blocks.FlowSensor)
            End If
        Else
            sensor = CType(context.Instance, Braretix.Gpl.Model.Shapes.Blocks.FlowSensor)
        End If
        NetworkVariableChangeableType = GetElementNvResource(sensor)
        Dim nvTypes As New List(Of String)
        For Each kvp As KeyValuePair(Of String, RootFormatConversionInfo) In NetworkVariableChangeableType.NvType.FormatConverter.Formats

            Dim SupportedType As Boolean = True
            ' Matching ignores case, so an exclusion entry spelled in another case still removes
            ' the format.
            For i As Integer = 0 To m_TypesNotSupported.Count - 1
                If String.Equals(kvp.Value.FormatName, m_TypesNotSupported(i), System.StringComparison.InvariantCultureIgnoreCase) Then
                    SupportedType = False
                    Exit For
                End If
            Next
            If SupportedType Then
                nvTypes.Add(kvp.Value.FormatName)
            End If
        Next
        For i As Integer = 0 To m_ExtraTypesSupported.Count - 1
            nvTypes.Add(m_ExtraTypesSupported(i))
        Next
        ' Cached so later context-less calls return this same list.
        m_Values = New StandardValuesCollection(nvTypes)
        GetStandardValues = m_Values
    End Function

    Private Function IsArrayElementsHaveSameNvType(ByVal values As Array) As Boolean
        ' An empty selection is treated as mismatched, so no list is offered.
        If values.Length = 0 Then Return False
        ' Element zero is the reference; every other element's resource for the converter's
        ' resource type must have the same FullTypeName, ignoring case.
        Dim baseNetworkVariableChangeableType As INetworkVariableChangeableType = GetElementNvResource(values(0))
        For i As Integer = 1 To values.Length - 1
            If Not String.Equals(GetElementNvResource(values(i)).NvType.FullTypeName, baseNetworkVariableChangeableType.NvType.FullTypeName, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If
        Next
        Return True

    End Function

    Private Function GetElementNvResource(ByVal value As Object) As INetworkVariableChangeableType
        ' Each resource type maps to one sensor property; any other type falls through to Nothing.
        If Me.m_resourcetype Is GetType(NeuronChipVavFlowSensorResource) Then
            Return CType(CType(value, Braretix.Gpl.Model.Shapes.Blocks.FlowSensor).FlowIndexProperty.Resource, INetworkVariableChangeableType)
        ElseIf Me.m_resourcetype Is GetType(NeuronChipVavPressureModuleResource) Then
            Return CType(CType(value, Braretix.Gpl.Model.Shapes.Blocks.FlowSensor).PressureIndexProperty.Resource, INetworkVariableChangeableType)
        End If
        Return Nothing
    End Function

End Class
End Namespace
