' Maps a BacnetIPObjectResource between its model properties and JSON. The attribute provider
' hides the BACnet instance and type, the tags and the optional trend-log flag from ordinary
' serialization, and renames ObjectName to "object-name". After the base pass over virtual
' properties, the reader pulls the trend-log flag from the General section by its resolved name.
' It also offers helpers that turn active/inactive texts or a state-text array into lookup
' dictionaries, and these return Nothing when the data is absent or invalid. The writer adds a
' "key" and an "object-identifier" node, both taken from GetObjectIdentifier, after the base
' writer's virtual properties.
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    Public Class IP2ObjectResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        Public Overrides Sub GetPropertiesAttributes(container As Properties.IObjectPropertyContainer, propertyAttributes As Properties.DynamicAttributesDictionary(Of Properties.ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, BacnetIPObjectResource)
            If resource IsNot Nothing Then
                ' Instance and type are hidden as ordinary properties because the writer emits
                ' them itself under object-identifier.
                propertyAttributes.AddAttribute(resource.BacnetObjectInstanceProperty, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.BacnetObjectTypeProperty, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.Tags, New JsonVisibleAttribute(False))

                ' Some resources have no GenerateTrendLogProperty, so the attribute is only added
                ' when it exists.
                If resource.GenerateTrendLogProperty IsNot Nothing Then
                    propertyAttributes.AddAttribute(resource.GenerateTrendLogProperty, New JsonVisibleAttribute(False))
                End If

                propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("object-name"))
            End If
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IP2ObjectResourceJsonAttributeProvider))>
    Public Class IP2ObjectResourceBacnetJsonReader
        Inherits IPResourceJsonReader

        ''' <summary>
        ''' Typed view over the base ObjectToRead; DirectCast throws if the base holds another type.
        ''' </summary>
        Public Overloads Property ObjectToRead() As BacnetIPObjectResource
            Set(value As BacnetIPObjectResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPObjectResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(BacnetIPObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadVirtualPropertiesFromJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The base reads its virtual properties before the trend-log flag is read here.
            MyBase.ReadVirtualPropertiesFromJObject(rootNode)

            If ObjectToRead.GenerateTrendLogProperty IsNot Nothing Then
                ' SelectToken on "General.<name>" finds the value token, and ?.Parent yields its
                ' property; if the token is missing the result is Nothing and the flag keeps its
                ' current value.
                Dim trendLogProperty As JProperty = rootNode.SelectToken(String.Concat("General.", AttributeResolver.GetJsonPropertyName(ObjectToRead.GenerateTrendLogProperty)))?.Parent

                If trendLogProperty IsNot Nothing Then
                    ObjectToRead.GenerateTrendLogProperty.Value = trendLogProperty.Value
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns False→inactive text and True→active text only when both paths can be read. If
        ''' either is missing it returns Nothing, so callers never see a half-filled map; AndAlso
        ''' skips the inactive read once the active one fails.
        ''' </summary>
        Protected Function ReadTrueAndFalseTextsFromActiveInactiveTexts(node As JContainer, activeTextPath As String, inactiveTextPath As String) As Dictionary(Of Boolean, String)
            Dim activeText As String = String.Empty
            Dim inactiveText As String = String.Empty

            If JsonTools.ReadIfAvailable(node, activeTextPath, activeText) AndAlso JsonTools.ReadIfAvailable(node, inactiveTextPath, inactiveText) Then
                Return New Dictionary(Of Boolean, String) From {{False, inactiveText}, {True, activeText}}
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Expects an array of objects, each with "value" and "string", e.g.
        ''' [{"value":false,"string":"Off"},{"value":true,"string":"On"}] gives False→"Off",
        ''' True→"On". Returns Nothing when the array is absent or any entry is bad.
        ''' </summary>
        Protected Function ReadTrueAndFalseTextsFromStateTexts(node As JContainer, stateTextPath As String) As Dictionary(Of Boolean, String)
            Dim path As String = stateTextPath
            Dim stateTexts As JArray = Nothing

            Try
                If JsonTools.ReadIfAvailable(node, path, stateTexts) Then
                    Dim trueAndFalseTexts = New Dictionary(Of Boolean, String)

                    For Each stateTextToken In stateTexts
                        Dim stateTextValue = False
                        Dim stateTextString = String.Empty

                        ' path is reused so that the catch message names the field that failed:
                        ' the array path before the loop, then "value" or "string".
                        path = "value"
                        ' A missing field is thrown only to reach the catch, where it is wrapped
                        ' in a FormatException and logged.
                        If Not JsonTools.ReadIfAvailable(stateTextToken, path, stateTextValue) Then Throw New NullReferenceException(String.Format("Missing state text {0} ({1})", NameOf(stateTextValue), path))
                        path = "string"
                        If Not JsonTools.ReadIfAvailable(stateTextToken, path, stateTextString) Then Throw New NullReferenceException(String.Format("Missing state text {0} ({1})", NameOf(stateTextString), path))

                        ' Add throws on a repeated key, e.g. two entries with value true, which
                        ' also ends in the catch and a result of Nothing.
                        trueAndFalseTexts.Add(stateTextValue, stateTextString)
                    Next

                    Return trueAndFalseTexts
                End If
            Catch ex As Exception
                ' Errors are only logged in the background and never propagate; the caller just
                ' gets Nothing.
                Runtime.ErrorManager.LogErrorBackgroundOnly(New FormatException(String.Format("Invalid '{0}' property for resource '{1}'", path, ObjectToRead.SummarizedObjectIdentification), ex))
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' By default this reads "active-text" and "inactive-text" at the node root; subclasses can
        ''' override it to use state texts instead.
        ''' </summary>
        Protected Overridable Function ReadTrueAndFalseTexts(node As JContainer) As Dictionary(Of Boolean, String)
            Return ReadTrueAndFalseTextsFromActiveInactiveTexts(node, "active-text", "inactive-text")
        End Function

        ''' <summary>
        ''' Keys are one-based positions: ["Off","On","Auto"] gives 1→"Off", 2→"On", 3→"Auto". An
        ''' empty array gives an empty dictionary, while a missing one gives Nothing.
        ''' </summary>
        Protected Overridable Function ReadStateTexts(node As JContainer) As Dictionary(Of Integer, String)
            Dim path As String = "state-text"
            Dim stateTexts As JArray = Nothing

            Try
                If JsonTools.ReadIfAvailable(node, path, stateTexts) Then
                    Dim texts = New Dictionary(Of Integer, String)

                    For i As Integer = 0 To stateTexts.Count - 1
                        Dim stateText = CStr(stateTexts(i))

                        texts.Add(i + 1, stateText)
                    Next

                    Return texts
                End If
            Catch ex As Exception
                ' As in the boolean variant, a failure is logged and the method returns Nothing.
                Runtime.ErrorManager.LogErrorBackgroundOnly(New FormatException(String.Format("Invalid '{0}' property for resource '{1}'", path, ObjectToRead.SummarizedObjectIdentification), ex))
            End Try

            Return Nothing
        End Function
    End Class

    <ObjectAttributeProvider(GetType(IP2ObjectResourceJsonAttributeProvider))>
    Public Class IP2ObjectResourceBacnetJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Typed view over the base ObjectToWrite; DirectCast throws if the base holds another
        ''' type.
        ''' </summary>
        Public Overloads Property ObjectToWrite() As BacnetIPObjectResource
            Set(value As BacnetIPObjectResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPObjectResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(BacnetIPObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The base writes first; then the key and the identifier are added, both taken from
            ' GetObjectIdentifier.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteKeyToJObject(rootNode)
            WriteObjectIdentifierToJObject(rootNode)
        End Sub

        Protected Overridable Sub WriteKeyToJObject(rootNode As JContainer)
            ' The key is the instance number as text, e.g. instance 12 gives "12".
            JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetObjectIdentifier.InstanceId.ToString)
        End Sub

        Protected Overridable Sub WriteObjectIdentifierToJObject(rootNode As JContainer)
            ' The instance is written as a number and the type as its enum member name, as two
            ' leaves under object-identifier.
            JsonTools.WriteElementValueFromPath(rootNode, "object-identifier\object-instance", ObjectToWrite.GetObjectIdentifier.InstanceId)
            JsonTools.WriteElementValueFromPath(rootNode, "object-identifier\object-type", ObjectToWrite.GetObjectIdentifier.ObjectType.ToString)
        End Sub
    End Class
End Namespace
