' Names the JSON properties of a BACnet binary value resource and writes such a resource to JSON.
' The provider adds hyphenated names on top of the base provider's attributes. The writer is
' linked to that provider by its class attribute, as the reader is. It writes the default value as
' "Active"/"Inactive" text and adds inactive-text and active-text entries taken from the resource
' format.
Imports Braretix.Shared.Json.JsonTools
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    Public Class IP2BinaryValueResourceJsonAttributeProvider
        Inherits IP2ObjectValueResourceJsonAttributeProvider

#Region "IJsonObjectAttributeProvider Implementation"
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2BacnetBinaryValueResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Base attributes are added first, so the names below extend them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)
            Dim bv As IP2BacnetBinaryValueResource = TryCast(container, IP2BacnetBinaryValueResource)
            'This should be allways true
            If bv IsNot Nothing Then

                'Manage Naming Difference
                propertyAttributes.AddAttribute(bv.PersistBinaryStats, New JsonPropertyNameAttribute("persist-binary-stats"))
                ' The reader and the writer both look this name up through AttributeResolver, so
                ' changing it changes both directions.
                propertyAttributes.AddAttribute(bv.DefaultValue, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(bv.MinimumOnTime, New JsonPropertyNameAttribute("minimum-on-time"))
                propertyAttributes.AddAttribute(bv.MinimumOffTime, New JsonPropertyNameAttribute("minimum-off-time"))
            End If
        End Sub
#End Region

    End Class


    <ObjectAttributeProvider(GetType(IP2BinaryValueResourceJsonAttributeProvider))>
    Public Class IP2BinaryValueResourceBacnetJsonWriter
        Inherits IP2ObjectValueResourceBacnetJsonWriter

#Region " Properties "

        ''' <summary>
        ''' This is a typed view over the base property, and the getter's CType throws if the base
        ''' holds another type.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetBinaryValueResource
            Set(value As IP2BacnetBinaryValueResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetBinaryValueResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetBinaryValueResource).IsAssignableFrom(objectType)
        End Function

#End Region

#Region "Overriders"

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
            If prop Is ObjectToWrite.DefaultValue Then
                ' This mirrors the reader: True writes "Active" and False writes "Inactive".
                Dim strValue = If(ObjectToWrite.DefaultValue.Value, "Active", "Inactive")
                WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), strValue)
            Else
                MyBase.WritePropertyToJObject(prop, node)
            End If
        End Sub

#End Region

#Region "Overrides HELPERS"

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' The base virtual properties are written first, then the two state texts.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteTrueAndFalseTexts(rootNode)
        End Sub

        ' Write the inactive and active text to the JObject
        Private Sub WriteTrueAndFalseTexts(rootNode As JContainer)
            ' Entry 0 is written as the inactive text and entry 1 as the active text, so the
            ' returned states need at least two entries.
            Dim binaryStates = EnumStatesHelper.GetBinaryStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project)
            WriteElementValueFromPath(rootNode, "inactive-text", binaryStates(0))
            WriteElementValueFromPath(rootNode, "active-text", binaryStates(1))
        End Sub

#End Region

    End Class

End Namespace
