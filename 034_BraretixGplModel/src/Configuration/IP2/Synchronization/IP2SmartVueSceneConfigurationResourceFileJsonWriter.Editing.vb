' Writes the optional editing fields of a SmartVue scene into its JSON node. Increment and the low
' and high limits go in only for the two up-and-down edit functions, precision only when it is not
' zero, and the enumeration filter only when enabled. Flags and limits that are off are left out
' of the node rather than written as false or empty.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    Partial Public Class IP2SmartVueSceneConfigurationResourceFileJsonWriter

        Private Sub WriteSceneEditingParameters(sceneNode As JContainer, scene As SmartVueScene)
            ' Increment and limits are written only for edit scenes; a limit is a static value or a register.
            If Not {SmartVueSceneFunction.EditWithUpAndDown, SmartVueSceneFunction.DisplayEditWithUpAndDown}.Contains(scene.SceneFunction.Value) Then Exit Sub

            ' Increment is written for every edit scene. Each limit is written only when enabled:
            ' as a value when static, otherwise as a register through WriteValueHolder.
            JsonTools.WriteElementValueFromPath(sceneNode, "increment", scene.Increment.Value)
            If scene.EnableLowLimit.Value Then
                If scene.IsLowLimitTypeStatic.Value Then
                    JsonTools.WriteElementValueFromPath(sceneNode, "low-limit-value", scene.LowLimitValue.Value)
                Else
                    WriteValueHolder("low-limit-register", scene.LowLimitRegister.Value, sceneNode)
                End If
            End If
            If scene.EnableHighLimit.Value Then
                If scene.IsHighLimitTypeStatic.Value Then
                    JsonTools.WriteElementValueFromPath(sceneNode, "high-limit-value", scene.HighLimitValue.Value)
                Else
                    WriteValueHolder("high-limit-register", scene.HighLimitRegister.Value, sceneNode)
                End If
            End If
            ' Only true is ever written; a false flag leaves the key absent.
            If scene.EditRealTime.Value Then
                JsonTools.WriteElementValueFromPath(sceneNode, "edit-real-time", True)
            End If
            If scene.AllowNullValue.Value Then
                JsonTools.WriteElementValueFromPath(sceneNode, "allow-null-value", True)
            End If
        End Sub

        Private Sub WriteScenePrecision(sceneNode As JContainer, scene As SmartVueScene)
            ' A precision of 0 writes no key; a precision of 2 writes "precision": 2.
            If scene.Precision.Value <> 0 Then
                JsonTools.WriteElementValueFromPath(sceneNode, "precision", scene.Precision.Value)
            End If
        End Sub

        Private Sub WriteSceneEnumerationFilter(sceneNode As JContainer, scene As SmartVueScene)
            ' The filter is a static selection of enumeration members or a register holding it.
            If Not scene.EnableEnumerationFilter.Value Then Exit Sub

            If scene.IsStaticEnumerationFilter.Value Then
                ' The selection is written as the serialized value that GetSerializedValue
                ' returns, not as the selection object itself.
                JsonTools.WriteElementValueFromPath(sceneNode, "enumeration-filter-selection", scene.EnumerationFilterSelection.Value.GetSerializedValue())
            Else
                WriteValueHolder("filter-register", scene.FilterRegister.Value, sceneNode)
            End If
        End Sub

    End Class

End Namespace
