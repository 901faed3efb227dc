' Serializes a scene configuration resource into a JSON tree for storage. After the base writer's
' virtual properties, each root scene becomes a section named after its scene section, holding its
' children as objects keyed "1", "2" and so on. Each scene object is filled by a fixed sequence of
' field writers, and then that scene's own children are written recursively under a sub- section.
' Scene transitions come from the scene's CompileSceneChanges into a scratch property set. Value
' holders are encoded as "R" plus a register index or "V" plus a value, and an unsupported scene
' section throws and stops the write.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Provides a JSON file writer to serialize an <see cref="IP2SmartVueSceneConfigurationResource"/> into JSON files.
    ''' </summary>
    ''' <remarks>This object writer uses the <see cref="IP2SmartVueSceneConfigurationResourceJsonAttributeProvider"/> specialized for JSON writing.</remarks>
    <ObjectAttributeProvider(GetType(IP2SmartVueSceneConfigurationResourceJsonAttributeProvider), "Store")>
    Partial Public Class IP2SmartVueSceneConfigurationResourceFileJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueSceneConfigurationResourceFileJsonWriter"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Narrows the base ObjectToWrite to the scene configuration type; both accessors go
        ''' through the base property, so only one object is stored.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2SmartVueSceneConfigurationResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2SmartVueSceneConfigurationResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc />
        Overrides Function CanWrite(objectType As Type) As Boolean
            ' Accepts the scene configuration type and any type derived from it.
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The body is empty, so this writer adds no description to the node.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' The base virtual properties are written first, so the scene sections follow them in
            ' the root object.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteRootScenes(rootNode)
        End Sub

#Region "scenes"
        ''' <summary>
        ''' Writes one section per root scene. The root scene itself contributes only the section
        ''' name and a container; its own fields are not written, only its children.
        ''' </summary>
        Private Sub WriteRootScenes(parentNode As JContainer)
            For Each scene As SmartVueScene In ObjectToWrite.SceneManager.RootScenes
                ' A root scene has no ParentScene, so its section name has no sub- prefix, e.g.
                ' menu-scenes.
                Dim sceneNode As JProperty = JsonTools.CreatePropertyFromPath(parentNode, GenerateSceneSectionNodeName(scene))
                Dim sectionRoot As New JObject
                ' Child keys start at 1 and follow collection order. Short arithmetic is checked,
                ' so more than 32767 children would overflow.
                Dim nodeIndex As Short = 1
                For Each childScene As SmartVueScene In scene.ChildrenScenes
                    WriteScene(sectionRoot, childScene, nodeIndex)
                    nodeIndex += 1
                Next
                ' The filled object becomes the property's value only after all children have been
                ' written into it.
                sceneNode.Value = sectionRoot
            Next
        End Sub

        Private Sub WriteChildScenes(sceneNode As JContainer, scene As SmartVueScene)
            ' A scene without children gets no sub-section at all, so leaf scenes carry no empty
            ' container.
            If scene.ChildrenScenes.Count <= 0 Then Exit Sub

            ' The section name comes from the first child only, and every child is written into
            ' that one section even if its own Section differs. If that child has a ParentScene,
            ' the name gets the sub- prefix, e.g. sub-quick-edit-scenes.
            Dim rootNode As JContainer = JsonTools.CreatePropertyFromPath(sceneNode, GenerateSceneSectionNodeName(scene.ChildrenScenes(0)))
            Dim nodeIndex As Short = 1
            For Each subScene As SmartVueScene In scene.ChildrenScenes
                WriteScene(rootNode, subScene, nodeIndex)
                nodeIndex += 1
            Next
        End Sub

        Private Sub WriteScene(parentNode As JContainer, scene As SmartVueScene, nodeIndex As Short)
            ' Keys the scene by its 1-based position, e.g. position 3 becomes the property "3";
            ' the scene's own Index is written separately as a field.
            Dim sceneNode As JContainer = JsonTools.CreatePropertyFromPath(parentNode, CStr(CInt(nodeIndex)))

            ' The field writers run in this order, which fixes the property order inside the scene
            ' object. The recursion into children runs last, so sub-sections follow the scene's
            ' own fields.
            WriteSceneGeneralInformation(sceneNode, scene)
            WriteSceneTextSelection(sceneNode, scene)
            WriteSceneChanges(sceneNode, scene)
            WriteSceneBlinkParameters(sceneNode, scene)
            WriteSceneValue(sceneNode, scene)
            WriteSceneEditingParameters(sceneNode, scene)
            WriteScenePrecision(sceneNode, scene)
            WriteSceneCondition(sceneNode, scene)
            WriteSceneEvent(sceneNode, scene)
            WriteSceneEnumerationFilter(sceneNode, scene)
            WriteScenePassword(sceneNode, scene)
            WriteSceneChangeRegisterInformation(sceneNode, scene)
            WriteSceneIcons(sceneNode, scene)
            'children, recursive call
            WriteChildScenes(sceneNode, scene)
        End Sub

        Private Function GenerateSceneSectionNodeName(scene As SmartVueScene) As String
            ' The sub- prefix depends only on whether the scene has a parent, e.g. a child in
            ' AdvancedMenuScenes yields sub-advanced-menu-scenes.
            Dim section As String = If(scene.ParentScene Is Nothing, "", "sub-")
            Select Case scene.Section
                Case SmartVueSceneSection.MainRollingScenes
                    section &= "main-rolling-scenes"
                Case SmartVueSceneSection.QuickEdit
                    section &= "quick-edit-scenes"
                Case SmartVueSceneSection.MenuScenes
                    section &= "menu-scenes"
                Case SmartVueSceneSection.AdvancedMenuScenes
                    section &= "advanced-menu-scenes"
                Case Else
                    ' Any section outside the four handled ones aborts the whole write with this
                    ' exception.
                    Throw New InvalidOperationException($"The scene section ({scene.Section}) is not supported.")
            End Select

            Return section
        End Function

        Private Sub WriteSceneGeneralInformation(sceneNode As JContainer, scene As SmartVueScene)
            ' Name, index, function and timeout are written for every scene; the function is
            ' stored as its enum member name.
            JsonTools.WriteElementValueFromPath(sceneNode, "name", scene.Name.Value)
            JsonTools.WriteElementValueFromPath(sceneNode, "index", scene.Index)
            JsonTools.WriteElementValueFromPath(sceneNode, "function", scene.SceneFunction.Value.ToString())
            JsonTools.WriteElementValueFromPath(sceneNode, "timeout", scene.Timeout.Value)
        End Sub

        Private Sub WriteSceneTextSelection(sceneNode As JContainer, scene As SmartVueScene)
            ' Three cases are tested in order. No register with a select value of 0 means manual
            ' text. No register with a nonzero select value means a date/time text source.
            ' Otherwise the text comes from a register.
            If scene.TextSectionData.Value.UseRegister = False AndAlso scene.TextSectionData.Value.ValueSelect = 0 Then
                'manual text definition 
                If Not String.IsNullOrEmpty(scene.Text.Value) Then
                    ' Empty or null manual text writes nothing, and the method still exits without
                    ' trying the other cases.
                    JsonTools.WriteElementValueFromPath(sceneNode, "text", scene.Text.Value)
                End If
                Exit Sub
            End If

            If scene.TextSectionData.Value.UseRegister = False Then
                'case of DT
                JsonTools.WriteElementValueFromPath(sceneNode, "text-section", "R" & 9)
                ' The select value is cast to the date/time format enum and stored by name; a
                ' value with no enum member is written as its number.
                JsonTools.WriteElementValueFromPath(sceneNode, "date-time-format", CType(scene.TextSectionData.Value.ValueSelect, SmartVueDateTimeFormat).ToString())
                Exit Sub
            End If

            ' Register-backed text goes through WriteValueHolder, which requires the holder to be
            ' a register.
            WriteValueHolder("text-section", scene.TextSectionData.Value, sceneNode)
        End Sub

        Private Sub WriteSceneChanges(sceneNode As JContainer, scene As SmartVueScene)
            ' A new scratch property set is created for each scene, so transition values from one
            ' scene never carry into the next.
            Dim parameters = New SmartVueSceneProperty(Me, "Temp")
            scene.CompileSceneChanges(Nothing, parameters)

            ' A zero target means no transition, and the key is omitted. A ChangeRegister scene
            ' with no timeout target falls back to its menu-button target as timeout-scene, which
            ' is written even when that target is also zero.
            If parameters.TimeOutScene.Value <> 0 Then
                JsonTools.WriteElementValueFromPath(sceneNode, "timeout-scene", CInt(parameters.TimeOutScene.Value))
            ElseIf scene.SceneFunction.Value = SmartVueSceneFunction.ChangeRegister Then
                JsonTools.WriteElementValueFromPath(sceneNode, "timeout-scene", CInt(parameters.MenuButtonScene.Value))
            End If

            ' The remaining targets follow the same rule: each is written as an integer only when
            ' it is nonzero.
            If parameters.NextScene.Value <> 0 Then
                JsonTools.WriteElementValueFromPath(sceneNode, "next-scene", CInt(parameters.NextScene.Value))
            End If

            If parameters.MenuButtonScene.Value <> 0 Then
                JsonTools.WriteElementValueFromPath(sceneNode, "menu-button-scene", CInt(parameters.MenuButtonScene.Value))
            End If

            If parameters.MenuButtonHoldScene.Value <> 0 Then
                JsonTools.WriteElementValueFromPath(sceneNode, "menu-button-hold-scene", CInt(parameters.MenuButtonHoldScene.Value))
            End If

            If parameters.UpButtonScene.Value <> 0 Then
                JsonTools.WriteElementValueFromPath(sceneNode, "up-button-scene", CInt(parameters.UpButtonScene.Value))
            End If

            If parameters.DownButtonScene.Value <> 0 Then
                JsonTools.WriteElementValueFromPath(sceneNode, "down-button-scene", CInt(parameters.DownButtonScene.Value))
            End If

        End Sub

        Private Sub WriteSceneBlinkParameters(sceneNode As JContainer, scene As SmartVueScene)
            ' Blink flags are written only when set, so false is represented by an absent key.
            If scene.BlinkString.Value Then
                JsonTools.WriteElementValueFromPath(sceneNode, "blink-string", scene.BlinkString.Value)
            End If

            If scene.BlinkValue.Value Then
                JsonTools.WriteElementValueFromPath(sceneNode, "blink-value", scene.BlinkValue.Value)
            End If
        End Sub

        Private Sub WriteSceneValue(sceneNode As JContainer, scene As SmartVueScene)
            ' Only the edit-date-time, text and text-scene functions carry a value; every other
            ' function gets no value key.
            Dim functionSupportingValue As SmartVueSceneFunction() = {SmartVueSceneFunction.EditDateTime, SmartVueSceneFunction.Text, SmartVueSceneFunction.TextScene}
            If Not functionSupportingValue.Contains(scene.SceneFunction.Value) Then Exit Sub

            WriteValueHolder("value", scene.SceneValue.Value, sceneNode)
        End Sub

        Private Sub WriteSceneCondition(sceneNode As JContainer, scene As SmartVueScene)
            ' A condition index of zero or less means no condition. In that case the reverse flag
            ' is skipped too, even if it is set.
            If scene.ConditionValue.Value.Index <= 0 Then Exit Sub

            JsonTools.WriteElementValueFromPath(sceneNode, "condition", scene.ConditionValue.Value.Index)

            If scene.ReverseCondition.Value Then
                JsonTools.WriteElementValueFromPath(sceneNode, "reverse-condition", scene.ReverseCondition.Value)
            End If
        End Sub

        ''' <summary>
        ''' Always writes an event number. The scene value is compared by reference, not by content,
        ''' against specific default and constant registers, and the first match wins. For example,
        ''' when it is the same object as DefaultRegisters(8) the event is 127, and when it matches
        ''' none of them the scene's own Index is used.
        ''' </summary>
        Private Sub WriteSceneEvent(sceneNode As JContainer, scene As SmartVueScene)
            Dim value As Integer
            If scene.SceneValue.Value Is ObjectToWrite.SceneManager.DefaultRegisters(7) Then
                value = 254
            ElseIf scene.SceneValue.Value Is ObjectToWrite.SceneManager.DefaultRegisters(8) Then
                value = 127
            ElseIf scene.SceneValue.Value Is ObjectToWrite.SceneManager.DefaultRegisters(9) Then
                ' For DefaultRegisters(9) the event also depends on the scene's date/time format:
                ' DateHoursMinutes gives 124, and any other format gives 125.
                If scene.DateTimeFormat.Value = SmartVueDateTimeFormat.DateHoursMinutes Then
                    value = 124
                Else
                    value = 125
                End If
            ElseIf scene.SceneValue.Value Is ObjectToWrite.SceneManager.ConstantRegisters(1) Then
                value = 123
            Else
                value = scene.Index
            End If

            JsonTools.WriteElementValueFromPath(sceneNode, "event", value)
        End Sub

        Private Sub WriteScenePassword(sceneNode As JContainer, scene As SmartVueScene)
            ' The password is written only for password-validation scenes.
            If scene.SceneFunction.Value <> SmartVueSceneFunction.PasswordValidation Then Exit Sub

            JsonTools.WriteElementValueFromPath(sceneNode, "password", scene.Password.Value)
        End Sub

        Private Sub WriteSceneChangeRegisterInformation(sceneNode As JContainer, scene As SmartVueScene)
            ' The change-register value is written only for change-register scenes.
            If scene.SceneFunction.Value <> SmartVueSceneFunction.ChangeRegister Then Exit Sub

            JsonTools.WriteElementValueFromPath(sceneNode, "change-register-value", scene.ChangeRegisterValue.Value)
        End Sub

        ''' <summary>
        ''' Every icon key is written for every scene, because WriteValueHolder substitutes a holder
        ''' when one is missing.
        ''' </summary>
        Private Sub WriteSceneIcons(sceneNode As JContainer, scene As SmartVueScene)
            WriteValueHolder("eco-vue", scene.EcoVue.Value, sceneNode)
            WriteValueHolder("unit", scene.UnitIcon.Value, sceneNode)
            WriteValueHolder("occupancy", scene.Occupancy.Value, sceneNode)
            WriteValueHolder("fan-speed", scene.FanSpeed.Value, sceneNode)
            WriteValueHolder("temperature", scene.Temperature.Value, sceneNode)
            WriteValueHolder("hvac-mode", scene.HvacMode.Value, sceneNode)
            WriteValueHolder("alarm", scene.Alarm.Value, sceneNode)
            WriteValueHolder("light", scene.Light.Value, sceneNode)
            WriteValueHolder("blind", scene.Blind.Value, sceneNode)
            WriteValueHolder("clock", scene.Clock.Value, sceneNode)
        End Sub

        Private Sub WriteValueHolder(name As String, holder As ISmartVueValueHolder, sceneNode As JContainer)
            ' A missing holder is replaced by a new holder built with -1, so the key is still
            ' encoded rather than skipped.
            If holder Is Nothing Then holder = New SmartVueValueHolder(-1)

            If holder.UseRegister Then
                ' A register holder must be a SmartVueRegister, or the cast throws; GetIndex(True)
                ' supplies the number after "R".
                JsonTools.WriteElementValueFromPath(sceneNode, name, "R" & CType(holder, SmartVueRegister).GetIndex(True))
                Exit Sub
            End If

            ' Values below 1000 are written as they are (42 gives "V42"). Values above 1000 have
            ' 1000 removed (1005 gives "V5"). Exactly 1000 writes nothing. Concatenation binds
            ' more loosely than subtraction, so the subtraction is done first.
            If holder.ValueSelect < 1000 Then
                JsonTools.WriteElementValueFromPath(sceneNode, name, "V" & holder.ValueSelect)
            ElseIf holder.ValueSelect > 1000 Then
                JsonTools.WriteElementValueFromPath(sceneNode, name, "V" & holder.ValueSelect - 1000)
            End If
        End Sub


#End Region

    End Class
End Namespace
