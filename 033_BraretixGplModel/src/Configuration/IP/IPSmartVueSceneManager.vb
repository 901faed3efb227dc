' Serializes an IP scene manager's scene tree, register groups and enumerations into XML elements,
' and builds a manager back from an XML string. WriteToXmlNode appends three sibling sections in a
' fixed order: Scenes, Registers, Enumerations. Scenes are written recursively: each root scene
' becomes a SceneGroup holding only a name and its children, while every nested scene becomes a
' Scene whose attributes are filled by a chain of per-aspect writers. Values that may be either a
' literal or a register reference pass through WriteValueHolder, which encodes them as "V" plus a
' number or "R" plus a register index. Many writers omit an attribute when its value is zero,
' false or irrelevant to the scene's function, so a missing attribute means the default.
Imports System.Linq
Imports System.Xml
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Enumerations
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  Partial Public Class IPSmartVueSceneManager
    Inherits SmartVueSceneManager

    ''' <summary>
    ''' Hard coded values for next/previous scene functions.
    ''' </summary>
    Private Enum HardCodedSceneIndex
      ''' <summary>
      ''' WriteSceneEvent puts these numbers in the event attribute in place of the scene index when
      ''' the scene value is one of specific default or constant registers; they are written exactly
      ''' as they stand.
      ''' </summary>
      [Next] = 254
      Previous = 127
      ''' <summary>
      ''' Used when the register return date and the date/month.
      ''' </summary>
      DateChangeBetween0_12Hours = 124
      ''' <summary>
      ''' Used when the register return date and the date/month.
      ''' </summary>
      DateChangeBetween13_23Hours = 125
      ''' <summary>
      ''' Used when the register only return the date.
      ''' </summary>
      [Date] = 123
    End Enum

    ''' <summary>
    ''' Shadows hides the base FromXml for calls made through this type; a null or empty string
    ''' yields a fresh manager with nothing loaded rather than an error.
    ''' </summary>
    Public Shared Shadows Function FromXml(ByVal xml As String) As SmartVueSceneManager
      Dim manager = New IPSmartVueSceneManager
      If String.IsNullOrEmpty(xml) Then
        Return manager
      End If

      Dim node As New XmlDocument
      ' LoadXml throws XmlException on malformed input, so a corrupt string surfaces as an
      ' exception instead of an empty manager.
      node.LoadXml(xml)

      ' Filling is delegated to the shared base routine, which is handed the already-created IP
      ' manager so the returned object keeps this derived type.
      Return InternalFromXml(node, manager)
    End Function

    ''' <summary>
    ''' Precondition: parentNode must belong to a document, because each section is created through
    ''' parentNode.OwnerDocument; passing the XmlDocument itself fails because its OwnerDocument is
    ''' Nothing.
    ''' </summary>
    Public Sub WriteToXmlNode(ByVal parentNode As XmlNode)
      WriteScenes(parentNode)

      WriteRegisters(parentNode)

      WriteEnumerations(parentNode)

    End Sub

#Region "Scenes"
    Private Sub WriteScenes(ByVal parentNode As XmlNode)
      Dim scenesNode As XmlNode = parentNode.OwnerDocument.CreateElement("Scenes")
      parentNode.AppendChild(scenesNode)
      ' Only root scenes are iterated here; their descendants are reached through WriteChildScenes
      ' recursion, so each scene is written once, under its parent.
      For Each scene In RootScenes
        WriteSceneToXmlNode(scenesNode, scene)
      Next
    End Sub
    Private Sub WriteSceneToXmlNode(ByVal parentNode As XmlNode, ByVal scene As SmartVueScene)
      ' A scene without a parent is a top-level group and gets the element name SceneGroup;
      ' anything nested is a Scene.
      Dim sceneNode As XmlNode = parentNode.OwnerDocument.CreateElement(If(scene.ParentScene Is Nothing, "SceneGroup", "Scene"))
      parentNode.AppendChild(sceneNode)

      'Name
      XmlTools.SetAttributeValue("name", sceneNode, scene.Name.Value)

      ' Groups carry only their name and children; all the per-scene attributes below apply to
      ' nested scenes only.
      If scene.ParentScene IsNot Nothing Then
        WriteSceneGeneralInformation(sceneNode, scene)

        WriteSceneTextSelection(sceneNode, scene)

        WriteSceneChanges(sceneNode, scene)

        WriteSceneBlinkParameters(sceneNode, scene)

        WriteSceneValue(sceneNode, scene)

        WriteSceneEditingParameters(sceneNode, scene)

        WriteScenePrecision(sceneNode, scene)

        WriteSceneCondition(sceneNode, scene)

        WriteSceneEvent(sceneNode, scene)

        WriteSceneWirelessCommissionning(sceneNode, scene)

        WriteSceneEnumerationFilter(sceneNode, scene)

        WriteScenePassword(sceneNode, scene)

        WriteSceneChangeRegisterInformation(sceneNode, scene)

        WriteSceneIcons(sceneNode, scene)
      End If

      ' Children are written as child elements of this element, so the XML has the same tree shape
      ' as the scene hierarchy.
      WriteChildScenes(sceneNode, scene)

    End Sub

    Private Sub WriteSceneGeneralInformation(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      XmlTools.SetAttributeValue("index", sceneNode, scene.Index)
      ' The scene function is stored as its underlying integer, not as its name.
      XmlTools.SetAttributeValue("function", sceneNode, CInt(scene.SceneFunction.Value))
      XmlTools.SetAttributeValue("timeout", sceneNode, scene.Timeout.Value)
    End Sub

    Private Sub WriteSceneTextSelection(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      'Text
      If Not scene.TextSectionData.Value.UseRegister AndAlso scene.TextSectionData.Value.ValueSelect = 0 Then
        ' Empty literal text produces no attribute at all.
        If Not String.IsNullOrEmpty(scene.Text.Value) Then
          XmlTools.SetAttributeValue("text", sceneNode, scene.Text.Value)
        End If
      ElseIf scene.TextSectionData.Value.UseRegister Then
        WriteValueHolder("textSection", scene.TextSectionData.Value, sceneNode)
      Else
        ' In the date/time case the text section always points to register 9 and the selected
        ' format number goes in dateTimeFormat, e.g. ValueSelect 3 gives textSection="R9" and
        ' dateTimeFormat="3".
        XmlTools.SetAttributeValue("textSection", sceneNode, "R" & 9)
        XmlTools.SetAttributeValue("dateTimeFormat", sceneNode, scene.TextSectionData.Value.ValueSelect)
      End If

    End Sub

    Private Sub WriteSceneChanges(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      ' A throwaway property object collects the navigation targets computed by
      ' CompileSceneChanges; only its fields are read afterwards and it is not kept.
      Dim xmlScene As SmartVueSceneProperty = New SmartVueSceneProperty(Me, "Temp")
      scene.CompileSceneChanges(Nothing, xmlScene)

      ' A target of 0 counts as unset, so each navigation attribute is written only when nonzero.
      If xmlScene.TimeOutScene.Value <> 0 Then
        XmlTools.SetAttributeValue("timeoutScene", sceneNode, xmlScene.TimeOutScene.Value)
      ElseIf scene.SceneFunction.Value = SmartVueSceneFunction.ChangeRegister Then
        XmlTools.SetAttributeValue("timeoutScene", sceneNode, xmlScene.MenuButtonScene.Value)
      End If
      If xmlScene.NextScene.Value <> 0 Then
        XmlTools.SetAttributeValue("nextScene", sceneNode, xmlScene.NextScene.Value)
      End If
      If xmlScene.MenuButtonScene.Value <> 0 Then
        XmlTools.SetAttributeValue("menuButtonScene", sceneNode, xmlScene.MenuButtonScene.Value)
      End If
      If xmlScene.MenuButtonHoldScene.Value <> 0 Then
        XmlTools.SetAttributeValue("menuButtonHoldScene", sceneNode, xmlScene.MenuButtonHoldScene.Value)
      End If

      If xmlScene.UpButtonScene.Value <> 0 Then
        XmlTools.SetAttributeValue("upButtonScene", sceneNode, xmlScene.UpButtonScene.Value)
      End If
      If xmlScene.DownButtonScene.Value <> 0 Then
        XmlTools.SetAttributeValue("downButtonScene", sceneNode, xmlScene.DownButtonScene.Value)
      End If
    End Sub

    Private Sub WriteSceneBlinkParameters(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      ' Blink flags are written only when set, and then as the lowercase text "true".
      If scene.BlinkString.Value Then
        XmlTools.SetAttributeValue("blinkString", sceneNode, Convert.ToString(scene.BlinkString.Value).ToLower())
      End If
      If scene.BlinkValue.Value Then
        XmlTools.SetAttributeValue("blinkValue", sceneNode, Convert.ToString(scene.BlinkValue.Value).ToLower())
      End If
    End Sub

    Private Sub WriteSceneValue(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      'Write scene value (used only for write, read, and clear motion scenes)
      If {SmartVueSceneFunction.WriteRegister, SmartVueSceneFunction.ReadRegister, SmartVueSceneFunction.ClearMotion}.Contains(scene.SceneFunction.Value) Then
        WriteValueHolder("value", scene.SceneValue.Value, sceneNode)
      End If
    End Sub
    Private Sub WriteSceneEditingParameters(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      'Increment and limits (used only for edit scenes); a limit is a static value or a register.
      If {SmartVueSceneFunction.EditWithUpAndDown, SmartVueSceneFunction.DisplayEditWithUpAndDown}.Contains(scene.SceneFunction.Value) Then
        XmlTools.SetAttributeValue("increment", sceneNode, scene.Increment.Value)
        If scene.EnableLowLimit.Value Then
          If scene.IsLowLimitTypeStatic.Value Then
            XmlTools.SetAttributeValue("lowLimitValue", sceneNode, scene.LowLimitValue.Value)
          Else
            WriteValueHolder("lowLimitRegister", scene.LowLimitRegister.Value, sceneNode)
          End If
        End If
        If scene.EnableHighLimit.Value Then
          If scene.IsHighLimitTypeStatic.Value Then
            XmlTools.SetAttributeValue("highLimitValue", sceneNode, scene.HighLimitValue.Value)
          Else
            WriteValueHolder("highLimitRegister", scene.HighLimitRegister.Value, sceneNode)
          End If
        End If
        If scene.EditRealTime.Value Then
          XmlTools.SetAttributeValue("editRealTime", sceneNode, "true")
        End If
        If scene.AllowNullValue.Value Then
          XmlTools.SetAttributeValue("allowNullValue", sceneNode, "true")
        End If
      End If
    End Sub

    Private Sub WriteScenePrecision(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      ' A precision of 0 is the default and is left out.
      If scene.Precision.Value <> 0 Then
        XmlTools.SetAttributeValue("precision", sceneNode, scene.Precision.Value)
      End If
    End Sub

    Private Sub WriteSceneEnumerationFilter(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      'The filter is a static selection of enumeration members or a register holding it.
      If scene.EnableEnumerationFilter.Value Then
        ' The static form is serialized through the selection's own GetSerializedValue; the
        ' register form goes through WriteValueHolder.
        If scene.IsStaticEnumerationFilter.Value Then
          XmlTools.SetAttributeValue("enumerationFilterSelection", sceneNode, scene.EnumerationFilterSelection.Value.GetSerializedValue())
        Else
          WriteValueHolder("filterRegister", scene.FilterRegister.Value, sceneNode)
        End If
      End If
    End Sub

    Private Sub WriteSceneCondition(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      ' An index of 0 or below means no condition, and then reverseCondition is not written even
      ' when it is set.
      If scene.ConditionValue.Value.Index > 0 Then
        XmlTools.SetAttributeValue("condition", sceneNode, scene.ConditionValue.Value.Index)
        If scene.ReverseCondition.Value Then
          XmlTools.SetAttributeValue("reverseCondition", sceneNode, Convert.ToString(scene.ReverseCondition.Value).ToLower())
        End If
      End If
    End Sub

    Private Sub WriteSceneEvent(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      'Translate scene value
      Dim index As Integer
      ' Comparison uses Is, so only the exact register instances held in DefaultRegisters or
      ' ConstantRegisters match; an equal-looking register held elsewhere falls through to the
      ' scene's own index.
      If scene.SceneValue.Value Is DefaultRegisters(DefaultRegisterIndex.NextScene) Then
        index = HardCodedSceneIndex.Next
      ElseIf scene.SceneValue.Value Is DefaultRegisters(DefaultRegisterIndex.PreviousScene) Then
        index = HardCodedSceneIndex.Previous
      ElseIf scene.SceneValue.Value Is DefaultRegisters(DefaultRegisterIndex.BACnetDateAndDayOfWeek) Then
        ' For the default date register the code depends on the date/time format: DayAndMonth
        ' picks DateChangeBetween0_12Hours, and every other format picks
        ' DateChangeBetween13_23Hours.
        If scene.DateTimeFormat.Value = SmartVueDateTimeFormat.DayAndMonth Then
          index = HardCodedSceneIndex.DateChangeBetween0_12Hours
        Else
          index = HardCodedSceneIndex.DateChangeBetween13_23Hours
        End If
      ElseIf scene.SceneValue.Value Is ConstantRegisters(ConstantRegisterIndex.BACnetDateAndDayOfWeek) Then
        index = HardCodedSceneIndex.Date
      Else
        index = scene.Index
      End If
      ' The event attribute is written for every non-group scene, holding either the translated
      ' code or the plain scene index.
      XmlTools.SetAttributeValue("event", sceneNode, index)
    End Sub

    Private Sub WriteSceneWirelessCommissionning(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      ' This is decided by the scene type, not by the scene function.
      If scene.SceneType = SmartVueSceneType.WirelessCommissioning Then
        XmlTools.SetAttributeValue("wirelessCommissionning", sceneNode, "true")
      End If
    End Sub

    Private Sub WriteScenePassword(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      If scene.SceneFunction.Value = SmartVueSceneFunction.PasswordValidation Then
        XmlTools.SetAttributeValue("password", sceneNode, scene.Password.Value)
      End If
    End Sub

    Private Sub WriteSceneChangeRegisterInformation(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      If scene.SceneFunction.Value = SmartVueSceneFunction.ChangeRegister Then
        XmlTools.SetAttributeValue("changeRegisterValue", sceneNode, scene.ChangeRegisterValue.Value)
      End If
    End Sub

    Private Sub WriteSceneIcons(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      ' Each icon slot goes through WriteValueHolder, which substitutes a placeholder for an unset
      ' holder rather than skipping the slot.
      WriteValueHolder("ecoVue", scene.EcoVue.Value, sceneNode)
      WriteValueHolder("unit", scene.UnitIcon.Value, sceneNode)
      WriteValueHolder("occupancy", scene.Occupancy.Value, sceneNode)
      WriteValueHolder("fanSpeed", scene.FanSpeed.Value, sceneNode)
      WriteValueHolder("temperature", scene.Temperature.Value, sceneNode)
      WriteValueHolder("hvacMode", scene.HvacMode.Value, sceneNode)
      WriteValueHolder("alarm", scene.Alarm.Value, sceneNode)
      WriteValueHolder("light", scene.Light.Value, sceneNode)
      WriteValueHolder("blind", scene.Blind.Value, sceneNode)
      WriteValueHolder("clock", scene.Clock.Value, sceneNode)
    End Sub

    Private Sub WriteChildScenes(ByVal sceneNode As XmlNode, ByVal scene As SmartVueScene)
      ' Recursion ends at scenes with no children.
      If scene.ChildrenScenes.Count > 0 Then
        For Each childScene In scene.ChildrenScenes
          WriteSceneToXmlNode(sceneNode, childScene)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Encoding: a register becomes "R" plus its GetIndex(True) value; a literal below 1000 becomes
    ''' "V" plus the value, e.g. 42 gives "V42"; a literal above 1000 has 1000 subtracted, e.g. 1005
    ''' gives "V5".
    ''' </summary>
    Private Sub WriteValueHolder(ByVal name As String, ByVal holder As ISmartVueValueHolder, ByVal sceneNode As XmlNode)
      If holder Is Nothing Then
        ' An unset holder is replaced by one built from -1, so the property reads below never run
        ' on Nothing.
        holder = New SmartVueValueHolder(-1)
      End If

      If holder.UseRegister Then
        ' When UseRegister is true the holder must be a SmartVueRegister, or DirectCast throws
        ' InvalidCastException.
        XmlTools.SetAttributeValue(name, sceneNode, "R" & DirectCast(holder, SmartVueRegister).GetIndex(True))
      ElseIf holder.ValueSelect < 1000 Then
        XmlTools.SetAttributeValue(name, sceneNode, "V" & holder.ValueSelect)
      ElseIf holder.ValueSelect > 1000 Then
        XmlTools.SetAttributeValue(name, sceneNode, "V" & (holder.ValueSelect - 1000))
      End If

    End Sub

#End Region


#Region "Registers"
    Private Sub WriteRegisters(ByVal parentNode As XmlNode)
      Dim registersNode As XmlNode = parentNode.OwnerDocument.CreateElement("Registers")
      parentNode.AppendChild(registersNode)

      ' Groups are written in this fixed order, each as a RegisterGroup element whose type
      ' attribute names the group.
      WriteRegisterGroup(registersNode, DefaultRegisters, "Defaults")
      WriteRegisterGroup(registersNode, StandardRegisters, "Locals")
      WriteRegisterGroup(registersNode, SharedRegisters, "Globals")
      WriteRegisterGroup(registersNode, ConstantRegisters, "Constants")
    End Sub

    Private Sub WriteRegisterGroup(ByVal parentNode As XmlNode, ByVal group As IEnumerable(Of SmartVueRegister), ByVal groupName As String)
      Dim groupNode As XmlNode = parentNode.OwnerDocument.CreateElement("RegisterGroup")
      parentNode.AppendChild(groupNode)
      XmlTools.SetAttributeValue("type", groupNode, groupName)

      For Each register In group
        WriteRegisterToXmlNode(groupNode, register)
      Next
    End Sub

    Private Sub WriteRegisterToXmlNode(ByVal parentNode As XmlNode, ByVal register As SmartVueRegister)
      Dim registerNode As XmlNode = parentNode.OwnerDocument.CreateElement("Register")
      parentNode.AppendChild(registerNode)

      XmlTools.SetAttributeValue("name", registerNode, register.Name.Value)
      ' GetIndex(True) is the same index form that WriteValueHolder puts after "R" in scene
      ' attributes.
      XmlTools.SetAttributeValue("index", registerNode, register.GetIndex(True))
      XmlTools.SetAttributeValue("type", registerNode, CInt(register.Type.Value))

      ' Select Case True runs only the first case whose TypeOf test holds, so if a listed register
      ' class derives from one listed later, this order decides which attributes it gets; a
      ' register of none of these types gets only its name, index and type.
      Select Case True
        Case TypeOf register Is SmartVueDelayRegister
          Dim delay = DirectCast(register, SmartVueDelayRegister)
          XmlTools.SetAttributeValue("delayDisplay", registerNode, Convert.ToString(delay.DelayDisplay.Value).ToLower())
          XmlTools.SetAttributeValue("defaultValue", registerNode, delay.DefaultValue.Value)

        Case TypeOf register Is SmartVueEnumRegister
          Dim e = DirectCast(register, SmartVueEnumRegister)
          ' Invariant culture keeps the decimal separator independent of the machine's locale.
          XmlTools.SetAttributeValue("defaultValue", registerNode, e.DefaultValue.Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
          XmlTools.SetAttributeValue("offset", registerNode, e.Offset.Value)
          If e.IsIconRegister Then
            XmlTools.SetAttributeValue("iconStartIndex", registerNode, e.StartBaseIcon.Value)
            ' ^ binds tighter than -, so this is (2^n)-1, a mask with one bit set for each
            ' selectable icon; e.g. 4 icons give 15. The result is a Double.
            XmlTools.SetAttributeValue("defaultEnumFilter", registerNode, 2 ^ e.GetNumberOfSelectableIcons - 1)
          Else
            XmlTools.SetAttributeValue("enumIndex", registerNode, e.EnumerationValue.Value.Index)
            ' The same mask is built over the enumeration's members, e.g. 3 members give 7, one
            ' bit for each member.
            XmlTools.SetAttributeValue("defaultEnumFilter", registerNode, 2 ^ e.EnumerationValue.Value.Members.Count - 1)
          End If

        Case TypeOf register Is SmartVueStringRegister
          Dim stringRegister = DirectCast(register, SmartVueStringRegister)
          XmlTools.SetAttributeValue("defaultValue", registerNode, stringRegister.DefaultValue.Value)
          XmlTools.SetAttributeValue("length", registerNode, stringRegister.Length.Value)

        Case TypeOf register Is SmartVueValidityBitRegister
          Dim vbRegister = DirectCast(register, SmartVueValidityBitRegister)
          XmlTools.SetAttributeValue("defaultValue", registerNode, vbRegister.DefaultValue)

        Case TypeOf register Is SmartVueValueRegister
          Dim r = DirectCast(register, SmartVueValueRegister)
          ' Invariant culture again, so the stored default value is formatted the same way on any
          ' locale.
          XmlTools.SetAttributeValue("defaultValue", registerNode, r.DefaultValue.Value.ToString(Globalization.CultureInfo.InvariantCulture))
          XmlTools.SetAttributeValue("unit", registerNode, r.Unit.Value)

      End Select

    End Sub
#End Region


#Region "Enumerations"
    Private Sub WriteEnumerations(ByVal parentNode As XmlNode)
      Dim enumerationsNode As XmlNode = parentNode.OwnerDocument.CreateElement("Enumerations")
      parentNode.AppendChild(enumerationsNode)
      ' Enumerations are written in the order of the Enumerations collection.
      For Each enumeration In Enumerations
        WriteEnumerationToXmlNode(enumerationsNode, enumeration)
      Next
    End Sub

    Private Sub WriteEnumerationToXmlNode(ByVal parentNode As XmlNode, ByVal enumeration As SmartVueEnumeration)
      Dim enumerationNode As XmlNode = parentNode.OwnerDocument.CreateElement("Enumeration")
      parentNode.AppendChild(enumerationNode)

      XmlTools.SetAttributeValue("name", enumerationNode, enumeration.Name.Value)
      XmlTools.SetAttributeValue("startValue", enumerationNode, enumeration.StartBase.Value)
      ' Member names are joined into one attribute with "¤" between them; an enumeration with no
      ' members yields an empty string.
      XmlTools.SetAttributeValue("members", enumerationNode, String.Join("¤", enumeration.Members.ToArray()))
    End Sub

#End Region 'Enumerations

  End Class
End Namespace
