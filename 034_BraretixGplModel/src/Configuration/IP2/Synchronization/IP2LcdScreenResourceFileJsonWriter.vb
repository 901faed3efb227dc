' Writes an LCD screen resource to JSON in the store context. Before any property is written, the
' base setup runs and then the favorites groups are synchronized, so the later check on
' FavoritesGroups sees the synchronized list. Empty collections are skipped. Users become a
' lowercase name-to-password object, languages are written as file paths, and the default language
' is resolved to the path of its matching language. After the base virtual properties come the
' about image path and an array of color codes.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json

Namespace Configuration.IP2.Synchronization

    <ObjectAttributeProvider(GetType(IP2LcdScreenResourceJsonAttributeProvider), IP2LcdScreenResourceJsonAttributeProvider.StoreContext)>
    Public Class IP2LcdScreenResourceFileJsonWriter
        Inherits IPResourceJsonWriter

#Region "Properties"
        Public Overloads Property ObjectToWrite As IP2LcdScreenResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2LcdScreenResource)
            End Get
            Set(value As IP2LcdScreenResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2LcdScreenResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base setup must run before the synchronization, and the synchronization before the
        ''' properties are checked and written.
        ''' </summary>
        Protected Overrides Sub BeginWriteToJToken(rootNode As JToken)
            MyBase.BeginWriteToJToken(rootNode)

            ObjectToWrite.SynchronizeFavoritesGroups()
        End Sub

        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' The base writer's refusal wins. The checks below only add further skips.
            If Not MyBase.ShouldWriteProperty(prop) Then Return False
            Select Case True
                Case prop Is ObjectToWrite.MainScreenLines
                    Return ObjectToWrite.MainScreenLines.Value.Count > 0
                Case prop Is ObjectToWrite.AboutScreenLines
                    ' About lines are written only when an about style is chosen (not None) and at
                    ' least one line exists.
                    Return ObjectToWrite.AboutScreenStyle.Value <> LcdScreenAboutPageDisplayStyle.None AndAlso ObjectToWrite.AboutScreenLines.Value.Count > 0
                Case prop Is ObjectToWrite.Users
                    Return ObjectToWrite.Users.Value.Count > 0
                Case prop Is ObjectToWrite.Languages
                    Return ObjectToWrite.Languages.Value.Count > 0
                Case prop Is ObjectToWrite.FavoritesGroups
                    Return ObjectToWrite.FavoritesGroups.Value.Count > 0
                Case Else
                    Return True
            End Select
        End Function

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToWrite.Users
                    WriteUsersToJObject(node)

                Case prop Is ObjectToWrite.DefaultLanguage
                    WriteDefaultLanguageToJObject(node)

                Case prop Is ObjectToWrite.Languages
                    WriteLanguagesToJObject(node)

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteImageFilenameToJObject(rootNode)
            WriteColorsToJObject(rootNode)
        End Sub

#Region "JToken"
        
        ''' <summary>
        ''' Keys are lowercased user names, so two names that differ only in case map to the same
        ''' key.
        ''' </summary>
        Private Sub WriteUsersToJObject(node As JToken)
            Dim users As New JObject
            For Each userInfo In ObjectToWrite.Users.Value
                JsonTools.WriteElementValueFromPath(users, userInfo.Name.Value.ToLower, userInfo.Password.Value)
            Next
            ' Replaces the value of the property at the resolved name with the whole users object.
            DirectCast(JsonTools.CreatePropertyFromPath(node, AttributeResolver.GetJSonPropertyName(ObjectToWrite.Users)), JProperty).Value = users
        End Sub

        Private Sub WriteDefaultLanguageToJObject(node As JToken)
            Dim filePath As String = String.Empty
            Dim jsonPropertyName As String = AttributeResolver.GetJSonPropertyName(ObjectToWrite.DefaultLanguage)
            For Each languageObject In ObjectToWrite.Languages.Value
                ' Compares display names case-insensitively under the invariant culture, and the
                ' first match wins. If no language matches, an empty string is written as the
                ' path.
                If String.Equals(languageObject.DisplayName.Value, ObjectToWrite.DefaultLanguage.Value, StringComparison.InvariantCultureIgnoreCase) Then
                    filePath = ObjectToWrite.GetLanguageFilePath(languageObject)
                    Exit For
                End If
            Next

            JsonTools.WriteElementValueFromPath(node, jsonPropertyName, filePath)
        End Sub

        Private Sub WriteLanguagesToJObject(node As JToken)
            Dim languages As New JArray
            For Each languageObject In ObjectToWrite.Languages.Value
                languages.Add(ObjectToWrite.GetLanguageFilePath(languageObject))
            Next
            DirectCast(JsonTools.CreatePropertyFromPath(node, AttributeResolver.GetJSonPropertyName(ObjectToWrite.Languages)), JProperty).Value = languages
        End Sub

        Private Sub WriteImageFilenameToJObject(node As JToken)
            ' The image path is written for every style except TextOnly, including None. The path
            ' joins the resolved property path and the property name with a backslash.
            If ObjectToWrite.AboutScreenStyle.Value <> LcdScreenAboutPageDisplayStyle.TextOnly Then
                Dim imageFilename As String = ObjectToWrite.GetAboutImageFilePath()
                Dim jsonPropertyPath As String = String.Format("{0}\{1}", AttributeResolver.GetJsonPropertyPath(ObjectToWrite.AboutImage), AttributeResolver.GetJSonPropertyName(ObjectToWrite.AboutImage))
                JsonTools.WriteElementValueFromPath(node, jsonPropertyPath, imageFilename)
            End If
        End Sub

        Private Sub WriteColorsToJObject(node As JToken)
            ' With no color definitions, no "colors" property is written at all.
            If LcdScreenColorHelper.ColorDefinitions.Count <> 0 Then
                Dim colors As New JArray
                Dim colorDefinition As LcdScreenColorDefinition
                For i As Integer = 0 To LcdScreenColorHelper.ColorDefinitions.Count - 1
                    ' Position i in the array holds the color for code i, so codes are expected to
                    ' run from 0 to Count-1.
                    colorDefinition = LcdScreenColorHelper.GetColorDefinitionByColorCode(i)
                    colors.Add(New JValue(colorDefinition.GetColorHtmlCode()))
                Next

                DirectCast(JsonTools.CreatePropertyFromPath(node, "colors"), JProperty).Value = colors
            End If
        End Sub
#End Region


#End Region

    End Class

End Namespace
