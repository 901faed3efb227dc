' Serializes a SmartVue scene configuration resource to JSON. After the base virtual properties,
' it adds four register groups and an enumerations object, all read from the resource's scene
' manager cast to SmartVueSceneManager. Each group and the enumerations become a JSON object whose
' entries are keyed by a running index starting at 1, in the collection's order. Every register
' entry carries name, index and type, plus fields chosen by the register's concrete type. The
' description is left out entirely.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Code that transforms a SmarVue Scene application to a JToken
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SmartVueSceneConfigurationResourceJsonAttributeProvider), "Default")>
    Public Class IP2SmartVueSceneConfigurationResourceJsonWriter
        Inherits IPResourceJsonWriter

#Region "Overrides"
        Public Shadows Property ObjectToWrite As IP2SmartVueSceneConfigurationResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2SmartVueSceneConfigurationResource)
            End Get
            Set(value As IP2SmartVueSceneConfigurationResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Overriding with an empty body keeps the base class from writing any description.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As Newtonsoft.Json.Linq.JContainer)
            ' Do nothing. Description is not needed for sub classes.
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' Base properties come first, then registers, then enumerations; this call order fixes
            ' the order of keys in the output.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteRegisters(rootNode)
            WriteEnumerations(rootNode)
        End Sub

#End Region

#Region "Specifics"
        Private Sub WriteRegisters(parentNode As Newtonsoft.Json.Linq.JContainer)
            ' Each DirectCast throws InvalidCastException if the scene manager is not a
            ' SmartVueSceneManager. The four groups are written under fixed key names, and
            ' standard registers become "local-registers" and shared ones "global-registers".
            WriteRegisterGroup(parentNode, DirectCast(ObjectToWrite.SceneManager, SmartVueSceneManager).DefaultRegisters, "default-registers")
            WriteRegisterGroup(parentNode, DirectCast(ObjectToWrite.SceneManager, SmartVueSceneManager).StandardRegisters, "local-registers")
            WriteRegisterGroup(parentNode, DirectCast(ObjectToWrite.SceneManager, SmartVueSceneManager).SharedRegisters, "global-registers")
            WriteRegisterGroup(parentNode, DirectCast(ObjectToWrite.SceneManager, SmartVueSceneManager).ConstantRegisters, "constant-registers")
        End Sub

        Private Sub WriteRegisterGroup(parentNode As Newtonsoft.Json.Linq.JContainer, group As IEnumerable(Of SmartVueRegister), groupName As String)
            ' The property is created first and its value is replaced with the filled object at
            ' the end; an empty group therefore yields an empty object.
            Dim groupNode = DirectCast(Json.JsonTools.CreatePropertyFromPath(parentNode, groupName), Newtonsoft.Json.Linq.JProperty)
            Dim groupObject = New Newtonsoft.Json.Linq.JObject()
            ' Keys restart at 1 for every group, so the same key can appear in different groups.
            Dim index As Short = 1

            For Each item In group
                WriteRegister(groupObject, item, index)
                index += 1S
            Next

            groupNode.Value = groupObject
        End Sub

        Private Sub WriteRegister(parentNode As Newtonsoft.Json.Linq.JContainer, register As SmartVueRegister, nodeIndex As Short)
            ' Creates the entry for this register under its running index inside the group object.
            Dim myNode As Newtonsoft.Json.Linq.JContainer = Json.JsonTools.CreatePropertyFromPath(parentNode, nodeIndex)
            Json.JsonTools.WriteElementValueFromPath(myNode, "name", register.Name.Value)
            Json.JsonTools.WriteElementValueFromPath(myNode, "index", register.GetIndex(True))
            Json.JsonTools.WriteElementValueFromPath(myNode, "type", register.Type.Value.ToString)

            ' Select Case True takes the first matching TypeOf. A register that matches none of
            ' these types gets only name, index and type.
            Select Case True
                Case TypeOf register Is SmartVueDelayRegister
                    Dim delayRegister = DirectCast(register, SmartVueDelayRegister)
                    Json.JsonTools.WriteElementValueFromPath(myNode, "delay-display", delayRegister.DelayDisplay.Value)
                    Json.JsonTools.WriteElementValueFromPath(myNode, "default-value", delayRegister.DefaultValue.Value)

                Case TypeOf register Is SmartVueEnumRegister
                    Dim enumRegister = DirectCast(register, SmartVueEnumRegister)
                    ' The enum default is written as an Integer rather than its underlying
                    ' property type.
                    Json.JsonTools.WriteElementValueFromPath(myNode, "default-value", CInt(enumRegister.DefaultValue.Value))
                    Json.JsonTools.WriteElementValueFromPath(myNode, "offset", enumRegister.Offset.Value)

                    If enumRegister.IsIconRegister Then
                        Json.JsonTools.WriteElementValueFromPath(myNode, "icon-start-index", enumRegister.StartBaseIcon.Value)
                        ' The filter is a bit mask with one bit set per selectable icon. For
                        ' example, 3 icons give 2^3 - 1 = 7, binary 111. Math.Pow returns a
                        ' Double, which CInt converts to Integer.
                        Json.JsonTools.WriteElementValueFromPath(myNode, "default-enum-filter", CInt(Math.Pow(2, enumRegister.GetNumberOfSelectableIcons()) - 1))
                    Else
                        Json.JsonTools.WriteElementValueFromPath(myNode, "enum-index", enumRegister.EnumerationValue.Value.Index)
                        ' Same mask built from the enumeration's member count; for example, 5
                        ' members give 2^5 - 1 = 31.
                        Json.JsonTools.WriteElementValueFromPath(myNode, "default-enum-filter", CInt(Math.Pow(2, enumRegister.EnumerationValue.Value.Members.Count) - 1))
                    End If
                Case TypeOf register Is SmartVueStringRegister
                    Dim stringRegister = DirectCast(register, SmartVueStringRegister)
                    Json.JsonTools.WriteElementValueFromPath(myNode, "default-value", stringRegister.DefaultValue.Value)
                    ' Length is converted to Integer before writing.
                    Json.JsonTools.WriteElementValueFromPath(myNode, "length", CInt(stringRegister.Length.Value))

                Case TypeOf register Is SmartVueValidityBitRegister
                    Dim validityBitRegister = DirectCast(register, SmartVueValidityBitRegister)
                    Json.JsonTools.WriteElementValueFromPath(myNode, "default-value", validityBitRegister.DefaultValue)

                Case TypeOf register Is SmartVueValueRegister
                    Dim valueRegister = DirectCast(register, SmartVueValueRegister)
                    Json.JsonTools.WriteElementValueFromPath(myNode, "default-value", valueRegister.DefaultValue.Value)
                    ' The unit is written as its string form.
                    Json.JsonTools.WriteElementValueFromPath(myNode, "unit", valueRegister.Unit.Value.ToString)
            End Select

        End Sub

        Private Sub WriteEnumerations(parentNode As Newtonsoft.Json.Linq.JContainer)
            ' Follows the same pattern as the register groups: a property named "enumerations"
            ' whose object is keyed by running index.
            Dim enumerationsNode As Newtonsoft.Json.Linq.JProperty = Json.JsonTools.CreatePropertyFromPath(parentNode, "enumerations")
            Dim enumOwner = New Newtonsoft.Json.Linq.JObject
            Dim index As Short = 1

            ' The order of the manager's Enumerations collection decides which enumeration gets
            ' which key, starting at 1.
            For Each member In DirectCast(ObjectToWrite.SceneManager, SmartVueSceneManager).Enumerations
                WriteEnumeration(enumOwner, member, index)
                index += 1S
            Next

            enumerationsNode.Value = enumOwner
        End Sub

        Private Sub WriteEnumeration(parentNode As Newtonsoft.Json.Linq.JContainer, enumeration As SmartVueEnumeration, nodeIndex As Short)
            Dim myNode = Json.JsonTools.CreatePropertyFromPath(parentNode, nodeIndex)
            Json.JsonTools.WriteElementValueFromPath(myNode, "name", enumeration.Name.Value)
            Json.JsonTools.WriteElementValueFromPath(myNode, "index", enumeration.Index)
            Json.JsonTools.WriteElementValueFromPath(myNode, "start-value", enumeration.StartBase.Value)
            ' The members collection is handed to the JArray constructor, so "members" holds one
            ' array element per member.
            DirectCast(Json.JsonTools.CreatePropertyFromPath(myNode, "members"), Newtonsoft.Json.Linq.JProperty).Value = New Newtonsoft.Json.Linq.JArray(enumeration.Members)
        End Sub
#End Region

    End Class

End Namespace
