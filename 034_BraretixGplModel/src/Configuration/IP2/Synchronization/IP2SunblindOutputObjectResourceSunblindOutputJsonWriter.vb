' Writes the output part of a sunblind output object resource as JSON. Its only value comes from
' the related sunblind output resource, not from the object's own properties. All ordinary
' properties are suppressed. After the base virtual entries, WriteOutputTypeToJObject adds
' "output-type". A missing related output raises InvalidOperationException.
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq
Imports System

Namespace Configuration.IP2.Synchronization
    <ObjectAttributeProvider(GetType(IP2SunblindOutputObjectResourceJsonAttributeProvider))>
    Public Class IP2SunblindOutputObjectResourceSunblindOutputJsonWriter
        Inherits IPResourceJsonWriter

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Properties"

        Public Overloads Property ObjectToWrite As IP2BacnetSunblindOutputObjectResource
            Set(value As IP2BacnetSunblindOutputObjectResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetSunblindOutputObjectResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Every property is refused, so only the base and virtual entries reach the JSON.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' No attribute write.
            Return False
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            ' Ouput type.
            WriteOutputTypeToJObject(rootNode)
        End Sub

#End Region

#Region "Methods"

        Private Sub WriteOutputTypeToJObject(node As JContainer)
            ' GetOutputResource gives the linked output resource; Nothing means there is no link.
            Dim relatedSunblindOutput As IP2BacnetSunblindOutputResource = ObjectToWrite.GetOutputResource

            If relatedSunblindOutput Is Nothing Then
                Throw New InvalidOperationException($"{ObjectToWrite.Name} needs to be related to a {ResourceManager.GetResourceDisplayName(GetType(IP2BacnetSunblindOutputResource))} to be written to json")
            End If

            ' Starts from the enum member's ToString name. This name is what gets written when no
            ' representation map is found.
            Dim outputType As String = relatedSunblindOutput.OutputType.Value.ToString()
            Dim jsonElementName As String = "output-type"
            ' The null-conditional chain yields Nothing if the platform, its default mapper or the
            ' map for OutputType's value type is absent. In that case the plain member name is
            ' written.
            Dim representationMap As RepresentationMap = If(relatedSunblindOutput?.DevicePlatform?.DefaultEnumMemberRepresentationMapper?.GetMap(relatedSunblindOutput.OutputType.ValueType), Nothing)

            ' Get last representation.
            If representationMap IsNot Nothing Then
                ' When a map exists, its alternate text replaces the member name. The JSON then
                ' carries the mapped form, not the .NET enum name.
                outputType = representationMap.GetAlternateRepresentation(outputType)
            End If

            JsonTools.WriteElementValueFromPath(node, jsonElementName, outputType)
        End Sub

        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
            ' No description.
        End Sub

#End Region

    End Class
End Namespace
